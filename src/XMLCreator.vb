' Turns the order quantities entered in a TreeView into an XML order document. The caller sets
' Treemenu, TableNumber and Employee, then calls CreateXMLOrder. CreateXMLOrder builds a fresh
' XmlDocument with a Table root and walks every tree node recursively through FetchOrderNodes and
' IterateNodes4XML. Each quantity node with a positive count becomes an Order element. Its product
' details come from the parent node and its group name from the grandparent node. Ready4Send
' becomes True once any Order is written. XMLAssortiment, XMLLopendeOrders, XMLIWant2Pick and
' DebugMode only hold values set from outside.
Option Explicit On
Imports System.Xml

Public Class XMLCreator
    Private Shared pXTWWriter As XmlTextWriter
    Public Treemenu As TreeView
    Public Property TableNumber() As Integer
        Get
            Return _TableNumber
        End Get
        Set(ByVal Value As Integer)
            _TableNumber = Value
        End Set
    End Property
    Private _TableNumber As Integer

    Public Property DebugMode() As Boolean
        Get
            Return _DebugMode
        End Get
        Set(ByVal Value As Boolean)
            _DebugMode = Value
        End Set
    End Property
    Private _DebugMode As Boolean
    Public Property Ready4Send() As Boolean
        Get
            Return _Ready4Send
        End Get
        Set(ByVal Value As Boolean)
            _Ready4Send = Value
        End Set
    End Property
    Private _Ready4Send As Boolean

    Public Property Employee() As String
        Get
            Return _Employee
        End Get
        Set(ByVal Value As String)
            _Employee = Value
        End Set
    End Property
    Private _Employee As String

    Public Property XMLAssortiment() As String
        Get
            Return _XMLAssortiment
        End Get
        Set(ByVal Value As String)
            _XMLAssortiment = Value
        End Set
    End Property
    Private _XMLAssortiment As String

    Public Property XMLLopendeOrders() As String
        Get
            Return _XMLLopendeOrders
        End Get
        Set(ByVal Value As String)
            _XMLLopendeOrders = Value
        End Set
    End Property
    Private _XMLLopendeOrders As String

    Public Property XMLIWant2Pick() As String
        Get
            Return _XMLIWant2Pick
        End Get
        Set(ByVal Value As String)
            _XMLIWant2Pick = Value
        End Set
    End Property
    Private _XMLIWant2Pick As String


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Replaced on each CreateXMLOrder call. IterateNodes4XML writes into it, so the root element
    ''' must exist before the tree walk starts.
    ''' </summary>
    Private xmlDoc As XmlDocument
    ''' <summary>
    ''' DocumentElement is still Nothing when the declaration is inserted, so the declaration goes
    ''' in first and the root follows it. An exception during the walk is shown in a message box,
    ''' and whatever XML was built so far is still returned. The InnerXml has the form of an xml
    ''' declaration followed by a Table element with Order children.
    ''' </summary>
    Public Function CreateXMLOrder() As String

        xmlDoc = New XmlDocument
        Dim xDecl As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)


        Try
            Dim rootNode As XmlElement = xmlDoc.CreateElement("Table")
            xmlDoc.InsertBefore(xDecl, xmlDoc.DocumentElement)
            xmlDoc.AppendChild(rootNode)
            FetchOrderNodes(Treemenu)
        Catch e As Exception
            MsgBox(e.ToString)
        End Try
        Return xmlDoc.InnerXml
    End Function

    ''' <summary>
    ''' Exceptions here are swallowed silently. A failure ends the walk, and the remaining top-level
    ''' nodes are not visited.
    ''' </summary>
    Private Sub FetchOrderNodes(ByRef NodeTree As TreeView)
        Try
            For Each node As TreeNode In NodeTree.Nodes
                IterateNodes4XML(node)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles one node, then recurses into its children. For example, the path Drinks, then Cola
    ''' with Tag 123, then a quantity node "2" gives an Order with Type Drinks, Prodname Cola, QTY 2
    ''' and artikelnummer 123. Klant, unitprice and vatpct stay empty.
    ''' </summary>
    Private Function IterateNodes4XML(ByVal Node As TreeNode) As Boolean

        Try
            ' A node that is not an InheritTreeNode throws here. The Catch then skips only this
            ' node's Order.
            Dim node1 As InheritTreeNode = CType(Node, InheritTreeNode)


            If node1.QtyNode Then
                ' A non-numeric Text makes CInt throw, and a count of 0 or less produces no Order.
                If CInt(node1.Text) > 0 Then
                    Dim MenuParent As InheritTreeNode = CType(Node.Parent, InheritTreeNode)
                    Dim XMLOrderElement As XmlElement = xmlDoc.CreateElement("Order")
                    Dim XMLTableElement As XmlElement = xmlDoc.CreateElement("Tafel")
                    Dim XMLKlantElement As XmlElement = xmlDoc.CreateElement("klant")
                    Dim XMLEmployeeElement As XmlElement = xmlDoc.CreateElement("Waiter")
                    Dim XMLGroepElement As XmlElement = xmlDoc.CreateElement("Type")
                    Dim XMLNameElement As XmlElement = xmlDoc.CreateElement("Prodname")
                    Dim XMLQTYElement As XmlElement = xmlDoc.CreateElement("QTY")
                    Dim XMLBARCODEElement As XmlElement = xmlDoc.CreateElement("artikelnummer")
                    Dim XMLPRICEElement As XmlElement = xmlDoc.CreateElement("unitprice")
                    Dim XMLDATUMElement As XmlElement = xmlDoc.CreateElement("datum")
                    Dim XMLVATElement As XmlElement = xmlDoc.CreateElement("vatpct")
                    Dim XMLNotitieElement As XmlElement = xmlDoc.CreateElement("notitie")
                    Dim TableNumberTextNode As XmlText = xmlDoc.CreateTextNode(TableNumber.ToString)
                    Dim KlantNAMETextNode As XmlText = xmlDoc.CreateTextNode("")
                    Dim EmployeeNAMETextNode As XmlText = xmlDoc.CreateTextNode(Employee)
                    ' The group name comes from the grandparent node. If the product node has no
                    ' parent, the lookup throws and no Order is written.
                    Dim GroepNAMETextNode As XmlText = xmlDoc.CreateTextNode(MenuParent.Parent.Text)
                    Dim NameTextNode As XmlText = xmlDoc.CreateTextNode(MenuParent.Text)
                    Dim QTYTextNode As XmlText = xmlDoc.CreateTextNode(Node.Text)
                    ' The product node's Tag supplies the article number, and a Tag of Nothing
                    ' throws here.
                    Dim BarcodeTextNode As XmlText = xmlDoc.CreateTextNode(MenuParent.Tag.ToString)
                    Dim PriceTextNode As XmlText = xmlDoc.CreateTextNode("")
                    ' The "g" format gives the current date and time as a short date plus short
                    ' time in the device culture.
                    Dim DatumTextNode As XmlText = xmlDoc.CreateTextNode(Format(Now, "g"))
                    Dim VatTextNode As XmlText = xmlDoc.CreateTextNode("")
                    Dim NotitieTextNode As XmlText = xmlDoc.CreateTextNode(MenuParent.notitie)
                    ' PrependChild puts later orders first, so the Orders end up in reverse tree
                    ' order. The Order is attached only once all its texts are read, so an
                    ' exception above adds no Order. Ready4Send is set only when an Order is added,
                    ' and is never reset here.
                    xmlDoc.DocumentElement.PrependChild(XMLOrderElement)
                    Ready4Send = True

                    XMLOrderElement.AppendChild(XMLTableElement)
                    XMLOrderElement.AppendChild(XMLKlantElement)
                    XMLOrderElement.AppendChild(XMLEmployeeElement)
                    XMLOrderElement.AppendChild(XMLGroepElement)
                    XMLOrderElement.AppendChild(XMLNameElement)
                    XMLOrderElement.AppendChild(XMLQTYElement)
                    XMLOrderElement.AppendChild(XMLBARCODEElement)
                    XMLOrderElement.AppendChild(XMLPRICEElement)
                    XMLOrderElement.AppendChild(XMLDATUMElement)
                    XMLOrderElement.AppendChild(XMLVATElement)
                    XMLOrderElement.AppendChild(XMLNotitieElement)


                    XMLTableElement.AppendChild(TableNumberTextNode)
                    XMLKlantElement.AppendChild(KlantNAMETextNode)
                    XMLEmployeeElement.AppendChild(EmployeeNAMETextNode)
                    XMLGroepElement.AppendChild(GroepNAMETextNode)
                    XMLNameElement.AppendChild(NameTextNode)
                    XMLQTYElement.AppendChild(QTYTextNode)
                    XMLBARCODEElement.AppendChild(BarcodeTextNode)
                    XMLPRICEElement.AppendChild(PriceTextNode)
                    XMLDATUMElement.AppendChild(DatumTextNode)
                    XMLVATElement.AppendChild(VatTextNode)
                    XMLNotitieElement.AppendChild(NotitieTextNode)
                End If
            End If
        Catch ex As Exception

        End Try


        ' The recursion sits outside the Try, so children are still visited when the current node
        ' failed or was skipped.
        For Each child As TreeNode In Node.Nodes
            IterateNodes4XML(child)
        Next
    End Function

End Class
