''' <summary>
''' ThemeControl のサンプル: 各コントロールを 1 つずつ並べたフォームです。
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Each control is created when its field is initialised, before the constructor body runs, and
    ''' WithEvents lets the Handles clauses below attach as soon as the field is assigned.
    ''' </summary>
    Friend WithEvents myButton As New ThemeButton
    Friend WithEvents myCheckBox As New ThemeCheckBox
    Friend WithEvents myComboBox As New ThemeComboBox
    Friend WithEvents myGroupBox As New ThemeGroupBox
    Friend WithEvents myRadioButton1 As New ThemeRadioButton
    Friend WithEvents myRadioButton2 As New ThemeRadioButton
    Friend WithEvents myLabel As New ThemeLabel
    Friend WithEvents myLinkLabel As New ThemeLinkLabel
    Friend WithEvents myListBox As New ThemeListBox
    Friend WithEvents myTextBox As New ThemeTextBox
    Friend WithEvents myToolBar As New ThemeToolBar
    Friend WithEvents myTrackBar As New ThemeTrackBar

    Public Sub New()
        Me.Text = "ThemeControl サンプル"
        Me.ClientSize = New Size(420, 330)

        ' Add with a string creates a plain button with that text, and the separator and toggle
        ' button are added as ToolBarButton objects so their Style can be set.
        myToolBar.Buttons.Add("新規")
        myToolBar.Buttons.Add("開く")
        myToolBar.Buttons.Add(New ToolBarButton With {.Style = ToolBarButtonStyle.Separator})
        myToolBar.Buttons.Add(New ToolBarButton("強調") With {.Style = ToolBarButtonStyle.ToggleButton})
        myToolBar.ButtonSize = New Size(48, 22)
        myToolBar.TextAlign = ToolBarTextAlign.Right

        ' Content starts at y 44 to leave room for the toolbar, which docks at the top by default.
        myButton.SetBounds(12, 44, 90, 24)
        myButton.Text = "ボタン"
        myCheckBox.SetBounds(12, 76, 120, 20)
        myCheckBox.Text = "チェック"
        myComboBox.SetBounds(12, 104, 150, 21)
        myComboBox.Items.AddRange(New Object() {"りんご", "みかん", "ぶどう"})
        myTextBox.SetBounds(12, 134, 150, 21)
        myTextBox.Text = "テキスト"
        myLabel.SetBounds(12, 164, 150, 16)
        myLabel.Text = "ラベル"
        myLinkLabel.SetBounds(12, 186, 150, 16)
        myLinkLabel.Text = "リンクラベル"
        myListBox.SetBounds(12, 208, 150, 60)
        myListBox.Items.AddRange(New Object() {"項目 1", "項目 2", "項目 3"})
        myTrackBar.SetBounds(12, 276, 200, 40)
        ' Minimum stays at its default of 0, so the values run from 0 to 10.
        myTrackBar.Maximum = 10

        myGroupBox.SetBounds(200, 44, 200, 90)
        myGroupBox.Text = "グループ"
        myRadioButton1.SetBounds(12, 22, 150, 20)
        myRadioButton1.Text = "ラジオ 1"
        myRadioButton1.Checked = True
        myRadioButton2.SetBounds(12, 50, 150, 20)
        myRadioButton2.Text = "ラジオ 2"
        ' Putting both radio buttons in one container makes them mutually exclusive, so checking
        ' either one unchecks the other.
        myGroupBox.Controls.AddRange(New Control() {myRadioButton1, myRadioButton2})

        Me.Controls.AddRange(New Control() {myToolBar, myButton, myCheckBox, myComboBox, myTextBox, _
            myLabel, myLinkLabel, myListBox, myTrackBar, myGroupBox})
    End Sub

    ''' <summary>
    ''' 操作の結果をラベルに表示します。
    ''' </summary>
    Private Sub ShowResult(ByVal strResult As String)
        ' Every handler below reports through this method, so the label doubles as the demo's
        ' output area.
        myLabel.Text = strResult
    End Sub

    Private Sub myButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles myButton.Click
        ShowResult("ボタンが押されました")
    End Sub

    Private Sub myCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myCheckBox.CheckedChanged
        ' The & operator turns the Boolean into True or False text.
        ShowResult("チェック: " & myCheckBox.Checked)
    End Sub

    Private Sub myComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myComboBox.SelectedIndexChanged
        ShowResult("選択: " & myComboBox.Text)
    End Sub

    Private Sub myTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myTextBox.TextChanged
        ShowResult("入力: " & myTextBox.Text)
    End Sub

    Private Sub myTrackBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myTrackBar.ValueChanged
        ShowResult("値: " & myTrackBar.Value)
    End Sub

    Private Sub myRadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myRadioButton2.CheckedChanged
        ' Since the buttons are exclusive, this one handler fires on both switches: choosing radio
        ' 1 reports False here.
        ShowResult("ラジオ 2: " & myRadioButton2.Checked)
    End Sub

    Private Sub myToolBar_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles myToolBar.ButtonClick
        ShowResult("ツールバー: " & e.Button.Text)
    End Sub

    Private Sub myListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myListBox.SelectedIndexChanged
        ' When nothing is selected, SelectedItem is Nothing and only the prefix is shown.
        ShowResult("リスト: " & CStr(myListBox.SelectedItem))
    End Sub

    Private Sub myLinkLabel_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles myLinkLabel.LinkClicked
        ShowResult("リンクがクリックされました")
    End Sub

    <STAThread()> _
    Public Shared Sub Main()
        ' Must run before any control is created, which is why it precedes New ExampleForm.
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm)
    End Sub
End Class
