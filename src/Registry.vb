''' <summary>
''' Reads string and integer registry values by calling the native registry functions in
''' coredll.dll. GetString and GetInt both go through GetValue, which opens the key, asks for the
''' value's size, reads the raw bytes and closes the key. Each public reader then converts the bytes
''' and swallows any failure, returning an empty string or zero. The private constructor means only
''' the shared members are used.
''' </summary>
Public Class Registry

    Public Enum RootKey As Integer
        ''' <summary>
        ''' Each member is a predefined native root handle, passed directly as the hKey argument of
        ''' RegOpenKeyEx.
        ''' </summary>
        ClassesRoot = &H80000000
        CurrentUser = &H80000001
        LocalMachine = &H80000002
        Users = &H80000003
    End Enum


    Private Sub New()   'Prevent instantiation
    End Sub

    ''' <summary>
    ''' Returns the value decoded as UTF-16 without its terminating null characters, or an empty
    ''' string when the value is missing or empty, or when any step throws.
    ''' </summary>
    Public Shared Function GetString(ByVal rootKey As RootKey, ByVal keyName As String, ByVal valueName As String) As String
        Dim value As String = [Global].ConstValues.EmptyString

        Try
            Dim data As Byte() = GetValue(rootKey, keyName, valueName)
            If Not data Is Nothing Then
                value = System.Text.Encoding.Unicode.GetString(data, 0, data.Length).TrimEnd(ChrW(0))
            End If
        Catch
        End Try

        Return value
    End Function

    Public Shared Function GetInt(ByVal rootKey As RootKey, ByVal keyName As String, ByVal valueName As String) As Integer
        Dim value As Integer = 0

        Try
            Dim data As Byte() = GetValue(rootKey, keyName, valueName)
            If Not data Is Nothing Then
                ' Reads the first four bytes in machine byte order; a value shorter than four
                ' bytes throws, and the empty Catch leaves 0, so a two-byte value gives 0.
                value = BitConverter.ToInt32(data, 0)
            End If
        Catch
        End Try

        Return value
    End Function

    Private Shared Function GetValue(ByVal rootKey As RootKey, ByVal keyName As String, ByVal valueName As String) As Byte()
        Dim retVal As Byte() = Nothing
        Dim key As Integer = 0
        Dim valueKind As Integer
        Try
            If WinApi.RegOpenKeyEx(rootKey, keyName, 0, 0, key) = 0 Then
                Dim length As Integer = 0
                ' The first query passes no buffer, so it only fills length with the value's byte
                ' size; a missing value leaves length at 0 and retVal stays Nothing.
                WinApi.RegQueryValueEx(key, valueName, 0, valueKind, Nothing, length)
                If Not length = 0 Then
                    retVal = New Byte(length - 1) {}
                    WinApi.RegQueryValueEx(key, valueName, 0, valueKind, retVal, length)
                End If
            End If
        Finally
            ' key stays 0 when the open fails, so only an opened handle is closed, even if a query
            ' throws.
            If Not key = 0 Then
                WinApi.RegCloseKey(key)
            End If
        End Try
        Return retVal
    End Function

    Public Class WinApi

#Region "RegOpenKeyEx"
        <System.Runtime.InteropServices.DllImport("coredll.dll")> _
        Public Shared Function RegOpenKeyEx(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
        End Function
#End Region

#Region "RegCloseKey"
        <System.Runtime.InteropServices.DllImport("coredll.dll")> _
        Public Shared Function RegCloseKey(ByVal hKey As Integer) As Integer
        End Function
#End Region

#Region "RegQueryValueEx"
        <System.Runtime.InteropServices.DllImport("coredll.dll")> _
        Public Shared Function RegQueryValueEx(ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData() As Byte, ByRef lpcbData As Integer) As Integer
        End Function
#End Region

    End Class
End Class
