Option Strict On
Option Explicit On 


Public Class PowerSave

    'API Declaration
    Private Declare Function SetPowerRequirement Lib "coredll.dll" Alias "SetPowerRequirement" (ByVal pvDevice As String, ByVal DeviceState As PowerState, ByVal DeviceFlags As Integer, ByVal pvSystemState As IntPtr, ByVal StateFlags As Integer) As IntPtr
    Private Declare Function ReleasePowerRequirement Lib "coredll.dll" Alias "ReleasePowerRequirement" (ByVal handle As IntPtr) As Integer

    'Condition Check and API Call
    Private handle As IntPtr
    'Start preventing power save (Disable Power OFF)
    Public Sub Activate()
        'Keep Backlight ON
        handle = SetPowerRequirement("BKL1:", PowerState.D0, 1, IntPtr.Zero, 0)
    End Sub

    'Release power save state (Enable Power OFF)
    Public Sub Release()
        'handle = 0x00 : The state before setPowerRequirement is not stored
        If ((handle.ToInt32) <> 0) Then
            ReleasePowerRequirement(handle)
            handle = IntPtr.Zero
        End If
    End Sub

    Private Enum PowerState As Integer
        PwrDeviceUnspecified = -1
        D0 = 0                 'Full On: Full power (highest power state)
        D1 = 1
        D2 = 2
        D3 = 3
        D4 = 4                 'Off: No power (lowest power state)
        PwrDeviceMaximum       'Not a valid status and not to be used as a parameter to these functions
    End Enum

End Class
