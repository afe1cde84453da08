' CheckBox subclass that draws its box, text and image through a ThemeControlPaint helper when
' themes are available or ClassicOverrides is true, and uses the base painting otherwise. Mouse
' handlers keep a private ControlState and a flag for a left press in progress, and they
' invalidate when themes are supported. OnPaint combines that state with Enabled, Checked and
' CheckState to choose one of the twelve CheckBoxState values used here for DrawCheckBox. A
' ThemeChanged event from the helper repaints the whole control, and FlatStyle is held at
' Standard.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
<System.Drawing.ToolboxBitmapAttribute(GetType(ThemeCheckBox), "ThemeCheckBox.bmp")> _
Public Class ThemeCheckBox
    Inherits Windows.Forms.CheckBox
    Implements IThemeControl

    Public Shadows Property FlatStyle() As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal value As System.Windows.Forms.FlatStyle)
            ' The assigned value is discarded and Standard is stored, so this property cannot
            ' switch the base to Flat, Popup or System.
            MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
        End Set
    End Property
    ''' <summary>
    ''' Each check box owns its own helper; WithEvents allows the ThemeChanged handler at the end of
    ''' the class to attach with Handles.
    ''' </summary>
    Private WithEvents myThemePaint As New ThemeControlPaint()

    ''' <summary>
    ''' The field is protected for derived classes; the True initial value matches the DefaultValue
    ''' attribute on ClassicOverrides.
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
    ''' Visual state only, separate from Checked and CheckState; it starts Normal.
    ''' </summary>
    Dim myState As ControlState = ControlState.Normal
    ''' <summary>
    ''' True between a left press shown as Pressed and its release or a drag outside.
    ''' </summary>
    Dim blnCanClick As Boolean = False
    Const intGap As Integer = 5
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        myState = ControlState.Hot
        If myThemePaint.ThemeSupported Then Invalidate()
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(mevent)
        If mevent.Button = MouseButtons.Left Then
            blnCanClick = True
            myState = ControlState.Pressed
        End If
        ' The invalidate runs for any mouse button, so a right click also repaints even though the
        ' state is unchanged.
        If myThemePaint.ThemeSupported Then Invalidate()
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(mevent)
        ' Inside the control, Hot with capture and no active press becomes Pressed again. Outside,
        ' the flag is cleared and the state is set to Hot unconditionally, so dragging out of a
        ' pressed box shows the hover look.
        If ClientRectangle.Contains(mevent.X, mevent.Y) Then
            If (myState = ControlState.Hot AndAlso Capture AndAlso Not blnCanClick) Then
                blnCanClick = True
                myState = ControlState.Pressed
            End If
        Else
            blnCanClick = False
            myState = ControlState.Hot
        End If
        ' Every move invalidates when themes are supported, even when no state changed.
        If myThemePaint.ThemeSupported Then Invalidate()
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        ' Only a left release that ends a tracked press resets the state to Hot; this and the
        ' invalidate happen before the base handler runs.
        If blnCanClick AndAlso mevent.Button = MouseButtons.Left Then
            blnCanClick = False
            myState = ControlState.Hot
        End If
        If myThemePaint.ThemeSupported Then Invalidate()
        MyBase.OnMouseUp(mevent)
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        ' Leaving resets to Normal from any state.
        myState = ControlState.Normal
        If myThemePaint.ThemeSupported Then Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' Both flags are evaluated by And; base painting happens only without theme support and
        ' with ClassicOverrides false.
        If (Not myThemePaint.ThemeSupported And Not ClassicOverrides) Then
            MyBase.OnPaint(pevent)
            Return
        End If

        ' The background is painted first, so a transparent BackColor shows the parent under the
        ' box and text.
        OnPaintBackground(pevent)

        ' Checked is also True for Indeterminate, so both flags can be set together. Each branch
        ' below therefore tests Mixed first; for example, Indeterminate and Hot gives MixedHot,
        ' not CheckedHot.
        Dim blnChecked As Boolean = False
        If Checked Then
            blnChecked = True
        End If
        Dim blnMixed As Boolean = False
        If (CheckState = CheckState.Indeterminate) Then
            blnMixed = True
        End If

        Dim CheckBoxState As ThemeControlPaint.CheckBoxState
        ' Disabled takes priority over any mouse state, so a disabled, checked box draws
        ' CheckedDisabled even if myState is Hot.
        If (Not Enabled OrElse myState = ControlState.Disabled) Then
            If (blnMixed) Then
                CheckBoxState = ThemeControlPaint.CheckBoxState.MixedDisabled
            ElseIf (blnChecked) Then
                CheckBoxState = ThemeControlPaint.CheckBoxState.CheckedDisabled
            Else
                CheckBoxState = ThemeControlPaint.CheckBoxState.UnCheckedDisabled
            End If
        Else
            Select Case myState
                Case ControlState.Hot
                    If (blnMixed) Then
                        CheckBoxState = ThemeControlPaint.CheckBoxState.MixedHot
                    ElseIf (blnChecked) Then
                        CheckBoxState = ThemeControlPaint.CheckBoxState.CheckedHot
                    Else
                        CheckBoxState = ThemeControlPaint.CheckBoxState.UnCheckedHot
                    End If
                Case ControlState.Normal
                    If (blnMixed) Then
                        CheckBoxState = ThemeControlPaint.CheckBoxState.MixedNormal
                    ElseIf (blnChecked) Then
                        CheckBoxState = ThemeControlPaint.CheckBoxState.CheckedNormal
                    Else
                        CheckBoxState = ThemeControlPaint.CheckBoxState.UnCheckedNormal
                    End If
                Case ControlState.Pressed
                    If (blnMixed) Then
                        CheckBoxState = ThemeControlPaint.CheckBoxState.MixedPressed
                    ElseIf (blnChecked) Then
                        CheckBoxState = ThemeControlPaint.CheckBoxState.CheckedPressed
                    Else
                        CheckBoxState = ThemeControlPaint.CheckBoxState.UnCheckedPressed
                    End If
            End Select
        End If
        ' An explicit Image wins; an ImageList entry is used only when ImageIndex is non-negative.
        Dim objImage As Image = Nothing
        If (Not Me.Image Is Nothing) Then
            objImage = Me.Image
        ElseIf (Not Me.ImageList Is Nothing) AndAlso Me.ImageIndex >= 0 Then
            objImage = Me.ImageList.Images(Me.ImageIndex)
        End If
        ' The whole control rectangle, the focus flag and both alignments are passed, and no extra
        ' clip is set here.
        myThemePaint.DrawCheckBox( _
          pevent.Graphics, _
          New Rectangle(0, 0, Width, Height), _
          CheckBoxState, _
          Focused, _
          Text, _
          Font, _
          TextAlign, _
          objImage, _
          ImageAlign)

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' Parent background is drawn only with theme support and a BackColor equal to
        ' Color.Transparent; otherwise the base fill is used.
        If (Not myThemePaint.ThemeSupported OrElse Not BackColor.Equals(Color.Transparent)) Then
            MyBase.OnPaintBackground(pevent)
            Return
        End If
        myThemePaint.DrawThemeParentBackground(Handle, pevent.Graphics, pevent.ClipRectangle)

    End Sub
    ''' <summary>
    ''' A theme change invalidates the whole control.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Invalidate()
    End Sub
End Class
