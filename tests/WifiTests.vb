Public Class WifiTests
    <Fact>
    Public Sub InfoListsTheWirelessAdapterAndItsAccessPoints()
        Dim wifi As New WifiInfo
        Dim info As String = wifi.getInfo()

        Assert.Contains(" Adapter TIACXWLN1" & vbLf & "   IP: 10.1.2.31" & vbLf, info)
        Assert.Contains("   Mac: 00 0F B5 12 34 56 " & vbLf, info)
        Assert.Contains("   Signal: -58" & vbLf, info)
        ' Rates print in 500 kbit/s units, so a rate byte 0B, eleven units, shows as 5.5.
        Assert.Contains("Assoc.AP: Terrace" & vbLf & "     Mode: Infrastructure" & vbLf & "     Rates: 1 2 5.5 11 " & vbLf, info)
        Assert.DoesNotContain("Adapter PCI\NE20001", info)
        Assert.Equal("TIACXWLN1", wifi.getAdapter(1).Name)
        Assert.Equal("PCI\NE20001", wifi.getAdapter(0).Name)
    End Sub

    <Fact>
    Public Sub RadioPowersOnlyTheWirelessAdapterOffAndOn()
        Dim suspend As String = "System\CurrentControlSet\Control\Power\State\Suspend\{98c5250d-c29a-4985-ae5f-afe5367e5006}"
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(suspend).Close()
        Dim wifi As New WifiInfo

        Dim off() As String = DeviceLines(AddressOf wifi.WIFIOFF)
        ' WIFION runs under PressingReturn so any message box it shows is dismissed and the call
        ' can return.
        Dim [on]() As String = DeviceLines(Sub() PressingReturn(AddressOf wifi.WIFION))

        Dim device As String = "{98c5250d-c29a-4985-ae5f-afe5367e5006}\TIACXWLN1"
        Assert.Equal({"coredll: DevicePowerNotify: " & device & " from D0 to D4"}, off)
        Assert.Equal({"coredll: DevicePowerNotify: " & device & " from D4 to D0"}, [on])
    End Sub
End Class
