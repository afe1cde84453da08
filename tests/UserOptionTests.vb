Imports Microsoft.Win32
Imports net.talnotra.UserOption

''' <summary>
''' net.talnotra.UserOption: 設定の保存と読み込み（Mono のレジストリはホームの下にあります）。
''' </summary>
<TestFixture()> _
Public Class UserOptionTests

    ''' <summary>
    ''' Key name under Software for the test data; SetUp and TearDown delete its whole tree, so each
    ''' test starts empty and leaves nothing behind.
    ''' </summary>
    Private Const COMPANY As String = "nettalnotra Tests"

    Private mySection As CurrentUserApplicationSection

    <SetUp()> _
    Public Sub SetUp()
        ' Passing False means a missing key raises no exception, so the first run works too.
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & COMPANY, False)
        mySection = New CurrentUserApplicationSection(COMPANY, "UserOption", "Option")
    End Sub

    <TearDown()> _
    Public Sub TearDown()
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & COMPANY, False)
    End Sub

    <Test()> _
    Public Sub SavedValueIsReadByANewOptionAndTheDefaultStandsOtherwise()
        Dim flag As New BooleanOption(mySection, "Flag", False, True)
        ' Default 120 with an OVER limit of 180; the final True loads any stored value.
        Dim width As New IntegerOption(mySection, "Width", 120, IntegerOption.LIMITWAY.OVER, 180, True)
        Assert.IsFalse(flag.Value)
        Assert.AreEqual(120, width.Value)

        flag.Value = True
        flag.SaveSetting()
        width.Value = 150
        width.SaveSetting()
        ' A fresh option object reads what SaveSetting wrote, not its default.
        Assert.IsTrue(New BooleanOption(mySection, "Flag", False, True).Value)
        Assert.AreEqual(150, New IntegerOption(mySection, "Width", 120, IntegerOption.LIMITWAY.OVER, 180, True).Value)
        ' The Boolean True is stored as the integer 1.
        Assert.AreEqual(1, Registry.CurrentUser.OpenSubKey("Software\" & COMPANY & "\UserOption\Option").GetValue("Flag"))
        ' 読み込まない指定なら既定値のまま
        Assert.IsFalse(New BooleanOption(mySection, "Flag", False, False).Value)
        ' With the final False, the stored 150 is ignored and the default 120 stays.
        Assert.AreEqual(120, New IntegerOption(mySection, "Width", 120, IntegerOption.LIMITWAY.OVER, 180, False).Value)
    End Sub

    <Test()> _
    Public Sub OverLimitHoldsSetAndStoredValuesAtTheLimit()
        Dim width As New IntegerOption(mySection, "Width", 120, IntegerOption.LIMITWAY.OVER, 180, True)
        ' 181 is over the limit and is held at 180; 10 passes unchanged.
        width.Value = 181
        Assert.AreEqual(180, width.Value)
        width.Value = 10
        Assert.AreEqual(10, width.Value)
        ' 500 is written directly to the registry, and loading also holds it at 180.
        Registry.CurrentUser.CreateSubKey("Software\" & COMPANY & "\UserOption\Option").SetValue("Width", 500, RegistryValueKind.DWord)
        Assert.AreEqual(180, New IntegerOption(mySection, "Width", 120, IntegerOption.LIMITWAY.OVER, 180, True).Value)
    End Sub

End Class
