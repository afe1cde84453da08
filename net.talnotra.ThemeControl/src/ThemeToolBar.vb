' Replaces the standard toolbar button painting with visual-style drawing whenever the theme
' helper reports that themes are supported. The toolbar's reflected WM_NOTIFY custom-draw
' notifications reach WndProc, which hands them to CustomDraw. That routine asks for per-item
' notifications at the prepaint stage, then at each item's prepaint draws the button face, image
' and text through the shared ThemeControlPaint instance and redraws the separators. When a button
' is painted without error, it tells the control to skip its own drawing. The same helper paints
' the parent background behind the control and raises the event that triggers a repaint when the
' theme changes.
Option Explicit On 

Imports System.ComponentModel
Imports System.Runtime.InteropServices



''' <summary>
''' Toolbar control that implements the library's IThemeControl contract; its toolbox icon is taken
''' from the resource named ThemeToolBar.bmp next to this type.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(ThemeControl.ThemeToolBar), "ThemeToolBar.bmp")> Public Class ThemeToolBar
    Inherits System.Windows.Forms.ToolBar
    Implements IThemeControl


    'このクラスは、 System.Windows.Forms.ToolBarコントロールを拡張したものです。

#Region " Windowsフォーム デザイナにより生成されたコード "

    ''' <summary>
    ''' Creates the paint helper that every later message and paint path reads, and forces the flat
    ''' appearance on the base control.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' The helper has to exist before WndProc or OnPaintBackground run, because both read
        ' ThemeSupported from it.
        myThemePaint = New ThemeControlPaint
        ' Writes MyBase.Appearance directly, because assigning through the Appearance overload
        ' below would have no effect, since its setter does nothing.
        MyBase.Appearance = Windows.Forms.ToolBarAppearance.Flat
    End Sub

#End Region


    '!-- 描画管理クラス --!>
    Protected WithEvents myThemePaint As ThemeControlPaint

