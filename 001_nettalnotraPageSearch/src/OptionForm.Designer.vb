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
#End Region

End Class
