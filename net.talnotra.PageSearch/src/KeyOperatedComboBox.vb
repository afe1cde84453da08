' Re-implements caret and selection editing for a themed combo box, so that keys fed in through
' OperateKeyDown move the caret, extend the selection and delete text. OperateKeyDown sends each
' key to one handler and then raises KeyDown with the modifier bits added. The handlers share
' intCaret, the caret's end of the selection. CheckCaret resyncs intCaret from SelectionStart and
' SelectionLength after edits or mouse selections, which the TextChanged, MouseDown and MouseUp
' handlers flag. Handlers finish with MoveCaret, which places the native caret when it belongs at
' the selection's left end.
Imports System.Text
Imports System.Runtime.InteropServices
Imports net.talnotra.ThemeControl

Public Class KeyOperatedComboBox

	Inherits ThemeComboBox

	''' <summary>
	''' Caret index within Text, at either end of the selection, since SelectionStart alone cannot
	''' tell which end holds the caret.
	''' </summary>
	Protected intCaret As Integer = 0
	''' <summary>
	''' Set by text changes and mouse presses so that the next CheckCaret rebuilds intCaret.
	''' </summary>
	Protected blnEdited As Boolean = False

#Region "API宣言(WindowsMessage)"

	<DllImport("user32.dll", CharSet:=CharSet.Auto)> _
	Protected Shared Function SendMessage(ByVal handle As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
	End Function

	Private Enum WindowsMessage
		EM_POSFROMCHAR = &HD6
	End Enum

	' カレットを移動させる関数
	<DllImport("user32.dll", CharSet:=CharSet.Auto)> _
	Protected Shared Function SetCaretPos(ByVal x As Integer, ByVal y As Integer) As Integer
	End Function

	' コンボボックス内の編集可能領域のウインドウハンドルを求める関数
	Declare Function FindWindowEx Lib "user32" _
	(ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, _
	ByVal lpszClass As String, ByVal lpszWindow As IntPtr) As IntPtr

#End Region

	''' <summary>
	''' Mono の ComboBox は自身の KeyDown ハンドラーでも上下キーの選択を動かします。OperateKeyDown は
	''' 自分で動かしてから KeyDown を起こすので、そのハンドラーは外します（Windows にはありません）。
	''' </summary>
	Public Sub New()
		' With throwOnBindFailure False, this yields Nothing when no instance method named
		' OnKeyDownCB matches, so the removal is skipped.
		Dim monoKeyDown As [Delegate] = [Delegate].CreateDelegate(GetType(KeyEventHandler), Me, "OnKeyDownCB", False, False)
		If Not monoKeyDown Is Nothing Then
			RemoveHandler Me.KeyDown, CType(monoKeyDown, KeyEventHandler)
		End If
	End Sub

	''' <summary>
	''' Mouse X at press, compared at release to detect a leftward drag.
	''' </summary>
	Private intX As Integer
	Private blnMouse As Boolean = False
	Private blnLeft As Boolean = False

	Public Sub OperateKeyDown(ByVal key As Keys)

		Dim intKey As Integer = key
		' Modifiers come from the live keyboard state, not from the key argument.
		Dim bShift As Boolean = ((System.Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift)
		Dim bControl As Boolean = ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control)

		If bShift Then
			intKey = intKey Or Keys.Shift
		End If
		If bControl Then
			intKey = intKey Or Keys.Control
		End If

		Select Case key

			Case Keys.Delete
				Me.OnDeleteDown(bShift, bControl)

			Case Keys.Back
				Me.OnBackSpaceDown(bShift, bControl)

			Case Keys.Left
				Me.OnLeftDown(bShift, bControl)

			Case Keys.Home
				Me.OnHomeDown(bShift, bControl)

			Case Keys.End
				Me.OnEndDown(bShift, bControl)

			Case Keys.Right
				Me.OnRightDown(bShift, bControl)

			Case Keys.Up, Keys.PageUp
				Me.OnUpDown(bShift, bControl)

			Case Keys.Down, Keys.PageDown
				Me.OnDownDown(bShift, bControl)

		End Select

		' KeyDown is raised after the edit, so listeners see the updated text; for example, Left
		' with Shift held arrives as Keys.Left Or Keys.Shift.
		Me.OnKeyDown(New KeyEventArgs(intKey))

	End Sub

	Protected Sub OnDeleteDown(ByVal shift As Boolean, ByVal control As Boolean)

		If Me.SelectionLength > 0 Then
			Me.SelectedText = ""
		Else
			' Shift+Delete with no selection does nothing.
			If shift Then
				Exit Sub
			End If
			Dim pos As Integer = Me.SelectionStart
			Dim str As String = Me.Text
			Dim pstr As String = ""

			' At the end of the text nothing follows the caret, so only the prefix is kept.
			If pos < str.Length Then
				pstr = str.Substring(pos + 1)
			End If
			Me.Text = str.Substring(0, pos) & pstr
			Me.SelectionStart = pos
		End If

	End Sub

	Protected Sub OnBackSpaceDown(ByVal shift As Boolean, ByVal control As Boolean)

		' Ctrl+Backspace is ignored.
		If control Then
			Exit Sub
		End If
		If Me.SelectionLength > 0 Then
			Me.SelectedText = ""
		Else
			Dim pos As Integer = Me.SelectionStart
			If pos > 0 Then
				Dim str As String = Me.Text
				' Example: "abc" with the caret at 2 becomes "ac" with the caret at 1.
				Me.Text = str.Substring(0, pos - 1) & str.Substring(pos)
				Me.SelectionStart = pos - 1
			End If
		End If

	End Sub

	Protected Sub CheckCaret()

		' After a mouse drag, the caret is at the start for a leftward drag and otherwise at the
		' end; after a text edit it is at SelectionStart.
		If blnEdited Then
			Try
				If blnMouse Then
					If blnLeft Then
						intCaret = Me.SelectionStart
					Else
						intCaret = Me.SelectionStart + Me.SelectionLength
					End If
				Else
					intCaret = Me.SelectionStart
				End If
			Catch ex As Exception
				intCaret = Me.SelectionStart
			End Try
			blnEdited = False
			blnMouse = False
		End If

	End Sub

	Protected Sub OnHomeDown(ByVal shift As Boolean, ByVal control As Boolean)

		CheckCaret()

		Dim pos As Integer = Me.SelectionStart
		Dim len As Integer = Me.SelectionLength

		If Not shift Then
			pos = 0
			len = 0
			intCaret = 0
		Else
			' Shift+Home selects from 0 to the anchor end; for example, pos 3, len 2 with the
			' caret at 5 gives start 0, length 3.
			If pos < intCaret Then
				len = pos
				pos = 0
				intCaret = 0
			Else
				len = pos + len
				pos = 0
				intCaret = 0
			End If
		End If

		Me.SelectionStart = pos
		Me.SelectionLength = len

		Me.MoveCaret(intCaret, pos, len)

	End Sub

	Protected Sub OnEndDown(ByVal shift As Boolean, ByVal control As Boolean)

		CheckCaret()

		Dim pos As Integer = Me.SelectionStart
		Dim len As Integer = Me.SelectionLength

		If Not shift Then
			pos = Me.Text.Length
			len = 0
			intCaret = pos
		Else
			' If the caret is at the end, the start is the anchor; otherwise the end is. Example:
			' text of 10, pos 2, len 3, caret 2 gives start 5, length 5, caret 10.
			If pos < intCaret Then
				len = Me.Text.Length - pos
				intCaret = pos + len
			Else
				pos = pos + len
				len = Me.Text.Length - pos
				intCaret = Me.Text.Length
			End If
		End If
		Me.SelectionStart = pos
		Me.SelectionLength = len

		Me.MoveCaret(intCaret, pos, len)

	End Sub

	''' <summary>
	''' Character classes that decide where Ctrl+Left and Ctrl+Right stop.
	''' </summary>
	Protected Enum CharaType
		None
		Space
		Narrow
		Wide
	End Enum

	Protected Function GetCharaType(ByVal text As String) As CharaType

		If (text Is Nothing) OrElse text.Equals("") Then
			Return CharaType.None
		End If

		If text.Equals(" ") Then
			Return CharaType.Space
		End If

		Try
			' A character is Narrow when it encodes to one Shift_JIS byte and Wide otherwise; if
			' the encoding is unavailable, everything counts as Narrow.
			Dim enc As Encoding = Encoding.GetEncoding("Shift_JIS")

			If enc.GetByteCount(text) = 1 Then
				Return CharaType.Narrow
			Else
				Return CharaType.Wide
			End If
		Catch ex As Exception
			Return CharaType.Narrow
		End Try

	End Function

	Protected Sub OnLeftDown(ByVal shift As Boolean, ByVal control As Boolean)

		If control Then

			CheckCaret()

			If intCaret <= 1 Then
				MoveLeft(shift)
				Exit Sub
			End If

			' Class of the character just left of the caret.
			Dim from As CharaType = GetCharaType(Me.Text.Substring(intCaret - 1, 1))
			Dim hs, hn As Boolean
			hs = False
			hn = False
			Dim hw As Boolean
			hw = False

			' From a space, it skips spaces and then one run of Narrow or Wide, stopping at a
			' space or a class change. From Narrow, it stops before any Wide or space. From Wide,
			' it takes one step.
			Do
				Me.MoveLeft(shift)
				If intCaret = 0 Then
					Exit Do
				End If
				Dim tox As CharaType = GetCharaType(Me.Text.Substring(intCaret - 1, 1))
				Select Case from
					Case CharaType.Space
						Select Case tox
							Case CharaType.Narrow
								If hw Then
									Exit Do
								End If
								hs = True
								hn = True
							Case CharaType.Wide
								If hn Then
									Exit Do
								End If
								hs = True
								hw = True
							Case CharaType.Space
								If hs Then
									Exit Do
								End If
						End Select
					Case CharaType.Narrow
						Select Case tox
							Case CharaType.Wide
								Exit Do
							Case CharaType.Space
								Exit Do
							Case CharaType.Narrow
						End Select
					Case CharaType.Wide
						Exit Do
					Case Else
						Exit Do
				End Select
			Loop

		Else
			Me.MoveLeft(shift)
		End If

	End Sub

	Protected Sub MoveLeft(ByVal shift As Boolean)

		CheckCaret()

		Dim pos As Integer = Me.SelectionStart
		Dim len As Integer = Me.SelectionLength

		' The caret is at the selection's end, so Shift shrinks the selection and no Shift
		' collapses it at the new caret.
		If pos < intCaret Then
			intCaret -= 1
			If shift Then
				len -= 1
			Else
				pos = intCaret
				len = 0
			End If
		Else
			If 0 < intCaret Then
				intCaret -= 1
				pos = intCaret
				If shift Then
					len += 1
				Else
					len = 0
				End If
			Else
				' At index 0 without Shift, the selection collapses to the start.
				If Not shift Then
					len = 0
				End If
			End If
		End If
		Me.SelectionStart = pos
		Me.SelectionLength = len

		Me.MoveCaret(intCaret, pos, len)

	End Sub

	Protected Sub OnRightDown(ByVal shift As Boolean, ByVal control As Boolean)

		If control Then

			CheckCaret()

			If Me.Text.Length = intCaret Then
				MoveRight(shift)
				Exit Sub
			End If

			' Class of the character just right of the caret.
			Dim from As CharaType = GetCharaType(Me.Text.Substring(intCaret, 1))
			Dim hn As Boolean
			hn = False

			' From a space, it stops before the next non-space. From Narrow, it crosses Narrow
			' characters and then spaces, stopping before a Wide or a Narrow that follows a space.
			' From Wide, it crosses following spaces only.
			Do
				Me.MoveRight(shift)
				If Me.Text.Length = intCaret Then
					Exit Do
				End If
				Dim tox As CharaType = GetCharaType(Me.Text.Substring(intCaret, 1))
				Select Case from
					Case CharaType.Space
						Select Case tox
							Case CharaType.Wide, CharaType.Narrow
								Exit Do
						End Select
					Case CharaType.Narrow
						Select Case tox
							Case CharaType.Wide
								Exit Do
							Case CharaType.Space
								hn = True
							Case CharaType.Narrow
								If hn Then
									Exit Do
								End If
						End Select
					Case CharaType.Wide
						Select Case tox
							Case CharaType.Space
							Case Else
								Exit Do
						End Select
					Case Else
						Exit Do
				End Select
			Loop

		Else
			Me.MoveRight(shift)
		End If

	End Sub

	Protected Sub MoveRight(ByVal shift As Boolean)

		CheckCaret()

		Dim pos As Integer = Me.SelectionStart
		Dim len As Integer = Me.SelectionLength

		' The caret is at or past the selection's end, so it grows or collapses rightward. At the
		' text end, Shift keeps the selection and no Shift collapses it.
		If pos + len <= intCaret Then
			If intCaret < Me.Text.Length Then
				intCaret += 1
				If shift Then
					len += 1
				Else
					pos = intCaret
					len = 0
				End If
			Else
				If Not shift Then
					pos = intCaret
					len = 0
				End If
			End If
		Else
			' The caret is at the selection's start, so moving right shrinks the selection from
			' the left.
			intCaret += 1
			If shift Then
				len -= 1
			Else
				len = 0
			End If
			pos = intCaret
		End If
		Me.SelectionStart = pos
		Me.SelectionLength = len

		Me.MoveCaret(intCaret, pos, len)

	End Sub

	Protected Sub OnUpDown(ByVal shift As Boolean, ByVal control As Boolean)

		' Selects the previous item's text; if setting the index throws, the text is cleared.
		If Me.Items.Count > 0 Then
			Try
				Me.SelectedIndex = Me.SelectedIndex - 1
				Me.SelectAll()
			Catch ex As Exception
				Me.Text = ""
			End Try
		End If

	End Sub

	Protected Sub OnDownDown(ByVal shift As Boolean, ByVal control As Boolean)

		If Me.Items.Count > 0 Then
			Try
				Me.SelectedIndex = Me.SelectedIndex + 1
				Me.SelectAll()
			Catch ex As Exception
				' If the new index is rejected, the last item is selected instead.
				Me.SelectedIndex = Me.Items.Count - 1
				Me.SelectAll()
			End Try
		End If

	End Sub

	Private Sub KeyOperatedComboBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged

		blnEdited = True

	End Sub

	Private Sub KeyOperatedComboBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

		blnEdited = True
		intX = e.X

	End Sub

	Private Sub KeyOperatedComboBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

		If e.X < intX Then
			blnLeft = True
		Else
			blnLeft = False
		End If

		' Both operands are evaluated; a press followed by a non-empty selection marks the next
		' CheckCaret as mouse-driven.
		If Me.SelectionLength > 0 And blnEdited Then
			blnMouse = True
		End If

	End Sub

	Private Sub MoveCaret(ByVal CaretIndex As Integer, ByVal StartIndex As Integer, ByVal Length As Integer)

		Dim intResult As Integer
		Try
			' Acts only when the caret is at the left end of a non-empty selection; any failure,
			' such as a missing edit window, is ignored.
			If StartIndex = CaretIndex AndAlso Length > 0 Then

				Dim point As Point


				intResult = SendMessage(GetComboBoxEditAreaHandle, _
					WindowsMessage.EM_POSFROMCHAR, intCaret, IntPtr.Zero)
				' The result packs x in the low word and y in the high word, which Point(Integer)
				' unpacks.
				point = New Point(intResult)

				intResult = SetCaretPos(point.X, point.Y)
			End If
		Catch ex As Exception
		End Try

	End Sub

	' ComboBox内の編集可能領域のウインドウハンドルを取得
	Protected Function GetComboBoxEditAreaHandle() As IntPtr
		Dim ph As IntPtr = Me.Handle
		Dim ch As IntPtr

		' Looks for the first child window of class EDIT.
		ch = FindWindowEx(ph, IntPtr.Zero, "EDIT", IntPtr.Zero)
		If ch.Equals(IntPtr.Zero) Then
			Throw New Exception("ComboBox に編集可能領域が見つかりません")
		End If

		Return ch
	End Function

End Class