#Region " Win32APIの定義 "
    '==================================================================================================
    'Win32APIの定義
    '==================================================================================================

    Protected Declare Function SendMessage Lib "user32.dll" _
        Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByVal lParam As Object) As Integer

    ''' <summary>
    ''' The DefaultValue of Flat matches what the constructor sets, so the designer treats Flat as
    ''' unchanged; the getter reports the base value and the setter discards whatever is assigned,
    ''' so the toolbar stays flat.
    ''' </summary>
    <DefaultValue(GetType(System.Windows.Forms.ToolBarAppearance), "Flat")> _
    Public Overloads Property Appearance() As System.Windows.Forms.ToolBarAppearance
        Get
            Return MyBase.Appearance
        End Get
        Set(ByVal Value As System.Windows.Forms.ToolBarAppearance)
        End Set
    End Property

#End Region

#Region " Win32APIで使う構造体の定義 "
    '==================================================================================================
    'Win32APIの構造体の定義
    '==================================================================================================

    Structure POINT
        Dim x, y As Integer
    End Structure

    ''' <summary>
    ''' Mirrors the native RECT layout so it can be marshaled inside NMCUSTOMDRAW; CustomDraw turns
    ''' it into a Rectangle using right minus left and bottom minus top.
    ''' </summary>
    Protected Structure RECT
        Dim left, top, right, bottom As Integer
    End Structure


#End Region

#Region " コントロールの機能拡張 "
    '==================================================================================================
    'コントロールの機能拡張
    '==================================================================================================


    'CommCtrlのwNotifyMessageを取得します。
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The base handler runs first so that any result it stores is replaced afterwards by
        ' CustomDraw; in the reverse order the base processing would overwrite the custom-draw
        ' return flags.
        MyBase.WndProc(m)
        ' When themes are unavailable, no notification is intercepted and the toolbar keeps its
        ' default drawing.
        If Me.myThemePaint.ThemeSupported Then
            'CommCtrlのCustomDraw
            Select Case m.Msg
                ' A direct WM_NOTIFY reaching this window is recognized, but nothing is done for
                ' it; only the reflected form below leads to drawing.
                Case WindowsMessage.WM_NOTIFY
                    ' Reading the lParam as NMHDR works for any notification, because NMHDR is the
                    ' leading field of the larger notification structures, so the code can be
                    ' checked before the full layout is read.
                    Select Case CType(m.GetLParam(GetType(NMHDR)), NMHDR).code
                        Case NotificationMessages.NM_CUSTOMDRAW
                    End Select
                ' OCM_NOTIFY is &H2000 plus &H4E, that is &H204E, the reflected copy of WM_NOTIFY
                ' that the control receives for its own notifications.
                Case ReflectedMessages.OCM_NOTIFY
                    Select Case CType(m.GetLParam(GetType(NMHDR)), NMHDR).code
                        Case NotificationMessages.NM_CUSTOMDRAW
                            '描画処理ルーチン
                            Me.CustomDraw(m)
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Handles one NM_CUSTOMDRAW notification and reports the chosen custom-draw return flags
    ''' through m.Result; the drawing stage decides what happens, and at any stage other than
    ''' prepaint or item prepaint the result stays zero.
    ''' </summary>
    Protected Sub CustomDraw(ByRef m As System.Windows.Forms.Message)

        Dim g As Graphics = Nothing

        ' Zero equals CDRF_DODEFAULT, so every exit before a later assignment lets the control
        ' paint normally.
        m.Result = 0

        ' Pixels reserved at the right of a drop-down button for its arrow segment.
        Const WidthDropDownArrow As Integer = 13

        ' The full toolbar custom-draw structure is read from the same lParam; its field order
        ' must match the native layout for the marshaled values to be correct.
        Dim ntcd As NMTBCUSTOMDRAW = m.GetLParam(GetType(NMTBCUSTOMDRAW))
        Dim DrawFlag As Boolean

        ' Notifications whose sender handle is not this toolbar's handle are left with the default
        ' result.
        If ntcd.nmcd.hdr.hwndFrom <> Me.Handle Then
            Exit Sub
        End If

        Select Case ntcd.nmcd.dwDrawStage
            ' Returning CDRF_NOTIFYITEMDRAW at the whole-control stage makes the control send the
            ' per-button CDDS_ITEMPREPAINT notifications; without it the item branch below is
            ' never reached.
            Case CustomDrawDrawStateFlags.CDDS_PREPAINT
                '子のノードを描画したい場合に用いる
                m.Result = CustomDrawReturnFlags.CDRF_NOTIFYITEMDRAW
            ' CDDS_ITEMPREPAINT is 1 plus &H10000, that is &H10001, and it arrives once per button
            ' before that button is painted.
            Case CustomDrawDrawStateFlags.CDDS_ITEMPREPAINT
                'ItemPrePaint時の処理 (この中でツールバーボタンの描画をする)

                DrawFlag = False

                Try
                    ' A Graphics is wrapped around the device context supplied by the
                    ' notification, so the drawing lands in the control's own paint pass; it is
                    ' disposed in Finally.
                    g = Graphics.FromHdc(ntcd.nmcd.hdc)

                    Dim r, rDropDown, rText, rImage As Rectangle
                    r.Location = New System.Drawing.Point(ntcd.nmcd.rc.left, ntcd.nmcd.rc.top)
                    ' The button rectangle comes from the native RECT; for example, left 23, top
                    ' 2, right 62 and bottom 24 give location (23,2) and size 39 by 22.
                    r.Size = New Size(ntcd.nmcd.rc.right - ntcd.nmcd.rc.left, ntcd.nmcd.rc.bottom - ntcd.nmcd.rc.top)
                    '<<<<<<<<<<<<<<<<<<<<< RECTの取り出し ここから

                    'ToolBarButtonそのものを取得する
                    Dim tb As ToolBarButton = Nothing
                    ' The notification carries no ToolBarButton object, so the button is found by
                    ' comparing each button's Rectangle with the painted rectangle; the first
                    ' exact match of both position and size wins.
                    For Each ttb As ToolBarButton In Me.Buttons
                        If ttb.Rectangle.Equals(r) Then
                            tb = ttb
                            Exit For
                        End If
                    Next

                    ' If no button matches, drawing is abandoned and DrawFlag stays False, so the
                    ' control's default painting is kept for that item, though the separators are
                    ' still redrawn below.
                    If tb Is Nothing Then
                        Exit Try
                    End If

                    Dim drop As Boolean = False
                    If tb.Style = ToolBarButtonStyle.DropDownButton Then
                        drop = True
                    End If

                    If drop Then
                        ' A drop-down button is split into a main part and an arrow part: with the
                        ' 39-pixel width above, the main part becomes 26 wide and the arrow part
                        ' starts 26 pixels right of the left edge, 13 wide and full height.
                        r.Width = r.Width - WidthDropDownArrow
                        rDropDown.Location = New System.Drawing.Point(r.Left + r.Width, r.Top)
                        rDropDown.Size = New Size(WidthDropDownArrow, r.Height)
                    End If

                    'アイテムの状態を読み込む
                    'Win32APIから取得した仮想数値を変換
                    Dim itemState As CustomDrawItemState = CType(ntcd.nmcd.uItemState, CustomDrawItemState)
                    ' The state is matched by exact value, so only a state that is precisely HOT,
                    ' CHECKED, or CHECKED with HOT hits the first three cases; any other
                    ' combination, such as HOT with FOCUS (&H50), falls to Case Else, which tests
                    ' only the SELECTED bit and otherwise draws the normal look.
                    Select Case itemState
                        Case CustomDrawItemState.CDIS_HOT
                            If drop Then
                                ' While the button is hot, the arrow part is shown pressed only
                                ' when the cursor, converted to client coordinates, lies inside
                                ' the arrow rectangle and the left mouse button is down; otherwise
                                ' both parts are drawn hot.
                                If rDropDown.Contains(Me.PointToClient(System.Windows.Forms.Control.MousePosition)) And
                                    System.Windows.Forms.Control.MouseButtons = System.Windows.Forms.MouseButtons.Left Then
                                    With myThemePaint
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON,
                                            ThemeXP.UxThemeToolBarStates.TS_HOT,
                                            g, r, New Rectangle, False)
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN,
                                            ThemeXP.UxThemeToolBarStates.TS_PRESSED,
                                            g, rDropDown, New Rectangle, False)
                                    End With
                                Else
                                    '通常Buttonの描画
                                    With myThemePaint
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON,
                                            ThemeXP.UxThemeToolBarStates.TS_HOT,
                                            g, r, New Rectangle, False)
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN,
                                            ThemeXP.UxThemeToolBarStates.TS_HOT,
                                            g, rDropDown, New Rectangle, False)
                                    End With
                                End If
                            Else
                                ' A button without a drop-down is drawn as a single TP_BUTTON part
                                ' over the whole rectangle.
                                With myThemePaint
                                    .DrawThemeParts(
                                        ThemeControlPaint.ThemePartsClass.Toolbar,
                                        ThemeXP.UxThemeToolBarParts.TP_BUTTON,
                                        ThemeXP.UxThemeToolBarStates.TS_HOT,
                                        g, r, New Rectangle, False)
                                End With
                            End If

                        ' CHECKED alone covers toggle buttons that are pushed in while the cursor
                        ' is not over them.
                        Case CustomDrawItemState.CDIS_CHECKED
                            If drop Then
                                With myThemePaint
                                    .DrawThemeParts(
                                        ThemeControlPaint.ThemePartsClass.Toolbar,
                                        ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON,
                                        ThemeXP.UxThemeToolBarStates.TS_CHECKED,
                                        g, r, New Rectangle, False)
                                    .DrawThemeParts(
                                        ThemeControlPaint.ThemePartsClass.Toolbar,
                                        ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN,
                                        ThemeXP.UxThemeToolBarStates.TS_CHECKED,
                                        g, rDropDown, New Rectangle, False)
                                End With
                            Else
                                With myThemePaint
                                    .DrawThemeParts(
                                        ThemeControlPaint.ThemePartsClass.Toolbar,
                                        ThemeXP.UxThemeToolBarParts.TP_BUTTON,
                                        ThemeXP.UxThemeToolBarStates.TS_CHECKED,
                                        g, r, New Rectangle, False)
                                End With
                            End If

                        ' Both bits together, &H48, select the hot-checked look for both the plain
                        ' and the split variant.
                        Case (CustomDrawItemState.CDIS_CHECKED Or CustomDrawItemState.CDIS_HOT)
                            'マウスカーソルが乗ってる状態でクリックされたとき
                            If drop Then
                                With myThemePaint
                                    .DrawThemeParts(
                                        ThemeControlPaint.ThemePartsClass.Toolbar,
                                        ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON,
                                        ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED,
                                        g, r, New Rectangle, False)
                                    .DrawThemeParts(
                                        ThemeControlPaint.ThemePartsClass.Toolbar,
                                        ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN,
                                        ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED,
                                        g, rDropDown, New Rectangle, False)
                                End With
                            Else
                                With myThemePaint
                                    .DrawThemeParts(
                                        ThemeControlPaint.ThemePartsClass.Toolbar,
                                        ThemeXP.UxThemeToolBarParts.TP_BUTTON,
                                        ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED,
                                        g, r, New Rectangle, False)
                                End With
                            End If

                        Case Else
                            ' Here SELECTED is tested as a bit, so a button being pressed is drawn
                            ' pressed no matter which other bits come with it.
                            If (itemState And CustomDrawItemState.CDIS_SELECTED) > 0 Then
                                If drop Then
                                    With myThemePaint
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON,
                                            ThemeXP.UxThemeToolBarStates.TS_PRESSED,
                                            g, r, New Rectangle, False)
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN,
                                            ThemeXP.UxThemeToolBarStates.TS_PRESSED,
                                            g, rDropDown, New Rectangle, False)
                                    End With
                                Else
                                    With myThemePaint
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_BUTTON,
                                            ThemeXP.UxThemeToolBarStates.TS_PRESSED,
                                            g, r, New Rectangle, False)
                                    End With
                                End If

                            Else
                                ' Neither selected nor in one of the exact states above, so the
                                ' button is drawn in the normal state.
                                If drop Then
                                    'DropDown
                                    With myThemePaint
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON,
                                            ThemeXP.UxThemeToolBarStates.TS_NORMAL,
                                            g, r, New Rectangle, False)
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN,
                                            ThemeXP.UxThemeToolBarStates.TS_NORMAL,
                                            g, rDropDown, New Rectangle, False)
                                    End With
                                Else
                                    With myThemePaint
                                        .DrawThemeParts(
                                            ThemeControlPaint.ThemePartsClass.Toolbar,
                                            ThemeXP.UxThemeToolBarParts.TP_BUTTON,
                                            ThemeXP.UxThemeToolBarStates.TS_NORMAL,
                                            g, r, New Rectangle, False)
                                    End With
                                End If

                            End If

                    End Select
                    '<<<<<<<<<<<<<<<<<<<< 描画完了

                    Dim bmp As Bitmap = Nothing
                    ' Without an ImageList no image is drawn and rImage keeps zero size, so the
                    ' text layout below uses the whole button.
                    If Not Me.ImageList Is Nothing Then

                        ' An index below zero or past the end of the list leaves bmp as Nothing,
                        ' so the button gets no image.
                        If tb.ImageIndex >= 0 AndAlso Me.ImageList.Images.Count > tb.ImageIndex Then
                            bmp = CType(Me.ImageList.Images(tb.ImageIndex), Bitmap)
                        End If

                        ' The image slot size is set from the list even when this button has no
                        ' image, so text on every button is placed as if an image were present.
                        rImage.Size = Me.ImageList.ImageSize

                    End If

                    Select Case Me.TextAlign
                        Case ToolBarTextAlign.Right
                            ' Right alignment puts the image 5 pixels from the left edge and
                            ' centres it vertically; for a 22-high button and a 16-high image the
                            ' top is (22 - 16) / 2 = 3 below r.Top.
                            rImage.Location = New System.Drawing.Point(r.Left + 5, (r.Height - rImage.Height) / 2 + r.Top)
                        Case ToolBarTextAlign.Underneath
                            ' Underneath alignment centres the image horizontally, 3 pixels below
                            ' the top; "/" is floating division, so an odd difference such as (39
                            ' - 16) / 2 = 11.5 becomes the even 12 when converted to Integer.
                            rImage.Location = New System.Drawing.Point((r.Width - rImage.Width) / 2 + r.Left, r.Top + 3)
                    End Select

                    ' Pressed or checked buttons shift the image one pixel right and down, giving
                    ' a pushed-in look that the text placement below follows.
                    If (itemState And CustomDrawItemState.CDIS_SELECTED) > 0 OrElse _
                      (itemState And CustomDrawItemState.CDIS_CHECKED) > 0 Then
                        rImage.Offset(1, 1)
                    End If

                    If Not bmp Is Nothing Then
                        ' Disabled buttons get a greyed copy of the image through ControlPaint
                        ' instead of the original bitmap.
                        If tb.Enabled Then
                            g.DrawImage(bmp, rImage)
                        Else
                            ControlPaint.DrawImageDisabled(g, bmp, rImage.X, rImage.Y, Color.Transparent)
                        End If
                    End If

                    ' Buttons with empty text skip text layout and text drawing entirely.
                    If tb.Text <> "" Then

                        Dim TextAlignment As ContentAlignment

                        Select Case Me.TextAlign
                            Case ToolBarTextAlign.Right
                                rText.Location = rImage.Location
                                rText.Offset(rImage.Width, 0)
                                ' For right alignment the text area begins just after the image
                                ' and spans the remaining width less 10 pixels, at the image's
                                ' height; a 60-wide button with a 16-wide image gives a text area
                                ' 34 pixels wide.
                                rText.Size = New Size(r.Width - rImage.Width - 10, rImage.Height)
                                TextAlignment = ContentAlignment.MiddleCenter
                            Case ToolBarTextAlign.Underneath
                                ' Underneath alignment starts the text at the button's left edge
                                ' just below the image, with a height equal to the button height
                                ' less the image height and 5 pixels, aligned bottom-centre.
                                rText.Location = New System.Drawing.Point(r.Left, rImage.Top)
                                rText.Offset(0, rImage.Height)

                                If (itemState And CustomDrawItemState.CDIS_SELECTED) > 0 OrElse _
                                  (itemState And CustomDrawItemState.CDIS_CHECKED) > 0 Then
                                    ' Only a one-pixel horizontal shift is added here, because
                                    ' rImage.Top already includes the one-pixel vertical shift
                                    ' applied earlier.
                                    rText.Offset(1, 0)
                                End If

                                rText.Size = New Size(r.Width, r.Height - rImage.Height - 5)
                                TextAlignment = ContentAlignment.BottomCenter
                        End Select

                        ' The checks run in order and later ones win: checked or selected beats
                        ' disabled, which beats hot; for example, a hot and disabled button gets
                        ' disabled text, and a disabled but checked one gets pressed text.
                        Dim TextState As ThemeXP.UxThemeToolBarStates = ThemeXP.UxThemeToolBarStates.TS_NORMAL

                        If (itemState And CustomDrawItemState.CDIS_HOT) > 0 Then
                            TextState = ThemeXP.UxThemeToolBarStates.TS_HOT
                        End If
                        If (itemState And CustomDrawItemState.CDIS_DISABLED) > 0 Then
                            TextState = ThemeXP.UxThemeToolBarStates.TS_DISABLED
                        End If
                        If (itemState And CustomDrawItemState.CDIS_CHECKED) > 0 OrElse _
                          (itemState And CustomDrawItemState.CDIS_SELECTED) > 0 Then

                            TextState = ThemeXP.UxThemeToolBarStates.TS_PRESSED
                        End If

                        ' For every kind of button, the text is drawn with the split-button part's
                        ' theme text style, in the state chosen above and in the control's Font.
                        myThemePaint.DrawThemeText(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                   ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                   TextState, _
                                                   g, rText, tb.Text, Me.Font, TextAlignment)
                    End If

                    ' Reached only when every step above succeeded; an exception or the no-match
                    ' exit leaves it False, so the default painting still happens.
                    DrawFlag = True
                Catch ex As Exception
                Finally
                    g.Dispose()
                End Try

                Try
                    ' A second Graphics is opened on the same device context because the first was
                    ' disposed in the previous Finally.
                    g = Graphics.FromHdc(ntcd.nmcd.hdc)

                    ' At every item prepaint, all separators in the toolbar are repainted; each is
                    ' first covered with the parent background and then drawn as a TP_SEPARATOR
                    ' part.
                    For Each b As ToolBarButton In Me.Buttons
                        If b.Style = ToolBarButtonStyle.Separator Then

                            Dim rS As Rectangle = b.Rectangle
                            myThemePaint.DrawThemeParentBackground(Me.Handle, g, rS)
                            myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                        ThemeXP.UxThemeToolBarParts.TP_SEPARATOR, _
                                                        ThemeXP.UxThemeToolBarStates.TS_NORMAL, g, rS, New Rectangle, False)
                        End If
                    Next
                Catch ex As Exception
                    ' Failures here are only written to the debug output; they do not change the
                    ' result.
                    Debug.WriteLine(ex.ToString)
                Finally
                    g.Dispose()
                End Try

