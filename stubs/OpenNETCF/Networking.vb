' Stand-in for OpenNETCF.Net, which NuGet does not serve. It holds only the members that ObriLix's
' WifiInfo calls. The adapters and access points are the device's radio, which this machine lacks:
' they are read from adapters.xml beside this assembly, or from the file that the environment
' variable OPENNETCF_DATA names.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml

Public Class Networking
    Public Shared Function GetAdapters() As AdapterCollection
        Dim path As String = Environment.GetEnvironmentVariable("OPENNETCF_DATA")
        If String.IsNullOrEmpty(path) Then
            path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(Networking).Assembly.Location), "adapters.xml")
        End If
        Dim doc As New XmlDocument
        doc.Load(path)
        Dim adapters As New AdapterCollection
        For Each node As XmlElement In doc.DocumentElement.SelectNodes("adapter")
            adapters.Add(New Adapter(node))
        Next
        Return adapters
    End Function

    ''' <summary>"00:0F:B5:12:34:56" gives its six bytes; "82 84 0B" gives three.</summary>
    Friend Shared Function ParseBytes(ByVal text As String) As Byte()
        Dim parts() As String = text.Split(New Char() {":"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim bytes(parts.Length - 1) As Byte
        For i As Integer = 0 To parts.Length - 1
            bytes(i) = Convert.ToByte(parts(i), 16)
        Next
        Return bytes
    End Function
End Class

Public Class AdapterCollection
    Inherits Collection(Of Adapter)
End Class

Public Class AccessPointCollection
    Inherits Collection(Of AccessPoint)
End Class

Public Class Adapter
    Public ReadOnly Name As String
    Public ReadOnly IsWireless As Boolean
    Public ReadOnly MacAddress As Byte()
    Public ReadOnly CurrentIpAddress As String
    Public ReadOnly CurrentSubnetMask As String
    Public ReadOnly DhcpServer As String
    Public ReadOnly Gateway As String
    ''' <summary>Received signal strength in dBm; 0 for a wired adapter.</summary>
    Public ReadOnly SignalStrength As Integer
    Public ReadOnly AssociatedAccessPoint As AccessPoint
    Public ReadOnly NearbyAccessPoints As New AccessPointCollection

    Friend Sub New(ByVal node As XmlElement)
        Name = node.GetAttribute("name")
        IsWireless = Boolean.Parse(node.GetAttribute("wireless"))
        MacAddress = Networking.ParseBytes(node.GetAttribute("mac"))
        CurrentIpAddress = node.GetAttribute("ip")
        CurrentSubnetMask = node.GetAttribute("subnet")
        DhcpServer = node.GetAttribute("dhcp")
        Gateway = node.GetAttribute("gateway")
        SignalStrength = CInt(node.GetAttribute("signal"))
        For Each apNode As XmlElement In node.SelectNodes("accesspoint")
            Dim ap As New AccessPoint(apNode)
            NearbyAccessPoints.Add(ap)
            If ap.Name = node.GetAttribute("associated") Then AssociatedAccessPoint = ap
        Next
    End Sub
End Class

Public Class AccessPoint
    Public ReadOnly Name As String
    Public ReadOnly InfrastructureMode As String
    ''' <summary>802.11 rate bytes: 500 kbit/s units in the low 7 bits, the top bit for a basic rate.</summary>
    Public ReadOnly SupportedRates As Byte()
    Public ReadOnly MacAddress As Byte()

    Friend Sub New(ByVal node As XmlElement)
        Name = node.GetAttribute("name")
        InfrastructureMode = node.GetAttribute("mode")
        SupportedRates = Networking.ParseBytes(node.GetAttribute("rates"))
        MacAddress = Networking.ParseBytes(node.GetAttribute("mac"))
    End Sub

    Public Overrides Function ToString() As String
        Return Name & " (" & InfrastructureMode & ")"
    End Function
End Class

Namespace NetworkInformation
    Public Class NetworkInterface
    End Class
End Namespace
