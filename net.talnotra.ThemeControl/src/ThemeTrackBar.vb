' Makes a TrackBar draw its channel and thumb with the visual-style theme, as long as
' ThemeControlPaint reports that themes are supported. WndProc tracks left-button presses against
' the thumb rectangle saved at the last thumb paint and passes every message to the base first. It
' then sends the reflected NM_CUSTOMDRAW notification to CustomDraw, which paints the channel and
' thumb and tells the native control to skip its own drawing of them. OnMouseMove and OnMouseLeave
' share the thumb rectangle and the last painted state with CustomDraw, and repaint only the thumb
' when the computed state changes. A theme change invalidates the whole control, and without theme
' support every message goes straight to the base.
Option Strict On
Imports System.Runtime.InteropServices

<ToolboxBitmap(GetType(ThemeTrackBar), "ThemeTrackBar.bmp")> _
Public Class ThemeTrackBar
    Inherits TrackBar
    Implements IThemeControl

    'Win32APIと同じ名前は、その名がわかるようにキャメルケースで記述していますが、
    '基本的にプロパティやメソッドなどはわかりやすい名前に変換しています。

    '------------------------------------------------------------------------------
    'Win32APIをコールするための宣言
    '------------------------------------------------------------------------------
    'SendMessage
    <DllImport("user32.dll")> _
    Protected Overloads Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Object) As Integer
    End Function

    '------------------------------------------------------------------------------
    'ユーザインターフェース用のEnum、構造体
    '------------------------------------------------------------------------------
    Protected Enum ReflectedMessages As Integer
        ''' <summary>
        ''' WinForms sends a parent's WM_NOTIFY back to the child with this offset added, so
        ''' OCM_NOTIFY is &amp;H2000 + &amp;H4E = &amp;H204E; only this reflected form reaches
        ''' CustomDraw.
        ''' </summary>
        OCM__BASE = &H2000
        OCM_NOTIFY = OCM__BASE + WindowsMessage.WM_NOTIFY
    End Enum

    Protected Enum NotificationMessages As Integer
        NM_FIRST = &H0
        ''' <summary>
        ''' With NM_FIRST at 0 this is -12, and it is compared against the signed NMHDR.code.
        ''' </summary>
        NM_CUSTOMDRAW = NM_FIRST - 12 'ownerdraw操作を行う機会
        NM_NCHITTEST = NM_FIRST - 14
    End Enum

    Protected Enum CustomDrawDrawStateFlags As Integer
        CDDS_PREPAINT = &H1
        CDDS_POSTPAINT = &H2
        CDDS_PREERASE = &H3
        CDDS_POSTERASE = &H4
        'ITEMネストされたレベル(カラム、 ブランチ等)
        CDDS_ITEM = &H10000
        ''' <summary>
        ''' Item stages OR the CDDS_ITEM flag onto the base stage, e.g. ITEMPREPAINT = &amp;H10000
        ''' Or &amp;H1 = &amp;H10001; CustomDraw acts only on that stage and CDDS_PREPAINT.
        ''' </summary>
        CDDS_ITEMPREPAINT = (CDDS_ITEM Or CDDS_PREPAINT)
        CDDS_ITEMPOSTPAINT = (CDDS_ITEM Or CDDS_POSTPAINT)
        CDDS_ITEMPREERASE = (CDDS_ITEM Or CDDS_PREERASE)
        CDDS_ITEMPOSTERASE = (CDDS_ITEM Or CDDS_POSTERASE)
        'SUBITEMネストされたレベル(カラム、 ブランチ等)
        CDDS_SUBITEM = &H20000
    End Enum

    <Flags()> _
    Protected Enum CustomDrawItemState As Integer
        CDIS_SELECTED = &H1
        CDIS_GRAYED = &H2
        CDIS_DISABLED = &H4
        CDIS_CHECKED = &H8
        CDIS_FOCUS = &H10
        CDIS_DEFAULT = &H20
        CDIS_HOT = &H40
        CDIS_MARKED = &H80
        CDIS_INDETERMINATE = &H100
    End Enum

    ''' <summary>
    ''' CustomDraw returns CDRF_NOTIFYITEMDRAW at prepaint to get one notification per item, and
    ''' CDRF_SKIPDEFAULT for each item it has painted itself.
    ''' </summary>
    Protected Enum CustomDrawReturnFlags As Integer
        CDRF_DODEFAULT = &H0 'デフォルトの描画を実行します。
        CDRF_NEWFONT = &H2 'フォントが変更されたことを示します。
        CDRF_SKIPDEFAULT = &H4 'デフォルトの描画をスキップします。
        CDRF_NOTIFYPOSTPAINT = &H10 '項目描画後に、新しいNMCUSTOMDRAW構造を持つNM_CUSTOMDRAW通知メッセージを送信するよう、呼び出し側のコントロールに指示します。
        CDRF_NOTIFYITEMDRAW = &H20 '項目描画前に、新しいNMCUSTOMDRAW構造を持つNM_CUSTOMDRAW通知メッセージを送信するよう、呼び出し側のコントロールに指示します。
        CDRF_NOTIFYSUBITEMDRAW = &H20 'CDRF_NOTIFYITEMDRAWと同じ値
        CDRF_NOTIFYPOSTERASE = &H40 '項目消去後に、新しいNMCUSTOMDRAW構造を持つNM_CUSTOMDRAW通知メッセージを送信するよう、呼び出し側のコントロールに指示します。 
    End Enum

    ''' <summary>
    ''' Values the trackbar puts in NMCUSTOMDRAW.dwItemSpec to say which item an item-prepaint
    ''' notification is for.
    ''' </summary>
    Protected Enum TrackBarCustomDraw As Integer
        TBCD_TICS = &H1
        TBCD_THUMB = &H2
        TBCD_CHANNEL = &H3
    End Enum

    Protected Enum WindowsMessage As Integer
        WM_NOTIFY = &H4E
        WM_USER = &H400
        WM_LBUTTONUP = &H202
        WM_LBUTTONDOWN = &H201
    End Enum

    Public Structure POINT
        Public x As Integer
        Public y As Integer
    End Structure

    Protected Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>
    ''' The IntPtr fields let this header match the native layout on both 32-bit and 64-bit
    ''' processes when it is marshalled from LParam.
    ''' </summary>
    Protected Structure NMHDR
        Public hwndFrom As IntPtr
        Public idFrom As IntPtr
        Public code As Integer
    End Structure

    ''' <summary>
    ''' GetLParam copies this structure by field order, so the order and field sizes must stay as
    ''' they are; dwItemSpec carries a TrackBarCustomDraw value.
    ''' </summary>
    Protected Structure NMCUSTOMDRAW
        Public hdr As NMHDR
        Public dwDrawStage As Integer
        Public hdc As IntPtr
        Public rc As RECT
        Public dwItemSpec As UIntPtr
        Public uItemState As UInteger
        Public lItemParam As IntPtr
    End Structure

    ''' <summary>
    ''' Thumb state shared between CustomDraw, WndProc and the mouse handlers; blnThumb only turns
    ''' True after the first thumb paint, and until then the handlers do no hit testing.
    ''' </summary>
    Protected WithEvents myThemePaint As New ThemeControlPaint
    Protected blnThumb As Boolean = False
    ''' <summary>
    ''' Thumb bounds in client coordinates, as reported by the last thumb custom-draw notification.
    ''' </summary>
    Protected rectThumb As Rectangle
    Protected blnThumbPressed As Boolean = False
    Protected blnMouseUp As Boolean = False
    ''' <summary>
    ''' The thumb state that was painted last; the mouse handlers repaint only when the newly
    ''' computed state differs from it.
    ''' </summary>
    Protected stateLast As ThemeXP.UxThemeTHUMBStates = CType(-1, ThemeXP.UxThemeTHUMBStates)

    ''' <summary>
    ''' The press flag is set before the base call, so any repaint the base triggers while handling
    ''' the click already sees the pressed state.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'WndProc: message : Code
        'WM_LBUTTONDOWN : 513
        'WM_LBUTTONUP : 514
        If myThemePaint.ThemeSupported = False Then
            MyBase.WndProc(m)
            Return
        End If

        'マウス・イベント
        If (m.Msg = WindowsMessage.WM_LBUTTONUP) Then
            blnThumbPressed = False
            blnMouseUp = True
        ElseIf (m.Msg = WindowsMessage.WM_LBUTTONDOWN) Then
            If blnThumb = True Then
                ' A press counts as a thumb press only if the cursor, converted from screen to
                ' client coordinates, falls inside the last painted thumb rectangle.
                blnThumbPressed = rectThumb.Contains(Me.PointToClient(Cursor.Position))
            End If
        End If

        ' CustomDraw runs after the base call, so the Result it sets is the value returned to the
        ' sender.
        MyBase.WndProc(m)

        '通知の場合 : Code
        'NM_NCHITTEST : -14
        'NM_CUSTOMDRAW : -12
        Select Case m.Msg
            ' Direct WM_NOTIFY messages are decoded but left alone; painting is driven only by the
            ' reflected OCM_NOTIFY.
            Case WindowsMessage.WM_NOTIFY
                Dim notifyHeader As NMHDR = DirectCast(m.GetLParam(GetType(NMHDR)), NMHDR)
                Select Case notifyHeader.code
                    Case NotificationMessages.NM_CUSTOMDRAW
                    Case Else
                End Select
            Case ReflectedMessages.OCM_NOTIFY
                Dim notifyHeader As NMHDR = DirectCast(m.GetLParam(GetType(NMHDR)), NMHDR)
                Select Case notifyHeader.code
                    Case NotificationMessages.NM_CUSTOMDRAW
                        CustomDraw(m)
                    Case Else
                End Select
            Case Else
        End Select
    End Sub

    Protected Sub CustomDraw(ByRef m As System.Windows.Forms.Message)
        ' Result starts at zero, which is CDRF_DODEFAULT, so an unhandled stage or a notification
        ' from another window gets the default drawing.
        m.Result = Nothing 'CustomDrawReturnFlags.CDRF_DODEFAULT 描画コントローラ、自分でOKが正解らしい。このコントロールは全体でなく、トラックとつまみを別々に描くので自分でOKと応えるのが正しい。

        Dim nmcd As NMCUSTOMDRAW = DirectCast(m.GetLParam(GetType(NMCUSTOMDRAW)), NMCUSTOMDRAW)
        ' Only notifications whose sender is this control's own window are handled.
        If nmcd.hdr.hwndFrom <> Me.Handle Then Return

        Select Case nmcd.dwDrawStage
            Case CustomDrawDrawStateFlags.CDDS_PREPAINT
                '項目が描画される前に受け取る通知
                m.Result = CType(CustomDrawReturnFlags.CDRF_NOTIFYITEMDRAW, IntPtr)
                Return
            Case CustomDrawDrawStateFlags.CDDS_ITEMPREPAINT
                '描画の前に、項目についての通知を受け取る。
                Dim Erase_Item As Boolean = False
                Dim g As Graphics = Nothing
                Try
                    g = Graphics.FromHdc(nmcd.hdc)
                    Dim rect As New Rectangle
                    rect.Location = New System.Drawing.Point(nmcd.rc.left, nmcd.rc.top)
                    ' RECT holds edges while Rectangle holds a size; e.g. rc(10,5,110,25) gives
                    ' location (10,5) and size 100x20.
                    rect.Size = New Size(nmcd.rc.right - nmcd.rc.left, nmcd.rc.bottom - nmcd.rc.top)
                    ' dwItemSpec is compared as UInt32 against the TBCD value, e.g. 3 for the
                    ' channel.
                    If nmcd.dwItemSpec.ToUInt32().Equals(Convert.ToUInt32(TrackBarCustomDraw.TBCD_CHANNEL)) = True Then
                        Dim partsStyle As ThemeXP.UxThemeTRACKBARParts = ThemeXP.UxThemeTRACKBARParts.TKP_TRACK
                        If Me.Orientation <> Windows.Forms.Orientation.Horizontal Then
                            partsStyle = ThemeXP.UxThemeTRACKBARParts.TKP_TRACKVERT
                        End If
                        myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, _
                                                    partsStyle, ThemeXP.UxThemeTHUMBStates.TUS_NORMAL, g, rect, New Rectangle)
                        ' Setting Erase_Item leads to CDRF_SKIPDEFAULT, so the native control does
                        ' not draw over the themed channel; tick marks leave it False and are
                        ' drawn natively.
                        Erase_Item = True

                    ElseIf nmcd.dwItemSpec.ToUInt32().Equals(Convert.ToUInt32(TrackBarCustomDraw.TBCD_THUMB)) = True Then
                        Dim partsStyle As ThemeXP.UxThemeTRACKBARParts = getThumbPartsStyle()
                        Dim styleState As ThemeXP.UxThemeTHUMBStates = ThemeXP.UxThemeTHUMBStates.TUS_NORMAL
                        'つまみ描画
                        blnThumb = True
                        rectThumb = rect

                        ' Priority of states: disabled, then pressed, then hot (cursor over the
                        ' thumb), then focused, then normal.
                        If Me.Enabled = False Then
                            styleState = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
                        ElseIf blnThumbPressed = True Then
                            styleState = ThemeXP.UxThemeTHUMBStates.TUS_PRESSED
                        Else
                            If rectThumb.Contains(Me.PointToClient(Cursor.Position)) = True Then
                                styleState = ThemeXP.UxThemeTHUMBStates.TUS_HOT
                            ElseIf Me.Focused = True Then
                                styleState = ThemeXP.UxThemeTHUMBStates.TUS_FOCUSED
                            End If
                        End If

                        myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, _
                                                    getThumbPartsStyle(), styleState, g, rect, New Rectangle)
                        ' Recorded so that the mouse handlers skip redraws when the state is
                        ' unchanged.
                        stateLast = styleState
                        Erase_Item = True
                    ElseIf nmcd.dwItemSpec.ToUInt32().Equals(Convert.ToUInt32(TrackBarCustomDraw.TBCD_TICS)) = True Then
                    End If

                Catch ex As Exception
                    ' Errors go to debug output and are swallowed; Erase_Item is set only after a
                    ' successful draw, so a failed draw leaves the default drawing in place.
                    Debug.WriteLine(ex.ToString())
                Finally
                    g.Dispose()
                End Try

                If Erase_Item = True Then
                    m.Result = CType(CustomDrawReturnFlags.CDRF_SKIPDEFAULT, IntPtr)
                End If
            Case Else
        End Select

    End Sub

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        ' A full invalidate makes the next custom-draw pass paint with the new theme data.
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        'WM_LBUTTONUPイベントが送られない様なので、ここでクリアしておく。
        blnMouseUp = False
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Works out the hover state without a full invalidate and paints only the thumb, straight onto
    ''' a CreateGraphics surface, when the state changes.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If blnThumb = True Then
            Dim styleState As ThemeXP.UxThemeTHUMBStates = ThemeXP.UxThemeTHUMBStates.TUS_NORMAL
            If Me.Enabled = False Then
                styleState = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
            Else
                If rectThumb.Contains(Me.PointToClient(Cursor.Position)) = True Then
                    styleState = ThemeXP.UxThemeTHUMBStates.TUS_HOT
                ElseIf Me.Focused = True Then
                    styleState = ThemeXP.UxThemeTHUMBStates.TUS_FOCUSED
                End If
            End If
            If stateLast <> styleState Then
                If myThemePaint.ThemeSupported = True Then
                    Dim g As Graphics = Me.CreateGraphics
                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, _
                                                getThumbPartsStyle(), styleState, g, rectThumb, New Rectangle)
                    g.Dispose()
                End If
                ' stateLast is updated even when themes are unsupported and nothing was drawn.
                stateLast = styleState
            End If
        End If
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Picks the thumb part from orientation and tick side; e.g. Horizontal with BottomRight ticks
    ''' gives TKP_THUMBBOTTOM, while None and Both use the plain thumb part.
    ''' </summary>
    Protected Function getThumbPartsStyle() As ThemeXP.UxThemeTRACKBARParts
        Dim partsStyle As ThemeXP.UxThemeTRACKBARParts
        If Me.Orientation = Windows.Forms.Orientation.Horizontal Then
            Select Case Me.TickStyle
                Case Windows.Forms.TickStyle.None, Windows.Forms.TickStyle.Both
                    partsStyle = ThemeXP.UxThemeTRACKBARParts.TKP_THUMB
                Case Windows.Forms.TickStyle.BottomRight
                    partsStyle = ThemeXP.UxThemeTRACKBARParts.TKP_THUMBBOTTOM
                Case Windows.Forms.TickStyle.TopLeft
                    partsStyle = ThemeXP.UxThemeTRACKBARParts.TKP_THUMBTOP
            End Select
        Else
            Select Case Me.TickStyle
                Case Windows.Forms.TickStyle.None, Windows.Forms.TickStyle.Both
                    partsStyle = ThemeXP.UxThemeTRACKBARParts.TKP_THUMBVERT
                Case Windows.Forms.TickStyle.BottomRight
                    partsStyle = ThemeXP.UxThemeTRACKBARParts.TKP_THUMBRIGHT
                Case Windows.Forms.TickStyle.TopLeft
                    partsStyle = ThemeXP.UxThemeTRACKBARParts.TKP_THUMBLEFT
            End Select
        End If
        Return partsStyle
    End Function

    ''' <summary>
    ''' Once the cursor has left, hot cannot apply, so only disabled, focused or normal is possible.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)

        If blnThumb = True Then
            Dim styleState As ThemeXP.UxThemeTHUMBStates = ThemeXP.UxThemeTHUMBStates.TUS_NORMAL
            If Me.Enabled = False Then
                styleState = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
            ElseIf Me.Focused = True Then
                styleState = ThemeXP.UxThemeTHUMBStates.TUS_FOCUSED
            End If

            If stateLast <> styleState Then
                If myThemePaint.ThemeSupported = True Then
                    Dim g As Graphics = Me.CreateGraphics
                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, _
                                                getThumbPartsStyle(), styleState, g, rectThumb, New Rectangle)
                    g.Dispose()
                End If
                stateLast = styleState
            End If
        End If
        MyBase.OnMouseLeave(e)
    End Sub

#Region "デザイン用プロパティ"
    <System.ComponentModel.Category("表示"), _
    System.ComponentModel.Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
    System.ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property
#End Region


End Class

Public Enum ControlState As Integer
    [Normal] = 0
    [Hot] = 1
    [Pressed] = 2
    [Disabled] = 3
End Enum

''' <summary>
''' Contract for theme-painted controls to say whether they also draw the classic look themselves;
''' ThemeTrackBar always answers False.
''' </summary>
Public Interface IThemeControl
    Property ClassicOverrides() As Boolean
End Interface