#Region " IG修繕(それっ) "
                ' CDRF_SKIPDEFAULT tells the control not to paint the button itself, which would
                ' otherwise cover the themed drawing; when DrawFlag is False the result stays
                ' CDRF_DODEFAULT.
                If DrawFlag Then m.Result = CustomDrawReturnFlags.CDRF_SKIPDEFAULT
#End Region
        End Select

    End Sub

#Region "バグフィックス"

    ''' <summary>
    ''' Repaints the whole toolbar when the helper raises ThemeChanged, so every button picks up the
    ''' new theme.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub

    'テーマが無効であればバックグラウンドまで気を配る
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' With themes off, the base control paints its usual background; otherwise the parent's
        ' background is drawn under the clip rectangle so the toolbar blends with what lies behind
        ' it.
        If Not Me.myThemePaint.ThemeSupported Then
            MyBase.OnPaintBackground(pevent)
        Else
            myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)
        End If
    End Sub
#End Region

#End Region

#Region " Win32APIで使う列挙型の定義 "
    '==============================================================================================================================================================================
    'Win32APIの列挙型の定義
    '==============================================================================================================================================================================

#Region "NotificationMessages"
    Protected Enum NotificationMessages As Integer
        ''' <summary>
        ''' NM_FIRST has no initializer, so as the first member it takes the value 0.
        ''' </summary>
        NM_FIRST             '(-0)        ' also used as a notification
        ''' <summary>
        ''' Notification codes are negative values, compared against NMHDR.code.
        ''' </summary>
        NM_CUSTOMDRAW = -12
        NM_NCHITTEST = -14
    End Enum
#End Region

#Region "CustomDrawDrawStateFlags"
    'もともときちんとした列挙値です。
    Protected Enum CustomDrawDrawStateFlags As Integer
        '!-- Stage --!>
        CDDS_PREPAINT = 1 'これは偶数の区域を使っているようなのでビットの論理和ではない
        ''' <summary>
        ''' The stage values are distinct numbers rather than single bits; the item variants add the
        ''' CDDS_ITEM bit to them.
        ''' </summary>
        CDDS_POSTPAINT = &H2
        CDDS_PREERASE = &H3
        CDDS_POSTERASE = &H4

        CDDS_ITEM = &H10000
        '!-- CDDS_ITEM Sub --!>
        CDDS_ITEMPREPAINT = CDDS_PREPAINT + CDDS_ITEM
        CDDS_ITEMPOSTPAINT = CDDS_POSTPAINT + CDDS_ITEM
        CDDS_ITEMPREERASE = CDDS_PREERASE + CDDS_ITEM
        CDDS_ITEMPOSTERASE = CDDS_POSTERASE + CDDS_ITEM

        CDDS_SUBITEM = &H20000

    End Enum


#End Region

#Region "CustomDrawItemState"
    '!-- CommCtrlによるCONST --!>
    <System.FlagsAttribute()> _
    Protected Enum CustomDrawItemState As Integer
        ''' <summary>
        ''' Marked as flags because the native state combines these bits, which is why CustomDraw
        ''' tests them with And.
        ''' </summary>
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
#End Region

#Region "ReflectedMessages - commctrl反射メッセージ定義"
    '!-- commctrlによる反射型メッセージ --!>
    Protected Enum ReflectedMessages As Integer
        OCM__BASE = &H2000
        OCM_NOTIFY = OCM__BASE + &H4E 'WM_NOTIFY
    End Enum
#End Region

#Region "WindowsMessage"
    '!-- WindowMessage Constな --!>
    Protected Enum WindowsMessage As Integer
        WM_USER = &H400
        WM_NOTIFY = &H4E
    End Enum
#End Region

#Region "CustomDrawReturnFlags"
    Protected Enum CustomDrawReturnFlags As Integer
        CDRF_DODEFAULT = &H0
        CDRF_NEWFONT = &H2
        ''' <summary>
        ''' CDRF_SKIPDEFAULT and CDRF_NOTIFYITEMDRAW are the two flags CustomDraw returns, and zero
        ''' is the default-drawing result it starts from.
        ''' </summary>
        CDRF_SKIPDEFAULT = &H4
        CDRF_NOTIFYPOSTPAINT = &H10
        CDRF_NOTIFYITEMDRAW = &H20
        ''' <summary>
        ''' Shares the value &amp;H20 with CDRF_NOTIFYITEMDRAW.
        ''' </summary>
        CDRF_NOTIFYSUBITEMDRAW = CDRF_NOTIFYITEMDRAW
        CDRF_NOTIFYPOSTERASE = &H40
    End Enum
