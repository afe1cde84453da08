Partial Class OptionForm
	Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナーで生成されたコード "

	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer

	Friend WithEvents lblVersion As ThemeControl.ThemeLabel
	Friend WithEvents ThemeLabel2 As ThemeControl.ThemeLabel
	Friend WithEvents btnOK As ThemeControl.ThemeButton
	Friend WithEvents btnCancel As ThemeControl.ThemeButton
	Friend WithEvents ThemeGroupBox1 As ThemeControl.ThemeGroupBox
	Friend WithEvents ThemeLabel1 As ThemeControl.ThemeLabel
	Friend WithEvents lblCopyright As ThemeControl.ThemeLabel
	Friend WithEvents chkControlF As ThemeControl.ThemeCheckBox
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents lnklblHomepage As ThemeControl.ThemeLinkLabel

	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.lblVersion = New ThemeControl.ThemeLabel
		Me.ThemeLabel2 = New ThemeControl.ThemeLabel
		Me.btnOK = New ThemeControl.ThemeButton
		Me.btnCancel = New ThemeControl.ThemeButton
		Me.ThemeGroupBox1 = New ThemeControl.ThemeGroupBox
		Me.chkControlF = New ThemeControl.ThemeCheckBox
		Me.ThemeLabel1 = New ThemeControl.ThemeLabel
		Me.lblCopyright = New ThemeControl.ThemeLabel
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.lnklblHomepage = New ThemeControl.ThemeLinkLabel
		Me.ThemeGroupBox1.SuspendLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'PictureBox1
		'
		Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
		Me.PictureBox1.TabIndex = 0
		Me.PictureBox1.TabStop = False
		'
		'lblVersion
		'
		Me.lblVersion.Location = New System.Drawing.Point(56, 12)
		Me.lblVersion.Name = "lblVersion"
		Me.lblVersion.Size = New System.Drawing.Size(336, 16)
		Me.lblVersion.TabIndex = 1
		Me.lblVersion.Text = "PageSearch (このページの検索) Version 1.0"
		'
		'lblCopyright
		'
		Me.lblCopyright.Location = New System.Drawing.Point(56, 32)
		Me.lblCopyright.Name = "lblCopyright"
		Me.lblCopyright.Size = New System.Drawing.Size(336, 16)
		Me.lblCopyright.TabIndex = 2
		'
		'lnklblHomepage
		'
		Me.lnklblHomepage.Location = New System.Drawing.Point(56, 52)
		Me.lnklblHomepage.Name = "lnklblHomepage"
		Me.lnklblHomepage.Size = New System.Drawing.Size(336, 16)
		Me.lnklblHomepage.TabIndex = 3
		Me.lnklblHomepage.TabStop = True
		Me.lnklblHomepage.Text = "http://help.example/PageSearch/"
		'
		'ThemeLabel1
		'
		Me.ThemeLabel1.Location = New System.Drawing.Point(12, 80)
		Me.ThemeLabel1.Name = "ThemeLabel1"
		Me.ThemeLabel1.Size = New System.Drawing.Size(380, 16)
		Me.ThemeLabel1.TabIndex = 4
		Me.ThemeLabel1.Text = "表示中のページからキーワードを検索するツールバーです。"
		'
		'ThemeGroupBox1
		'
		Me.ThemeGroupBox1.Controls.Add(Me.ThemeLabel2)
		Me.ThemeGroupBox1.Controls.Add(Me.chkControlF)
		Me.ThemeGroupBox1.Location = New System.Drawing.Point(12, 104)
		Me.ThemeGroupBox1.Name = "ThemeGroupBox1"
		Me.ThemeGroupBox1.Size = New System.Drawing.Size(380, 72)
		Me.ThemeGroupBox1.TabIndex = 5
		Me.ThemeGroupBox1.TabStop = False
		Me.ThemeGroupBox1.Text = "ショートカットキー"
		'
		'ThemeLabel2
		'
		Me.ThemeLabel2.Location = New System.Drawing.Point(12, 20)
		Me.ThemeLabel2.Name = "ThemeLabel2"
		Me.ThemeLabel2.Size = New System.Drawing.Size(356, 16)
		Me.ThemeLabel2.TabIndex = 0
		Me.ThemeLabel2.Text = "Ctrl+Shift+F でツールバーを表示・非表示します。"
		'
		'chkControlF
		'
		Me.chkControlF.Location = New System.Drawing.Point(12, 42)
		Me.chkControlF.Name = "chkControlF"
		Me.chkControlF.Size = New System.Drawing.Size(356, 20)
		Me.chkControlF.TabIndex = 1
		Me.chkControlF.Text = "Ctrl+F でもツールバーを表示・非表示する(&F)"
		'
		'btnOK
		'
		Me.btnOK.Location = New System.Drawing.Point(236, 188)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Size = New System.Drawing.Size(75, 23)
		Me.btnOK.TabIndex = 6
		Me.btnOK.Text = "OK"
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Location = New System.Drawing.Point(317, 188)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(75, 23)
		Me.btnCancel.TabIndex = 7
		Me.btnCancel.Text = "キャンセル"
		'
		'OptionForm
		'
		Me.AcceptButton = Me.btnOK
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(404, 223)
		Me.Controls.Add(Me.PictureBox1)
		Me.Controls.Add(Me.lblVersion)
		Me.Controls.Add(Me.lblCopyright)
		Me.Controls.Add(Me.lnklblHomepage)
		Me.Controls.Add(Me.ThemeLabel1)
		Me.Controls.Add(Me.ThemeGroupBox1)
		Me.Controls.Add(Me.btnOK)
		Me.Controls.Add(Me.btnCancel)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "OptionForm"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "オプション・バージョン情報"
		Me.ThemeGroupBox1.ResumeLayout(False)
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
#End Region

End Class
