' Stand-in for the restaurant's order server, which is not part of this project: it listens on
' 127.0.0.1, on the port from its command line (by default 10200, the PortNumber setting's
' default), prints each message it receives up to the terminator <data_end>, and answers each by
' sending the same text back with the terminator.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module OrderServer
    Private Const Terminator As String = "<data_end>"

    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 0, CInt(args(0)), 10200))
        listener.Start()
        Console.WriteLine("Order server listening on " & listener.LocalEndpoint.ToString())
        Serve(listener)
    End Sub

    ''' <summary>Accepts clients for ever, each on a thread of its own.</summary>
    Public Sub Serve(ByVal listener As TcpListener)
        While True
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim reader As New Thread(Sub() Answer(client))
            reader.IsBackground = True
            reader.Start()
        End While
    End Sub

    Private Sub Answer(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim received As New MemoryStream
            Dim buffer(4095) As Byte
            Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
            While count > 0
                received.Write(buffer, 0, count)
                Dim text As String = Encoding.UTF8.GetString(received.ToArray())
                Dim start As Integer = 0
                Dim ends As Integer = text.IndexOf(Terminator)
                While ends >= 0
                    Dim message As String = text.Substring(start, ends - start)
                    Console.WriteLine(message)
                    Dim reply() As Byte = Encoding.UTF8.GetBytes(message & Terminator)
                    stream.Write(reply, 0, reply.Length)
                    start = ends + Terminator.Length
                    ends = text.IndexOf(Terminator, start)
                End While
                ' Keeps the bytes after the last terminator as they came, a character cut in two included.
                Dim rest() As Byte = received.ToArray().Skip(Encoding.UTF8.GetByteCount(text.Substring(0, start))).ToArray()
                received.SetLength(0)
                received.Write(rest, 0, rest.Length)
                count = stream.Read(buffer, 0, buffer.Length)
            End While
        End Using
    End Sub
End Module
