Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' ThemeControl: ここ (Mono) には visual style がないため、各コントロールはクラシック表示で描画します。
''' </summary>
<TestFixture()> _
Public Class ThemeControlTests

    ''' <summary>
    ''' A new form for each test; disposing it in TearDown also disposes the controls placed on it.
    ''' </summary>
    Private myForm As Form

    <SetUp()> _
    Public Sub SetUp()
        myForm = New Form
        myForm.ClientSize = New Size(300, 200)
    End Sub

    <TearDown()> _
    Public Sub TearDown()
        myForm.Dispose()
    End Sub

    ''' <summary>
    ''' コントロールを (0, 0) に置いてフォームを表示します。
    ''' </summary>
    Private Function Place(Of T As Control)(ByVal ctl As T, ByVal width As Integer, ByVal height As Integer) As T
        ' The bounds are set before the control is added, and DoEvents lets the handle be created
        ' and the first paint be processed before anything is drawn.
        ctl.SetBounds(0, 0, width, height)
        myForm.Controls.Add(ctl)
        myForm.Show()
        Application.DoEvents()
        Return ctl
    End Function

    ' JOBS 16: 各コントロールがクラシック表示で描画され、操作できる
    <Test()> _
    Public Sub EachControlPaintsInItsClassicLookAndWorks()
        Dim button As New ThemeButton With {.Text = "ボタン"}
        Dim check As New ThemeCheckBox With {.Text = "チェック"}
        Dim combo As New ThemeComboBox
        combo.Items.AddRange(New Object() {"A", "B"})
        Dim group As New ThemeGroupBox With {.Text = "グループ"}
        Dim label As New ThemeLabel With {.Text = "ラベル"}
        Dim link As New ThemeLinkLabel With {.Text = "リンク"}
        Dim list As New ThemeListBox
        list.Items.AddRange(New Object() {"項目 1", "項目 2"})
        Dim radio As New ThemeRadioButton With {.Text = "ラジオ"}
        Dim text As New ThemeTextBox With {.Text = "テキスト"}
        Dim toolbar As New ThemeToolBar
        toolbar.Buttons.Add("新規")
        Dim track As New ThemeTrackBar

        Dim controls() As Control = {button, check, combo, group, label, link, list, radio, text, toolbar, track}
        ' No visual style is available here, so every control below draws its classic look.
        Assert.IsFalse(New ThemeControlPaint().ThemeSupported)
        For Each ctl As Control In controls
            myForm.Controls.Clear()
            ' Each control sits alone on the form at 120×40 and must change more than 20 pixels
            ' from its BackColor.
            Place(ctl, 120, 40)
            Dim bmp As Bitmap = PaintControl(ctl)
            Assert.Greater(CountPixelsNot(bmp, ctl.BackColor), 20, ctl.GetType().Name & " paints nothing")
        Next
        ' 独自のクラシック描画 (ClassicOverrides) を使うコントロール
        For Each ctl As IThemeControl In New IThemeControl() {button, check, group, label, radio}
            ' These five controls report that they use their own classic drawing.
            Assert.IsTrue(ctl.ClassicOverrides)
        Next

        ' 操作: クリック、チェック、入力、選択、スライド
        Dim blnClicked As Boolean = False
        AddHandler button.Click, Sub() blnClicked = True
        button.PerformClick()
        Assert.IsTrue(blnClicked)
        ' OnClick is called by reflection, and one call checks the box and also the radio button.
        CallProtected(check, "OnClick", EventArgs.Empty)
        Assert.IsTrue(check.Checked)
        CallProtected(radio, "OnClick", EventArgs.Empty)
        Assert.IsTrue(radio.Checked)
        text.AppendText("!")
        Assert.AreEqual("テキスト!", text.Text)
        combo.SelectedIndex = 1
        Assert.AreEqual("B", combo.Text)
        list.SelectedIndex = 1
        Assert.AreEqual("項目 2", list.SelectedItem)
        track.Value = 5
        Assert.AreEqual(5, track.Value)

        ' ImageList があり ImageIndex が既定 (-1) のままでも描画できる
        Dim images As New ImageList
        ' One 8×8 image while ImageIndex keeps its default of -1.
        images.Images.Add(New Bitmap(8, 8))
        For Each ctl As ButtonBase In New ButtonBase() {button, check, radio}
            ctl.ImageList = images
            Assert.DoesNotThrow(Sub() PaintControl(ctl), ctl.GetType().Name)
        Next
        label.ImageList = images
        Assert.DoesNotThrow(Sub() PaintControl(label))
    End Sub

    ' JOBS 16: カスタム描画の通知 (NMCUSTOMDRAW) はネイティブの並びで読む（64 ビットでも）
    <Test()> _
    Public Sub CustomDrawNotificationIsReadInTheNativeLayout()
        For Each ctl As Control In New Control() {New ThemeTrackBar, New ThemeToolBar}
            ' NMHDR (hwndFrom, idFrom, code = NM_CUSTOMDRAW) に続く dwDrawStage = CDDS_PREPAINT
            Dim buffer(255) As Byte
            ' Pinned so the address written into the message stays valid until pin.Free.
            Dim pin As GCHandle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
            Dim ptr As IntPtr = pin.AddrOfPinnedObject()
            ' hwndFrom at offset 0 and idFrom at IntPtr.Size are pointer-sized; code follows at 2
            ' × IntPtr.Size.
            Marshal.WriteIntPtr(ptr, ctl.Handle)
            Marshal.WriteInt32(ptr, 2 * IntPtr.Size, -12)
            ' dwDrawStage starts at 3 × IntPtr.Size on both widths: 8 + 4 = 12 on 32-bit, and 16 +
            ' 4 + 4 bytes of alignment = 24 on 64-bit.
            Marshal.WriteInt32(ptr, 3 * IntPtr.Size, 1)
            ' The Message sits in an array so that the Result written by CustomDraw can be read
            ' back from args(0).
            Dim args() As Object = {Message.Create(ctl.Handle, &H204E, IntPtr.Zero, ptr)}
            CallProtected(ctl, "CustomDraw", args)
            pin.Free()
            ' CDRF_NOTIFYITEMDRAW
            Assert.AreEqual(New IntPtr(&H20), CType(args(0), Message).Result, ctl.GetType().Name)
            ctl.Dispose()
        Next
    End Sub

    ' JOBS 17: ThemeControlPaint の描画呼び出しと ThemeChanged
    <Test()> _
    Public Sub ThemeControlPaintDrawsClassicAndRaisesThemeChanged()
        ' Placed on the form so the control gets a handle, which the messages sent to WndProc
        ' further down use.
        Dim paint As ThemeControlPaint = Place(New ThemeControlPaint, 10, 10)
        Dim bmp As New Bitmap(100, 30)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim bounds As New Rectangle(0, 0, 100, 30)
        Dim font As Font = SystemFonts.DefaultFont
        Dim image As New Bitmap(8, 8)
        Using gi As Graphics = Graphics.FromImage(image)
            gi.Clear(Color.Blue)
        End Using
        ' Each draw call runs on a white 100×30 bitmap and must change at least one pixel.
        Dim draws() As Action = { _
            Sub() paint.DrawButton(g, bounds, ThemeControlPaint.ButtonState.Normal, False, "OK", font), _
            Sub() paint.DrawCheckBox(g, bounds, ThemeControlPaint.CheckBoxState.CheckedNormal, False, "OK", font), _
            Sub() paint.DrawRadioButton(g, bounds, ThemeControlPaint.RadioButtonState.CheckedNormal, False, "OK", font), _
            Sub() paint.DrawGroupBox(g, bounds, myForm, ThemeControlPaint.GroupBoxState.Normal, "OK", font), _
            Sub() paint.DrawImage(g, bounds, image), _
            Sub() paint.DrawText(g, bounds, "OK", Color.Black, font)}
        For i As Integer = 0 To draws.Length - 1
            g.Clear(Color.White)
            draws(i)()
            Assert.Greater(CountPixelsNot(bmp, Color.White), 0, "draw " & i)
        Next
        ' 描画テーマがないので、テーマ呼び出しは何も描かずに False を返す
        g.Clear(Color.White)
        Dim contents As Rectangle
        Dim partsSize As Size
        ' Without a drawing theme, every theme call returns False and draws nothing, so the bitmap
        ' stays all white.
        Assert.IsFalse(paint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Button, 1, 1, g, bounds, contents))
        Assert.IsFalse(paint.DrawThemeText(ThemeControlPaint.ThemePartsClass.Button, 1, 1, g, bounds, "OK", font, ContentAlignment.MiddleCenter))
        Assert.IsFalse(paint.GetThemePartsTrueSize(ThemeControlPaint.ThemePartsClass.Button, 1, 1, g, partsSize))
        Assert.IsFalse(paint.DrawThemeParentBackground(myForm.Handle, g, bounds))
        Assert.AreEqual(0, CountPixelsNot(bmp, Color.White))

        Dim intChanged As Integer = 0
        AddHandler paint.ThemeChanged, Sub(ByRef sender As Object) intChanged += 1
        Dim m As Message = Message.Create(paint.Handle, &H31A, IntPtr.Zero, IntPtr.Zero)
        ' The first message raises ThemeChanged once.
        CallProtected(paint, "WndProc", m)
        Assert.AreEqual(1, intChanged)
        m = Message.Create(paint.Handle, &HF, IntPtr.Zero, IntPtr.Zero)
        ' The second message does not raise it again, so the count stays 1.
        CallProtected(paint, "WndProc", m)
        Assert.AreEqual(1, intChanged)
    End Sub

    <Test()> _
    Public Sub AlignmentGivesDrawTextFlags()
        ' The horizontal part adds 0, 1 or 2 for left, center or right, and the vertical part adds
        ' 0, 4 or 8 for top, middle or bottom; for example MiddleRight is 4 + 2 = 6 and
        ' BottomCenter is 8 + 1 = 9.
        Dim expected As New Dictionary(Of ContentAlignment, Integer) From { _
            {ContentAlignment.TopLeft, &H0}, {ContentAlignment.TopCenter, &H1}, {ContentAlignment.TopRight, &H2}, _
            {ContentAlignment.MiddleLeft, &H4}, {ContentAlignment.MiddleCenter, &H5}, {ContentAlignment.MiddleRight, &H6}, _
            {ContentAlignment.BottomLeft, &H8}, {ContentAlignment.BottomCenter, &H9}, {ContentAlignment.BottomRight, &HA}}
        For Each pair As KeyValuePair(Of ContentAlignment, Integer) In expected
            ' Passing the Type makes CallProtected call the method as Shared.
            Assert.AreEqual(pair.Value, CallProtected(GetType(ThemeControlPaint), "ContentAlignmentToDrawTextFlags", pair.Key), pair.Key.ToString())
        Next
    End Sub

    <Test()> _
    Public Sub DrawImagePlacesTheImageByAlignmentWithinBounds()
        Dim paint As New ThemeControlPaint
        Dim image As New Bitmap(4, 4)
        Using gi As Graphics = Graphics.FromImage(image)
            gi.Clear(Color.Red)
        End Using
        Dim bounds As New Rectangle(10, 10, 20, 10)
        ' A 4×4 image in bounds at (10, 10) of size 20×10: centered, x = 10 + (20 − 4) / 2 = 18
        ' and y = 10 + (10 − 4) / 2 = 13; right x = 10 + 20 − 4 = 26; bottom y = 10 + 10 − 4 = 16.
        Dim expected As New Dictionary(Of ContentAlignment, Point) From { _
            {ContentAlignment.TopLeft, New Point(10, 10)}, {ContentAlignment.MiddleCenter, New Point(18, 13)}, _
            {ContentAlignment.BottomRight, New Point(26, 16)}, {ContentAlignment.TopRight, New Point(26, 10)}, _
            {ContentAlignment.BottomLeft, New Point(10, 16)}}
        For Each pair As KeyValuePair(Of ContentAlignment, Point) In expected
            Dim bmp As New Bitmap(40, 30)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                paint.DrawImage(g, bounds, image, pair.Key)
            End Using
            ' Exactly 16 pixels change, and all of them lie in the expected 4×4 red square.
            Assert.AreEqual(16, CountPixelsNot(bmp, Color.White), pair.Key.ToString())
            Assert.AreEqual(0, CountPixelsNot(bmp, Color.Red, New Rectangle(pair.Value, New Size(4, 4))), pair.Key.ToString())
        Next
        ' 範囲より大きい画像は範囲で切り取られる
        Dim big As New Bitmap(40, 30)
        Using g As Graphics = Graphics.FromImage(big)
            g.Clear(Color.White)
            ' With 2×2 bounds only 4 of the image's 16 pixels are drawn.
            paint.DrawImage(g, New Rectangle(0, 0, 2, 2), image, ContentAlignment.MiddleCenter)
        End Using
        Assert.AreEqual(4, CountPixelsNot(big, Color.White))
    End Sub

    <Test()> _
    Public Sub GetThemeHandleNamesEachPartsClassAndRejectsOthers()
        Dim paint As New ThemeControlPaint
        ' Every value of the enum must give a handle whose PartsClassName is the enum name.
        For Each partsclass As ThemeControlPaint.ThemePartsClass In [Enum].GetValues(GetType(ThemeControlPaint.ThemePartsClass))
            Dim handle As Object = CallProtected(paint, "GetThemeHandle", partsclass)
            Assert.AreEqual(partsclass.ToString(), GetField(handle, "PartsClassName"))
            ' Asking again returns the same object, so handles are cached for each parts class.
            Assert.AreSame(handle, CallProtected(paint, "GetThemeHandle", partsclass))
        Next
        ' A value outside the enum raises ApplicationException.
        Assert.Throws(Of ApplicationException)(Sub() CallProtected(paint, "GetThemeHandle", CType(99, ThemeControlPaint.ThemePartsClass)))
    End Sub

    <Test()> _
    Public Sub ButtonCheckAndRadioPaintTheirState()
        Dim button As ThemeButton = Place(New ThemeButton With {.Text = "OK"}, 80, 24)
        Dim normal As Bitmap = PaintControl(button)
        ' 押下 (Pressed) はくぼんだ枠、無効 (Disabled) は灰色の文字
        CallProtected(button, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Dim pressed As Bitmap = PaintControl(button)
        ' Pixel (1, 1) is on the border, which looks different while the button is pressed.
        Assert.AreNotEqual(normal.GetPixel(1, 1), pressed.GetPixel(1, 1))
        CallProtected(button, "OnMouseLeave", EventArgs.Empty)
        button.Enabled = False
        ' Once the mouse leaves and the button is disabled, the border is back to normal, but the
        ' whole picture differs because of the grey text.
        Assert.AreEqual(normal.GetPixel(1, 1), PaintControl(button).GetPixel(1, 1))
        Assert.AreNotEqual(Images(normal), Images(PaintControl(button)))
        ' 右クリックは押下にならない
        button.Enabled = True
        CallProtected(button, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        ' A right-button press leaves the picture exactly as it was in the normal state.
        Assert.AreEqual(Images(normal), Images(PaintControl(button)))

        ' チェックボックス: 未チェック、チェック、中間 (Indeterminate) はそれぞれ違う絵
        myForm.Controls.Clear()
        Dim check As ThemeCheckBox = Place(New ThemeCheckBox, 20, 20)
        Dim unchecked As String = Images(PaintControl(check))
        check.CheckState = CheckState.Checked
        Dim checkedImage As String = Images(PaintControl(check))
        check.CheckState = CheckState.Indeterminate
        Dim mixed As String = Images(PaintControl(check))
        ' Unchecked, checked and indeterminate must each give a different picture.
        Assert.AreNotEqual(unchecked, checkedImage)
        Assert.AreNotEqual(checkedImage, mixed)
        Assert.AreNotEqual(unchecked, mixed)
        ' 無効のチェックは有効のチェックと違う絵
        check.CheckState = CheckState.Checked
        check.Enabled = False
        Assert.AreNotEqual(checkedImage, Images(PaintControl(check)))

        myForm.Controls.Clear()
        Dim radio As ThemeRadioButton = Place(New ThemeRadioButton, 20, 20)
        Dim off As String = Images(PaintControl(radio))
        radio.Checked = True
        Dim checkedRadio As String = Images(PaintControl(radio))
        Assert.AreNotEqual(off, checkedRadio)
        radio.Enabled = False
        ' A disabled checked radio button must look different from an enabled one.
        Assert.AreNotEqual(checkedRadio, Images(PaintControl(radio)))
    End Sub

    ''' <summary>
    ''' 画像の比較用に、画素を文字列にします。
    ''' </summary>
    Private Shared Function Images(ByVal bmp As Bitmap) As String
        ' Writes every pixel's ARGB row by row, so two strings are equal only when every pixel
        ' matches.
        Dim sb As New System.Text.StringBuilder
        For y As Integer = 0 To bmp.Height - 1
            For x As Integer = 0 To bmp.Width - 1
                sb.Append(bmp.GetPixel(x, y).ToArgb()).Append(","c)
            Next
        Next
        Return sb.ToString()
    End Function

End Class
