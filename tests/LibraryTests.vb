Imports System.Xml

Public Class LibraryTests
    <Fact>
    Public Sub SettingsGiveTheTextStoredUnderEachKey()
        ' These expectations depend on the values held in the settings store that
        ' [Global].Settings reads.
        Assert.Equal("10200", [Global].Settings.GetString(SettingKeys.PortNumber))
        Assert.Equal("Jane Doe", [Global].Settings.GetString(SettingKeys.Employee))
    End Sub

    <Fact>
    Public Sub OrderXmlHoldsOneOrderForEachPositiveQuantity()
        Dim menu As New TreeView
        Dim group As New InheritTreeNode With {.Text = "Drinks"}
        menu.Nodes.Add(group)
        ' Cola gets quantity 2 and Water gets 0, each as a QtyNode child of its product node.
        For Each product As String() In {New String() {"Cola", "1001", "no ice", "2"}, New String() {"Water", "1002", "", "0"}}
            Dim node As New InheritTreeNode With {.Text = product(0), .Tag = product(1), .notitie = product(2)}
            node.Nodes.Add(New InheritTreeNode With {.Text = product(3), .QtyNode = True})
            group.Nodes.Add(node)
        Next
        Dim creator As New XMLCreator With {.Treemenu = menu, .TableNumber = 4, .Employee = "Jane Doe"}

        Dim doc As New XmlDocument
        doc.LoadXml(creator.CreateXMLOrder())

        Dim orders As XmlNodeList = doc.SelectNodes("/Table/Order")
        ' Only Cola yields an Order element; Water's zero quantity is left out.
        Assert.Equal(1, orders.Count)
        Dim order As XmlNode = orders(0)
        ' The table number and employee come from the creator, and the group node's text becomes
        ' Type.
        Assert.Equal("4", order("Tafel").InnerText)
        Assert.Equal("Jane Doe", order("Waiter").InnerText)
        Assert.Equal("Drinks", order("Type").InnerText)
        Assert.Equal("Cola", order("Prodname").InnerText)
        Assert.Equal("2", order("QTY").InnerText)
        Assert.Equal("1001", order("artikelnummer").InnerText)
        Assert.Equal("no ice", order("notitie").InnerText)
    End Sub

    <Fact>
    Public Sub CryptoHelpersScrambleConvertAndWriteTheVCard()
        ' ScrambleKey reverses the characters, so "abcd" becomes "dcba".
        Assert.Equal("dcba", Crypto.ScrambleKey("abcd"))
        Dim hex As String = Crypto.ConvertToHexString(New Byte() {0, 10, 255})
        ' Each byte becomes two uppercase hex digits, separated by single spaces, and
        ' ConvertFromHexString reverses this exactly.
        Assert.Equal("00 0A FF", hex)
        Assert.Equal(New Byte() {0, 10, 255}, Crypto.ConvertFromHexString(hex))

        Dim file As String = Path.GetTempFileName()
        ' Val1 keeps its value in a val attribute in the DS2006 namespace, while Val2 and Val4
        ' hold element text; the third value is not checked.
        Assert.True(Crypto.CreateVCard(file, "Jane", "jane@example.org", "P-1", "K-2"))
        Dim card As New XmlDocument
        card.Load(file)
        Assert.Equal("Jane", CType(card.SelectSingleNode("/VCard/Val1"), XmlElement).GetAttribute("val", "DS2006"))
        Assert.Equal("jane@example.org", card.SelectSingleNode("/VCard/Val2").InnerText)
        Assert.Equal("K-2", card.SelectSingleNode("/VCard/Val4").InnerText)
    End Sub

    <Fact>
    Public Sub AppliPathGivesTheFileBesideTheLibrary()
        Dim expected As String = Path.Combine(Path.GetDirectoryName(GetType(IOTool).Assembly.Location), "adapters.xml")
        Assert.Equal(expected, New IOTool().AppliPath("adapters.xml"))
        Assert.True(File.Exists(expected))
    End Sub

    <Fact>
    Public Sub LoadImageGivesTheEmbeddedPlaceholder()
        Dim image As Bitmap = [Global].LoadImage("Title_metal_small.bmp")
        ' The embedded placeholder must be 48 by 16 pixels.
        Assert.Equal(New Size(48, 16), image.Size)
    End Sub
End Class
