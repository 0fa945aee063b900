Imports Microsoft.Win32.Registry

Public Class Device

    Private backlightKey As Microsoft.Win32.RegistryKey
    Private keyName As String = "ControlPanel\Backlight"

    ''' <summary>
    ''' Writes 900 as BatteryTimeout under the current user's ControlPanel\Backlight key. Any
    ''' exception, including the one from a missing key (OpenSubKey returns Nothing), is ignored.
    ''' </summary>
    Public Sub SetBatteryTimeOut()
        Try
            backlightKey = CurrentUser.OpenSubKey(keyName, True)
            backlightKey.SetValue("BatteryTimeout", 900)
            backlightKey.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
