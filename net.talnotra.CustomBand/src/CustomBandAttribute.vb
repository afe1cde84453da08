''' <summary>
''' バンドの名前（ブラウザのメニューに出ます）とヘルプ文字列、エクスプローラバーの種類です。
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Public Class CustomBandAttribute
    Inherits Attribute

    Private strName As String
    Private strHelpText As String
    ''' <summary>
    ''' False unless IsHorizontalExplorerBar:=True is given as a named argument on the attribute, so
    ''' bands register as vertical bars by default.
    ''' </summary>
    Private blnHorizontal As Boolean = False

    ''' <summary>
    ''' Neither argument is checked; name becomes the registry default value and the band title, and
    ''' helpText is written as HelpText.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal helpText As String)
        strName = name
        strHelpText = helpText
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return strName
        End Get
    End Property

    Public ReadOnly Property HelpText() As String
        Get
            Return strHelpText
        End Get
    End Property

    ''' <summary>True なら水平のエクスプローラバー、False なら垂直です。</summary>
    Public Property IsHorizontalExplorerBar() As Boolean
        Get
            Return blnHorizontal
        End Get
        Set(ByVal value As Boolean)
            blnHorizontal = value
        End Set
    End Property

End Class
