''' <summary>
''' Resolves paths relative to the program. AppliPath joins a file name to the directory of the
''' running assembly's code base. GetThisDir returns the current directory and falls back to the
''' assembly's directory when that call throws.
''' </summary>
Public Class IOTool

    Public Function AppliPath(ByVal MyFilename As String) As String
        Dim MyCodeBase As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
        Dim MyAppliPath As String = System.IO.Path.GetDirectoryName(New Uri(MyCodeBase).LocalPath)
        Dim MyFullFilename As String = System.IO.Path.Combine(MyAppliPath, MyFilename)
        Return MyFullFilename
    End Function


    Public Shared Function GetThisDir() As String
        Try
            Return System.IO.Directory.GetCurrentDirectory()
        Catch
            Dim MyCodeBase As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
            Dim MyAppliPath As New System.IO.FileInfo(MyCodeBase)
            Return MyAppliPath.DirectoryName
        End Try
    End Function
End Class
