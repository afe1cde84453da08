' Draws a GroupBox through the ThemeControlPaint helper whenever themes are supported or
' ClassicOverrides is on, and otherwise uses the stock GroupBox drawing. OnPaint picks a Normal or
' Disabled state from Enabled and passes the full control size, text and font to DrawGroupBox.
' OnPaintBackground paints the parent's themed background only when themes are supported and
' BackColor is Transparent. When the helper raises ThemeChanged, the control invalidates itself,
' so both paths run again after a theme switch.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' テーマに対応した GroupBox コントロール
''' </summary>
<ToolboxBitmap(GetType(ThemeGroupBox), "ThemeGroupBox.bmp")> _
Public Class ThemeGroupBox
    Inherits System.Windows.Forms.GroupBox
    Implements IThemeControl

#Region "変数"
    ''' <summary>
    ''' テーマ描画クラスインスタンス
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
    ''' <summary>
    ''' Backing field for ClassicOverrides. It starts True to match the DefaultValue attribute, so
    ''' custom drawing is used even without themes unless it is switched off.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' ThemeGroupBox のコンストラクタ
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Held WithEvents so myThemePaint_ThemeChanged is wired to it; both paint overrides
        ' dereference it.
        myThemePaint = New ThemeControlPaint
    End Sub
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
    ''' 表示スタイル
    ''' </summary>
    Public Overloads Property FlatStyle() As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.FlatStyle)
            ' The assigned value is discarded, so FlatStyle always ends up as Standard; for
            ' example, setting Flat reads back as Standard.
            MyBase.FlatStyle() = System.Windows.Forms.FlatStyle.Standard
        End Set
    End Property
#End Region

#Region "イベントハンドラ OnPaint"
    ''' <summary>
    ''' グループボックスの描画
    ''' </summary>
    ''' <param name="e">イベントパラメータ</param>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Base drawing runs only when both conditions hold. Themes off with ClassicOverrides True
        ' still takes the custom path.
        If myThemePaint.ThemeSupported = False And ClassicOverrides = False Then
            MyBase.OnPaint(e)
        Else
            Dim myState As ThemeControlPaint.GroupBoxState = ThemeControlPaint.GroupBoxState.Normal
            If Me.Enabled = False Then
                myState = ThemeControlPaint.GroupBoxState.Disabled
            End If

            myThemePaint.DrawGroupBox(e.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), Me, myState, Me.Text, Me.Font)
        End If
    End Sub

    ''' <summary>
    ''' 背景の描画
    ''' </summary>
    ''' <param name="pevent">イベントパラメータ</param>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' Transparent is matched by exact Color equality. Any other BackColor, or no theme
        ' support, keeps the base fill.
        If myThemePaint.ThemeSupported = False OrElse Me.BackColor.Equals(Color.Transparent) = False Then
            MyBase.OnPaintBackground(pevent)
        Else
            myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)
        End If
    End Sub

    ''' <summary>
    ''' Invalidate makes the next paint test ThemeSupported again under the new theme.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub
#End Region

End Class
