' What the handheld does with ObriLix: it takes its settings, builds an order on a menu tree, sends
' it to the order server and shows what comes back. The server's address is the first argument.
Imports ObriLix

Module Program
    Sub Main(ByVal args() As String)
        ' The three settings and args(0) are assigned before the UserConnection below is created;
        ' CInt throws if the stored port is not numeric, and args(0) throws when the program gets
        ' no argument.
        PORT_NUM = CInt([Global].Settings.GetString(SettingKeys.PortNumber))
        EMPLOYEENAME = [Global].Settings.GetString(SettingKeys.Employee)
        HOSTNAME = [Global].Settings.GetString(SettingKeys.HostName)
        MYIPADDRESS = args(0)

        Dim menu As New TreeView
        Dim drinks As New InheritTreeNode With {.Text = "Drinks"}
        menu.Nodes.Add(drinks)
        ' Each product carries its article number in Tag and its quantity as a child node; Water
        ' gets quantity 0, which the library test shows yields no Order element.
        AddProduct(drinks, "Cola", "1001", "no ice", 2)
        AddProduct(drinks, "Coffee", "1002", "with milk", 1)
        AddProduct(drinks, "Water", "1003", "", 0)

        Dim creator As New XMLCreator With {.Treemenu = menu, .TableNumber = 7, .Employee = EMPLOYEENAME}
        Dim order As String = creator.CreateXMLOrder()
        Console.WriteLine("Sending: " & order)

        Dim connection As New UserConnection
        If Not connection.Connected Then
            Console.WriteLine("No connection to the order server.")
            Return
        End If
        ' The handler sets this event, so Main can block until the first answer arrives or 15000
        ' ms pass.
        Dim answered As New Threading.ManualResetEvent(False)
        ' The handler is attached before SendData, so an answer cannot arrive unobserved.
        AddHandler connection.LineReceived, Sub(sender As UserConnection, data As String)
                                                Console.WriteLine("Received: " & data)
                                                answered.Set()
                                            End Sub
        connection.SendData(order)
        ' WaitOne returns False on timeout; the connection is closed in both cases.
        If Not answered.WaitOne(15000) Then Console.WriteLine("The order server did not answer.")
        connection.Close()
    End Sub

    Private Sub AddProduct(ByVal group As InheritTreeNode, ByVal name As String, ByVal articleNumber As String, ByVal note As String, ByVal quantity As Integer)
        Dim product As New InheritTreeNode With {.Text = name, .Tag = articleNumber, .notitie = note, .ItemNode = True}
        product.Nodes.Add(New InheritTreeNode With {.Text = quantity.ToString(), .QtyNode = True})
        group.Nodes.Add(product)
    End Sub
End Module
