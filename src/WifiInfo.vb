' Reports on network adapters through OpenNETCF and switches wireless adapters on or off through
' the coredll DevicePowerNotify call. The constructor takes one snapshot of the adapters, and
' getInfo formats that snapshot. WIFION and WIFIOFF fetch a new adapter list on each call and
' append progress to MySb. For each wireless adapter they send a power request to a device name
' built by getKey. ToHexString and getRates are shared helpers that format MAC bytes and rate
' bytes.
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports OpenNETCF.Net
Imports Microsoft.Win32

Public Class WifiInfo

    ''' <summary>
    ''' The PowerState argument is passed to the native call as its integer value, so the enum
    ''' numbers must stay as declared.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="DevicePowerNotify")>
    Private Shared Function DevicePowerNotify(ByVal name As String, ByVal state As PowerState, ByVal flags As Integer) As Integer
    End Function

    <DllImport("coredll", EntryPoint:="SetDevicePower")>
    Private Shared Function SetDevicePower(ByVal pvDevice As String, ByVal Flags As Integer, ByVal state As PowerState) As Integer
    End Function

    ''' <summary>
    ''' These are the Windows CE device power states: D0 is full on and D4 is off. WIFION requests
    ''' D0 and WIFIOFF requests D4.
    ''' </summary>
    Private Enum PowerState
        PwrDeviceUnspecified = -1
        D0 = 0
        D1 = 1
        D2 = 2
        D3 = 3
        D4 = 4
        PwrDeviceMaximum = 5
    End Enum

    Private adapterCollection As OpenNETCF.Net.AdapterCollection
    Private APCollection As OpenNETCF.Net.AccessPointCollection
    Private adapter As Adapter
    Private Nics As OpenNETCF.Net.NetworkInformation.NetworkInterface()
    Private AP As OpenNETCF.Net.AccessPoint
    Private ac As OpenNETCF.Net.AdapterCollection

    ''' <summary>
    ''' Lookup table for ToHexString, where an index from 0 to 15 gives the digit for one nibble.
    ''' </summary>
    Private Shared hexDigits() As Char = { _
       "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, _
       "8"c, "9"c, "A"c, "B"c, "C"c, "D"c, "E"c, "F"c}

    Private n_AccessPoints As New List(Of String)
    Private n_string As String
    Property AccessPoints As List(Of String)
        Get
            Return n_AccessPoints
        End Get
        Set(value As List(Of String))
            n_AccessPoints = value
        End Set
    End Property

    ''' <summary>
    ''' Log text that WIFION and WIFIOFF append to across calls. Nothing in this class clears it.
    ''' </summary>
    Public MySb As New Text.StringBuilder
    ''' <summary>
    ''' Shows each adapter's details in message boxes, then asks each wireless adapter to power up.
    ''' The return code of DevicePowerNotify is not checked; only exceptions are reported.
    ''' </summary>
    Public Sub WIFION()
        ac = Networking.GetAdapters
        MySb.Append("Aantal ac's: " & ac.Count & vbCrLf)
        For Each ad As OpenNETCF.Net.Adapter In ac
            MsgBox(ad.Name) '---Name---
            MsgBox(ad.IsWireless) '---on wireless----
            MsgBox("mac address : " & Convert.ToString(ad.MacAddress))
            MsgBox("ip : " & ad.CurrentIpAddress) '---currentIPAddress---
            If ad.IsWireless Then
                MsgBox("access point : " & ad.AssociatedAccessPoint.ToString())
                MsgBox("signal strength : " & ad.SignalStrength.ToString())
            End If

            MySb.Append("Naam: " & ad.Name & " = ")
            If ad.IsWireless = True Then
                Try
                    ' The device name is the getKey result, a backslash and the adapter name. A
                    ' missing key, or a key with no subkeys, makes getKey throw, and the Catch
                    ' below reports it.
                    DevicePowerNotify(getKey() & "\" & ad.Name, PowerState.D0, 1)
                Catch ex As Exception
                    MsgBox("ERR:" & ex.ToString)
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Runs the same walk as WIFION without the message boxes and asks each wireless adapter for
    ''' D4. The AccessPoints list is emptied first.
    ''' </summary>
    Public Sub WIFIOFF()
        AccessPoints.Clear()
        MySb.Append("OFF: " & vbCrLf)
        ac = Networking.GetAdapters
        MySb.Append("Aantal ac's: " & ac.Count & vbCrLf)
        For Each ad As OpenNETCF.Net.Adapter In ac
            MySb.Append("Naam: " & ad.Name & " = ")
            If ad.IsWireless Then
                Try
                    DevicePowerNotify(getKey() & "\" & ad.Name, PowerState.D4, 1)
                Catch ex As Exception
                    MsgBox("ERR:" & ex.ToString)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the name of the first subkey of the Suspend power-state key, in GetSubKeyNames
    ''' order. If the key is absent, Suspend is Nothing. If it has no subkeys, GetValue(0) throws.
    ''' Either way the exception reaches the caller.
    ''' </summary>
    Private Function getKey() As String
        Dim RegistryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim Suspend As Microsoft.Win32.RegistryKey = RegistryKey.OpenSubKey("System\CurrentControlSet\Control\Power\State\Suspend")
        Dim nam() As String = Suspend.GetSubKeyNames()
        Suspend.Close()
        getKey = nam.GetValue(0).ToString
    End Function

    ''' <summary>
    ''' getInfo reports on this snapshot only, so adapters added or removed later do not appear in
    ''' it.
    ''' </summary>
    Public Sub New()
        adapterCollection = OpenNETCF.Net.Networking.GetAdapters()
    End Sub

    ''' <summary>
    ''' Builds lines separated by vbLf. Wireless adapters get a block of address and signal lines,
    ''' and every adapter gets a block per nearby access point. The idt indent only ever widens
    ''' during one call.
    ''' </summary>
    Public Function getInfo() As String
        Dim Result As String = vbNullString
        Dim idt As String = " "

        For Each adapter As OpenNETCF.Net.Adapter In adapterCollection
            If adapter.IsWireless Then
                Result &= idt & "Adapter " & adapter.Name & vbLf
                idt = "   "
                Result &= idt & "IP: " & adapter.CurrentIpAddress.ToString() & vbLf
                Result &= idt & "Subnet: " & adapter.CurrentSubnetMask.ToString() & vbLf
                Result &= idt & "Mac: " & ToHexString(adapter.MacAddress, 6) & vbLf
                Result &= idt & "DHCP: " & adapter.DhcpServer.ToString() & vbLf
                Result &= idt & "Gateway: " & adapter.Gateway.ToString() & vbLf
                Result &= idt & "Signal: " & adapter.SignalStrength.ToString() & vbLf
            End If

            ' Nearby access points are read for every adapter, including wired ones.
            Me.APCollection = adapter.NearbyAccessPoints

            For Each accesspoint As OpenNETCF.Net.AccessPoint In APCollection
                Result &= idt & "Assoc.AP: " & accesspoint.Name & vbLf
                ' Once one access point has been listed, the indent stays at five spaces. A
                ' following adapter's header and details are then indented by five spaces as well.
                idt = "     "
                Result &= idt & "Mode: " & accesspoint.InfrastructureMode.ToString() & vbLf
                Result &= idt & "Rates: " & getRates(accesspoint.SupportedRates) & vbLf
                Result &= idt & "Mac: " & ToHexString(accesspoint.MacAddress, 6) & vbLf
                Result &= vbLf
            Next
            Result &= vbLf
        Next

        getInfo = Result
    End Function

    Public Function getAdapter(ByVal index As Integer) As OpenNETCF.Net.Adapter
        Dim adapters As AdapterCollection = Nothing
        Dim count As Integer = 0

        If adapters Is Nothing Then
            adapters = OpenNETCF.Net.Networking.GetAdapters()
            count = adapters.Count
        End If

        ' The adapter at index, or Nothing when index is past the last adapter.
        adapter = Nothing
        If index < count Then
            adapter = adapters(index)
        End If

        getAdapter = adapter
    End Function

    ''' <summary>
    ''' len is clamped to the array length. Each byte becomes two hex digits and a space. For
    ''' example, bytes 00 1A with len 6 give "00 1A ", trailing space included.
    ''' </summary>
    Public Shared Function ToHexString(ByVal bytes() As Byte, ByVal len As Integer) As String
        Dim s As String = ""
        If len > bytes.Length Then
            len = bytes.Length
        End If
        For i As Integer = 0 To len - 1
            Dim v As Integer = bytes(i)
            s += hexDigits(v >> 4) & hexDigits(v And &HF) & " "
        Next
        ToHexString = s
    End Function

    ''' <summary>
    ''' Each byte is masked with 7F to drop the 802.11 basic-rate flag, then halved because the
    ''' units are 500 kbps. For example, 82 gives 1 and 16 (decimal 22) gives 11, so the output is
    ''' "1 11 ". Zero bytes are skipped.
    ''' </summary>
    Public Shared Function getRates(ByVal bytes() As Byte) As String
        Dim s As String = ""

        For i As Integer = 0 To bytes.Length - 1
            Dim v As Integer = bytes(i) And &H7F
            Dim rate As Double = v * 0.5
            If rate > 0.0 Then
                s &= rate.ToString() & " "
            End If
        Next
        getRates = s
    End Function

End Class
