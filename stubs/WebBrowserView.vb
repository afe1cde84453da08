' Stand-in for Internet Explorer's page view: a plain view of the stand-in browser's page, placed by
' the hosting window. It shows the page's text and its frames' texts, line by line, with each marked
' range on its back colour and the selection highlighted, and scrolls to the range brought into view.
Namespace SHDocVw

    ''' <summary>
    ''' Unlike Internet Explorer, which renders the page's HTML and lays frames out in place, this
    ''' stub draws only the plain body text split at line feeds. It lists each frame's text after a
    ''' gray header line, or shows a placeholder line when the frame's document can't be read.
    ''' </summary>
    Public Class WebBrowserView
        Inherits ScrollableControl

        ''' <summary>One shown line: the document it belongs to and where it starts in its text.</summary>
        Private Class ViewLine
            Public Document As mshtml.HTMLDocument
            Public Start As Integer
            Public Text As String
        End Class

        Private WithEvents myBrowser As WebBrowserClass
        Private myLines As New List(Of ViewLine)
        Private myDocuments As New List(Of mshtml.HTMLDocument)
        Private Const TEXT_FLAGS As TextFormatFlags = TextFormatFlags.NoPadding Or TextFormatFlags.NoPrefix

        Public Sub New()
            Me.AutoScroll = True
            Me.BackColor = SystemColors.Window
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.Selectable, True)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Me.Focus()
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>The browser whose page is shown.</summary>
        Public Property Browser() As WebBrowserClass
            Get
                Return myBrowser
            End Get
            Set(ByVal value As WebBrowserClass)
                myBrowser = value
                ShowDocument()
            End Set
        End Property

        Private Sub myBrowser_DocumentComplete(ByVal pDisp As Object, ByRef URL As Object) Handles myBrowser.DocumentComplete
            ShowDocument()
        End Sub

        ''' <summary>Lays out the lines of the page and of its frames.</summary>
        Private Sub ShowDocument()
            For Each doc As mshtml.HTMLDocument In myDocuments
                RemoveHandler doc.Changed, AddressOf Document_Changed
            Next
            myDocuments.Clear()
            myLines.Clear()
            If Not myBrowser Is Nothing Then AddLines(CType(myBrowser.Document, mshtml.HTMLDocument))
            Dim intWidth As Integer = 0
            For Each line As ViewLine In myLines
                intWidth = Math.Max(intWidth, TextRenderer.MeasureText(line.Text, Font, Size.Empty, TEXT_FLAGS).Width)
            Next
            Me.AutoScrollMinSize = New Size(intWidth + 8, myLines.Count * LineHeight + 8)
            Invalidate()
        End Sub

        Private Sub AddLines(ByVal doc As mshtml.HTMLDocument)
            myDocuments.Add(doc)
            AddHandler doc.Changed, AddressOf Document_Changed
            Dim intStart As Integer = 0
            For Each strLine As String In doc.body.innerText.Split(ControlChars.Lf)
                myLines.Add(New ViewLine With {.Document = doc, .Start = intStart, .Text = strLine})
                intStart += strLine.Length + 1
            Next
            For i As Integer = 0 To doc.frames.length - 1
                Dim frame As mshtml.HTMLWindow2Class = CType(doc.frames.item(i), mshtml.HTMLWindow2Class)
                myLines.Add(New ViewLine With {.Start = -1, .Text = "―― フレーム: " & frame.src & " ――"})
                Try
                    AddLines(frame.document)
                Catch ex As UnauthorizedAccessException
                    myLines.Add(New ViewLine With {.Start = -1, .Text = "（別ドメインのページ）"})
                End Try
            Next
        End Sub

        Private ReadOnly Property LineHeight() As Integer
            Get
                Return Font.Height + 2
            End Get
        End Property

        ''' <summary>The top of a line, before scrolling.</summary>
        Private Function LineTop(ByVal intLine As Integer) As Integer
            Return intLine * LineHeight + 4
        End Function

        ''' <summary>Scrolls to the line that holds the document's scroll position, then repaints.</summary>
        Private Sub Document_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Dim doc As mshtml.HTMLDocument = CType(sender, mshtml.HTMLDocument)
            For i As Integer = 0 To myLines.Count - 1
                Dim line As ViewLine = myLines(i)
                If line.Document Is doc AndAlso line.Start <= doc.ScrollPosition AndAlso doc.ScrollPosition <= line.Start + line.Text.Length Then
                    Dim intTop As Integer = LineTop(i)
                    If intTop < -AutoScrollPosition.Y OrElse intTop + LineHeight > -AutoScrollPosition.Y + ClientSize.Height Then
                        AutoScrollPosition = New Point(-AutoScrollPosition.X, Math.Max(0, intTop - ClientSize.Height \ 2))
                    End If
                    Exit For
                End If
            Next
            Invalidate()
        End Sub

        ''' <summary>The x offset of a column of a line.</summary>
        Private Function TextX(ByVal line As ViewLine, ByVal intColumn As Integer) As Integer
            intColumn = Math.Max(0, Math.Min(intColumn, line.Text.Length))
            Return 4 + TextRenderer.MeasureText(line.Text.Substring(0, intColumn), Font, Size.Empty, TEXT_FLAGS).Width
        End Function

        ''' <summary>Fills the part of a range that lies on the line.</summary>
        Private Sub FillRange(ByVal g As Graphics, ByVal line As ViewLine, ByVal y As Integer, ByVal intStart As Integer, ByVal intLength As Integer, ByVal myColor As Color)
            Dim intFrom As Integer = Math.Max(intStart, line.Start) - line.Start
            Dim intTo As Integer = Math.Min(intStart + intLength, line.Start + line.Text.Length) - line.Start
            If intLength > 0 AndAlso intFrom < intTo Then
                Dim x As Integer = TextX(line, intFrom) + AutoScrollPosition.X
                Using brush As New SolidBrush(myColor)
                    g.FillRectangle(brush, x, y, TextX(line, intTo) + AutoScrollPosition.X - x, LineHeight)
                End Using
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            For i As Integer = 0 To myLines.Count - 1
                Dim line As ViewLine = myLines(i)
                Dim y As Integer = LineTop(i) + AutoScrollPosition.Y
                Dim lineColor As Color = If(line.Document Is Nothing, SystemColors.GrayText, Me.ForeColor)
                If Not line.Document Is Nothing Then
                    For Each mark As mshtml.TextMark In line.Document.Marks
                        FillRange(g, line, y, mark.Start, mark.Length, mark.BackColor)
                    Next
                    Dim doc As mshtml.HTMLDocument = line.Document
                    If doc.SelectionLength > 0 Then
                        FillRange(g, line, y, doc.SelectionStart, doc.SelectionLength, Color.FromArgb(96, SystemColors.Highlight))
                    End If
                End If
                TextRenderer.DrawText(g, line.Text, Font, New Point(4 + AutoScrollPosition.X, y + 1), lineColor, TEXT_FLAGS)
            Next
        End Sub

    End Class

End Namespace
