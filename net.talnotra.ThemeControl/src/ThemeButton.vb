' Button subclass that takes over all painting and draws through a ThemeControlPaint helper when
' visual themes are available, or also in classic mode while ClassicOverrides is true. Mouse,
' click and enabled events move a private ControlState between Normal, Hot and Pressed and keep a
' flag for a left press in progress. They then invalidate, so that OnPaint can map the state to a
' ThemeControlPaint.ButtonState for DrawButton. The helper's ThemeChanged event forces a full
' repaint, and FlatStyle stays Standard whatever is assigned.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

<ToolboxBitmap(GetType(ThemeButton), "ThemeButton.bmp")> _
Public Class ThemeButton
    Inherits Windows.Forms.Button
    Implements IThemeControl

    ''' <summary>
    ''' UserPaint routes all drawing through OnPaint instead of the native button.
    ''' AllPaintingInWmPaint with DoubleBuffer skips the separate erase pass and draws off-screen,
    ''' to avoid flicker as the hover and press looks change.
    ''' </summary>
    Sub New()

        Me.SetStyle( _
          ControlStyles.AllPaintingInWmPaint _
          Or ControlStyles.DoubleBuffer _
          Or ControlStyles.UserPaint, True)
    End Sub
    ''' <summary>
    ''' ButtonがOwner Destenが使われている所で、渡された値をFlatStyle.Standardに切り替える
    ''' </summary>
    ''' <value>スタイルは常にFlatStyle.Standardを返します</value>
    ''' <returns>スタイル=FlatStyle.Standard</returns>
    ''' <remarks>値をセットしてもFlatStyle.Standardになります</remarks>
    Public Shadows Property FlatStyle() As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal value As System.Windows.Forms.FlatStyle)
            MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
        End Set
    End Property
    ''' <summary>
    ''' Each button owns its own helper. WithEvents lets the ThemeChanged handler at the end of the
    ''' class attach through Handles, and ThemeSupported decides whether state changes request
    ''' repaints.
    ''' </summary>
    Private WithEvents myThemePaint As New ThemeControlPaint()

    ''' <summary>
    ''' The field is protected so derived controls can use it directly. It starts True to match the
    ''' DefaultValue attribute, so the designer does not serialize the default.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
    ''' <summary>テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。</summary>
    <CategoryAttribute("表示"), _
     [Description]("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
     DefaultValue(GetType(Boolean), "True")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return blnClassicOverrides
        End Get
        Set(ByVal value As Boolean)
            blnClassicOverrides = value
        End Set
    End Property
    ''' <summary>
    ''' Visual state used only to pick the painted look; it is independent of Click handling and
    ''' starts Normal.
    ''' </summary>
    Dim myState As ControlState = ControlState.Normal
    ''' <summary>
    ''' True while a left press is shown as active; OnMouseMove uses it to tell a re-entry during
    ''' capture apart from a press already drawn.
    ''' </summary>
    Dim blnCanClick As Boolean = False
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' The press is ended before the base raises Click, so Click handlers already see the reset
        ' state.
        Me.Capture = False
        blnCanClick = False
        ' The resting state depends on where the pointer is now: over the client area gives Hot,
        ' and anywhere else gives Normal.
        If Me.ClientRectangle.Contains(Me.PointToClient(MousePosition)) Then
            myState = ControlState.Hot
        Else
            myState = ControlState.Normal
        End If
        Invalidate()
        MyBase.OnClick(e)
    End Sub
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        myState = ControlState.Hot
        ' Repaints are requested only with theme support, so in classic override mode these
        ' handlers change the state without invalidating.
        If myThemePaint.ThemeSupported Then Invalidate()
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(mevent)
        ' Only the left button enters Pressed; other buttons leave the state as it was.
        If mevent.Button = MouseButtons.Left Then
            blnCanClick = True
            myState = ControlState.Pressed
            If myThemePaint.ThemeSupported Then Invalidate()
        End If
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(mevent)
        ' Example while capture is held: press inside (Pressed, flag True), drag out (Hot, flag
        ' False), drag back in (Pressed, flag True). Re-entry promotes only Hot, never Normal.
        If ClientRectangle.Contains(mevent.X, mevent.Y) Then
            If (myState = ControlState.Hot AndAlso Capture AndAlso Not blnCanClick) Then
                blnCanClick = True
                myState = ControlState.Pressed
                If myThemePaint.ThemeSupported Then Invalidate()
            End If
        Else
            If (myState = ControlState.Pressed) Then
                blnCanClick = False
                myState = ControlState.Hot
                If myThemePaint.ThemeSupported Then Invalidate()
            End If
        End If
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        ' Leaving resets to Normal from any state, and movement alone never turns Normal back into
        ' Pressed.
        myState = ControlState.Normal
        If (myThemePaint.ThemeSupported) Then Invalidate()
    End Sub
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        myState = ControlState.Normal
        If (myThemePaint.ThemeSupported) Then Invalidate()
    End Sub


    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' The non-short-circuit And evaluates both flags. Base drawing is used only when themes
        ' are unsupported and ClassicOverrides is false.
        If (Not myThemePaint.ThemeSupported And Not ClassicOverrides) Then
            MyBase.OnPaint(pevent)
            Return
        End If
        ' The background is drawn first through this class's override, so a transparent BackColor
        ' shows the parent under the face.
        OnPaintBackground(pevent)
        Dim ButtonState As ThemeControlPaint.ButtonState
        ' Normal becomes Defaulted when the button has focus or IsDefault is set, and Disabled
        ' when the control is disabled; Hot and Pressed map directly without checking Enabled.
        Select Case myState
            Case ControlState.Normal
                If Enabled Then
                    If (Focused Or IsDefault) Then
                        ButtonState = ThemeControlPaint.ButtonState.Defaulted
                    Else
                        ButtonState = ThemeControlPaint.ButtonState.Normal
                    End If
                Else
                    ButtonState = ThemeControlPaint.ButtonState.Disabled
                End If
            Case ControlState.Hot
                ButtonState = ThemeControlPaint.ButtonState.Hot
            Case ControlState.Pressed
                ButtonState = ThemeControlPaint.ButtonState.Pressed
        End Select

        Dim objImage As Image = Nothing
        ' An explicit Image takes precedence; an ImageList entry is used only with a non-negative
        ' ImageIndex, so index -1 draws no image.
        If (Not Me.Image Is Nothing) Then
            objImage = Me.Image
        ElseIf (Not Me.ImageList Is Nothing) AndAlso Me.ImageIndex >= 0 Then
            objImage = Me.ImageList.Images(Me.ImageIndex)
        End If
        ' DrawButton gets the whole control rectangle, so clipping to the paint event's rectangle
        ' keeps it from touching pixels outside the area being repainted.
        pevent.Graphics.SetClip(pevent.ClipRectangle)
        myThemePaint.DrawButton( _
          pevent.Graphics, _
          New Rectangle(0, 0, Width, Height), _
          ButtonState, _
          Focused, _
          Text, _
          Font, _
          TextAlign, _
          objImage, _
          ImageAlign)


    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' The parent background is drawn through the helper only when themes are supported and
        ' BackColor equals Color.Transparent; any other case uses the base fill.
        If (Not myThemePaint.ThemeSupported OrElse Not BackColor.Equals(Color.Transparent)) Then
            MyBase.OnPaintBackground(pevent)
            Return
        End If
        myThemePaint.DrawThemeParentBackground(Handle, pevent.Graphics, pevent.ClipRectangle)

    End Sub
    ''' <summary>
    ''' A theme change invalidates the whole control so it is redrawn with the new theme.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Invalidate()
    End Sub
End Class
