Imports System.Text
Imports Microsoft.Win32

Public Class DeviceTests
    <Fact>
    Public Sub EncryptedDataComesBackOnlyWithTheSamePassphrase()
        Dim data() As Byte = Encoding.UTF8.GetBytes("Table 4: two cola")
        Dim encrypted() As Byte = Crypto.Encrypt("secret", data)

        ' The 17 plaintext bytes come back as 24, so the output is longer than the input.
        Assert.Equal(24, encrypted.Length)
        ' Only the first 17 bytes are compared, so the check ignores the extra length.
        Assert.NotEqual(data, encrypted.Take(data.Length).ToArray())
        Assert.Equal(data, Crypto.Decrypt("secret", encrypted))
        ' A wrong passphrase must throw, and the message must start with "CryptDecrypt failed.".
        Dim failure As SystemException = Assert.Throws(Of SystemException)(Function() Crypto.Decrypt("wrong", encrypted))
        Assert.StartsWith("CryptDecrypt failed.", failure.Message)
    End Sub

    <Fact>
    Public Sub RegistryReadsWhatMicrosoftWin32Wrote()
        ' The values are written with the platform's own registry API, so ObriLix.Registry is
        ' checked against an independent writer.
        Using key As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ObriLixTests")
            key.SetValue("Server", "kitchen <1>")
            key.SetValue("Port", 10200)
        End Using

        Assert.Equal("kitchen <1>", ObriLix.Registry.GetString(ObriLix.Registry.RootKey.CurrentUser, "Software\ObriLixTests", "Server"))
        Assert.Equal(10200, ObriLix.Registry.GetInt(ObriLix.Registry.RootKey.CurrentUser, "Software\ObriLixTests", "Port"))
        ' A missing value reads as an empty string, and a missing key reads as 0 from GetInt.
        Assert.Equal("", ObriLix.Registry.GetString(ObriLix.Registry.RootKey.CurrentUser, "Software\ObriLixTests", "Missing"))
        Assert.Equal(0, ObriLix.Registry.GetInt(ObriLix.Registry.RootKey.CurrentUser, "Software\NoSuchKey", "Port"))
    End Sub

    <Fact>
    Public Sub BatteryTimeoutIsWrittenUnderBacklight()
        ' The Backlight key is created first, so it exists when SetBatteryTimeOut runs.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("ControlPanel\Backlight").Close()

        Call New ObriLix.Device().SetBatteryTimeOut()

        Assert.Equal(900, ObriLix.Registry.GetInt(ObriLix.Registry.RootKey.CurrentUser, "ControlPanel\Backlight", "BatteryTimeout"))
    End Sub

    <Fact>
    Public Sub KioskSipButtonTogglesTheInputPanel()
        ' With a 240 by 320 client area, the SIP button is expected at 198, 298, that is 42 in
        ' from the right and 22 up from the bottom.
        Using form As New Form With {.ClientSize = New Size(240, 320)}
            form.Show()
            Dim kiosk As New CEKiosk.Kiosk(form)
            Dim started() As String = DeviceLines(AddressOf kiosk.Start)
            Dim sip As Button = form.Controls.OfType(Of Button)().Single()
            ' Two clicks must turn the input panel on, then off, each with exactly one device
            ' line.
            Dim clicks() As String = DeviceLines(Sub()
                                                     sip.PerformClick()
                                                     sip.PerformClick()
                                                 End Sub)

            Assert.Contains("coredll: ShowWindow: taskbar hidden", started)
            Assert.Contains("coredll: EnableWindow: taskbar disabled", started)
            Assert.Equal(New Point(form.ClientSize.Width - 42, form.ClientSize.Height - 22), sip.Location)
            Assert.Equal({"coredll: SipShowIM: input panel on", "coredll: SipShowIM: input panel off"}, clicks)
            ' Stop must find the taskbar before showing and enabling it again, in that order.
            Assert.Equal({"coredll: FindWindow: HHTaskBar found", "coredll: ShowWindow: taskbar shown", "coredll: EnableWindow: taskbar enabled"}, DeviceLines(AddressOf kiosk.Stop))
        End Using
    End Sub

    <Fact>
    Public Sub SoundsReachTheDeviceFromFileAndStream()
        ' 4000 one-byte samples at 8000 Hz last 4000 / 8000 = 0.50 s, the duration expected below.
        Dim wav() As Byte = MakeWav(8000, 4000)
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, wav)

        Dim lines() As String = DeviceLines(Sub()
                                                Call New CFSound(file).Play()
                                                Call New CFSound(New MemoryStream(wav)).PlaySync()
                                                ' 41 zero bytes have no RIFF/WAVE header, so nothing
                                                ' is played.
                                                Call New CFSound(New MemoryStream(New Byte(40) {})).Play()
                                            End Sub)

        ' Play from a file is logged as async and names the path; PlaySync from a stream is logged
        ' as sync and as memory.
        Assert.Equal({"coredll: PlaySound: " & file & ", 8000 Hz, 1 channel(s), 8 bit, 0.50 s, async",
                      "coredll: PlaySound: memory, 8000 Hz, 1 channel(s), 8 bit, 0.50 s, sync",
                      "coredll: PlaySound: memory is no WAVE, nothing played"}, lines)
    End Sub

    <Fact>
    Public Sub BacklightIsHeldUntilReleased()
        Dim backlight As New PowerSave
        Dim lines() As String = DeviceLines(Sub()
                                                backlight.Activate()
                                                backlight.Release()
                                                ' The second Release must produce no line, so
                                                ' exactly two lines are expected.
                                                backlight.Release()
                                            End Sub)

        Assert.Equal(2, lines.Length)
        ' The handle in parentheses is matched as digits, not as a fixed value.
        Assert.Matches("^coredll: SetPowerRequirement: BKL1: held at D0 \(handle (\d+)\)$", lines(0))
        Assert.Matches("^coredll: ReleasePowerRequirement: BKL1: no longer held at D0 \(handle \d+\)$", lines(1))
    End Sub

    ''' <summary>A mono 8-bit PCM WAV image of the given sample rate and sample count.</summary>
    Private Shared Function MakeWav(ByVal rate As Integer, ByVal samples As Integer) As Byte()
        Dim stream As New MemoryStream
        Dim w As New BinaryWriter(stream)
        ' The RIFF size counts everything after its own 8 bytes: 4 for WAVE, 24 for the fmt chunk
        ' and 8 for the data header, making 36, plus the samples; 4000 samples give 4036.
        w.Write(Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + samples) : w.Write(Encoding.ASCII.GetBytes("WAVEfmt "))
        ' The fmt chunk is 16 bytes: PCM format 1, mono, the sample rate, a byte rate equal to the
        ' rate because each frame is one byte, block align 1 and 8 bits per sample.
        w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(rate) : w.Write(rate) : w.Write(CShort(1)) : w.Write(CShort(8))
        ' The data chunk holds silent zero samples.
        w.Write(Encoding.ASCII.GetBytes("data")) : w.Write(samples) : w.Write(New Byte(samples - 1) {})
        Return stream.ToArray()
    End Function
End Class
