Imports System.IO
Imports Microsoft.Win32
Imports net.talnotra.CustomBand
Imports net.talnotra.PageSearch
Imports net.talnotra.PageSearchHost
Imports net.talnotra.UserOption

''' <summary>
''' PageSearch: ホスト（ブラウザの役目）がバーを作り、サイトを渡し、stubs/ のブラウザにテストのページを表示します。
''' そのうえでバー自身の入口（キー、ボタン、タイマーの検索、メニュー）を使います。
''' </summary>
<TestFixture()> _
Public Class PageSearchTests

    ''' <summary>
    ''' Registry path under the current user where the bar keeps its options; SaveOptions copies it
    ''' before the fixture runs, RestoreOptions puts it back afterwards, and StoredOption reads it
    ''' after a test changes an option.
    ''' </summary>
    Private Const OPTION_KEY As String = "Software\belbeno Inc.\PageSearch\Option"
    ''' <summary>
    ''' Message code placed in the MSG that Key builds, so TranslateAcceleratorIO sees a key press
    ''' coming from the browser.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100

    ''' <summary>
    ''' Folder for the pages of one test; SetUp makes a new one for each test and TearDown deletes
    ''' it with everything in it.
    ''' </summary>
    Private strFolder As String
    ''' <summary>
    ''' Every window opened through OpenBar is added here, so TearDown can close and dispose all of
    ''' them even when an assertion fails halfway through a test.
    ''' </summary>
    Private myWindows As New List(Of BrowserWindow)
    ''' <summary>
    ''' Option values as they were before the fixture ran; stays empty when the key did not exist.
    ''' </summary>
    Private mySavedOptions As New Dictionary(Of String, Object)

    <OneTimeSetUp()> _
    Public Sub SaveOptions()
        ' OpenSubKey returns Nothing for a missing key, and the snapshot then stays empty.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(OPTION_KEY)
            If Not key Is Nothing Then
                For Each strName As String In key.GetValueNames()
                    mySavedOptions(strName) = key.GetValue(strName)
                Next
            End If
        End Using
    End Sub

    <OneTimeTearDown()> _
    Public Sub RestoreOptions()
        ' The whole key is removed first, so values that exist only because a test wrote them are
        ' gone; False means no error is raised when the key is already absent.
        Registry.CurrentUser.DeleteSubKeyTree(OPTION_KEY, False)
        ' With an empty snapshot the key stays deleted, which matches the state before the fixture
        ' ran.
        If mySavedOptions.Count > 0 Then
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(OPTION_KEY)
                For Each pair As KeyValuePair(Of String, Object) In mySavedOptions
                    ' SetValue without a kind picks the registry type from the .NET type, so an
                    ' Integer read back by GetValue is written again as a DWORD.
                    key.SetValue(pair.Key, pair.Value)
                Next
            End Using
        End If
    End Sub

    <SetUp()> _
    Public Sub SetUp()
        ' Format "N" gives 32 hex digits with no hyphens, so each test gets a folder name no other
        ' run uses.
        strFolder = Path.Combine(Path.GetTempPath(), "PageSearchTests" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        ' Highlighting is switched off before each test, so the True that
        ' HighlightMarksEveryHitAndClearsThemAndIsRemembered leaves behind does not make later
        ' bars start with highlighting.
        OptionOf(Of BooleanOption)("optHighLight").Value = False
    End Sub

    <TearDown()> _
    Public Sub TearDown()
        For Each window As BrowserWindow In myWindows
            window.Close()
            window.Dispose()
        Next
        myWindows.Clear()
        Directory.Delete(strFolder, True)
    End Sub

#Region "テストの手順"

    ''' <summary>テストのページを書きます。</summary>
    Private Function WritePage(ByVal strName As String, ByVal strBody As String) As String
        Dim strPath As String = Path.Combine(strFolder, strName)
        ' Only bare html and body tags wrap the body, so the text offsets asserted by the tests
        ' count from the first character of strBody.
        File.WriteAllText(strPath, "<html><body>" & strBody & "</body></html>")
        Return strPath
    End Function

    ''' <summary>ブラウザのウインドウを開いてページを表示し、表示メニューからバーを表示します。</summary>
    Private Function OpenBar(ByVal strBody As String, Optional ByRef window As BrowserWindow = Nothing) As PageSearch
        ' The window is returned through ByRef for the tests that also need its browser, menu or
        ' fields.
        window = New BrowserWindow
        myWindows.Add(window)
        window.Show()
        ' The window count goes into the file name, so two bars opened in one test load different
        ' files: the first is page1.html, the second page2.html.
        Browser(window).Navigate(WritePage("page" & myWindows.Count & ".html", strBody))
        ' The bar is shown the way a user would show it, through the window's menu item; the
        ' window creates the bar and gives it its site, not the test.
        CType(GetField(window, "menuitemBar"), MenuItem).PerformClick()
        ' Pumps pending messages so the navigation and the bar's layout are done before myBar is
        ' read.
        Application.DoEvents()
        Return CType(GetField(window, "myBar"), PageSearch)
    End Function

    Private Shared Function Browser(ByVal window As BrowserWindow) As SHDocVw.WebBrowserClass
        Return CType(GetField(window, "myBrowser"), SHDocVw.WebBrowserClass)
    End Function

    Private Shared Function Page(ByVal bar As PageSearch) As mshtml.HTMLDocument
        ' Goes through the browser the bar itself holds, not the window's browser, so it only
        ' works while the bar still has its site.
        Return CType(CType(GetField(bar, "myExplorer"), SHDocVw.WebBrowserClass).Document, mshtml.HTMLDocument)
    End Function

    Private Shared Function Control(Of T)(ByVal bar As Object, ByVal strName As String) As T
        ' CType throws when T does not match the field's runtime type.
        Return CType(GetField(bar, strName), T)
    End Function

    Private Shared Function Info(ByVal bar As PageSearch) As String
        Return Control(Of Label)(bar, "lblInfo").Text
    End Function

    Private Shared Function Box(ByVal bar As PageSearch) As KeyOperatedComboBox
        Return Control(Of KeyOperatedComboBox)(bar, "cmbSearch")
    End Function

    ''' <summary>キーワードを入力し、タイマーの検索を動かします。</summary>
    Private Shared Sub Type(ByVal bar As PageSearch, ByVal strKeyword As String)
        ' Setting the text does not search by itself; the search only runs when timerTextCheck
        ' ticks.
        Box(bar).Text = strKeyword
        ' Calls the tick handler directly, so the search finishes before the next assertion
        ' instead of waiting for the timer interval.
        CallProtected(bar, "timerTextCheck_Tick", Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>ブラウザがバーに渡すキー（WM_KEYDOWN）。</summary>
    Private Shared Function Key(ByVal bar As PageSearch, ByVal vk As Keys) As Integer
        ' Only message and wParam are filled in and the other MSG fields stay zero; the tests read
        ' a return of 0 as a key the bar handled and 1 as a key left to the browser.
        Dim msg As New MSG
        msg.message = WM_KEYDOWN
        msg.wParam = vk
        Return CType(bar, IInputObject).TranslateAcceleratorIO(msg)
    End Function

    ''' <summary>OptionModule の設定。</summary>
    Private Shared Function OptionOf(Of T)(ByVal strName As String) As T
        ' Looks up OptionModule by its full name in the bar's assembly and reads its Shared field
        ' by reflection, so the tests get the same option object the bar uses.
        Return CType(GetType(PageSearch).Assembly.GetType("net.talnotra.PageSearch.OptionModule").GetField(strName).GetValue(Nothing), T)
    End Function

    Private Shared Function StoredOption(ByVal strName As String) As Object
        ' Expects the key to exist; when OpenSubKey returns Nothing, the GetValue call throws.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(OPTION_KEY)
            ' Returns the raw registry value, which is why Boolean options are compared with the
            ' integers 1 and 0.
            Return key.GetValue(strName)
        End Using
    End Function

#End Region

    ' JOBS 1: ブラウザのメニューからバーを表示・非表示し、バーはブラウザに付いて離れる
    <Test()> _
    Public Sub MenuShowsAndHidesTheBarThatAttachesToTheBrowser()
        Dim window As BrowserWindow = Nothing
        Dim bar As PageSearch = OpenBar("text", window)
        Dim menuitemBar As MenuItem = CType(GetField(window, "menuitemBar"), MenuItem)
        ' The menu text carries the access key after the ampersand and the shortcut after a tab.
        Assert.AreEqual("このページの検索(&I)" & ControlChars.Tab & "Ctrl+Shift+F", menuitemBar.Text)
        Assert.IsTrue(bar.Visible)
        Assert.AreSame(Browser(window), GetField(bar, "myExplorer"))
        Assert.AreSame(bar, PageSearch.GetBarFromExplorer(Browser(window)))
        ' The keyword timer runs only while the bar has a site.
        Assert.IsTrue(CType(GetField(bar, "timerTextCheck"), Timer).Enabled)
        ' Each click of the same menu item switches the bar's visibility: first off, then on
        ' again.
        menuitemBar.PerformClick()
        Assert.IsFalse(bar.Visible)
        menuitemBar.PerformClick()
        Assert.IsTrue(bar.Visible)

        ' Clearing the site detaches the bar: it can no longer be found from its browser, it drops
        ' its browser reference and it stops the timer.
        CType(bar, IObjectWithSite).SetSite(Nothing)
        Assert.IsNull(PageSearch.GetBarFromExplorer(Browser(window)))
        Assert.IsNull(GetField(bar, "myExplorer"))
        Assert.IsFalse(CType(GetField(bar, "timerTextCheck"), Timer).Enabled)
    End Sub

    ' JOBS 2: 入力しながら検索する
    <Test()> _
    Public Sub TypingSearchesAndSelectsTheFirstHit()
        Dim bar As PageSearch = OpenBar("one apple, two Apples, three APPLE")
        Type(bar, "apple")
        Assert.AreEqual("1 件目 (全 3 件)", Info(bar))
        ' "one " takes offsets 0 to 3, so the first "apple" starts at 4 and is 5 characters long;
        ' "Apples" and "APPLE" also count toward the 3 hits, so case is ignored.
        Assert.AreEqual(4, Page(bar).SelectionStart)
        Assert.AreEqual(5, Page(bar).SelectionLength)
        ' The page scrolls to the start of the selected hit.
        Assert.AreEqual(4, Page(bar).ScrollPosition)
        Assert.IsTrue(Control(Of Button)(bar, "btnNext").Enabled)

        ' A keyword with no hits shows the not-found text and disables both buttons.
        Type(bar, "pear")
        Assert.AreEqual("キーワードが見つかりません", Info(bar))
        Assert.IsFalse(Control(Of Button)(bar, "btnNext").Enabled)
        Assert.IsFalse(Control(Of Button)(bar, "btnPrevious").Enabled)

        ' A search with hits comes first, so the whitespace-only keyword that follows must clear
        ' the previous result and the info text rather than keep them.
        Type(bar, "apple")
        Type(bar, "  ")
        Assert.AreEqual("", Info(bar))
        Assert.IsFalse(Control(Of Button)(bar, "btnNext").Enabled)
    End Sub

    ' JOBS 3: 次を検索・前を検索、F3、最後まで検索したとき、履歴への追加
    <Test()> _
    Public Sub NextAndPreviousWalkTheHitsAndStopAtTheEnds()
        ' In "a-x a-x a" the hits are at offsets 0, 4 and 8, and Type selects the first one.
        Dim bar As PageSearch = OpenBar("a-x a-x a")
        Dim btnNext As Button = Control(Of Button)(bar, "btnNext")
        Dim btnPrevious As Button = Control(Of Button)(bar, "btnPrevious")
        Type(bar, "a")
        btnNext.PerformClick()
        Assert.AreEqual("2 件目 (全 3 件)", Info(bar))
        Assert.AreEqual(4, Page(bar).SelectionStart)
        ' F3 acts like Next, and the bar reports it as handled with 0.
        Assert.AreEqual(0, Key(bar, Keys.F3))
        Assert.AreEqual("3 件目 (全 3 件)", Info(bar))
        btnNext.PerformClick()
        ' Next on the last hit does not wrap: the info says the search reached the end and the
        ' selection stays at 8.
        Assert.AreEqual("最後まで検索しました (全 3 件)", Info(bar))
        Assert.AreEqual(8, Page(bar).SelectionStart)
        btnPrevious.PerformClick()
        Assert.AreEqual("2 件目 (全 3 件)", Info(bar))
        btnPrevious.PerformClick()
        ' Previous from the first hit also stops, so the selection stays at offset 0.
        btnPrevious.PerformClick()
        Assert.AreEqual("最後まで検索しました (全 3 件)", Info(bar))
        Assert.AreEqual(0, Page(bar).SelectionStart)
        ' The keyword is in the history once, however many times Next and Previous were used.
        Assert.AreEqual(New Object() {"a"}, Box(bar).Items.Cast(Of Object)().ToArray())
    End Sub

    ' JOBS 4: すべてのヒットを強調表示し、解除する。選択は記憶される
    <Test()> _
    Public Sub HighlightMarksEveryHitAndClearsThemAndIsRemembered()
        ' "cat" is at offsets 0, 8 and 16 and "dog" is at 4 and 12.
        Dim bar As PageSearch = OpenBar("cat dog cat dog cat")
        Dim chkHighLight As CheckBox = Control(Of CheckBox)(bar, "chkHighLight")
        Type(bar, "cat")
        ' F2 switches the highlight check box, and the bar reports the key as handled.
        Assert.AreEqual(0, Key(bar, Keys.F2))
        Assert.IsTrue(chkHighLight.Checked)
        Assert.AreEqual(New Integer() {0, 8, 16}, Page(bar).Marks.Select(Function(mark) mark.Start).ToArray())
        Assert.AreEqual(Color.Yellow.ToArgb(), Page(bar).Marks(0).BackColor.ToArgb())
        ' Checking the box writes 1 at once under HighLight.
        Assert.AreEqual(1, StoredOption("HighLight"))
        ' キーワードを変えると、前のキーワードの強調は消えて新しいキーワードに付く
        Type(bar, "dog")
        Assert.AreEqual(New Integer() {4, 12}, Page(bar).Marks.Select(Function(mark) mark.Start).ToArray())
        ' A keyword with no hits removes the old marks and adds none.
        Type(bar, "bird")
        Assert.AreEqual(0, Page(bar).Marks.Count)
        Type(bar, "dog")
        ' Unchecking removes the marks from the page and writes 0.
        chkHighLight.Checked = False
        Assert.AreEqual(0, Page(bar).Marks.Count)
        Assert.AreEqual(0, StoredOption("HighLight"))
        ' 次に作るバーは記憶された選択で始まる
        OptionOf(Of BooleanOption)("optHighLight").Value = True
        Assert.IsTrue(Control(Of CheckBox)(OpenBar("x"), "chkHighLight").Checked)
    End Sub

    ' JOBS 5: キーワードの履歴（新しい順、最大 10 件、上下キーで選ぶと検索）
    <Test()> _
    Public Sub HistoryKeepsTenNewestFirstAndUpDownSearchIt()
        ' With single spaces the keywords start at 0, 3, 6 … 24 for k1 to k9, at 27 for k10, at 31
        ' for k11 and at 35 for k12.
        Dim bar As PageSearch = OpenBar("k1 k2 k3 k4 k5 k6 k7 k8 k9 k10 k11 k12")
        For i As Integer = 1 To 12
            CallProtected(bar, "AddHistory", "k" & i)
        Next
        ' "k5" is already in the list, so it is neither added again nor moved to the top; the
        ' empty string that follows is ignored.
        CallProtected(bar, "AddHistory", "k5")
        CallProtected(bar, "AddHistory", "")
        Dim items() As Object = Box(bar).Items.Cast(Of Object)().ToArray()
        ' Only the ten newest of the twelve are kept, newest first, so k1 and k2 have dropped out.
        Assert.AreEqual(New Object() {"k12", "k11", "k10", "k9", "k8", "k7", "k6", "k5", "k4", "k3"}, items)

        ' Down takes the first history item, puts it in the box and searches it at once, selecting
        ' "k12" at 35.
        Assert.AreEqual(0, Key(bar, Keys.Down))
        Assert.AreEqual("k12", Box(bar).Text)
        Assert.AreEqual("1 件目 (全 1 件)", Info(bar))
        Assert.AreEqual(35, Page(bar).SelectionStart)
        Key(bar, Keys.Down)
        Assert.AreEqual("k11", Box(bar).Text)
        ' The next Down takes "k11", which starts at 31.
        Assert.AreEqual(31, Page(bar).SelectionStart)
        Key(bar, Keys.Up)
        Assert.AreEqual("k12", Box(bar).Text)
        For i As Integer = 1 To 12
            ' Down is pressed more times than there are items, and the selection stops at the last
            ' item "k3" without wrapping.
            Key(bar, Keys.Down)
        Next
        Assert.AreEqual("k3", Box(bar).Text)
    End Sub

    ' JOBS 6: キーワード欄の編集キーはバー自身が処理する
    <Test()> _
    Public Sub EditingKeysAreDoneByTheBar()
        Dim bar As PageSearch = OpenBar("x")
        Dim keyBox As KeyOperatedComboBox = Box(bar)
        ' The bar edits the box through its own key handling: Back at caret 6 removes "f"; Home,
        ' Right, Delete then remove "b"; End and Left leave the caret at 4 minus 1.
        keyBox.Text = "abcdef"
        keyBox.SelectionStart = 6
        Assert.AreEqual(0, Key(bar, Keys.Back))
        Assert.AreEqual("abcde", keyBox.Text)
        Key(bar, Keys.Home)
        Key(bar, Keys.Right)
        Key(bar, Keys.Delete)
        Assert.AreEqual("acde", keyBox.Text)
        Key(bar, Keys.End)
        Key(bar, Keys.Left)
        Assert.AreEqual(3, keyBox.SelectionStart)
    End Sub

    <Test()> _
    Public Sub DeleteAndBackspaceFollowTheirRules()
        ' The first flag acts like Shift and the second like Ctrl, as the selection and word tests
        ' below show.
        Dim keyBox As KeyOperatedComboBox = Box(OpenBar("x"))
        keyBox.Text = "abc"
        keyBox.SelectionStart = 3
        ' Delete at the end of the text does nothing.
        CallProtected(keyBox, "OnDeleteDown", False, False)
        Assert.AreEqual("abc", keyBox.Text)
        keyBox.SelectionStart = 1
        ' With the first flag set and no selection, Delete removes nothing.
        CallProtected(keyBox, "OnDeleteDown", True, False)
        Assert.AreEqual("abc", keyBox.Text)
        ' With the second flag set, Backspace removes nothing.
        CallProtected(keyBox, "OnBackSpaceDown", False, True)
        Assert.AreEqual("abc", keyBox.Text)
        ' A plain Backspace at caret 1 removes "a" and leaves the caret at 0; at 0 it does
        ' nothing.
        CallProtected(keyBox, "OnBackSpaceDown", False, False)
        Assert.AreEqual("bc", keyBox.Text)
        Assert.AreEqual(0, keyBox.SelectionStart)
        CallProtected(keyBox, "OnBackSpaceDown", False, False)
        Assert.AreEqual("bc", keyBox.Text)
        keyBox.Text = "abcdef"
        keyBox.Select(1, 3)
        ' When text is selected, Delete removes the selection even with the first flag set: "bcd"
        ' goes and "aef" remains.
        CallProtected(keyBox, "OnDeleteDown", True, False)
        Assert.AreEqual("aef", keyBox.Text)
        keyBox.Select(0, 2)
        ' Backspace with "ae" selected removes the selection, not a single character.
        CallProtected(keyBox, "OnBackSpaceDown", False, False)
        Assert.AreEqual("f", keyBox.Text)
    End Sub

    <Test()> _
    Public Sub ShiftHomeEndAndArrowsExtendTheSelectionFromTheCaret()
        Dim keyBox As KeyOperatedComboBox = Box(OpenBar("x"))
        keyBox.Text = "abcdef"
        keyBox.SelectionStart = 2
        ' The anchor stays at 2 while the caret moves to 4, which gives start 2 and length 2.
        CallProtected(keyBox, "OnRightDown", True, False)
        CallProtected(keyBox, "OnRightDown", True, False)
        Assert.AreEqual({2, 2}, {keyBox.SelectionStart, keyBox.SelectionLength})
        ' Shift+Home puts the caret at 0, left of the anchor, so the selection becomes 0 to 2.
        CallProtected(keyBox, "OnHomeDown", True, False)
        Assert.AreEqual({0, 2}, {keyBox.SelectionStart, keyBox.SelectionLength})
        ' キャレットは先頭: Shift+Right は選択を左から縮め、Shift+End は元の端から末尾まで
        CallProtected(keyBox, "OnRightDown", True, False)
        Assert.AreEqual({1, 1}, {keyBox.SelectionStart, keyBox.SelectionLength})
        CallProtected(keyBox, "OnEndDown", True, False)
        Assert.AreEqual({2, 4}, {keyBox.SelectionStart, keyBox.SelectionLength})
        ' From caret 6 with the anchor at 2, Shift+Left gives 2 to 5.
        CallProtected(keyBox, "OnLeftDown", True, False)
        Assert.AreEqual({2, 3}, {keyBox.SelectionStart, keyBox.SelectionLength})
        ' A plain Left moves one character left of the caret at 5 to 4; it does not jump to the
        ' start of the selection.
        CallProtected(keyBox, "OnLeftDown", False, False)
        Assert.AreEqual({4, 0}, {keyBox.SelectionStart, keyBox.SelectionLength})
        CallProtected(keyBox, "OnHomeDown", False, False)
        Assert.AreEqual({0, 0}, {keyBox.SelectionStart, keyBox.SelectionLength})
        ' Shift+Left at offset 0 stays at 0 with nothing selected.
        CallProtected(keyBox, "OnLeftDown", True, False)
        Assert.AreEqual({0, 0}, {keyBox.SelectionStart, keyBox.SelectionLength})
        CallProtected(keyBox, "OnEndDown", False, False)
        Assert.AreEqual({6, 0}, {keyBox.SelectionStart, keyBox.SelectionLength})
    End Sub

    <Test()> _
    Public Sub CtrlArrowsStepByWordsOverJapaneseAndLatin()
        Dim keyBox As KeyOperatedComboBox = Box(OpenBar("x"))
        ' Offsets: "abc" is 0 to 2, the space is 3, the three kanji are 4, 5 and 6, "def" is 7 to
        ' 9, the space is 10 and "ghi" is 11 to 13, so the text is 14 long.
        keyBox.Text = "abc 日本語def ghi"
        keyBox.SelectionStart = 0
        Dim stops As New List(Of Integer)
        For i As Integer = 1 To 6
            CallProtected(keyBox, "OnRightDown", False, True)
            stops.Add(keyBox.SelectionStart)
        Next
        ' Each kanji is a stop of its own, the change from kanji to "def" is a stop at 7, a
        ' following space belongs to the word before it (giving 4 and 11), and the last stop is
        ' the end at 14.
        Assert.AreEqual(New Integer() {4, 5, 6, 7, 11, 14}, stops.ToArray())
        stops.Clear()
        For i As Integer = 1 To 6
            CallProtected(keyBox, "OnLeftDown", False, True)
            stops.Add(keyBox.SelectionStart)
        Next
        ' Going left from 14 reaches the same stops in reverse order, down to 0.
        Assert.AreEqual(New Integer() {11, 7, 6, 5, 4, 0}, stops.ToArray())
        ' Ctrl+Shift は語単位で選択する
        keyBox.SelectionStart = 0
        ' Ctrl with Shift selects from 0 to the next word stop at 4, which includes the space.
        CallProtected(keyBox, "OnRightDown", True, True)
        Assert.AreEqual("abc ", keyBox.SelectedText)
    End Sub

    ' JOBS 7: Tab / F6 でバーのコントロール間を移動し、Escape でバーを閉じる
    <Test()> _
    Public Sub TabMovesBetweenTheBarsControlsAndEscapeClosesIt()
        Dim bar As PageSearch = OpenBar("a a")
        Type(bar, "a")
        Box(bar).Focus()
        ' Each of Tab and F6 must move focus to a different control and be reported as handled.
        Dim first As Control = bar.ActiveControl
        Assert.AreEqual(0, Key(bar, Keys.Tab))
        Assert.AreNotSame(first, bar.ActiveControl)
        Dim second As Control = bar.ActiveControl
        Assert.AreEqual(0, Key(bar, Keys.F6))
        Assert.AreNotSame(second, bar.ActiveControl)
        ' A plain letter returns 1, so the browser still gets it.
        Assert.AreEqual(1, Key(bar, Keys.A))
        ' Escape is handled by the bar and hides it.
        Assert.AreEqual(0, Key(bar, Keys.Escape))
        Assert.IsFalse(bar.Visible)
    End Sub

    ' JOBS 8: フレームのヒットも数え、別ドメインのフレームは注意を出す
    <Test()> _
    Public Sub FramesAreSearchedAndAnotherDomainGivesTheNote()
        ' The frame page is written first so that the iframe in the main page can load it.
        WritePage("frame.html", "frame hit, hit")
        Dim bar As PageSearch = OpenBar("main hit <iframe src=""frame.html""></iframe>")
        Type(bar, "hit")
        Assert.AreEqual("1 件目 (全 2 件)", Info(bar))
        Dim frame As mshtml.HTMLDocument = CType(Page(bar).frames.item(0), mshtml.HTMLWindow2Class).document
        ' The selected hit is in the frame's document at 6, just after "frame ", and the main page
        ' has no selection.
        Assert.AreEqual(6, frame.SelectionStart)
        Assert.AreEqual(0, Page(bar).SelectionLength)

        ' A second iframe points at a different domain.
        bar = OpenBar("main hit <iframe src=""frame.html""></iframe><iframe src=""http://other.example/""></iframe>")
        Type(bar, "hit")
        Assert.AreEqual("1 件目 (全 3 件)", Info(bar))
        ' Turning on highlighting with the foreign frame present shows the note about frames from
        ' other domains in the info label.
        Control(Of CheckBox)(bar, "chkHighLight").Checked = True
        Assert.AreEqual("（※ドメインの異なるフレームにはアクセス出来ません）", Info(bar))
        Assert.AreEqual(1, Page(bar).Marks.Count)
    End Sub

    ' JOBS 9: 読み込みが終わったページを検索し直す
    <Test()> _
    Public Sub ALoadedPageIsSearchedAgain()
        Dim window As BrowserWindow = Nothing
        Dim bar As PageSearch = OpenBar("key", window)
        Type(bar, "key")
        Control(Of CheckBox)(bar, "chkHighLight").Checked = True
        ' A newly loaded page is searched again with the current keyword, so with highlighting on
        ' "key and key" gets 2 marks.
        Browser(window).Navigate(WritePage("next.html", "key and key"))
        Assert.AreEqual(2, Page(bar).Marks.Count)
        ' A loaded page without the keyword shows the not-found text and disables Next.
        Browser(window).Navigate(WritePage("none.html", "nothing"))
        Assert.AreEqual("キーワードが見つかりません", Info(bar))
        Assert.IsFalse(Control(Of Button)(bar, "btnNext").Enabled)
    End Sub

    ' JOBS 10: コンテキストメニュー（オンラインヘルプ、オプション、ツールバーを閉じる）
    <Test()> _
    Public Sub ContextMenuOpensHelpOptionsAndClosesTheBar()
        Dim window As BrowserWindow = Nothing
        Dim bar As PageSearch = OpenBar("x", window)
        Control(Of MenuItem)(bar, "menuitemHelp").PerformClick()
        ' The help item opens its page in the bar's own browser, and the window title starts with
        ' that address.
        Assert.AreEqual("http://help.example/OnlineHelp/PageSearch/", Browser(window).LocationURL)
        StringAssert.StartsWith("http://help.example/OnlineHelp/PageSearch/", window.Text)

        ' オプションのダイアログが開いたら、中身を確かめてキャンセルで閉じる
        Dim dialog As OptionForm = Nothing
        Dim intControls As Integer = 0
        ' Every 50 ms the timer looks for a visible OptionForm, records how many controls it has
        ' and presses Cancel, so the menu click below can return with the dialog closed.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   dialog = Application.OpenForms.OfType(Of OptionForm)().FirstOrDefault()
                                   If Not dialog Is Nothing AndAlso dialog.Visible Then
                                       timer.Stop()
                                       intControls = dialog.Controls.Count + Control(Of GroupBox)(dialog, "ThemeGroupBox1").Controls.Count
                                       Control(Of Button)(dialog, "btnCancel").PerformClick()
                                   End If
                               End Sub
        timer.Start()
        Control(Of MenuItem)(bar, "menuitemOption").PerformClick()
        Assert.IsNotNull(dialog)
        Assert.AreEqual(DialogResult.Cancel, dialog.DialogResult)
        StringAssert.StartsWith("Copyright", Control(Of Label)(dialog, "lblCopyright").Text)
        ' The count is the controls placed directly on the dialog plus those inside
        ' ThemeGroupBox1.
        Assert.AreEqual(10, intControls)

        Control(Of MenuItem)(bar, "menuitemClose").PerformClick()
        Assert.IsFalse(bar.Visible)
    End Sub

    <Test()> _
    Public Sub OptionFormSavesCtrlFOnOkAndCancelLeavesIt()
        ' The option starts False, so the dialog must open with the box unchecked.
        OptionOf(Of BooleanOption)("optControlF").Value = False
        Dim dialog As New OptionForm
        dialog.Show()
        Assert.IsFalse(Control(Of CheckBox)(dialog, "chkControlF").Checked)
        Control(Of CheckBox)(dialog, "chkControlF").Checked = True
        ' Cancel throws away the check, and the first dialog is closed before the second one is
        ' made.
        Control(Of Button)(dialog, "btnCancel").PerformClick()
        dialog.Close()
        Assert.IsFalse(OptionOf(Of BooleanOption)("optControlF").Value)

        dialog = New OptionForm
        dialog.Show()
        Control(Of CheckBox)(dialog, "chkControlF").Checked = True
        ' OK saves the check to the option, writes 1 under ControlF and hides the dialog.
        Control(Of Button)(dialog, "btnOK").PerformClick()
        Assert.IsTrue(OptionOf(Of BooleanOption)("optControlF").Value)
        Assert.AreEqual(1, StoredOption("ControlF"))
        Assert.IsFalse(dialog.Visible)
        ' OK and Cancel are the accept and cancel buttons, so Enter and Escape reach them.
        Assert.AreSame(Control(Of Button)(dialog, "btnOK"), dialog.AcceptButton)
        Assert.AreSame(Control(Of Button)(dialog, "btnCancel"), dialog.CancelButton)
    End Sub

    ' JOBS 11: スプリッターでキーワード欄の幅を変え、幅は記憶される
    <Test()> _
    Public Sub SplitterWidthIsSavedAndUsedByTheNextBar()
        Dim bar As PageSearch = OpenBar("x")
        Dim splitter As Splitter = Control(Of Splitter)(bar, "mySplitter")
        ' The panel width is set directly, and PerformLayout moves the splitter to the panel's new
        ' edge.
        Control(Of Panel)(bar, "pnlInput").Width = 150
        bar.PerformLayout()
        ' Calls the move handler with the splitter's current left edge as the split position, and
        ' the handler stores the panel width of 150.
        CallProtected(bar, "mySplitter_SplitterMoved", splitter, New SplitterEventArgs(0, 0, splitter.Left, 0))
        Assert.AreEqual(150, StoredOption("InputWidth"))
        ' A new bar reads the stored width when it is created.
        Assert.AreEqual(150, Control(Of Panel)(OpenBar("y"), "pnlInput").Width)
    End Sub

    ' JOBS 13: 登録（バーとブラウザヘルパーオブジェクト）
    <Test()> _
    Public Sub RegistrationWritesAndRemovesTheKeys()
        ' The class key is named after the type's GUID in brace format "B".
        Dim strBar As String = "CLSID\" & GetType(PageSearch).GUID.ToString("B")
        CustomBand.RegisterBand(GetType(PageSearch))
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(strBar)
            ' The key's default value is the same text as the menu item.
            Assert.AreEqual("このページの検索(&I)" & ControlChars.Tab & "Ctrl+Shift+F", key.GetValue(""))
            Assert.AreEqual("このページの検索を行います", key.GetValue("HelpText"))
            ' Exactly one of these two category subkeys is written.
            Assert.IsNotNull(key.OpenSubKey("Implemented Categories\{00021494-0000-0000-C000-000000000046}"))
            Assert.IsNull(key.OpenSubKey("Implemented Categories\{00021493-0000-0000-C000-000000000046}"))
        End Using
        ' Unregistering removes the whole class key.
        CustomBand.UnregisterBand(GetType(PageSearch))
        Assert.IsNull(Registry.ClassesRoot.OpenSubKey(strBar))
        ' CustomBandAttribute のないクラスは登録しない
        CustomBand.RegisterBand(GetType(ShortcutKeyHook))
        Assert.IsNull(Registry.ClassesRoot.OpenSubKey("CLSID\" & GetType(ShortcutKeyHook).GUID.ToString("B")))

        Dim strBHO As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Browser Helper Objects\" & GetType(ShortcutKeyHook).GUID.ToString("B")
        ShortcutKeyHook.Register(GetType(ShortcutKeyHook))
        Assert.IsNotNull(Registry.LocalMachine.OpenSubKey(strBHO))
        ShortcutKeyHook.UnRegister(GetType(ShortcutKeyHook))
        Assert.IsNull(Registry.LocalMachine.OpenSubKey(strBHO))
        ' Unregistering a second time, after the key is gone, must not throw.
        ShortcutKeyHook.UnRegister(GetType(ShortcutKeyHook))
    End Sub

    ' JOBS 14: 表示されるバーは一度に 1 つ。バーはブラウザやスレッドから見つかる
    <Test()> _
    Public Sub OnlyOneBarIsShownAndBarsAreFoundByBrowserAndThread()
        Dim windowA As BrowserWindow = Nothing
        Dim windowB As BrowserWindow = Nothing
        Dim barA As PageSearch = OpenBar("a", windowA)
        Dim barB As PageSearch = OpenBar("b", windowB)
        ' Opening the second bar does not hide the first, since neither was shown through
        ' ShowBrowserBar.
        Assert.IsTrue(barA.Visible AndAlso barB.Visible)
        Assert.AreSame(barB, PageSearch.GetBarFromExplorer(Browser(windowB)))
        ' A browser that never had a bar gives Nothing.
        Assert.IsNull(PageSearch.GetBarFromExplorer(New SHDocVw.WebBrowserClass))
        Assert.IsNotNull(PageSearch.GetBarFromThreadID(WindowsHook.GetCurrentThreadId()))
        ' Only a thread that has a bar gives one back; the next thread id is taken to be a thread
        ' without a bar.
        Assert.IsNull(PageSearch.GetBarFromThreadID(WindowsHook.GetCurrentThreadId() + 1))

        ' Showing one bar through ShowBrowserBar hides the other, so only one is visible at a
        ' time.
        PageSearch.ShowBrowserBar(True, Browser(windowB))
        Assert.IsFalse(barA.Visible)
        Assert.IsTrue(barB.Visible)
        PageSearch.ShowBrowserBar(True, Browser(windowA))
        Assert.IsTrue(barA.Visible)
        Assert.IsFalse(barB.Visible)
        ' Hides the bar so the next test does not start with it showing.
        PageSearch.ShowBrowserBar(False, Nothing)
    End Sub

    ' JOBS 15: 永続化の応答
    <Test()> _
    Public Sub PersistenceAnswers()
        ' A bar with no site and no window, created only to check its answers.
        Dim bar As New PageSearch
        Dim classID As Guid
        Assert.AreEqual(0, CType(bar, IPersist).GetClassID(classID))
        Assert.AreEqual(GetType(PageSearch).GUID, classID)
        Dim stream As IPersistStream = bar
        ' IsDirty returns 1, not 0, so the host is told there is nothing to save.
        Assert.AreEqual(1, stream.IsDirty())
        ' Load and Save accept a null stream and succeed, so the bar keeps no state in the stream.
        Assert.AreEqual(0, stream.Load(Nothing))
        Assert.AreEqual(0, stream.Save(Nothing, True))
        ' GetSizeMax answers with a failure code, since the high bit of the value is set.
        Assert.AreEqual(&H80004001, stream.GetSizeMax(0UL))
        ' Disposed here, because no window owns this bar.
        bar.Dispose()
    End Sub

    ' CustomBand: フォーカスの通知がサイトに届き、バンドの情報を答える
    <Test()> _
    Public Sub FocusIsNotifiedToTheSiteAndBandInfoAnswers()
        Dim window As BrowserWindow = Nothing
        Dim bar As PageSearch = OpenBar("x", window)
        ' The bar's focus event reaches the host through its site and sets the window's
        ' blnBarFocus flag.
        CallProtected(bar, "control_GotFocus", Nothing, EventArgs.Empty)
        Assert.IsTrue(CBool(GetField(window, "blnBarFocus")))
        CallProtected(bar, "NotifyExplorerLostFocus")
        Assert.IsFalse(CBool(GetField(window, "blnBarFocus")))

        Dim info As New DESKBANDINFO
        ' One bit beyond the lower five is also requested.
        info.dwMask = &H1F Or &H40
        CType(bar, IDeskBand).GetBandInfo(0, 0, info)
        Assert.AreEqual("このページの検索(&I)" & ControlChars.Tab & "Ctrl+Shift+F", info.wszTitle)
        ' The size reported to the host is the bar's own size.
        Assert.AreEqual(bar.Height, info.ptActual.y)
        Assert.AreEqual(bar.Width, info.ptActual.x)
        ' The mask comes back as &H1F, so the bar clears the extra bit it did not fill in.
        Assert.AreEqual(&H1F, info.dwMask)
        Dim hwnd As IntPtr
        CType(bar, IOleWindow).GetWindow(hwnd)
        Assert.AreEqual(bar.Handle, hwnd)
        Dim site As Object = Nothing
        ' GetSite returns the window that gave the bar its site; Guid.Empty is passed as the
        ' interface id.
        CType(bar, IObjectWithSite).GetSite(Guid.Empty, site)
        Assert.AreSame(window, site)
    End Sub

End Class
