''' <summary>
''' 整数の設定です。LIMITWAY で指定した制限を超えた値は、制限値に丸めます。
''' </summary>
Public Class IntegerOption

    ''' <summary>
    ''' 制限の方法です。OVER: 制限値を超える値は制限値になります。
    ''' </summary>
    Public Enum LIMITWAY
        ''' <summary>
        ''' This is the only way defined. It caps values from above only, so values below the limit,
        ''' negatives included, pass unchanged.
        ''' </summary>
        OVER
    End Enum

    Protected mySection As CurrentUserApplicationSection
    Protected strName As String
    Protected intValue As Integer
    Protected myLimitWay As LIMITWAY
    ''' <summary>
    ''' This is the upper bound the Value setter applies whenever myLimitWay is OVER.
    ''' </summary>
    Protected intLimit As Integer

    ''' <summary>
    ''' load が True なら、保存されている値を読み込みます（制限は読み込んだ値にもかかります）。
    ''' 保存されていなければ defaultValue のままです。
    ''' </summary>
    Public Sub New(ByVal section As CurrentUserApplicationSection, ByVal name As String, ByVal defaultValue As Integer, _
                   ByVal limitWay As LIMITWAY, ByVal limit As Integer, ByVal load As Boolean)
        mySection = section
        strName = name
        ' The limit fields must be set before the first assignment to Value, because the setter
        ' reads them. Going through Value rather than intValue caps defaultValue too: a default of
        ' 200 with a limit of 100 starts at 100.
        myLimitWay = limitWay
        intLimit = limit
        Value = defaultValue
        If load Then
            Dim stored As Object = mySection.ReadValue(strName)
            ' Only an Integer is accepted, and the setter caps it, so a stored 150 with a limit of
            ' 100 loads as 100. A missing value or one of another type leaves the capped default.
            If TypeOf stored Is Integer Then
                Value = CInt(stored)
            End If
        End If
    End Sub

    Public Property Value() As Integer
        Get
            Return intValue
        End Get
        Set(ByVal value As Integer)
            ' A value equal to the limit is kept. With a limit of 10, 10 stays 10 and 11 becomes
            ' 10.
            If myLimitWay = LIMITWAY.OVER AndAlso value > intLimit Then
                value = intLimit
            End If
            intValue = value
        End Set
    End Property

    ''' <summary>
    ''' Value を保存します。
    ''' </summary>
    Public Sub SaveSetting()
        ' intValue has always passed through the setter, so the value saved never exceeds intLimit
        ' under OVER.
        mySection.WriteValue(strName, intValue)
    End Sub

End Class