#End Region

#End Region


#Region " Win32APIで使う構造体(Not HTML表示されない) "
    '==================================================================================================
    'Win32APIの構造体の定義
    '==================================================================================================

    '!-- NMHDR --!>
    Protected Structure NMHDR
        ''' <summary>
        ''' Field order and sizes follow the native header so GetLParam can marshal it; the handle
        ''' fields use IntPtr to match the platform's pointer width.
        ''' </summary>
        Dim hwndFrom As IntPtr
        Dim idFrom As IntPtr
        Dim code As Integer
    End Structure

    ''' <summary>
    ''' Embedded as the first field of NMTBCUSTOMDRAW; dwDrawStage, hdc, rc and uItemState are the
    ''' fields CustomDraw reads.
    ''' </summary>
    Protected Structure NMCUSTOMDRAW
        Dim hdr As NMHDR
        Dim dwDrawStage As Integer
        Dim hdc As IntPtr
        Dim rc As RECT
        Dim dwItemSpec As UIntPtr
        Dim uItemState As UInteger
        Dim lItemParam As IntPtr
    End Structure

    ''' <summary>
    ''' CustomDraw reads only nmcd; the other fields are there so the layout matches the native
    ''' toolbar structure.
    ''' </summary>
    Protected Structure NMTBCUSTOMDRAW
        Dim nmcd As NMCUSTOMDRAW
        Dim hbrMonoDither As IntPtr
        Dim hbrLines As IntPtr
        Dim hpenLines As IntPtr
        Dim clrText As Integer
        Dim clrMark As Integer
        Dim clrTextHighlight As Integer
        Dim clrBtnFace As Integer
        Dim clrBtnHighlight As Integer
        Dim clrHighlightHotTrack As Integer
        Dim rcText As RECT
        Dim nStringBkMode As Integer
        Dim nHLStringBkMode As Integer
    End Structure
#End Region

    ''' <summary>
    ''' Classic-mode custom drawing is not offered: the getter returns Nothing, which for a Boolean
    ''' is False and matches the DefaultValue, and any assignment throws ApplicationException.
    ''' </summary>
    <Category("表示"), DefaultValue(GetType(Boolean), "False"), _
    Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
    Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return Nothing
        End Get
        Set(ByVal Value As Boolean)
            Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property

End Class
