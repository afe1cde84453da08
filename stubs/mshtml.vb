' Stand-in for Internet Explorer's interop assembly mshtml: a page's document model built from an
' HTML file (its text without tags, its frames), with text ranges that find, select, scroll to and
' mark text. Only the members PageSearch calls, and what the page's view needs to show them.
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Namespace mshtml

    ''' <summary>
    ''' A marked range of a page's text, painted in its back colour.
    ''' </summary>
    Public Class TextMark
        Public Start As Integer
        Public Length As Integer
        Public BackColor As Color
    End Class

    ''' <summary>
    ''' A page: its address, its body text and its frames.
    ''' </summary>
    Public Class HTMLDocument

        Private myBody As HTMLBody
        Private myFrames As New IHTMLFramesCollection2

        ''' <summary>The selection: start and length in the body text.</summary>
        Public SelectionStart As Integer
        Public SelectionLength As Integer
        ''' <summary>The position scrolled into view.</summary>
        Public ScrollPosition As Integer
        Public ReadOnly Marks As New List(Of TextMark)

        ''' <summary>Raised when the selection, the scroll position or a mark changes.</summary>
        Public Event Changed As EventHandler

        Public Sub New(ByVal strURL As String, ByVal strText As String)
            url = strURL
            myBody = New HTMLBody(Me, strText)
        End Sub

        Public ReadOnly url As String

        Public ReadOnly Property body() As HTMLBody
            Get
                Return myBody
            End Get
        End Property

        Public ReadOnly Property frames() As IHTMLFramesCollection2
            Get
                Return myFrames
            End Get
        End Property

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Builds the page at strURL: a local path or file: address is read; its frame and iframe
        ''' sources are loaded the same way, relative to the page; an http(s) address is another
        ''' domain, which can't be reached here and gives an empty page.
        ''' </summary>
        Public Shared Function Load(ByVal strURL As String) As HTMLDocument
            If IsOtherDomain(strURL) Then
                Return New HTMLDocument(strURL, "")
            End If
            Dim strPath As String = strURL
            If strURL.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then
                strPath = New Uri(strURL).LocalPath
            End If
            strPath = Path.GetFullPath(strPath)
            Dim strHtml As String = File.ReadAllText(strPath)
            Dim doc As New HTMLDocument(strPath, HtmlToText(strHtml))
            For Each m As Match In Regex.Matches(strHtml, "<i?frame\b[^>]*\bsrc\s*=\s*[""']?([^""'\s>]+)", RegexOptions.IgnoreCase)
                Dim strSrc As String = m.Groups(1).Value
                If IsOtherDomain(strSrc) Then
                    doc.myFrames.Add(New HTMLWindow2Class(strSrc, Nothing))
                Else
                    Dim strFrame As String = Path.Combine(Path.GetDirectoryName(strPath), strSrc)
                    doc.myFrames.Add(New HTMLWindow2Class(strSrc, Load(strFrame)))
                End If
            Next
            Return doc
        End Function

        ''' <summary>An http(s) address: another domain, which can't be reached here.</summary>
        Private Shared Function IsOtherDomain(ByVal strURL As String) As Boolean
            Return Regex.IsMatch(strURL, "^https?://", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>
        ''' The text of a page's body: without head, scripts, styles and tags, entities decoded,
        ''' one line for each block, blank lines left out.
        ''' </summary>
        Private Shared Function HtmlToText(ByVal strHtml As String) As String
            Dim strText As String = Regex.Replace(strHtml, "<(head|script|style)\b.*?</\1\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            strText = Regex.Replace(strText, "<(br|p|div|li|tr|h[1-6]|title)\b[^>]*>", vbLf, RegexOptions.IgnoreCase)
            strText = Regex.Replace(strText, "<[^>]*>", "")
            strText = WebUtility.HtmlDecode(strText)
            Dim lines As New List(Of String)
            For Each strLine As String In strText.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
                strLine = Regex.Replace(strLine, "\s+", " ").Trim()
                If strLine <> "" Then lines.Add(strLine)
            Next
            Return String.Join(vbLf, lines)
        End Function

    End Class

    ''' <summary>
    ''' A frame of a page. The document of a frame from another domain can't be read: Internet
    ''' Explorer's access check refuses it.
    ''' </summary>
    Public Class HTMLWindow2Class
        Private myDocument As HTMLDocument
        Public ReadOnly src As String

        Public Sub New(ByVal strSrc As String, ByVal doc As HTMLDocument)
            src = strSrc
            myDocument = doc
        End Sub

        Public ReadOnly Property document() As HTMLDocument
            Get
                If myDocument Is Nothing Then
                    Throw New UnauthorizedAccessException("Access is denied: " & src)
                End If
                Return myDocument
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The frames of a page.
    ''' </summary>
    Public Class IHTMLFramesCollection2
        Private myWindows As New List(Of HTMLWindow2Class)

        Friend Sub Add(ByVal window As HTMLWindow2Class)
            myWindows.Add(window)
        End Sub

        Public ReadOnly Property length() As Integer
            Get
                Return myWindows.Count
            End Get
        End Property

        Public Function item(ByVal pvarIndex As Object) As Object
            Return myWindows(CInt(pvarIndex))
        End Function
    End Class

    ''' <summary>
    ''' The body of a page, holding its text.
    ''' </summary>
    Public Class HTMLBody
        Private myDocument As HTMLDocument
        Public ReadOnly innerText As String

        Public Sub New(ByVal doc As HTMLDocument, ByVal strText As String)
            myDocument = doc
            innerText = strText
        End Sub

        ''' <summary>A text range over the whole body text.</summary>
        Public Function createTextRange() As IHTMLTxtRange
            Return New IHTMLTxtRange(myDocument, 0, innerText.Length)
        End Function
    End Class

    ''' <summary>
    ''' A range of a page's body text.
    ''' </summary>
    Public Class IHTMLTxtRange
        Private myDocument As HTMLDocument
        Private intStart As Integer
        Private intEnd As Integer

        Public Sub New(ByVal doc As HTMLDocument, ByVal start As Integer, ByVal [end] As Integer)
            myDocument = doc
            intStart = start
            intEnd = [end]
        End Sub

        Public ReadOnly Property text() As String
            Get
                Return myDocument.body.innerText.Substring(intStart, intEnd - intStart)
            End Get
        End Property

        ''' <summary>
        ''' Searches forward from the range's start, ignoring case; a hit becomes the range.
        ''' </summary>
        Public Function findText(ByVal [String] As String) As Boolean
            If [String] Is Nothing OrElse [String] = "" Then Return False
            Dim intFound As Integer = myDocument.body.innerText.IndexOf([String], intStart, StringComparison.OrdinalIgnoreCase)
            If intFound < 0 Then Return False
            intStart = intFound
            intEnd = intFound + [String].Length
            Return True
        End Function

        ''' <summary>Makes the range empty, at its start or at its end.</summary>
        Public Sub collapse(ByVal Start As Boolean)
            If Start Then
                intEnd = intStart
            Else
                intStart = intEnd
            End If
        End Sub

        ''' <summary>Makes the range the page's selection.</summary>
        Public Sub [select]()
            myDocument.SelectionStart = intStart
            myDocument.SelectionLength = intEnd - intStart
            myDocument.OnChanged()
        End Sub

        Public Sub scrollIntoView(ByVal fStart As Boolean)
            myDocument.ScrollPosition = If(fStart, intStart, intEnd)
            myDocument.OnChanged()
        End Sub

        ''' <summary>
        ''' "BackColor" marks the range with that colour; a transparent one (#00FFFFFF) takes the
        ''' marks on the range away.
        ''' </summary>
        Public Function execCommand(ByVal cmdID As String, ByVal showUI As Boolean, ByVal value As Object) As Boolean
            If Not String.Equals(cmdID, "BackColor", StringComparison.OrdinalIgnoreCase) Then Return False
            Dim strColor As String = CStr(value)
            Dim myColor As Color
            If strColor.StartsWith("#") AndAlso strColor.Length = 9 Then
                myColor = Color.FromArgb(Convert.ToInt32(strColor.Substring(1), 16))
            Else
                myColor = ColorTranslator.FromHtml(strColor)
            End If
            myDocument.Marks.RemoveAll(Function(mark) mark.Start < intEnd AndAlso intStart < mark.Start + mark.Length)
            If myColor.A > 0 Then
                myDocument.Marks.Add(New TextMark With {.Start = intStart, .Length = intEnd - intStart, .BackColor = myColor})
            End If
            myDocument.OnChanged()
            Return True
        End Function
    End Class

End Namespace
