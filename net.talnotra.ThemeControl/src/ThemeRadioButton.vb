' Draws a RadioButton through ThemeControlPaint and tracks mouse interaction itself to choose the
' themed glyph state. The mouse overrides move a private ControlState between Normal, Hot and
' Pressed. blnCanClick marks a left-button press whose cursor is still inside the control. Each
' mouse handler requests a repaint only when themes are supported. OnPaint combines that state
' with Checked and Enabled into a RadioButtonState and passes it, along with focus, text,
' alignment and image, to DrawRadioButton. Stock painting is used only when themes are unsupported
' and ClassicOverrides is False.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' テーマに対応した RadioButton コントロール
''' </summary>
<ToolboxBitmap(GetType(ThemeRadioButton), "ThemeRadioButton.bmp")> _
Public Class ThemeRadioButton
    Inherits System.Windows.Forms.RadioButton
    Implements IThemeControl

#Region "変数"
    ''' <summary>
    ''' テーマ描画クラスインスタンス
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
    ''' <summary>
    ''' Backing field for ClassicOverrides, defaulting to True like the DefaultValue attribute.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True

    ''' <summary>
    ''' Mouse-driven visual state shared by the mouse handlers and OnPaint. OnPaint declares a local
    ''' with the same name, so inside it the field must be read as Me.myState.
    ''' </summary>
    Private myState As ControlState = ControlState.Normal
    ''' <summary>
    ''' True from a left press until release, or until the cursor moves outside the control.
    ''' </summary>
    Private blnCanClick As Boolean = False
    Private Const intGap As Integer = 4
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        MyBase.New()

        myThemePaint = New ThemeControlPaint
    End Sub
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' 表示スタイル
    ''' </summary>
    Public Overloads Property FlatStyle() As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal value As System.Windows.Forms.FlatStyle)
            ' The assigned value is discarded, so FlatStyle always becomes Standard.
            MyBase.FlatStyle() = System.Windows.Forms.FlatStyle.Standard
        End Set
    End Property

    ''' <summary>
    ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
    ''' </summary>
    ''' <value>独自描画を有効するかを示すブール値</value>
    ''' <returns>取得した値</returns>
    <System.ComponentModel.CategoryAttribute("表示"), _
    System.ComponentModel.DefaultValueAttribute(GetType(Boolean), "True"), _
    System.ComponentModel.DescriptionAttribute("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return blnClassicOverrides
        End Get
        Set(ByVal value As Boolean)
            blnClassicOverrides = value
        End Set
    End Property
#End Region

#Region "イベントハンドラ OnMouseEnter OnMouseLeave OnMouseDown OnMouseMove OnMouseUp OnPaint OnPaintBackground"
    ''' <summary>
    ''' マウスカーソルがコントロールの表示領域に入る時の処理
    ''' </summary>
    ''' <param name="eventargs">イベントパラメータ</param>
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As EventArgs)
        MyBase.OnMouseEnter(eventargs)

        ' Entering always gives Hot, even with a button held; OnMouseMove can later promote it to
        ' Pressed.
        myState = ControlState.Hot

        'マウス状態を更新
        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' マウスボタンが押される時の処理
    ''' </summary>
    ''' <param name="mevent">イベントパラメータ</param>
    Protected Overrides Sub OnMouseDown(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseDown(mevent)

        ' Only the left button records a press. Other buttons leave the state unchanged, though
        ' the repaint below still happens.
        If mevent.Button = Windows.Forms.MouseButtons.Left Then
            blnCanClick = True
            myState = ControlState.Pressed
        End If

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' マウスが移動する時の処理
    ''' </summary>
    ''' <param name="mevent">イベントパラメータ</param>
    Protected Overrides Sub OnMouseMove(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseMove(mevent)

        ' Trace: a press inside gives Pressed with blnCanClick True. Moving outside gives Hot with
        ' it False. Moving back in while Me.Capture is set gives Pressed and True again. Releasing
        ' the left button gives Hot and False.
        If Me.ClientRectangle.Contains(mevent.X, mevent.Y) Then
            If myState = ControlState.Hot Then
                ' Promotion needs both capture and no recorded press, so repeated moves inside do
                ' not re-enter this branch.
                If Me.Capture AndAlso Not blnCanClick Then
                    blnCanClick = True
                    myState = ControlState.Pressed
                End If
            End If
        Else
            blnCanClick = False
            myState = ControlState.Hot
        End If

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' マウスボタンを離される時の処理
    ''' </summary>
    ''' <param name="mevent">イベントパラメータ</param>
    Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
        ' A release with no recorded press, or with a non-left button, leaves the state as it is.
        If blnCanClick Then
            If mevent.Button = Windows.Forms.MouseButtons.Left Then
                blnCanClick = False
                myState = ControlState.Hot
            End If
        End If

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If

        ' The base handler runs last, after the state update and the repaint request, unlike the
        ' other handlers, which call the base first.
        MyBase.OnMouseUp(mevent)
    End Sub

    ''' <summary>
    ''' マウスカーソルがコントロールの表示領域の外部に出る時の処理
    ''' </summary>
    ''' <param name="eventargs">イベントパラメータ</param>
    Protected Overrides Sub OnMouseLeave(ByVal eventargs As EventArgs)
        MyBase.OnMouseLeave(eventargs)

        ' Leaving resets the state to Normal whatever was held. A later OnMouseMove outside the
        ' bounds sets it to Hot.
        myState = ControlState.Normal

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' 描画する処理
    ''' </summary>
    ''' <param name="pevent">イベントパラメータ</param>
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        If myThemePaint.ThemeSupported = False And ClassicOverrides = False Then
            MyBase.OnPaint(pevent)
        Else
            ' The background is painted explicitly before the glyph, under the same
            ' theme-and-Transparent rule as OnPaintBackground.
            OnPaintBackground(pevent)

            Dim isChecked As Boolean = False
            If Me.Checked Then
                isChecked = True
            End If

            ' This local hides the field of the same name; the mapping below reads the field
            ' through Me.myState.
            Dim myState As ThemeControlPaint.RadioButtonState
            ' Disabled wins over the mouse state; for example, a checked control with Enabled
            ' False gives CheckedDisabled even while Hot.
            If Me.Enabled = False OrElse Me.myState = ControlState.Disabled Then
                If isChecked Then
                    myState = ThemeControlPaint.RadioButtonState.CheckedDisabled
                Else
                    myState = ThemeControlPaint.RadioButtonState.UnCheckedDisabled
                End If
            Else
                ' Each of Hot, Normal and Pressed maps to its checked or unchecked variant; for
                ' example, the field Pressed with Checked True gives CheckedPressed.
                Select Case Me.myState
                    Case ControlState.Hot
                        If isChecked Then
                            myState = ThemeControlPaint.RadioButtonState.CheckedHot
                        Else
                            myState = ThemeControlPaint.RadioButtonState.UnCheckedHot
                        End If
                    Case ControlState.Normal
                        If isChecked Then
                            myState = ThemeControlPaint.RadioButtonState.CheckedNormal
                        Else
                            myState = ThemeControlPaint.RadioButtonState.UnCheckedNormal
                        End If
                    Case ControlState.Pressed
                        If isChecked Then
                            myState = ThemeControlPaint.RadioButtonState.CheckedPressed
                        Else
                            myState = ThemeControlPaint.RadioButtonState.UnCheckedPressed
                        End If
                End Select
            End If

            Dim ControlImage As Bitmap = Nothing
            ' Image wins over ImageList; an ImageList entry is taken only when ImageIndex is 0 or
            ' more.
            If Not Me.Image Is Nothing Then
                ControlImage = Me.Image
            ElseIf Not Me.ImageList Is Nothing AndAlso Me.ImageIndex >= 0 Then
                ControlImage = Me.ImageList.Images(Me.ImageIndex)
            End If

            ' The whole control rectangle is passed, together with Focused, Text, TextAlign, the
            ' chosen image and ImageAlign.
            myThemePaint.DrawRadioButton(pevent.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), myState, Me.Focused, Me.Text, Me.Font, Me.TextAlign, ControlImage, Me.ImageAlign)
        End If
    End Sub

    ''' <summary>
    ''' 背景の描画
    ''' </summary>
    ''' <param name="pevent">イベントパラメータ</param>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' The parent background is drawn only with theme support and a BackColor exactly equal to
        ' Transparent; otherwise the base fill runs.
        If myThemePaint.ThemeSupported = False OrElse Me.BackColor.Equals(Color.Transparent) = False Then
            MyBase.OnPaintBackground(pevent)
        Else
            myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)
        End If
    End Sub

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub
#End Region

End Class
