''' <summary>
''' ブラウザがバンドオブジェクトとして読み込む UserControl です。サイトからブラウザを受け取り、
''' ExplorerAttached / ExplorerDetaching で知らせます。
''' </summary>
<ComVisible(True)> _
Public Class CustomBand
    Inherits UserControl
    Implements IObjectWithSite, IDeskBand, IDockingWindow, IOleWindow, IInputObject

    ''' <summary>
    ''' Protected so that a subclass overriding TranslateAcceleratorIO can return them: S_OK means
    ''' the band handled the key, and S_FALSE hands it back to the host.
    ''' </summary>
    Protected Const S_OK As Integer = 0
    Protected Const S_FALSE As Integer = 1

    ''' <summary>
    ''' Bits of DESKBANDINFO.dwMask: GetBandInfo fills only the fields whose bit the caller set, and
    ''' clears the bits for the title and background colour when it leaves those to the browser.
    ''' </summary>
    Private Const DBIM_MINSIZE As Integer = &H1
    Private Const DBIM_MAXSIZE As Integer = &H2
    Private Const DBIM_INTEGRAL As Integer = &H4
    Private Const DBIM_ACTUAL As Integer = &H8
    Private Const DBIM_TITLE As Integer = &H10
    Private Const DBIM_BKCOLOR As Integer = &H40

    ''' <summary>
    ''' RegisterBand writes one of these under "Implemented Categories", chosen by
    ''' CustomBandAttribute.IsHorizontalExplorerBar.
    ''' </summary>
    Private Const CATID_HORIZONTAL_BAR As String = "{00021494-0000-0000-C000-000000000046}"
    Private Const CATID_VERTICAL_BAR As String = "{00021493-0000-0000-C000-000000000046}"

    ''' <summary>ブラウザ（サイトから受け取ったもの）。</summary>
    Protected myExplorer As SHDocVw.WebBrowserClass
    ''' <summary>ブラウザが渡したサイト。</summary>
    Protected mySite As Object

    ''' <summary>
    ''' ExplorerAttached fires after myExplorer is set, and ExplorerDetaching fires before it is
    ''' released, so handlers of both can still use myExplorer.
    ''' </summary>
    Public Event ExplorerAttached As EventHandler
    Public Event ExplorerDetaching As EventHandler

    Protected Overridable Sub OnExplorerAttached(ByVal ea As EventArgs)
        RaiseEvent ExplorerAttached(Me, ea)
    End Sub

    Protected Overridable Sub OnExplorerDetaching(ByVal ea As EventArgs)
        RaiseEvent ExplorerDetaching(Me, ea)
    End Sub

#Region "IObjectWithSite"
    ''' <summary>
    ''' サイトを受け取り、そこからブラウザを求めます。Nothing ならブラウザとサイトを手放します。
    ''' </summary>
    Public Sub SetSite(ByVal pUnkSite As Object) Implements IObjectWithSite.SetSite
        ' A Nothing site is the host's request to let go; the detaching event must come before
        ' ReleaseComObject, or handlers would see a released browser.
        If pUnkSite Is Nothing Then
            If Not myExplorer Is Nothing Then
                OnExplorerDetaching(EventArgs.Empty)
                ' The IsComObject check lets a plain managed object through without release, since
                ' ReleaseComObject rejects non-COM objects with an exception.
                If Marshal.IsComObject(myExplorer) Then Marshal.ReleaseComObject(myExplorer)
                myExplorer = Nothing
            End If
            If Not mySite Is Nothing AndAlso Marshal.IsComObject(mySite) Then Marshal.ReleaseComObject(mySite)
            mySite = Nothing
            Exit Sub
        End If

        ' The site is stored first so that GetSite and NotifyFocusChange can use it; the cast on
        ' the next call throws if the site does not implement IServiceProviderCOM.
        mySite = pUnkSite
        Dim IID_IWebBrowserApp As Guid = ExplorerGUIDs.IID_IWebBrowserApp
        Dim IID_IUnknown As Guid = ExplorerGUIDs.IID_IUnknown
        Dim webBrowserObj As Object = Nothing
        ' Asks the site for the browser service, taking it as IUnknown; the returned HRESULT is
        ' not read, so only webBrowserObj decides the outcome.
        CType(mySite, IServiceProviderCOM).QueryService(IID_IWebBrowserApp, IID_IUnknown, webBrowserObj)
        ' A managed host (such as BrowserWindow) hands back the class itself, while a raw COM
        ' object needs a typed wrapper from CreateWrapperOfType.
        If TypeOf webBrowserObj Is SHDocVw.WebBrowserClass Then
            myExplorer = CType(webBrowserObj, SHDocVw.WebBrowserClass)
        Else
            myExplorer = CType(Marshal.CreateWrapperOfType(webBrowserObj, GetType(SHDocVw.WebBrowserClass)), SHDocVw.WebBrowserClass)
        End If
        OnExplorerAttached(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' riid is ignored; the stored site is returned as it is, or Nothing after SetSite(Nothing).
    ''' </summary>
    Public Sub GetSite(ByRef riid As Guid, ByRef ppvSite As Object) Implements IObjectWithSite.GetSite
        ppvSite = mySite
    End Sub
