' Browser helper object that, once given a site, gets the hosting web browser and installs a
' keyboard hook whose callback toggles the PageSearch bar on Ctrl+Shift+F, or on Ctrl+F when
' optControlF is on. SetSite with a site starts the hook, and with Nothing releases the browser
' and unhooks. Register and UnRegister add and remove this class's key under Browser Helper
' Objects.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports net.talnotra.CustomBand

<ComVisible(True), Guid("D8E5DA3D-5A39-432d-BA51-0B714FCE5FC3")> _
Public Class ShortcutKeyHook
    Inherits WindowsHook
    Implements IObjectWithSite

    ''' <summary>
    ''' Set from the site in SetSite and used by the hook callback to find and show the bar; Nothing
    ''' once the site is cleared.
    ''' </summary>
    Protected myExplorer As SHDocVw.WebBrowserClass
    Protected objSite As Object

    Const WH_KEYBOARD As Integer = 2

    ''' <summary>
    ''' Flips on each qualifying F callback, so only every other one toggles the bar.
    ''' </summary>
    Protected blnDouble As Boolean = False

    ''' <summary>
    ''' Returns the stored site whatever riid asks for.
    ''' </summary>
    Public Sub GetSite(ByRef riid As System.Guid, ByRef ppvSite As Object) Implements IObjectWithSite.GetSite
        ppvSite = objSite
    End Sub

    Public Sub SetSite(ByVal pUnkSite As Object) Implements IObjectWithSite.SetSite

        ' The previous site is released before it is overwritten.
        If Not objSite Is Nothing Then
            Marshal.ReleaseComObject(objSite)
        End If

        objSite = pUnkSite

        If Not objSite Is Nothing Then
            Dim webBrowserSP As IServiceProviderCOM = _
                CType(objSite, IServiceProviderCOM)

            Dim IID_IWebBrowserApp As Guid = ExplorerGUIDs.IID_IWebBrowserApp
            Dim IID_IUnknown As Guid = ExplorerGUIDs.IID_IUnknown
            Dim webBrowserObj As Object = Nothing

            ' Asks the site for the browser's IWebBrowserApp service, which is then wrapped as
            ' WebBrowserClass.
            webBrowserSP.QueryService(IID_IWebBrowserApp, IID_IUnknown, webBrowserObj)

            myExplorer = _
                CType(Marshal.CreateWrapperOfType(webBrowserObj, _
                GetType(SHDocVw.WebBrowserClass)), _
                SHDocVw.WebBrowserClass)

            HookMe(WH_KEYBOARD)

        Else
            If Not myExplorer Is Nothing Then
                Marshal.ReleaseComObject(myExplorer)
                myExplorer = Nothing
            End If

            UnHookMe()

        End If


    End Sub
    Protected Overrides Function HookCallBack(ByVal ncode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

        If (wParam = Keys.F) Then
            ' Ctrl+Shift+F always qualifies, and plain Ctrl+F only with the option on; exact
            ' equality means Ctrl+Alt+F matches neither.
            If (OptionModule.optControlF.Value AndAlso Control.ModifierKeys = Keys.Control) OrElse _
                Control.ModifierKeys = (Keys.Control Or Keys.Shift) Then
                If lParam <> 0 Then
                    If Not blnDouble Then
                        blnDouble = True

                        Dim bar As PageSearch
                        Dim visible As Boolean = True

                        ' With no bar found, visible stays True, so the bar is shown.
                        bar = PageSearch.GetBarFromExplorer(myExplorer)
                        If Not bar Is Nothing Then
                            visible = Not bar.Visible
                        End If
                        PageSearch.ShowBrowserBar(visible, myExplorer)
                    Else
                        blnDouble = False
                    End If
                    ' Qualifying calls never reach the base callback, whether or not they toggled.
                    Return 1
                End If
            End If
        End If


        Return MyBase.HookCallBack(ncode, wParam, lParam)

    End Function


    ' Called when the DLL is registered.
    <ComRegisterFunction()> _
    Public Shared Sub Register(ByVal t As Type)

        ' The "B" format puts the GUID in braces, as in the key name.
        Dim guid As String = t.GUID.ToString("B")

        Dim regKey As RegistryKey

        ' Create BHO registry entry
        regKey = Registry.LocalMachine.CreateSubKey _
            ("SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer" & _
             "\Browser Helper Objects\" & guid)
        regKey.Close()

    End Sub

    ' Called when the DLL is unregistered.
    <ComUnregisterFunction()> _
    Public Shared Sub UnRegister(ByVal t As Type)

        Dim guid As String = t.GUID.ToString("B")

        Dim regKey As RegistryKey

        ' Delete BHO registry entry
        regKey = Registry.LocalMachine.CreateSubKey _
            ("SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer" & _
             "\Browser Helper Objects")

        ' False avoids an exception when the key is already absent.
        regKey.DeleteSubKey(guid, False)
        regKey.Close()

    End Sub

End Class
