''' <summary>
''' 現在のスレッドに Windows のフックを掛けます。フックが呼ばれると HookCallBack が動きます。
''' </summary>
Public Class WindowsHook

    ''' <summary>
    ''' Marshalled to a native function pointer; the signature must match what SetWindowsHookEx
    ''' calls.
    ''' </summary>
    Protected Delegate Function HookProc(ByVal ncode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ' デリゲートはフックが外れるまで保持します（ガベージコレクション対策）
    Private myHookProc As HookProc
    ''' <summary>
    ''' Zero means no hook is installed; UnHookMe relies on this, and a failed SetWindowsHookEx also
    ''' leaves zero.
    ''' </summary>
    Private hHook As IntPtr = IntPtr.Zero

    <DllImport("user32.dll")> _
    Private Shared Function SetWindowsHookEx(ByVal idHook As Integer, ByVal lpfn As HookProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function UnhookWindowsHookEx(ByVal hhk As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function CallNextHookEx(ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' 種類 hookType のフックを現在のスレッドに掛けます。
    ''' </summary>
    Public Sub HookMe(ByVal hookType As Integer)
        myHookProc = AddressOf HookCallBack
        ' A zero module handle together with the current thread's id installs a hook local to this
        ' thread.
        hHook = SetWindowsHookEx(hookType, myHookProc, IntPtr.Zero, GetCurrentThreadId())
    End Sub

    ''' <summary>
    ''' フックを外します。
    ''' </summary>
    Public Sub UnHookMe()
        If Not hHook.Equals(IntPtr.Zero) Then
            UnhookWindowsHookEx(hHook)
            hHook = IntPtr.Zero
        End If
        myHookProc = Nothing
    End Sub

    ''' <summary>
    ''' フックから呼ばれます。次のフックへ渡します。
    ''' </summary>
    Protected Overridable Function HookCallBack(ByVal ncode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' Overrides should end by calling this, so that later hooks in the chain still receive the
        ' call.
        Return CallNextHookEx(hHook, ncode, wParam, lParam)
    End Function

    ''' <summary>
    ''' 現在のスレッドの ID（Windows では kernel32 の GetCurrentThreadId と同じ値）。
    ''' </summary>
    Public Shared Function GetCurrentThreadId() As Integer
#Disable Warning BC40000
        ' AppDomain.GetCurrentThreadId is marked obsolete, hence the suppressed BC40000 warning;
        ' it returns the operating-system thread id that the hook API expects.
        Return AppDomain.GetCurrentThreadId()
#Enable Warning BC40000
    End Function

End Class
