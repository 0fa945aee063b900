Imports Microsoft.Win32.Registry

Public Class Device

    Private regVersion As Microsoft.Win32.RegistryKey
    Private keyName As String = "ControlPanel\\Backlight"

    Public Sub SetBatteryTimeOut()
        Try
            regVersion = CurrentUser.OpenSubKey(keyName, True)
            regVersion.SetValue("BatteryTimeout", 900)
            regVersion.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
