''' <summary>
''' Option dialog that puts optControlF.Value into chkControlF when it loads. OK writes the checkbox
''' back to optControlF, saves it with SaveSetting, then closes the form.
''' </summary>
Public Class OptionForm

	Public Sub New()
		MyBase.New()

		'この呼び出しは Windows フォーム デザイナーで必要です。
		InitializeComponent()

	End Sub

	Private Sub OptionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		lblCopyright.Text = "Copyright© 2004 Example Author all rights reserved."

		chkControlF.Checked = optControlF.Value

	End Sub

	Private Sub lnklblHomepage_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblHomepage.LinkClicked

		Try
			' Starts the link label's own text as the address; the empty Catch drops any error.
			System.Diagnostics.Process.Start(CType(sender, ThemeControl.ThemeLinkLabel).Text)
		Catch ex As Exception
		End Try

	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

		optControlF.Value = chkControlF.Checked

		optControlF.SaveSetting()

		Me.Close()

	End Sub

End Class
