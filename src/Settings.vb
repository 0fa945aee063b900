''' <summary>
''' Names the setting keys, pairs each key with a default text in a two-column table, and loads that
''' table into a dictionary-backed Settings object, which [Global] creates once.
''' </summary>
Public Class SettingKeys
    Public Const PortNumber As String = "PortNumber"
    Public Const HostName As String = "HostName"
    Public Const CryptPassphrase As String = "Passphrase"
    Public Const Sleepsetting As String = "Sleepsetting"
    Public Const Employee As String = "Employee"
    Public Const MaxTable As String = "MaxTable"
    Public Const IpAddress As String = "IpAddress"
End Class

Public Class SettingDefaults
    Public Shared Values(,) As String =  _
      {{SettingKeys.PortNumber, "10200"}, _
       {SettingKeys.IpAddress, "0.0.0.0"}, _
       {SettingKeys.HostName, ""}, _
       {SettingKeys.Sleepsetting, "2000"}, _
       {SettingKeys.Employee, "Jane Doe"}, _
       {SettingKeys.MaxTable, "20"}, _
       {SettingKeys.CryptPassphrase, "<PASSPHRASE>"}}
End Class

''' <summary>
''' Holds the key/text pairs it is given; GetString gives the text stored under a key.
''' </summary>
Public Class Settings
    Private _values As New Dictionary(Of String, String)

    Public Sub New(ByVal values(,) As String)
        For i As Integer = 0 To values.GetUpperBound(0)
            ' Column 0 is the key and column 1 the text; if a key appears twice, the later row's
            ' text wins.
            _values(values(i, 0)) = values(i, 1)
        Next
    End Sub

    Public Function GetString(ByVal key As String) As String
        ' An unknown key throws KeyNotFoundException rather than returning Nothing.
        Return _values(key)
    End Function
End Class