#End Region

#Region "IDeskBand, IDockingWindow, IOleWindow"
    ''' <summary>
    ''' One handle answers all three interfaces; reading Me.Handle creates the window if it does not
    ''' exist yet.
    ''' </summary>
    Public Sub GetWindow(ByRef phwnd As IntPtr) Implements IDeskBand.GetWindow, IDockingWindow.GetWindow, IOleWindow.GetWindow
        phwnd = Me.Handle
    End Sub

    Public Sub ContextSensitiveHelp(ByVal fEnterMode As Boolean) Implements IDeskBand.ContextSensitiveHelp, IDockingWindow.ContextSensitiveHelp, IOleWindow.ContextSensitiveHelp
    End Sub

    Public Sub ShowDW(ByVal fShow As Boolean) Implements IDeskBand.ShowDW, IDockingWindow.ShowDW
        If fShow Then
            Me.Show()
        Else
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' バンドを隠して破棄します。
    ''' </summary>
    Public Sub CloseDW(ByVal dwReserved As Integer) Implements IDeskBand.CloseDW, IDockingWindow.CloseDW
        ' After CloseDW the control is disposed and must not be used again; BrowserWindow calls
        ' SetSite(Nothing) before this so that ExplorerDetaching runs while the control is still
        ' alive.
        Me.Hide()
        Me.Dispose()
    End Sub

    Public Sub ResizeBorderDW(ByVal prcBorder As IntPtr, ByVal punkToolbarSite As Object, ByVal fReserved As Boolean) Implements IDeskBand.ResizeBorderDW, IDockingWindow.ResizeBorderDW
    End Sub

    ''' <summary>
    ''' 大きさはコントロールの大きさ（長さは自由、高さは固定）、題名は CustomBandAttribute の名前です。
    ''' </summary>
    Public Sub GetBandInfo(ByVal dwBandID As Integer, ByVal dwViewMode As Integer, ByRef pdbi As DESKBANDINFO) Implements IDeskBand.GetBandInfo
        ' Example: a control 300 by 24 with MinimumSize.Width 100 reports a minimum of (100, 24),
        ' a maximum of (-1, 24) and an actual size of (300, 24). The equal y values fix the
        ' height, and -1 leaves the length unbounded.
        If (pdbi.dwMask And DBIM_MINSIZE) <> 0 Then
            pdbi.ptMinSize.x = Me.MinimumSize.Width
            pdbi.ptMinSize.y = Me.Height
        End If
        If (pdbi.dwMask And DBIM_MAXSIZE) <> 0 Then
            pdbi.ptMaxSize.x = -1
            pdbi.ptMaxSize.y = Me.Height
        End If
        ' Steps of 1 by 1 let the browser resize the band pixel by pixel.
        If (pdbi.dwMask And DBIM_INTEGRAL) <> 0 Then
            pdbi.ptIntegral.x = 1
            pdbi.ptIntegral.y = 1
        End If
        If (pdbi.dwMask And DBIM_ACTUAL) <> 0 Then
            pdbi.ptActual.x = Me.Width
            pdbi.ptActual.y = Me.Height
        End If
        ' Without the attribute the title bit is cleared, so the browser shows no title rather
        ' than an empty string.
        If (pdbi.dwMask And DBIM_TITLE) <> 0 Then
            Dim attr As CustomBandAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(CustomBandAttribute)), CustomBandAttribute)
            If attr Is Nothing Then
                pdbi.dwMask = pdbi.dwMask And Not DBIM_TITLE
            Else
                pdbi.wszTitle = attr.Name
            End If
        End If
        ' 背景色はブラウザの既定の色
        pdbi.dwMask = pdbi.dwMask And Not DBIM_BKCOLOR
    End Sub
