Partial Class PageSearch
    Inherits net.talnotra.CustomBand.CustomBand

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナのために必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblInfo As net.talnotra.ThemeControl.ThemeLabel
    Friend WithEvents timerTextCheck As System.Windows.Forms.Timer
    Friend WithEvents chkHighLight As net.talnotra.ThemeControl.ThemeCheckBox
    Friend WithEvents cmbSearch As net.talnotra.PageSearch.KeyOperatedComboBox
    Friend WithEvents btnNext As net.talnotra.ThemeControl.ThemeButton
    Friend WithEvents pnlInput As System.Windows.Forms.Panel
    Friend WithEvents mySplitter As System.Windows.Forms.Splitter
    Friend WithEvents btnPrevious As net.talnotra.ThemeControl.ThemeButton
    Friend WithEvents menuitemHelp As System.Windows.Forms.MenuItem
    Friend WithEvents myContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents menuitemClose As System.Windows.Forms.MenuItem
    Friend WithEvents menuitemOption As System.Windows.Forms.MenuItem
    Friend WithEvents ThemeLabel1 As net.talnotra.ThemeControl.ThemeLabel

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.timerTextCheck = New System.Windows.Forms.Timer(Me.components)
        Me.pnlInput = New System.Windows.Forms.Panel
        Me.myContextMenu = New System.Windows.Forms.ContextMenu
        Me.menuitemHelp = New System.Windows.Forms.MenuItem
        Me.menuitemOption = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.menuitemClose = New System.Windows.Forms.MenuItem
        Me.cmbSearch = New net.talnotra.PageSearch.KeyOperatedComboBox
        Me.ThemeLabel1 = New net.talnotra.ThemeControl.ThemeLabel
        Me.mySplitter = New System.Windows.Forms.Splitter
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.lblInfo = New net.talnotra.ThemeControl.ThemeLabel
        Me.chkHighLight = New net.talnotra.ThemeControl.ThemeCheckBox
        Me.btnNext = New net.talnotra.ThemeControl.ThemeButton
        Me.btnPrevious = New net.talnotra.ThemeControl.ThemeButton
        Me.pnlInput.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlInput
        '
        Me.pnlInput.ContextMenu = Me.myContextMenu
        Me.pnlInput.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmbSearch, Me.ThemeLabel1})
        Me.pnlInput.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlInput.Name = "pnlInput"
        Me.pnlInput.Size = New System.Drawing.Size(180, 20)
        Me.pnlInput.TabIndex = 6
        '
        'myContextMenu
        '
        Me.myContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuitemHelp, Me.menuitemOption, Me.MenuItem3, Me.menuitemClose})
        '
        'menuitemHelp
        '
        Me.menuitemHelp.Index = 0
        Me.menuitemHelp.Text = "オンラインヘルプ(&H)"
        '
        'menuitemOption
        '
        Me.menuitemOption.Index = 1
        Me.menuitemOption.Text = "オプション・バージョン情報(&O)..."
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.Text = "-"
        '
        'menuitemClose
        '
        Me.menuitemClose.Index = 3
        Me.menuitemClose.Text = "ツールバーを閉じる(&C)"
        '
        'cmbSearch
        '
        Me.cmbSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSearch.Location = New System.Drawing.Point(36, 0)
        Me.cmbSearch.Name = "cmbSearch"
        Me.cmbSearch.Size = New System.Drawing.Size(144, 20)
        Me.cmbSearch.TabIndex = 8
        '
        'ThemeLabel1
        '
        Me.ThemeLabel1.BackColor = System.Drawing.Color.Transparent
        Me.ThemeLabel1.ContextMenu = Me.myContextMenu
        Me.ThemeLabel1.Location = New System.Drawing.Point(4, 4)
        Me.ThemeLabel1.Name = "ThemeLabel1"
        Me.ThemeLabel1.Size = New System.Drawing.Size(36, 16)
        Me.ThemeLabel1.TabIndex = 7
        Me.ThemeLabel1.Text = "検索:"
        '
        'mySplitter
        '
        Me.mySplitter.Location = New System.Drawing.Point(180, 0)
        Me.mySplitter.MinExtra = 170
        Me.mySplitter.MinSize = 120
        Me.mySplitter.Name = "mySplitter"
        Me.mySplitter.Size = New System.Drawing.Size(6, 20)
        Me.mySplitter.TabIndex = 7
        Me.mySplitter.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.ContextMenu = Me.myContextMenu
        Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblInfo, Me.chkHighLight, Me.btnNext, Me.btnPrevious})
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(186, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(482, 20)
        Me.Panel2.TabIndex = 8
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.ContextMenu = Me.myContextMenu
        Me.lblInfo.Location = New System.Drawing.Point(258, 4)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(216, 12)
        Me.lblInfo.TabIndex = 9
        '
        'chkHighLight
        '
        Me.chkHighLight.BackColor = System.Drawing.Color.Transparent
        Me.chkHighLight.ContextMenu = Me.myContextMenu
        Me.chkHighLight.Location = New System.Drawing.Point(176, 0)
        Me.chkHighLight.Name = "chkHighLight"
        Me.chkHighLight.Size = New System.Drawing.Size(72, 20)
        Me.chkHighLight.TabIndex = 8
        Me.chkHighLight.Text = "強調表示"
        '
        'btnNext
        '
        Me.btnNext.BackColor = System.Drawing.Color.Transparent
        Me.btnNext.ContextMenu = Me.myContextMenu
        Me.btnNext.Location = New System.Drawing.Point(88, 0)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(80, 20)
        Me.btnNext.TabIndex = 7
        Me.btnNext.Text = "次を検索"
        '
        'btnPrevious
        '
        Me.btnPrevious.BackColor = System.Drawing.Color.Transparent
        Me.btnPrevious.ContextMenu = Me.myContextMenu
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(84, 20)
        Me.btnPrevious.TabIndex = 6
        Me.btnPrevious.Text = "前を検索"
        '
        'PageSearch
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel2, Me.mySplitter, Me.pnlInput})
        Me.Name = "PageSearch"
        Me.Size = New System.Drawing.Size(668, 20)
        Me.pnlInput.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
