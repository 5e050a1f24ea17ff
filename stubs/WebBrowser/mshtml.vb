' Stand-in for Internet Explorer's mshtml DOM, with the members Form1 reads, over HtmlAgilityPack.

Namespace mshtml

    Public Class HTMLDocument
        Friend ReadOnly Browser As BrowserStandIn.WebBrowser
        Friend ReadOnly Address As Uri
        Private ReadOnly page As New HtmlAgilityPack.HtmlDocument

        Friend Sub New(browser As BrowserStandIn.WebBrowser, address As Uri, html As String)
            Me.Browser = browser
            Me.Address = address
            page.LoadHtml(html)
        End Sub

        Public ReadOnly Property url As String
            Get
                Return Address.AbsoluteUri
            End Get
        End Property

        Public ReadOnly Property body As HTMLElement
            Get
                Return Wrap(page.DocumentNode.SelectSingleNode("//body"))
            End Get
        End Property

        Public Function getElementById(id As String) As HTMLElement
            Return Wrap(page.GetElementbyId(id))
        End Function

        Public Function getElementsByTagName(tagName As String) As IHTMLElementCollection
            Return New ElementCollection(page.DocumentNode.Descendants(tagName.ToLowerInvariant).Select(AddressOf Wrap))
        End Function

        Friend Function Wrap(node As HtmlNode) As HTMLElement
            If node Is Nothing Then Return Nothing
            Select Case node.Name
                Case "input" : Return New HTMLInputTextElement(Me, node)
                Case "form" : Return New HTMLFormElement(Me, node)
                Case "div" : Return New HTMLDivElement(Me, node)
                Case "a" : Return New HTMLAnchorElement(Me, node)
                Case Else : Return New HTMLElement(Me, node)
            End Select
        End Function

        ' Loads the address, resolved against this page's, into the browser that shows this page.
        Friend Sub Open(address As String)
            Browser.Navigate(New Uri(Me.Address, address))
        End Sub
    End Class

    Public Interface IHTMLElementCollection
        Inherits IEnumerable
    End Interface

    Friend Class ElementCollection
        Inherits List(Of HTMLElement)
        Implements IHTMLElementCollection

        Friend Sub New(elements As IEnumerable(Of HTMLElement))
            MyBase.New(elements)
        End Sub
    End Class

    Public Class HTMLElement
        Protected ReadOnly Document As HTMLDocument
        Protected ReadOnly Node As HtmlNode

        Friend Sub New(document As HTMLDocument, node As HtmlNode)
            Me.Document = document
            Me.Node = node
        End Sub

        Public ReadOnly Property innerHTML As String
            Get
                Return Node.InnerHtml
            End Get
        End Property

        Public ReadOnly Property innerText As String
            Get
                Return HtmlEntity.DeEntitize(Node.InnerText)
            End Get
        End Property

        Public ReadOnly Property className As String
            Get
                Return Node.GetAttributeValue("class", CStr(Nothing))
            End Get
        End Property
    End Class

    Public Class HTMLDivElement
        Inherits HTMLElement

        Friend Sub New(document As HTMLDocument, node As HtmlNode)
            MyBase.New(document, node)
        End Sub
    End Class

    Public Class HTMLAnchorElement
        Inherits HTMLElement

        Friend Sub New(document As HTMLDocument, node As HtmlNode)
            MyBase.New(document, node)
        End Sub

        Public Sub click()
            Document.Open(HtmlEntity.DeEntitize(Node.GetAttributeValue("href", "")))
        End Sub
    End Class

    Public Class HTMLInputTextElement
        Inherits HTMLElement

        Friend Sub New(document As HTMLDocument, node As HtmlNode)
            MyBase.New(document, node)
        End Sub

        Public Property value As String
            Get
                Return HtmlEntity.DeEntitize(Node.GetAttributeValue("value", ""))
            End Get
            Set(text As String)
                Node.SetAttributeValue("value", text)
            End Set
        End Property

        Public ReadOnly Property form As HTMLFormElement
            Get
                Return Document.Wrap(Node.Ancestors("form").FirstOrDefault)
            End Get
        End Property
    End Class

    Public Class HTMLFormElement
        Inherits HTMLElement

        Friend Sub New(document As HTMLDocument, node As HtmlNode)
            MyBase.New(document, node)
        End Sub

        ' A GET to the action with the current values of the named inputs.
        Public Sub submit()
            Dim fields = From input In Node.Descendants("input")
                         Where input.GetAttributeValue("name", "") <> ""
                         Select Uri.EscapeDataString(input.GetAttributeValue("name", "")) & "=" &
                                Uri.EscapeDataString(New HTMLInputTextElement(Document, input).value)
            Dim action = HtmlEntity.DeEntitize(Node.GetAttributeValue("action", ""))
            Document.Open(action.Split("?"c)(0) & "?" & String.Join("&", fields))
        End Sub
    End Class
End Namespace