#End Region

#Region "IInputObject"
    ''' <summary>
    ''' 活性化されたらバンドにフォーカスを移します。
    ''' </summary>
    Public Overridable Sub UIActivateIO(ByVal fActivate As Integer, ByRef msg As MSG) Implements IInputObject.UIActivateIO
        ' Only activation acts; deactivation and msg are ignored.
        If fActivate <> 0 Then
            Me.Focus()
        End If
    End Sub

    Public Function HasFocusIO() As Integer Implements IInputObject.HasFocusIO
        ' ContainsFocus is also True when a child control of the band has the focus.
        If Me.ContainsFocus Then
            Return S_OK
        End If
        Return S_FALSE
    End Function

    ''' <summary>
    ''' キーを処理したら S_OK、ブラウザに任せるなら S_FALSE を返します。
    ''' </summary>
    Public Overridable Function TranslateAcceleratorIO(ByRef msg As MSG) As Integer Implements IInputObject.TranslateAcceleratorIO
        ' The default passes every key back to the host; subclasses override this to claim keys.
        Return S_FALSE
    End Function
#End Region

    ''' <summary>
    ''' バンドがフォーカスを得たことをサイトに知らせます。
    ''' </summary>
    Protected Sub NotifyExplorerGotFocus()
        NotifyFocusChange(True)
    End Sub

    ''' <summary>
    ''' バンドがフォーカスを失ったことをサイトに知らせます。
    ''' </summary>
    Protected Sub NotifyExplorerLostFocus()
        NotifyFocusChange(False)
    End Sub

    ''' <summary>
    ''' Before SetSite, after SetSite(Nothing), or with a site lacking IInputObjectSite, the TryCast
    ''' yields Nothing and no notice is sent.
    ''' </summary>
    Private Sub NotifyFocusChange(ByVal blnFocus As Boolean)
        Dim site As IInputObjectSite = TryCast(mySite, IInputObjectSite)
        If Not site Is Nothing Then
            site.OnFocusChangeIS(Me, blnFocus)
        End If
    End Sub

#Region "登録"
    ''' <summary>
    ''' regasm での登録: CustomBandAttribute のあるクラスを HKEY_CLASSES_ROOT\CLSID\{guid} に、
    ''' 名前、ヘルプ文字列、エクスプローラバーのカテゴリとともに書き込みます。
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub RegisterBand(ByVal t As Type)
        ' Types without CustomBandAttribute, including this base class as shown, get no band keys.
        Dim attr As CustomBandAttribute = CType(Attribute.GetCustomAttribute(t, GetType(CustomBandAttribute)), CustomBandAttribute)
        If attr Is Nothing Then Exit Sub
        ' The "B" format puts the GUID in braces, matching the CLSID key name; the key's default
        ' value becomes the band's name.
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey("CLSID\" & t.GUID.ToString("B"))
            key.SetValue("", attr.Name)
            key.SetValue("HelpText", attr.HelpText)
            ' Vertical is the default; horizontal is chosen only when the attribute asks for it.
            Dim strCategory As String = CATID_VERTICAL_BAR
            If attr.IsHorizontalExplorerBar Then strCategory = CATID_HORIZONTAL_BAR
            key.CreateSubKey("Implemented Categories\" & strCategory).Close()
        End Using
    End Sub

    ''' <summary>
    ''' DeleteSubKeyTree with False raises no error when the key is already gone; it removes the
    ''' whole CLSID key, including the category subkey.
    ''' </summary>
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterBand(ByVal t As Type)
        If Attribute.GetCustomAttribute(t, GetType(CustomBandAttribute)) Is Nothing Then Exit Sub
        Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & t.GUID.ToString("B"), False)
    End Sub
#End Region

End Class
