' ComboBox subclass that lets the native control paint and then, when themes are available, draws
' the themed ComboBox border and drop-down arrow over its window frame with a ThemeControlPaint
' helper. WndProc marks a qualifying left press as Pressed before passing it on. After each
' WM_PAINT it takes a window device context, paints the border and then the arrow for the current
' state, and releases the context. Mouse handlers move a private ControlState between Normal, Hot
' and Pressed and invalidate only the arrow area. Without theme support, messages go straight to
' the base, and ClassicOverrides is fixed at False.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
<ToolboxBitmap(GetType(ThemeComboBox), "ThemeComboBox.bmp")> _
Public Class ThemeComboBox
    Inherits Windows.Forms.ComboBox
    Implements IThemeControl

    Private WithEvents myThemePaint As New ThemeControlPaint()

    ''' <summary>
    ''' GetWindowDC covers the whole window including the non-client frame, unlike a paint event's
    ''' client Graphics; each context taken here is handed back with ReleaseDC in WndProc.
    ''' </summary>
    Private Declare Function GetWindowDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
    Private Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

    ''' <summary>
    ''' These are the two Win32 messages this class reacts to: WM_LBUTTONDOWN (0x0201) and WM_PAINT
    ''' (0x000F).
    ''' </summary>
    Private Enum WindowsMessage
        WM_LBUTTONDOWN = 513
        WM_PAINT = 15
    End Enum

    Protected Overrides Sub WndProc(ByRef m As Message)
        If Not myThemePaint.ThemeSupported Then
            MyBase.WndProc(m)
            Return
        End If
        ' The arrow bounds are computed once from the current size and reused for the press test
        ' and the final drawing.
        Dim rectDropdownButton As Rectangle = DropDownButtonBounds
        If (m.Msg = WindowsMessage.WM_LBUTTONDOWN) Then
            ' A DropDownList combo enters Pressed on a left press anywhere in the control, while a
            ' DropDown combo does so only inside the arrow area; MousePosition is read at handling
            ' time rather than from the message.
            If (DropDownStyle = ComboBoxStyle.DropDownList OrElse (DropDownStyle = ComboBoxStyle.DropDown AndAlso rectDropdownButton.Contains( _
                PointToClient(MousePosition)))) Then
                myState = ControlState.Pressed
                Me.Invalidate(rectDropdownButton)
            End If
        End If

        ' The base runs first, so for WM_PAINT the native drawing is finished before the themed
        ' frame and arrow are painted over it.
        MyBase.WndProc(m)
        If (m.Msg = WindowsMessage.WM_PAINT) Then
            Dim hdc As IntPtr = GetWindowDC(Handle)
            Dim g As Graphics = Graphics.FromHdc(hdc)
            ' A disabled control is drawn as Disabled whatever the mouse left in myState.
            Dim calculatedState As ControlState
            If (Enabled) Then
                calculatedState = myState
            Else
                calculatedState = ControlState.Disabled
            End If
            ' The border is drawn first and the arrow is drawn over it in the same window context.
            DrawEditFrame(g, rectDropdownButton)
            Dim state As ThemeXP.UxThemeComboBoxStates
            Select Case calculatedState
                Case ControlState.Disabled
                    state = ThemeXP.UxThemeComboBoxStates.CBXS_DISABLED
                Case ControlState.Hot
                    state = ThemeXP.UxThemeComboBoxStates.CBXS_HOT
                Case ControlState.Normal
                    state = ThemeXP.UxThemeComboBoxStates.CBXS_NORMAL
                Case ControlState.Pressed
                    state = ThemeXP.UxThemeComboBoxStates.CBXS_PRESSED
            End Select
            myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.ComboBox, _
            ThemeXP.UxCPDROPDOWNBUTTONStates.CP_DROPDOWNBUTTONRIGHT, _
            state, g, rectDropdownButton, Nothing, False)

            ' The Graphics is disposed before its device context is released, because it was
            ' created from that handle.
            g.Dispose()
            ReleaseDC(Handle, hdc)
        End If
    End Sub

    ''' <summary>
    ''' Renders the full themed border into a control-sized bitmap, then copies only a 2-pixel band
    ''' along each edge plus a 19-pixel strip at the right, leaving the native text area untouched.
    ''' For a 121×21 combo the clip covers rows 0–1 and 19–20, columns 0–1 and 119–120, and x=102,
    ''' y=1, 19×19.
    ''' </summary>
    Private Sub DrawEditFrame(ByVal g As Graphics, ByVal dropdownBounds As Rectangle)
        Dim backBitmap As Bitmap = New Bitmap(Width, Height)

        Dim bitmapGraphics As Graphics = Graphics.FromImage(backBitmap)
        Dim state As ThemeXP.UxThemeComboBoxStates
        Dim calculatedState As ControlState
        If (Enabled) Then
            calculatedState = myState
        Else
            calculatedState = ControlState.Disabled
        End If
        Select Case calculatedState
            Case ControlState.Disabled
                state = ThemeXP.UxThemeComboBoxStates.CBXS_DISABLED
            Case ControlState.Hot
                state = ThemeXP.UxThemeComboBoxStates.CBXS_HOT
            Case ControlState.Normal
                state = ThemeXP.UxThemeComboBoxStates.CBXS_NORMAL
            Case ControlState.Pressed
                state = ThemeXP.UxThemeComboBoxStates.CBXS_PRESSED
        End Select


        myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.ComboBox, _
         ThemeXP.UxCPBORDERStates.CP_BORDERNOSCROLL, state, bitmapGraphics, New Rectangle(0, 0, Width, Height), Nothing, False)

        Dim frameSize As Size = New Size(2, 2)
        Dim invalidRegion As Region = New Region(New Rectangle(0, 0, Width, frameSize.Height))
        invalidRegion.Union(New Rectangle(0, Height - frameSize.Height, Width, frameSize.Height))
        invalidRegion.Union(New Rectangle(0, 0, frameSize.Width, Height))
        invalidRegion.Union(New Rectangle(Width - frameSize.Width, 0, frameSize.Width, Height))
        ' This strip receives border-image pixels before WndProc paints the arrow over
        ' DropDownButtonBounds.
        Dim rectDropdownButton As Rectangle = New Rectangle(Width - 19, 1, 19, Height - 2)
        invalidRegion.Union(rectDropdownButton)

        ' The clip restricts DrawImage to the union of the bands and the strip.
        g.Clip = invalidRegion
        g.DrawImage(backBitmap, 0, 0, Width, Height)
        ' This removes the clip.
        g.ResetClip()
        ' A new bitmap and Graphics are created on every WM_PAINT, so each is disposed here.
        invalidRegion.Dispose()
        bitmapGraphics.Dispose()
        backBitmap.Dispose()
    End Sub

    ''' <summary>
    ''' The arrow area is the right-hand 17 pixels, inset 1 pixel top and bottom, at a fixed width;
    ''' a 121×21 combo gives x=103, y=1, 17×19.
    ''' </summary>
    Protected ReadOnly Property DropDownButtonBounds() As Rectangle
        Get
            Return New Rectangle(Width - 18, 1, 17, Height - 2)
        End Get
    End Property

    ''' <summary>
    ''' This is read by WndProc and DrawEditFrame and changed by the mouse handlers and
    ''' WM_LBUTTONDOWN.
    ''' </summary>
    Private myState As ControlState
    Public Sub New()
        myState = ControlState.Normal
    End Sub
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' The parent background is drawn only with theme support and a BackColor equal to
        ' Color.Transparent.
        If (Not myThemePaint.ThemeSupported OrElse Not BackColor.Equals(Color.Transparent)) Then
            MyBase.OnPaintBackground(pevent)
            Return
        End If
        myThemePaint.DrawThemeParentBackground(Handle, pevent.Graphics, pevent.ClipRectangle)

    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        MyBase.OnMouseEnter(e)

        ' Only DropDownList turns Hot on entry, since its whole surface opens the list; DropDown
        ' turns Hot in OnMouseMove only over the arrow.
        If DropDownStyle = ComboBoxStyle.DropDownList Then
            myState = ControlState.Hot
            If (myThemePaint.ThemeSupported) Then Invalidate(DropDownButtonBounds)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim rectDropdown As Rectangle = DropDownButtonBounds
        ' For DropDown, entering the arrow from Normal gives Hot, and leaving it while Hot returns
        ' to Normal; a Pressed state is left untouched here.
        If DropDownStyle = ComboBoxStyle.DropDown Then
            If (rectDropdown.Contains(e.X, e.Y)) Then
                If myState = ControlState.Normal Then
                    myState = ControlState.Hot
                    If myThemePaint.ThemeSupported Then Invalidate(rectDropdown)
                End If
            ElseIf myState = ControlState.Hot Then
                myState = ControlState.Normal
                If myThemePaint.ThemeSupported Then Invalidate(rectDropdown)
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Any button release returns to Normal and redraws only the arrow area.
        myState = ControlState.Normal
        If (myThemePaint.ThemeSupported) Then Invalidate(DropDownButtonBounds)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' A Pressed state survives leaving, so the arrow keeps its pressed look until OnMouseUp
        ' resets it.
        If myState <> ControlState.Pressed Then
            myState = ControlState.Normal
            If myThemePaint.ThemeSupported Then Invalidate(DropDownButtonBounds)
        End If
    End Sub

    <DefaultValue(GetType(Boolean), "False"), _
    Category("表示"), _
     [Description]("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            ' This is always False, because WndProc falls back to base painting whenever themes
            ' are unsupported.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Any assignment throws, including False; because the getter equals the DefaultValue
            ' of False, the designer has no reason to write a setter call.
            Throw New ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property

End Class
