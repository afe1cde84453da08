''' <summary>
''' 設定の保存場所: 現在のユーザーのレジストリキー Software\会社名\アプリケーション名\セクション名 です。
''' </summary>
Public Class CurrentUserApplicationSection

    Protected strKeyName As String

    Public Sub New(ByVal company As String, ByVal application As String, ByVal section As String)
        ' The parts are not checked for separators, so a part that contains a backslash adds key
        ' levels. For example, company "A\B" gives Software\A\B\application\section.
        strKeyName = "Software\" & company & "\" & application & "\" & section
    End Sub

    ''' <summary>
    ''' 保存されている値を返します。ないときは Nothing です。
    ''' </summary>
    Public Function ReadValue(ByVal name As String) As Object
        ' OpenSubKey opens the key read-only and returns Nothing when it is absent, so reading
        ' never creates the key. A missing key gives Nothing, the same as a missing value.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(strKeyName)
            If key Is Nothing Then Return Nothing
            ' A missing name gives Nothing, and a DWord comes back as an Integer, which is the
            ' type the option classes test for.
            Return key.GetValue(name)
        End Using
    End Function

    ''' <summary>
    ''' 値を保存します（キーがなければ作ります）。
    ''' </summary>
    Public Sub WriteValue(ByVal name As String, ByVal value As Integer)
        ' CreateSubKey opens the key, or creates it and the levels above it, for writing.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(strKeyName)
            ' The value is stored as a DWord so that a later ReadValue returns an Integer.
            key.SetValue(name, value, RegistryValueKind.DWord)
        End Using
    End Sub

End Class
