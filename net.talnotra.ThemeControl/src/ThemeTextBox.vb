' Gives a TextBox a themed edit border by repainting its non-client frame after Windows has
' handled WM_NCPAINT. WndProc forwards every message to the base first. Then, only for WM_NCPAINT
' with themes supported, it opens a whole-window DC and calls DrawEditFrame. DrawEditFrame picks a
' disabled, read-only or normal EP_EDITTEXT state, renders that part into an off-screen bitmap,
' and copies only the border bands and a right-hand strip onto the window, so the text area keeps
' the TextBox's own drawing. ClassicOverrides is fixed at False and throws on set.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' テーマに対応した TextBox コントロール
''' </summary>
<ToolboxBitmap(GetType(ThemeTextBox), "ThemeTextBox.bmp")> _
Public Class ThemeTextBox
    Inherits System.Windows.Forms.TextBox
    Implements IThemeControl

#Region "変数"
    ''' <summary>
    ''' 外枠描画用前景メッセージ番号
    ''' </summary>
    Private Const WM_NCPAINT As Integer = &H85

    ''' <summary>
    ''' テーマ描画クラスインスタンス
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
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
    ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
    ''' </summary>
    ''' <value>独自描画を有効するかを示すブール値</value>
    ''' <returns>取得した値</returns>
    <System.ComponentModel.DescriptionAttribute("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
    System.ComponentModel.DefaultValueAttribute(GetType(Boolean), "False"), _
    System.ComponentModel.CategoryAttribute("表示")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Every assignment throws ApplicationException, including False.
            Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property
#End Region

#Region "イベントハンドラ"
    ''' <summary>
    ''' OSから渡された信号に基づく処理
    ''' </summary>
    ''' <param name="m">システムメッセージ</param>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Base handling must come first, so the themed frame is drawn over the default non-client
        ' painting rather than under it.
        MyBase.WndProc(m)

        If myThemePaint.ThemeSupported Then
            If m.Msg = WM_NCPAINT Then
                ' GetWindowDC gives a DC covering the whole window, including the non-client
                ' border that client painting cannot reach.
                Dim hdc As IntPtr = GetWindowDC(Me.Handle)
                Dim g As Graphics = System.Drawing.Graphics.FromHdc(hdc)
                DrawEditFrame(g)
                ' The Graphics is disposed before ReleaseDC because it was built on the borrowed
                ' DC handle.
                g.Dispose()
                ReleaseDC(Me.Handle, hdc)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 枠の描画
    ''' </summary>
    ''' <param name="g">描画対象</param>
    Private Sub DrawEditFrame(ByVal g As System.Drawing.Graphics)
        ' The full themed part is rendered here first; only the clipped regions are copied to the
        ' window afterwards.
        Dim bmpTmp As New Bitmap(Me.Width, Me.Height)
        Dim myState As ThemeXP.UxThemeEDITTEXTStates
        Dim g2 As Graphics = Graphics.FromImage(bmpTmp)

        ' Enabled is tested before ReadOnly, so a disabled read-only box gets ETS_DISABLED; only
        ' an enabled box can show ETS_READONLY.
        If Me.Enabled = False Then
            myState = ThemeXP.UxThemeEDITTEXTStates.ETS_DISABLED
        ElseIf Me.ReadOnly Then
            myState = ThemeXP.UxThemeEDITTEXTStates.ETS_READONLY
        Else
            myState = ThemeXP.UxThemeEDITTEXTStates.ETS_NORMAL
        End If

        ' The Edit class with EP_EDITTEXT covers the whole control size, so the frame matches the
        ' box's current dimensions.
        myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Edit, ThemeXP.UxThemeEDITParts.EP_EDITTEXT, myState, g2, New Rectangle(0, 0, Me.Width, Me.Height), New Rectangle, False)

        Dim gapSize As New Size(2, 2)
        ' The region starts as four 2-pixel edge bands. For a 150x24 box these are top
        ' (0,0,150,2), bottom (0,22,150,2), left (0,0,2,24) and right (148,0,2,24).
        Dim myRegion As New Region(New Rectangle(0, 0, Me.Width, gapSize.Height))
        myRegion.Union(New Rectangle(0, Me.Height - gapSize.Height, Me.Width, gapSize.Height))
        myRegion.Union(New Rectangle(0, 0, gapSize.Width, Me.Height))
        myRegion.Union(New Rectangle(Me.Width - gapSize.Width, 0, gapSize.Width, Me.Height))

        ' A 19-pixel-wide column, inset 1 pixel at top and bottom, is also copied; for 150x24 it
        ' is (131,1,19,22).
        Dim rct As Rectangle = New Rectangle(Me.Width - 19, 1, 19, Me.Height - 2)
        myRegion.Union(rct)
        ' The clip keeps DrawImage within the union, so the bitmap's interior never covers the
        ' typed text.
        g.Clip = myRegion
        g.DrawImage(bmpTmp, 0, 0, Me.Width, Me.Height)
        g.ResetClip()
        myRegion.Dispose()
        g2.Dispose()
        bmpTmp.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' この関数はデバイスコンテキストを返します.
    ''' ウィンドウ全体の描画に使用できます.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowDC")> Private Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' GetWindowDC で得たデバイスコンテキストを解放します.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="ReleaseDC")> Private Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function

End Class
