''' <summary>
''' The terminator that SendData and SendConChecker append to each message.
''' </summary>
Public Module Network
    Public Const Terminator As String = "<data_end>"

    ''' <summary>
    ''' Whether the bytes received so far end with the terminator.
    ''' </summary>
    Public Function CheckForTerminator(ByVal data() As Byte) As Boolean
        Return System.Text.Encoding.UTF8.GetString(data).EndsWith(Terminator)
    End Function
End Module
