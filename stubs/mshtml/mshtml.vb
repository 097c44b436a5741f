' Stand-in for mshtml, the HTML document object model of Internet Explorer. The Windows Forms
' WebBrowser has no engine under Mono, so no page ever offers these interfaces: they are
' declared, with the members the program calls, for the code that would drive one.
Namespace mshtml

    Public Interface IHTMLDocument2
        ReadOnly Property all As IHTMLElementCollection
        ReadOnly Property selection As IHTMLSelectionObject
        Function execCommand(ByVal cmdID As String, Optional ByVal showUI As Boolean = False, Optional ByVal value As Object = Nothing) As Boolean
        Function queryCommandEnabled(ByVal cmdID As String) As Boolean
        Function queryCommandState(ByVal cmdID As String) As Boolean
        Function queryCommandValue(ByVal cmdID As String) As Object
    End Interface

    ''' <summary>
    ''' Only forms is declared here, while the real HTMLDocument also carries the IHTMLDocument2
    ''' members such as all and execCommand.
    ''' </summary>
    Public Interface HTMLDocument
        ReadOnly Property forms As IHTMLElementCollection
    End Interface

    Public Interface IHTMLElementCollection
        Inherits IEnumerable
        Function item(Optional ByVal name As Object = Nothing, Optional ByVal index As Object = Nothing) As Object
    End Interface

    Public Interface IHTMLElement
        ReadOnly Property tagName As String
        Function removeAttribute(ByVal strAttributeName As String, Optional ByVal lFlags As Integer = 1) As Boolean
    End Interface

    Public Interface IHTMLBodyElement
        Function createTextRange() As IHTMLTxtRange
    End Interface

    Public Interface IHTMLSelectionObject
        ReadOnly Property type As String
        Function createRange() As Object
    End Interface

    Public Interface IHTMLTxtRange
        Property text As String
        Sub collapse(Optional ByVal Start As Boolean = True)
        Function duplicate() As IHTMLTxtRange
        Function findText(ByVal String1 As String, Optional ByVal count As Integer = 1073741823, Optional ByVal Flags As Integer = 0) As Boolean
        Function isEqual(ByVal range As IHTMLTxtRange) As Boolean
        Function moveStart(ByVal Unit As String, Optional ByVal Count As Integer = 1) As Integer
        Function moveEnd(ByVal Unit As String, Optional ByVal Count As Integer = 1) As Integer
        Sub pasteHTML(ByVal html As String)
        Sub scrollIntoView(Optional ByVal fStart As Boolean = True)
        Sub [select]()
    End Interface

    Public Interface HTMLFormElement
        Property action As String
        ReadOnly Property elements(Optional ByVal name As Object = Nothing) As Object
        Sub submit()
    End Interface

    Public Interface HTMLInputTextElement
        Property value As String
    End Interface

End Namespace
