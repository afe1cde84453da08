' Runs a horizontal browser bar that finds a typed keyword in the page shown in the attached
' browser, selects and scrolls to one hit at a time, and can colour every hit. The keyword reaches
' ExecuteSearch from a text-polling timer, the Next/Previous buttons, F3, the highlight checkbox,
' a history pick or a finished page load. ExecuteSearch clears the previous marks and then calls
' the recursive FindText, and both work through the shared fields intFind, intFindThis,
' blnFindThis, strFind and blnMark. A shared table maps each attached browser to its bar, so
' ShowBrowserBar can hide the other bars and a bar can be looked up by browser or thread. The
' persistence members return fixed results.
Imports System
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Runtime.InteropServices
Imports SHDocVw
Imports mshtml
Imports net.talnotra.CustomBand
Imports net.talnotra.ThemeControl
''' <summary>
''' This GUID is what GetClassID reports, and ShowBrowserBar passes the same value as a literal
''' string, so the two must be changed together.
''' </summary>
<GuidAttribute("2071727D-F248-47ae-BB2F-B814545F05A1"), CustomBandAttribute("このページの検索(&I)" + ControlChars.Tab + "Ctrl+Shift+F", "このページの検索を行います", IsHorizontalExplorerBar:=True)> _
Public Class PageSearch
    Implements IPersistStream, IPersist
    Protected Enum WindowsMessage
        WM_KEYDOWN = &H100
        WM_CHAR = &H102
    End Enum

    ''' <summary>
    ''' Keyed by the bar's browser object and filled in OnExplorerAttached and OnExplorerDetaching;
    ''' single calls are synchronized, while enumeration goes through the copy made by GetBars.
    ''' </summary>
    Protected Shared bars As Hashtable = Hashtable.Synchronized(New Hashtable)
    ''' <summary>
    ''' AddHistory keeps at most this many keywords in the combo box.
    ''' </summary>
    Protected Const HISTORY_MAX As Integer = 10
    Dim WithEvents myInternetExplorer As SHDocVw.WebBrowser
    ''' <summary>
    ''' 1-based number of the hit that is currently selected; 0 means none, so the next forward
    ''' search selects hit 1.
    ''' </summary>
    Dim intFind As Integer = 0
    ''' <summary>
    ''' Running count of hits in the current FindText pass, carried across frames; ExecuteSearch
    ''' resets it before each pass.
    ''' </summary>
    Dim intFindThis As Integer = 0
    ''' <summary>
    ''' Set once the target hit of this pass is selected, so any later hits are only counted and
    ''' coloured.
    ''' </summary>
    Dim blnFindThis As Boolean = False
    Dim strFind As String = "" ' 現在表示している検索条件
    Dim blnMark As Boolean = False ' マーキングしているキーワード
    Dim WithEvents myThemePaint As ThemeControlPaint = New ThemeControlPaint
    ''' <summary>
    ''' Thread that attached the bar; GetBarFromThreadID matches against it.
    ''' </summary>
    Protected threadID As Integer

    <DllImport("user32.dll", EntryPoint:="SendMessage")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As UInteger, ByVal lParam As UInteger) As Integer
    End Function

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Reads the class's own GuidAttribute, so the CLSID is declared in one place.
    ''' </summary>
    Public Function GetClassID(ByRef pClassID As Guid) As Integer Implements IPersist.GetClassID
        Dim attr As Attribute = Attribute.GetCustomAttribute(GetType(PageSearch), GetType(GuidAttribute))
        pClassID = New Guid(CType(attr, GuidAttribute).Value)
        Return 0
    End Function
    ''' <summary>
    ''' このメソッドは呼び出されません。IPersistStream インターフェースの実装のために必要です。
    ''' </summary>
    Public Function GetSizeMax(ByRef pcbSize As ULong) As Integer Implements IPersistStream.GetSizeMax
        Const E_NOTIMPL As Integer = &H80004001
        Return E_NOTIMPL
    End Function

    ''' <summary>
    ''' Returns 1 (S_FALSE), which reports the object as having no unsaved changes.
    ''' </summary>
    Public Function IsDirty() As Integer Implements IPersistStream.IsDirty
        Return 1
    End Function

    ''' <summary>
    ''' このメソッドは呼び出されません。常に成功を返します。 
    ''' </summary>
    Public Function Load(ByVal pStm As Object) As Integer Implements IPersistStream.Load
        '成功
        Return 0
    End Function

    ' IPersistStream
    ''' <summary>
    ''' このメソッドは呼び出されません。常に成功を返します。 
    ''' </summary>
    Public Function Save(ByVal pStm As Object, ByVal fClearDirty As Boolean) As Integer Implements IPersistStream.Save
        '成功
        Return 0
    End Function

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        If Me.DesignMode OrElse (Not myThemePaint.ThemeSupported) Then
            MyBase.OnPaintBackground(pevent)

            Exit Sub
        End If

        ' Paints the parent's themed background so the bar blends into the toolbar area.
        myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, New Rectangle(0, 0, Me.Width, Me.Height))
    End Sub


    ''' <summary>
    ''' Returns S_OK when the bar has consumed the key and S_FALSE to let the browser handle it;
    ''' only WM_KEYDOWN is examined, so WM_CHAR and every other message fall through to S_FALSE.
    ''' </summary>
    Public Overrides Function TranslateAcceleratorIO(ByRef msg As net.talnotra.CustomBand.MSG) As Integer
        Const S_OK As Integer = 0
        Const S_FALSE As Integer = 1
        Dim VKCode As Integer = msg.wParam
        Select Case msg.message
            Case WindowsMessage.WM_KEYDOWN
                Select Case VKCode
                    Case Keys.Tab, Keys.F6
                        '優先的にタブ移動
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                            ' With Ctrl held, Tab and F6 are left to the browser.
                            Return S_FALSE
                        End If
                        'Shift のみの場合は前のコントロールへ
                        If Me.SelectNextControl(Me.ActiveControl, Not (Control.ModifierKeys = Keys.Shift), True, True, True) Then
                            Return S_OK
                        End If
                    Case Keys.F3
                        ' Any combination that includes Shift searches backward.
                        Dim forward As Boolean = Not ((Control.ModifierKeys And Keys.Shift) = Keys.Shift)
                        ' Forced so that pressing F3 again on the same text moves to the next hit
                        ' instead of returning early.
                        Me.ExecuteSearch(True, forward, True)
                        'キー操作での履歴登録
                        Me.AddHistory(cmbSearch.Text.Trim())
                        Return S_OK
                    Case Keys.F2
                        chkHighLight.Checked = Not chkHighLight.Checked
                        Return S_OK
                    ' Editing and navigation keys are passed to the combo box, because otherwise
                    ' the browser would act on them.
                    Case Keys.Delete, Keys.Back, Keys.Home, Keys.End, Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown
                        'コンボボックスにもキーダウン
                        cmbSearch.OperateKeyDown(VKCode)
                        Return S_OK
                    Case Keys.Escape
                        ' Escape hides the bar only for this bar's own browser.
                        ShowBrowserBar(False, Me.myExplorer)
                        Return S_OK
                End Select
        End Select
        Return S_FALSE
    End Function


    Public Overrides Sub UIActivateIO(ByVal fActivate As Integer, ByRef Msg As net.talnotra.CustomBand.MSG)
        MyBase.UIActivateIO(fActivate, Msg)
        If CBool(fActivate) Then
            cmbSearch.Focus()
        End If
    End Sub

    Private Sub control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHighLight.GotFocus, btnPrevious.GotFocus, btnNext.GotFocus, cmbSearch.GotFocus
        Me.NotifyExplorerGotFocus()
    End Sub

    ''' <summary>
    ''' LostFocus also fires when focus moves between the bar's own controls, so the explorer is
    ''' told only once focus leaves the whole bar.
    ''' </summary>
    Private Sub control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSearch.LostFocus, btnPrevious.LostFocus, btnNext.LostFocus, chkHighLight.LostFocus
        If Not Me.ContainsFocus Then
            Me.NotifyExplorerLostFocus()
        End If
    End Sub

    ''' <summary>
    ''' SelectAndScroll False only counts and colours the hits without moving the selection.
    ''' Example: intFind=2 and Forward, so the hit with number 3 is selected and the label shows it
    ''' as hit 3 of N. There is no wrap-around: past the last hit, intFind stays unchanged and the
    ''' label reports that the search reached the end.
    ''' </summary>
    Private Sub ExecuteSearch(ByVal SelectAndScroll As Boolean, Optional ByVal Forward As Boolean = True, Optional ByVal Forced As Boolean = False)
        '初期化
        lblInfo.Text = ""
        Dim doc As mshtml.HTMLDocument
        '検索処理
        Dim lastFind As String = strFind
        ' strFind is updated even when no browser is attached, so the timer will not fire again
        ' for the same text.
        strFind = cmbSearch.Text.Trim()
        If Not Me.myExplorer Is Nothing Then
            ' Unless Forced, unchanged text causes no work.
            If Not Forced And strFind.Equals(lastFind) Then
                '文字列に変化ないので、検索せず
                Exit Sub
            End If
            ' Reading the document can throw, for example on a page that is not HTML; the buttons
            ' are then disabled.
            Try
                'ドキュメント取得
                doc = myExplorer.Document
            Catch ex As Exception
                '表示なし
                lblInfo.Text = "Webページで使用してください"
                btnNext.Enabled = False
                btnPrevious.Enabled = False
                Exit Sub
            End Try
            '前回の強調表示を解除
            If Not lastFind.Equals("") Then
                ' Marks from the old keyword must be cleared with that same keyword before the new
                ' one is searched, or the old colouring stays on the page.
                If blnMark Then
                    FindText(doc, lastFind, False, True, BackgroundChangeType.Clear)
                    blnMark = False
                End If
            End If
            '検索文字列、検索フラグをクリア
            If Not strFind.Equals("") Then
                ' Resets the per-pass counters so hit numbering starts at 1 across all frames.
                intFindThis = 0
                blnFindThis = False
                Dim bgType As BackgroundChangeType = BackgroundChangeType.NotChange
                If chkHighLight.Checked Then
                    bgType = BackgroundChangeType.Mark
                End If
                If FindText(doc, strFind, SelectAndScroll, Forward, bgType) Then
                    If SelectAndScroll Then
                        If blnFindThis Then
                            lblInfo.Text = intFind & " 件目 (全 " & intFindThis & " 件)"
                        Else
                            lblInfo.Text = "最後まで検索しました (全 " & intFindThis & " 件)"
                        End If
                    End If
                    ' Set whenever a hit is found, even without marking, so the next search always
                    ' runs a clear pass.
                    blnMark = True
                    btnNext.Enabled = True
                    btnPrevious.Enabled = True
                Else
                    lblInfo.Text = "キーワードが見つかりません"
                    btnNext.Enabled = False
                    btnPrevious.Enabled = False
                    If blnMark Then
                        FindText(doc, lastFind, False, True, BackgroundChangeType.Clear)
                        blnMark = False
                    End If
                End If
            Else
                ' For an empty keyword any old marks were already cleared above, so only the
                ' buttons need disabling.
                btnNext.Enabled = False
                btnPrevious.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Tells FindText what to do with the background of each hit.
    ''' </summary>
    Public Enum BackgroundChangeType
        NotChange
        Mark
        Clear
    End Enum

    ''' <summary>
    ''' Searches each frame's document recursively and skips the outer body when frames exist. A
    ''' frame that throws, for example one from another domain, resets frameFind so the outer body
    ''' is searched as well. Returns True if any searched document had a hit.
    ''' </summary>
    Private Function FindText(ByVal doc As mshtml.HTMLDocument, ByVal text As String, _
                ByVal SelectAndScroll As Boolean, Optional ByVal Forward As Boolean = True, _
                Optional ByVal BackgroundChange As BackgroundChangeType = BackgroundChangeType.NotChange) As Boolean
        Dim Find As Boolean = False
        ' フレームが見つかった場合に設定する値
        Dim frameFind As Boolean = False
        '入れ子になった場合
        If doc.frames.length > 0 Then
            frameFind = True
            Dim frames As IHTMLFramesCollection2 = doc.frames
            For i As Integer = 0 To frames.length - 1
                Try
                    If FindText(CType(frames.item(i), HTMLWindow2Class).document, text, SelectAndScroll, Forward, BackgroundChange) Then
                        Find = True
                    End If
                Catch ex As Exception
                    lblInfo.Text = "（※ドメインの異なるフレームにはアクセス出来ません）"
                    frameFind = False
                End Try
            Next
        End If
        If Not frameFind Then '開始
            Try
                Dim objBody As HTMLBody = doc.body
                Dim sr As IHTMLTxtRange = objBody.createTextRange()
                ' findText searches from the start of the range to its end; collapse(False) below
                ' moves the range past the current hit so the loop advances instead of finding the
                ' same hit again.
                While sr.findText(text)
                    intFindThis = intFindThis + 1
                    If SelectAndScroll Then
                        If Not blnFindThis Then
                            ' まだkeywordを見つけていない場合
                            If ((Forward And intFind + 1 = intFindThis) OrElse (Not Forward And intFind - 1 = intFindThis)) Then
                                lblInfo.Text = CStr(intFind)
                                intFind = intFindThis
                                blnFindThis = True
                                sr.select()
                                sr.scrollIntoView(True)
                            End If
                        End If
                    End If
                    Select Case BackgroundChange
                        Case BackgroundChangeType.Mark
                            sr.execCommand("BackColor", False, "Yellow")
                        Case BackgroundChangeType.Clear
                            ' The clear pass writes this value over hits that were marked earlier
                            ' with the same keyword.
                            sr.execCommand("BackColor", False, "#00FFFFFF")
                    End Select
                    sr.collapse(False)
                    Find = True
                End While
                sr = Nothing
                objBody = Nothing
            Catch ex As Exception
                lblInfo.Text = "（※ドメインの異なるフレームにはアクセス出来ません）"
            End Try
            GC.Collect()
        End If
        Return Find
    End Function

    Private Sub PageSearch_ExplorerAttached(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ExplorerAttached
        ' Assigning the WithEvents field hooks DocumentComplete, and the timer begins polling the
        ' keyword text.
        myInternetExplorer = myExplorer
        timerTextCheck.Enabled = True
    End Sub

    Private Sub PageSearch_ExplorerDetaching(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ExplorerDetaching
        ' The timer is stopped first, so it cannot search after the browser reference is dropped.
        timerTextCheck.Enabled = False
        myInternetExplorer = Nothing
    End Sub

    Private Sub myInternetExplorer_NavigateComplete2(ByVal pDisp As Object, ByRef URL As Object)

    End Sub


    Private Sub timerTextCheck_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerTextCheck.Tick
        ' Typed changes restart at the first hit; because strFind differs here, the unforced call
        ' goes on to search.
        If Not strFind.Equals(cmbSearch.Text.Trim()) Then
            intFind = 0
            ExecuteSearch(True)
        End If

    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ' Forced so that the same keyword advances to the next hit.
        ExecuteSearch(True, True, True)
        'ボタンの場合も履歴追加
        Me.AddHistory(cmbSearch.Text.Trim())
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        ExecuteSearch(True, False, True)
        'ボタンの場合も履歴追加
        Me.AddHistory(cmbSearch.Text.Trim())
    End Sub

    Private Sub chkHighLight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHighLight.CheckedChanged
        ' Re-runs without moving the selection, so the hits are recoloured or cleared to match the
        ' checkbox.
        ExecuteSearch(False, True, True)
        '設定を記録
        optHighLight.Value = chkHighLight.Checked
        optHighLight.SaveSetting()
    End Sub

    Private Sub myInternetExplorer_DocumentComplete(ByVal pDisp As Object, ByRef URL As Object) Handles myInternetExplorer.DocumentComplete
        '再構成されたページを検索
        intFind = 0
        ExecuteSearch(False, True, True)
    End Sub

    Private Sub PageSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'ボタンを無効化
        btnNext.Enabled = False
        btnPrevious.Enabled = False
        ' 設定反映
        pnlInput.Width = optInputWidth.Value
        chkHighLight.Checked = optHighLight.Value
    End Sub


    Private Sub cmbSearch_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSearch.SelectedIndexChanged
        ' Picking a history item starts again from the first hit.
        intFind = 0
        Dim basetext As String = cmbSearch.SelectedItem.ToString
        ExecuteSearch(True)
    End Sub

    'キーワードの履歴を登録（余った場合の削除に注意）
    Protected Sub AddHistory(ByVal text As String)
        If Not text Is Nothing Then
            If text.Equals("") Then
                Return
            Else
                If Not cmbSearch.Items.Contains(text) Then
                    If cmbSearch.Items.Count >= HISTORY_MAX Then
                        cmbSearch.Items.RemoveAt(cmbSearch.Items.Count - 1)
                    End If
                    cmbSearch.Items.Insert(0, text)
                End If
            End If
        End If
    End Sub

    Public Shared Function GetBarFromThreadID(ByVal threadID As Integer) As PageSearch
        ' Scans a snapshot and returns the first bar with a matching thread, or Nothing if there
        ' is none.
        For Each bar As PageSearch In GetBars()
            If bar.threadID = threadID Then
                Return bar
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' The bars are copied under the table's lock, so a bar attached or detached on another thread
    ''' does not break an enumeration.
    ''' </summary>
    Protected Shared Function GetBars() As ArrayList
        SyncLock bars.SyncRoot
            Return New ArrayList(bars.Values)
        End SyncLock
    End Function

    <CLSCompliant(False)> _
    Public Shared Function GetBarFromExplorer(ByVal explorer As SHDocVw.WebBrowserClass) As PageSearch
        Dim bar As PageSearch = Nothing
        ' Returns Nothing when the browser is not registered or the lookup throws.
        Try
            If bars.Contains(explorer) Then
                bar = CType(bars(explorer), PageSearch)
            End If
        Catch ex As Exception
        End Try
        Return bar
    End Function

    ''' <summary>
    ''' When showing, it first hides every other visible registered bar through that bar's own
    ''' browser, then switches this bar on or off by CLSID. A Nothing explorer does nothing, and the
    ''' recursive hide call never enters the show branch.
    ''' </summary>
    Public Shared Sub ShowBrowserBar(ByVal show As Boolean, ByVal explorer As SHDocVw.WebBrowserClass)
        If Not explorer Is Nothing Then
            Dim bar As PageSearch = GetBarFromExplorer(explorer)
            Dim CLSID As Object = "{2071727D-F248-47ae-BB2F-B814545F05A1}"
            If show Then
                '表示させる場合、他をすべて隠す
                For Each otherbar As PageSearch In GetBars()
                    '一旦、隠す
                    If otherbar.Visible Then
                        If Not otherbar Is bar Then
                            ShowBrowserBar(False, otherbar.myExplorer)
                        End If
                    End If
                Next
            End If
            ' Boxed to Object because the COM call takes the state by reference as a variant.
            Dim State As Object = show
            explorer.ShowBrowserBar(CLSID, State)
        End If
    End Sub

    Protected Overrides Sub OnExplorerAttached(ByVal ea As System.EventArgs)
        MyBase.OnExplorerAttached(ea)
        ' デスクバンドを登録する
        bars(Me.myExplorer) = Me
        threadID = WindowsHook.GetCurrentThreadId()
    End Sub

    Protected Overrides Sub OnExplorerDetaching(ByVal ea As System.EventArgs)
        MyBase.OnExplorerDetaching(ea)
        ' デスクバンドの登録を解除する
        bars.Remove(Me.myExplorer)
    End Sub

    Private Sub menuitemHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemHelp.Click
        ' Opens help in the attached browser; if that throws, the shell is asked to open the
        ' address, and a failure there is ignored.
        Dim helpurl As String = "http://help.example/OnlineHelp/PageSearch/"
        Try
            If Not myExplorer Is Nothing Then
                myExplorer.Navigate(helpurl)
            End If
        Catch ex As Exception
            Try
                Process.Start(helpurl)
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    Private Sub menuitemOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemOption.Click
        Dim frmOption As New OptionForm
        frmOption.ShowDialog()
        ' A dialog shown with ShowDialog is not disposed on close, so it is disposed here.
        frmOption.Dispose()
    End Sub

    Private Sub menuitemClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemClose.Click
        ShowBrowserBar(False, myExplorer)
    End Sub

    Private Sub mySplitter_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles mySplitter.SplitterMoved
        ' The splitter's left edge is saved as the input width that PageSearch_Load restores.
        optInputWidth.Value = mySplitter.Left
        optInputWidth.SaveSetting()
    End Sub
End Class
