''' <summary>
''' Holds app-wide shared values: port, host, employee, address, leave flag.
''' </summary>
Public Module General
    Public PORT_NUM As Integer
    Public HOSTNAME As String
    Public EMPLOYEENAME As String
    Public LeaveBuilding As Boolean
    Public MYIPADDRESS As String
End Module
