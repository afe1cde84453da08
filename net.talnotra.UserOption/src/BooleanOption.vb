''' <summary>
''' ON/OFF の設定です。保存先では 1/0 で保持します。
''' </summary>
Public Class BooleanOption

    ''' <summary>
    ''' Shared with other options; the stored value lives under strName in this section, and it is
    ''' read and written only through ReadValue and WriteValue.
    ''' </summary>
    Protected mySection As CurrentUserApplicationSection
    Protected strName As String
    Protected blnValue As Boolean

    ''' <summary>
    ''' load が True なら、保存されている値を読み込みます。保存されていなければ defaultValue のままです。
    ''' </summary>
    Public Sub New(ByVal section As CurrentUserApplicationSection, ByVal name As String, ByVal defaultValue As Boolean, ByVal load As Boolean)
        mySection = section
        strName = name
        blnValue = defaultValue
        If load Then
            Dim stored As Object = mySection.ReadValue(strName)
            ' Only an Integer (a DWord under the key) is accepted, and any nonzero number gives
            ' True, so a stored 5 reads as True. A missing value, or one of another type such as a
            ' string, keeps defaultValue.
            If TypeOf stored Is Integer Then
                blnValue = CInt(stored) <> 0
            End If
        End If
    End Sub

    Public Property Value() As Boolean
        Get
            Return blnValue
        End Get
        Set(ByVal value As Boolean)
            ' Setting Value only changes the field; nothing is stored until SaveSetting is called.
            blnValue = value
        End Set
    End Property

    ''' <summary>
    ''' Value を保存します。
    ''' </summary>
    Public Sub SaveSetting()
        ' True is stored as 1 and False as 0, written as a DWord.
        mySection.WriteValue(strName, If(blnValue, 1, 0))
    End Sub

End Class
