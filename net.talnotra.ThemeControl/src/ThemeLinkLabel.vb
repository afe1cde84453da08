' Leaves LinkLabel's own painting of text and links in place and changes only how the background
' and image are handled. ClassicOverrides is fixed: it always reads False, and any assignment
' throws ApplicationException. When themes are supported and BackColor is Transparent,
' OnPaintBackground paints the parent's themed background and then the control's image; otherwise
' the base background runs. A ThemeChanged event from the helper invalidates the control.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' テーマに対応した LinkLabel コントロール
''' </summary>
<ToolboxBitmap(GetType(ThemeLinkLabel), "ThemeLinkLabel.bmp")> _
Public Class ThemeLinkLabel
    Inherits System.Windows.Forms.LinkLabel
    Implements IThemeControl

#Region "変数"
    ''' <summary>
    ''' テーマ描画クラスインスタンス
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
    ''' </summary>
    ''' <value>独自描画を有効するかを示すブール値</value>
    ''' <returns>取得した値</returns>
    <System.ComponentModel.CategoryAttribute("表示"), _
    System.ComponentModel.DefaultValueAttribute(GetType(Boolean), "False"), _
    System.ComponentModel.DescriptionAttribute("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Every assignment throws, even assigning False, so designer or code that sets this
            ' property fails at run time.
            Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Held WithEvents so ThemeChanged reaches myThemePaint_ThemeChanged; OnPaintBackground
        ' reads its ThemeSupported.
        myThemePaint = New ThemeControlPaint
    End Sub
#End Region

#Region "イベントハンドラ OnPaintBackground"
    ''' <summary>
    ''' 背景の描画
    ''' </summary>
    ''' <param name="pevent">イベントパラメータ</param>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        If myThemePaint.ThemeSupported = False OrElse Me.BackColor.Equals(Color.Transparent) = False Then
            MyBase.OnPaintBackground(pevent)
        Else
            ' The parent background goes first so the image drawn next sits on top of it.
            myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)

            Dim img As Bitmap = Nothing
            ' The image is chosen as in the other theme controls: Image wins; otherwise the
            ' ImageList entry at ImageIndex is used when the index is 0 or more.
            If Not Me.Image Is Nothing Then
                img = Me.Image
            ElseIf Not Me.ImageList Is Nothing AndAlso Me.ImageIndex >= 0 Then
                img = Me.ImageList.Images(Me.ImageIndex)
            End If
            '画像
            If Not img Is Nothing Then
                ' The image is painted only on this themed, Transparent branch. With an opaque
                ' BackColor or no theme support, nothing in this method draws it.
                myThemePaint.DrawImage(pevent.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), img, Me.ImageAlign, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Repaints so OnPaintBackground picks its branch again after a theme change.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub
#End Region

End Class
