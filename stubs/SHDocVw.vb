' Stand-in for Internet Explorer's interop assembly SHDocVw: a browser object that loads a page
' from an HTML file into the document model of mshtml.vb. Only the members PageSearch calls, and
' what the hosting window needs to answer them.
Imports System.IO

Namespace SHDocVw

    Public Delegate Sub DWebBrowserEvents2_DocumentCompleteEventHandler(ByVal pDisp As Object, ByRef URL As Object)

    ''' <summary>
    ''' The browser as PageSearch holds it WithEvents.
    ''' </summary>
    Public Interface WebBrowser
        Event DocumentComplete As DWebBrowserEvents2_DocumentCompleteEventHandler
        ReadOnly Property Document() As Object
        ReadOnly Property LocationURL() As String
        Sub Navigate(ByVal URL As String)
    End Interface

    Public Delegate Sub ShowBrowserBarEventHandler(ByVal strClsid As String, ByVal blnShow As Boolean)

    ''' <summary>
    ''' The browser: it holds the shown page and loads a new one on Navigate.
    ''' </summary>
    Public Class WebBrowserClass
        Implements WebBrowser

        Private myDocument As mshtml.HTMLDocument = New mshtml.HTMLDocument("about:blank", "")

        Public Event DocumentComplete As DWebBrowserEvents2_DocumentCompleteEventHandler Implements WebBrowser.DocumentComplete

        ''' <summary>
        ''' Raised by ShowBrowserBar: the window that hosts the browser shows or hides the bar.
        ''' </summary>
        Public Event ShowBrowserBarRequested As ShowBrowserBarEventHandler

        ''' <summary>
        ''' The shown page, an mshtml.HTMLDocument.
        ''' </summary>
        Public ReadOnly Property Document() As Object Implements WebBrowser.Document
            Get
                Return myDocument
            End Get
        End Property

        Public ReadOnly Property LocationURL() As String Implements WebBrowser.LocationURL
            Get
                Return myDocument.url
            End Get
        End Property

        ''' <summary>
        ''' Loads the page at URL (a local file; an address that can't be reached here gives an
        ''' empty page under that address), then raises DocumentComplete.
        ''' </summary>
        Public Sub Navigate(ByVal URL As String) Implements WebBrowser.Navigate
            myDocument = mshtml.HTMLDocument.Load(URL)
            Dim objURL As Object = myDocument.url
            RaiseEvent DocumentComplete(Me, objURL)
        End Sub

        ''' <summary>
        ''' Asks the hosting window to show or hide the explorer bar of this CLSID.
        ''' </summary>
        Public Sub ShowBrowserBar(ByRef pvaClsid As Object, ByRef pvarShow As Object)
            RaiseEvent ShowBrowserBarRequested(CStr(pvaClsid), CBool(pvarShow))
        End Sub

    End Class

End Namespace
