''' <summary>
''' シェルとブラウザの COM インターフェース（バンドオブジェクト用）。各インターフェースは
''' COM の vtable の順に、継承元のメソッドも含めて宣言します。
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure POINTL
    ''' <summary>
    ''' Two 32-bit integers, as in Win32 POINTL; DESKBANDINFO uses it for sizes and MSG for the
    ''' cursor point.
    ''' </summary>
    Public x As Integer
    Public y As Integer
End Structure

''' <summary>
''' Win32 のメッセージ構造体。message と wParam は数値のまま読めます。
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure MSG
    ''' <summary>
    ''' Fields are marshalled in declaration order; BrowserWindow fills hwnd, message, wParam and
    ''' lParam and leaves time and pt at zero.
    ''' </summary>
    Public hwnd As IntPtr
    Public message As Integer
    Public wParam As Integer
    Public lParam As Integer
    Public time As Integer
    Public pt As POINTL
End Structure

''' <summary>
''' With CharSet.Unicode, wszTitle is marshalled inline as a fixed 256-character UTF-16 buffer, so
''' the structure has a fixed size.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
Public Structure DESKBANDINFO
    Public dwMask As Integer
    Public ptMinSize As POINTL
    Public ptMaxSize As POINTL
    Public ptIntegral As POINTL
    Public ptActual As POINTL
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)> Public wszTitle As String
    Public dwModeFlags As Integer
    Public crBkgnd As Integer
End Structure

''' <summary>
''' ブラウザのサービスを求めるときの GUID。
''' </summary>
Public Class ExplorerGUIDs
    ''' <summary>
    ''' CustomBand passes IID_IWebBrowserApp as the service id and IID_IUnknown as the requested
    ''' interface; BrowserWindow matches only the service id.
    ''' </summary>
    Public Shared ReadOnly IID_IWebBrowserApp As New Guid("0002DF05-0000-0000-C000-000000000046")
    Public Shared ReadOnly IID_IUnknown As New Guid("00000000-0000-0000-C000-000000000046")
End Class

''' <summary>
''' Each interface is IUnknown-based, so its declared methods fill the vtable slots after IUnknown's
''' three, and the order of methods must not change.
''' </summary>
<ComImport(), Guid("FC4801A3-2BA9-11CF-A229-00AA003D7352"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IObjectWithSite
    Sub SetSite(<MarshalAs(UnmanagedType.IUnknown)> ByVal pUnkSite As Object)
    Sub GetSite(ByRef riid As Guid, <MarshalAs(UnmanagedType.IUnknown)> ByRef ppvSite As Object)
End Interface

''' <summary>
''' PreserveSig keeps the HRESULT as the return value instead of turning failures into exceptions;
''' BrowserWindow returns E_NOINTERFACE for unknown services.
''' </summary>
<ComImport(), Guid("6D5140C1-7436-11CE-8034-00AA006009FA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IServiceProviderCOM
    <PreserveSig()> Function QueryService(ByRef guidService As Guid, ByRef riid As Guid, <MarshalAs(UnmanagedType.IUnknown)> ByRef ppvObject As Object) As Integer
End Interface

<ComImport(), Guid("00000114-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IOleWindow
    Sub GetWindow(ByRef phwnd As IntPtr)
    Sub ContextSensitiveHelp(<MarshalAs(UnmanagedType.Bool)> ByVal fEnterMode As Boolean)
End Interface

''' <summary>
''' CustomBand implements GetWindow, ContextSensitiveHelp, ShowDW, CloseDW and ResizeBorderDW once
''' each for all the interfaces that declare them.
''' </summary>
<ComImport(), Guid("012DD920-7B26-11D0-8CA9-00A0C92DBFE8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDockingWindow
    Sub GetWindow(ByRef phwnd As IntPtr)
    Sub ContextSensitiveHelp(<MarshalAs(UnmanagedType.Bool)> ByVal fEnterMode As Boolean)
    Sub ShowDW(<MarshalAs(UnmanagedType.Bool)> ByVal fShow As Boolean)
    Sub CloseDW(ByVal dwReserved As Integer)
    Sub ResizeBorderDW(ByVal prcBorder As IntPtr, <MarshalAs(UnmanagedType.IUnknown)> ByVal punkToolbarSite As Object, <MarshalAs(UnmanagedType.Bool)> ByVal fReserved As Boolean)
End Interface

''' <summary>
''' pdbi is ByRef, so the caller's structure, with its dwMask, is passed in and read back after
''' GetBandInfo changes it.
''' </summary>
<ComImport(), Guid("EB0FE172-1A3A-11D0-89B3-00A0C90A90AC"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDeskBand
    Sub GetWindow(ByRef phwnd As IntPtr)
    Sub ContextSensitiveHelp(<MarshalAs(UnmanagedType.Bool)> ByVal fEnterMode As Boolean)
    Sub ShowDW(<MarshalAs(UnmanagedType.Bool)> ByVal fShow As Boolean)
    Sub CloseDW(ByVal dwReserved As Integer)
    Sub ResizeBorderDW(ByVal prcBorder As IntPtr, <MarshalAs(UnmanagedType.IUnknown)> ByVal punkToolbarSite As Object, <MarshalAs(UnmanagedType.Bool)> ByVal fReserved As Boolean)
    Sub GetBandInfo(ByVal dwBandID As Integer, ByVal dwViewMode As Integer, ByRef pdbi As DESKBANDINFO)
End Interface

''' <summary>
''' UIActivateIO is not PreserveSig, so a failure surfaces as an exception. The other two return
''' their HRESULT directly because S_FALSE is a success code and would otherwise be lost.
''' </summary>
<ComImport(), Guid("68284FAA-6A48-11D0-8C78-00C04FD918B4"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IInputObject
    Sub UIActivateIO(ByVal fActivate As Integer, ByRef msg As MSG)
    <PreserveSig()> Function HasFocusIO() As Integer
    <PreserveSig()> Function TranslateAcceleratorIO(ByRef msg As MSG) As Integer
End Interface

<ComImport(), Guid("F1DB8392-7331-11D0-8C99-00A0C92DBFE8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IInputObjectSite
    ''' <summary>
    ''' punkObj is the object whose focus changed; CustomBand passes itself.
    ''' </summary>
    <PreserveSig()> Function OnFocusChangeIS(<MarshalAs(UnmanagedType.IUnknown)> ByVal punkObj As Object, <MarshalAs(UnmanagedType.Bool)> ByVal fSetFocus As Boolean) As Integer
End Interface

<ComImport(), Guid("0000010C-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IPersist
    <PreserveSig()> Function GetClassID(ByRef pClassID As Guid) As Integer
End Interface

''' <summary>
''' GetClassID は IPersist のものを使います。
''' </summary>
<ComImport(), Guid("00000109-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IPersistStream
    Inherits IPersist
    ''' <summary>
    ''' Each returns its HRESULT; stream arguments arrive as plain IUnknown, so an implementer must
    ''' obtain a stream interface from them itself.
    ''' </summary>
    <PreserveSig()> Function IsDirty() As Integer
    <PreserveSig()> Function Load(<MarshalAs(UnmanagedType.IUnknown)> ByVal pStm As Object) As Integer
    <PreserveSig()> Function Save(<MarshalAs(UnmanagedType.IUnknown)> ByVal pStm As Object, <MarshalAs(UnmanagedType.Bool)> ByVal fClearDirty As Boolean) As Integer
    ''' <summary>
    ''' ULong matches the 64-bit size the method reports.
    ''' </summary>
    <PreserveSig()> Function GetSizeMax(ByRef pcbSize As ULong) As Integer
End Interface
