' Paints a Label through ThemeControlPaint unless themes are unsupported and ClassicOverrides is
' False; in that case the stock Label painting runs. The custom path draws the control's image
' first and then its text over the whole control rectangle, using a TextRenderingHint stored on
' the control. The background follows the same rule as the sibling controls: the parent's themed
' background is painted only for a themed, Transparent label. Both the helper's ThemeChanged event
' and a new TextRenderingHint invalidate the control, so it repaints with the current settings.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' テーマに対応した Label コントロール
''' </summary>
<ToolboxBitmap(GetType(ThemeLabel), "ThemeLabel.bmp")> _
Public Class ThemeLabel
    Inherits System.Windows.Forms.Label
    Implements IThemeControl

#Region "変数"
    ''' <summary>
    ''' テーマ描画クラスインスタンス
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
    ''' <summary>
    ''' Backing field for ClassicOverrides. It defaults to True, so the custom drawing runs even
    ''' when themes are unavailable.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
#End Region

#Region "プロパティ"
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

    ''' <summary>
    ''' Stored on the control rather than on any Graphics. OnPaint copies it onto the paint Graphics
    ''' each time.
    ''' </summary>
    Protected myTextRenderingHint As System.Drawing.Text.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
    <System.ComponentModel.CategoryAttribute("表示"), _
     System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Text.TextRenderingHint), "SystemDefault"), _
     System.ComponentModel.DescriptionAttribute("テキストのレンダリング モードを取得または設定します。")> _
     Public Property TextRenderingHint() As System.Drawing.Text.TextRenderingHint
        Get
            Return myTextRenderingHint
        End Get
        Set(ByVal value As System.Drawing.Text.TextRenderingHint)
            myTextRenderingHint = value
            ' Without Invalidate, the new hint would not show until something else caused a
            ' repaint.
            Me.Invalidate()
        End Set
    End Property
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

#Region "イベントハンドラ"
    ''' <summary>
    ''' ラベルの描画
    ''' </summary>
    ''' <param name="e">イベントパラメータ</param>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The stock path is used only when themes are unsupported and ClassicOverrides is False.
        If myThemePaint.ThemeSupported = False And ClassicOverrides = False Then
            MyBase.OnPaint(e)
        Else
            Dim g As Graphics = e.Graphics
            Dim img As Bitmap = Nothing
            ' Image takes priority over ImageList. An ImageList entry is used only when ImageIndex
            ' is 0 or more, so an index of -1 means no image is drawn.
            If Not Me.Image Is Nothing Then
                img = Me.Image
            ElseIf Not Me.ImageList Is Nothing AndAlso Me.ImageIndex >= 0 Then
                img = Me.ImageList.Images(Me.ImageIndex)
            End If
            '画像
            If Not img Is Nothing Then
                ' Drawn before the text so the text lands on top of the image.
                myThemePaint.DrawImage(g, New Rectangle(0, 0, Me.Width, Me.Height), img, Me.ImageAlign, False)
            End If
            ' Set just before DrawText, so the chosen hint governs the text call; the image call
            ' above ran with the Graphics' earlier hint.
            g.TextRenderingHint = myTextRenderingHint
            ' Not Enabled is passed as the last argument, so the helper learns that the label is
            ' disabled.
            myThemePaint.DrawText(g, New Rectangle(0, 0, Me.Width, Me.Height), Me.Text, Me.ForeColor, Me.Font, Me.TextAlign, Not Me.Enabled)
        End If
    End Sub

    ''' <summary>
    ''' 背景の描画
    ''' </summary>
    ''' <param name="pevent">イベントパラメータ</param>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' The parent background is used only with theme support and a BackColor exactly equal to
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
