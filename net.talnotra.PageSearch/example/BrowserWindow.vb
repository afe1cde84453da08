''' <summary>
''' PageSearch の起動用ホスト: Internet Explorer の役目（バーを作ってサイトを渡し、表示し、キーを
''' 渡す）だけを、stubs/ のブラウザとページで行うウインドウです。
''' </summary>
Public Class BrowserWindow
    Inherits Form
    Implements IServiceProviderCOM, IInputObjectSite, IMessageFilter

    Private Const S_OK As Integer = 0
    ''' <summary>
    ''' The E_NOINTERFACE HRESULT as a signed 32-bit value, returned by QueryService for every
    ''' service except the browser.
    ''' </summary>
    Private Const E_NOINTERFACE As Integer = &H80004002
    Private Const WM_KEYDOWN As Integer = &H100

    ''' <summary>
    ''' WithEvents lets the ShowBrowserBarRequested and DocumentComplete handlers below attach.
    ''' </summary>
    Private WithEvents myBrowser As New SHDocVw.WebBrowserClass
    Private myView As New SHDocVw.WebBrowserView
    Private WithEvents menuitemBar As New MenuItem
    ''' <summary>
    ''' Stays Nothing until ShowBar first shows the bar.
    ''' </summary>
    Private myBar As net.talnotra.PageSearch.PageSearch
    ''' <summary>バーがフォーカスを持っているか（OnFocusChangeIS で知らされます）。</summary>
    Private blnBarFocus As Boolean = False

    Public Sub New()
        ' PageSearch must carry CustomBandAttribute; without it, attr.Name throws.
        Dim attr As CustomBandAttribute = CType(Attribute.GetCustomAttribute(GetType(net.talnotra.PageSearch.PageSearch), GetType(CustomBandAttribute)), CustomBandAttribute)
        menuitemBar.Text = attr.Name
        Dim menuView As New MenuItem("表示(&V)", New MenuItem() {menuitemBar})
        Me.Menu = New MainMenu(New MenuItem() {menuView})
        Me.ClientSize = New Size(800, 500)
        myView.Dock = DockStyle.Fill
        myView.Browser = myBrowser
        Me.Controls.Add(myView)
        ' Registering the filter lets PreFilterMessage see key messages before any control does;
        ' OnFormClosed removes it.
        Application.AddMessageFilter(Me)
    End Sub

    Private Sub menuitemBar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuitemBar.Click
        ShowBar(Not menuitemBar.Checked)
    End Sub

    ''' <summary>
    ''' バーを表示します（初めてならブラウザと同じ手順で作ります）、または隠します。
    ''' </summary>
    Private Sub ShowBar(ByVal blnShow As Boolean)
        ' First show follows the browser's order: create the bar, parent it, give it its site, and
        ' only then show and activate it.
        If blnShow And myBar Is Nothing Then
            myBar = New net.talnotra.PageSearch.PageSearch
            myBar.Dock = DockStyle.Top
            Me.Controls.Add(myBar)
            CType(myBar, IObjectWithSite).SetSite(Me)
        End If
        ' Hiding a bar that was never created does nothing.
        If myBar Is Nothing Then Exit Sub
        CType(myBar, IDockingWindow).ShowDW(blnShow)
        menuitemBar.Checked = blnShow
        If blnShow Then
            ' An empty MSG suffices because UIActivateIO only looks at fActivate.
            CType(myBar, IInputObject).UIActivateIO(1, New MSG)
        Else
            ' The bar is not asked to report losing focus here, so the flag is cleared by hand
            ' before focus returns to the view.
            blnBarFocus = False
            myView.Focus()
        End If
    End Sub

    Private Sub myBrowser_ShowBrowserBarRequested(ByVal strClsid As String, ByVal blnShow As Boolean) Handles myBrowser.ShowBrowserBarRequested
        ' strClsid must parse as a GUID, or the Guid constructor throws.
        If New Guid(strClsid).Equals(GetType(net.talnotra.PageSearch.PageSearch).GUID) Then
            ShowBar(blnShow)
        End If
    End Sub

    Private Sub myBrowser_DocumentComplete(ByVal pDisp As Object, ByRef URL As Object) Handles myBrowser.DocumentComplete
        Me.Text = myBrowser.LocationURL & " - PageSearch ホスト"
    End Sub

    Public Function QueryService(ByRef guidService As Guid, ByRef riid As Guid, ByRef ppvObject As Object) As Integer Implements IServiceProviderCOM.QueryService
        ' riid is ignored; the managed myBrowser goes back as it is, so CustomBand.SetSite takes
        ' it without a wrapper.
        If guidService.Equals(ExplorerGUIDs.IID_IWebBrowserApp) Then
            ppvObject = myBrowser
            Return S_OK
        End If
        ppvObject = Nothing
        Return E_NOINTERFACE
    End Function

    Public Function OnFocusChangeIS(ByVal punkObj As Object, ByVal fSetFocus As Boolean) As Integer Implements IInputObjectSite.OnFocusChangeIS
        ' The only record of the bar's focus; PreFilterMessage depends on it.
        blnBarFocus = fSetFocus
        Return S_OK
    End Function

    ''' <summary>
    ''' バーがフォーカスを持つ間、キーはまずバーの TranslateAcceleratorIO へ。S_OK なら処理済みです。
    ''' </summary>
    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        ' Anything other than a key press, or a key press while the bar lacks the focus or is
        ' hidden, goes on as usual.
        If m.Msg <> WM_KEYDOWN OrElse Not blnBarFocus OrElse myBar Is Nothing OrElse Not myBar.Visible Then Return False
        Dim msg As New MSG
        msg.hwnd = m.HWnd
        msg.message = m.Msg
        msg.wParam = m.WParam.ToInt32()
        msg.lParam = m.LParam.ToInt32()
        ' Returning True swallows the key only when the bar returned S_OK.
        Return CType(myBar, IInputObject).TranslateAcceleratorIO(msg) = S_OK
    End Function

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' The filter is removed first so no keys reach the bar during teardown, and
        ' SetSite(Nothing) precedes CloseDW so that ExplorerDetaching runs before the bar is
        ' disposed.
        Application.RemoveMessageFilter(Me)
        If Not myBar Is Nothing Then
            CType(myBar, IObjectWithSite).SetSite(Nothing)
            CType(myBar, IDockingWindow).CloseDW(0)
        End If
        MyBase.OnFormClosed(e)
    End Sub

    <STAThread()> _
    Public Shared Sub Main(ByVal args() As String)
        Dim window As New BrowserWindow
        ' An optional first argument is the address to open at startup.
        If args.Length > 0 Then
            window.myBrowser.Navigate(args(0))
        End If
        Application.Run(window)
    End Sub

End Class
