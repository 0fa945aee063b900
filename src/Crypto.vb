Imports System.Text
Imports System.Xml
Imports System.Runtime.InteropServices

Public Class Crypto

    ''' <summary>
    ''' Declares the CryptoAPI functions and the algorithm IDs that Encrypt, Decrypt and
    ''' GetCryptoKey use. CryptDll and KernelDll name the same library, so all imports, GetLastError
    ''' and FormatMessage included, resolve from one module.
    ''' </summary>
    Private Class WinApi

        ''' <summary>
        ''' Each algorithm ID is built by ORing a class field (bits 13 and up), a type field (bits 9
        ''' to 12) and a small sub-ID.
        ''' </summary>
        Private Const ALG_CLASS_HASH As Integer = (4 << 13)
        Private Const ALG_TYPE_ANY As Integer = 0
        Private Const ALG_CLASS_DATA_ENCRYPT As Integer = (3 << 13)
        Private Const ALG_TYPE_STREAM As Integer = (4 << 9)
        Private Const ALG_TYPE_BLOCK As Integer = (3 << 9)
        ''' <summary>
        ''' DES and RC4 share sub-ID 1; the type bits (block against stream) keep their final IDs
        ''' apart.
        ''' </summary>
        Private Const ALG_SID_DES As Integer = 1
        Private Const ALG_SID_RC4 As Integer = 1
        Private Const ALG_SID_RC2 As Integer = 2
        Private Const ALG_SID_MD5 As Integer = 3
        Public Const MS_DEF_PROV As String = "Microsoft Base Cryptographic Provider v1.0"
        Public Const PROV_RSA_FULL As Integer = 1
        ''' <summary>
        ''' Acquires a context with no key container, so the keys derived from it exist only for the
        ''' life of that context handle.
        ''' </summary>
        Public Const CRYPT_VERIFYCONTEXT As Integer = &HF0000000
        Public Const CRYPT_EXPORTABLE As Integer = 1
        Private Const CryptDll As String = "coredll.dll"
        Private Const KernelDll As String = "coredll.dll"
        Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = 4096

        <DllImport(CryptDll, EntryPoint:="CryptAcquireContext")> _
        Public Shared Function CryptAcquireContext(ByRef phProv As IntPtr, _
                ByVal pszContainer As String, ByVal pszProvider As String, _
                ByVal dwProvType As Integer, ByVal dwFlags As Integer) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptReleaseContext")> _
        Public Shared Function CryptReleaseContext(ByVal hProv As IntPtr, _
             ByVal dwFlags As Integer) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptDeriveKey")> _
        Public Shared Function CryptDeriveKey(ByVal hProv As IntPtr, ByVal Algid As Integer, _
             ByVal hBaseData As IntPtr, ByVal dwFlags As Integer, _
             ByRef phKey As IntPtr) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptCreateHash")> _
        Public Shared Function CryptCreateHash(ByVal hProv As IntPtr, ByVal Algid As Integer, _
             ByVal hKey As IntPtr, ByVal dwFlags As Integer, ByRef phHash As IntPtr) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptHashData")> _
        Public Shared Function CryptHashData(ByVal hHash As IntPtr, ByVal pbData() As Byte, _
            ByVal dwDataLen As Integer, ByVal dwFlags As Integer) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptEncrypt")> _
        Public Shared Function CryptEncrypt(ByVal hKey As IntPtr, ByVal hHash As IntPtr, _
            ByVal [Final] As Boolean, ByVal dwFlags As Integer, ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer, ByVal dwBufLen As Integer) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptDecrypt")> _
        Public Shared Function CryptDecrypt(ByVal hKey As IntPtr, ByVal hHash As IntPtr, _
            ByVal [Final] As Boolean, ByVal dwFlags As Integer, ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptDestroyHash")> _
        Public Shared Function CryptDestroyHash(ByVal hHash As IntPtr) As Boolean
        End Function

        <DllImport(CryptDll, EntryPoint:="CryptDestroyKey")> _
        Public Shared Function CryptDestroyKey(ByVal hKey As IntPtr) As Boolean
        End Function

        <DllImport(KernelDll, EntryPoint:="GetLastError")> _
        Public Shared Function GetLastError() As Integer
        End Function

        <DllImport(KernelDll, EntryPoint:="FormatMessage")> _
        Public Shared Function FormatMessage(ByVal dwFlags As Integer, ByVal lpSource As String, _
            ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, _
            ByVal lpBuffer As StringBuilder, ByVal nSize As Integer, ByVal Arguments() As String) As Integer
        End Function

        ''' <summary>
        ''' Worked value: 4 &lt;&lt; 13 = &amp;H8000, ORed with 0 and 3, gives &amp;H8003.
        ''' </summary>
        Public Shared ReadOnly CALG_MD5 As Integer = (ALG_CLASS_HASH Or ALG_TYPE_ANY Or ALG_SID_MD5)
        Public Shared ReadOnly CALG_DES As Integer = (ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_BLOCK Or ALG_SID_DES)
        ''' <summary>
        ''' Worked value: &amp;H6000 Or &amp;H600 Or 2 = &amp;H6602. GetCryptoKey derives its
        ''' session key with this ID, so Encrypt and Decrypt both use RC2.
        ''' </summary>
        Public Shared ReadOnly CALG_RC2 As Integer = (ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_BLOCK Or ALG_SID_RC2)
        Public Shared ReadOnly CALG_RC4 As Integer = (ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_STREAM Or ALG_SID_RC4)

    End Class

    ''' <summary>
    ''' The private constructor stops other code from creating instances, so the Shared members are
    ''' called through the class name.
    ''' </summary>
    Private Sub New()
    End Sub


    ' Encrypt data with the RC2 key derived from the passphrase.
    ' Return encrypted data.
    Public Shared Function Encrypt(ByVal passphrase As String, ByVal data() As Byte) As Byte()
        ' Stays Nothing until the sizing call succeeds. Failed always throws, so a failed step
        ' skips the Return and the exception reaches the caller after Finally has run.
        Dim encrypted() As Byte = Nothing

        Dim hProv As IntPtr = IntPtr.Zero
        Dim hKey As IntPtr = IntPtr.Zero

        ' Finally releases the key first and then the context, whichever step threw.
        Try
            ' Acquire CSP.
            If Not WinApi.CryptAcquireContext(hProv, Nothing, WinApi.MS_DEF_PROV, WinApi.PROV_RSA_FULL, WinApi.CRYPT_VERIFYCONTEXT) Then
                Failed("CryptAcquireContext")
            End If

            ' Get encryption key.
            hKey = GetCryptoKey(hProv, passphrase)

            ' Get required buffer length.
            Dim pdwDataLen As Integer = data.Length
            ' The first CryptEncrypt passes no buffer. It only reports in pdwDataLen the
            ' ciphertext size, which includes padding because Final is True. For example, 10 bytes
            ' with RC2's 8-byte blocks reports 16.
            Dim dwBufLen As Integer = data.Length

            If Not WinApi.CryptEncrypt(hKey, IntPtr.Zero, True, 0, Nothing, pdwDataLen, dwBufLen) Then
                Failed("CryptEncrypt")
            End If

            ' Sizes the output to the padded length reported by the sizing call.
            ReDim encrypted(pdwDataLen - 1)

            ' The plaintext is copied into the larger buffer because CryptEncrypt works in place.
            Buffer.BlockCopy(data, 0, encrypted, 0, data.Length)
            ' The sizing call overwrote pdwDataLen, so it is set back to the real plaintext
            ' length. dwBufLen tells the API how much room it has for padding.
            pdwDataLen = data.Length
            dwBufLen = encrypted.Length

            ' Encrypt.
            If Not WinApi.CryptEncrypt(hKey, IntPtr.Zero, True, 0, encrypted, pdwDataLen, dwBufLen) Then
                Failed("CryptEncrypt")
            End If

        Finally
            ' A zero handle means that step never succeeded, so there is nothing to free.
            If Not hKey.Equals(IntPtr.Zero) Then
                WinApi.CryptDestroyKey(hKey)
            End If
            If Not hProv.Equals(IntPtr.Zero) Then
                WinApi.CryptReleaseContext(hProv, 0)
            End If
        End Try

        ' The result is longer than the input by the padding, e.g. 16 bytes for 10 bytes of
        ' plaintext.
        Return encrypted
    End Function

    ' Decrypt data with the RC2 key derived from the passphrase.
    ' Return decrypted data.
    Public Shared Function Decrypt(ByVal passphrase As String, ByVal data() As Byte) As Byte()
        ' CryptDecrypt overwrites its buffer, so a copy is decrypted and the caller's array is
        ' left unchanged.
        Dim encrypted() As Byte = data.Clone()
        Dim decrypted() As Byte = Nothing

        Dim hProv As IntPtr = IntPtr.Zero
        Dim hKey As IntPtr = IntPtr.Zero

        Try
            ' Acquire CSP.
            If Not WinApi.CryptAcquireContext(hProv, Nothing, WinApi.MS_DEF_PROV, WinApi.PROV_RSA_FULL, WinApi.CRYPT_VERIFYCONTEXT) Then
                Failed("CryptAcquireContext")
            End If

            ' Get decryption key.
            hKey = GetCryptoKey(hProv, passphrase)

            ' Goes in as the ciphertext length and comes back as the plaintext length once the
            ' padding is removed.
            Dim pdwDataLen As Integer = encrypted.Length

            If Not WinApi.CryptDecrypt(hKey, IntPtr.Zero, True, 0, encrypted, pdwDataLen) Then
                Failed("CryptDecrypt")
            End If

            ' Only the first pdwDataLen bytes are kept. Continuing the example, 16 decrypted bytes
            ' shrink to the original 10.
            ReDim decrypted(pdwDataLen - 1)
            Buffer.BlockCopy(encrypted, 0, decrypted, 0, pdwDataLen)
        Finally
            If Not hKey.Equals(IntPtr.Zero) Then
                WinApi.CryptDestroyKey(hKey)
            End If
            If Not hProv.Equals(IntPtr.Zero) Then
                WinApi.CryptReleaseContext(hProv, 0)
            End If
        End Try

        Return decrypted
    End Function

    ''' <summary>
    ''' Hashes the passphrase with MD5 and derives an RC2 session key from that hash. The same
    ''' passphrase therefore gives the same key in Encrypt and Decrypt. The hash is destroyed here
    ''' only after CryptDeriveKey has read it. The key handle goes to the caller, who must destroy
    ''' it.
    ''' </summary>
    Private Shared Function GetCryptoKey(ByVal hProv As IntPtr, ByVal passphrase As String) As IntPtr
        Dim hHash As IntPtr = IntPtr.Zero
        Dim hKey As IntPtr = IntPtr.Zero

        Try
            ' Create hash object.
            If Not WinApi.CryptCreateHash(hProv, WinApi.CALG_MD5, IntPtr.Zero, 0, hHash) Then
                Failed("CryptCreateHash")
            End If

            ' Hash password string.
            Dim data As Byte() = Encoding.ASCII.GetBytes(passphrase)

            If Not WinApi.CryptHashData(hHash, data, data.Length, 0) Then
                Failed("CryptHashData")
            End If

            ' Create block cipher session key based on hash of the password.
            If Not WinApi.CryptDeriveKey(hProv, WinApi.CALG_RC2, hHash, WinApi.CRYPT_EXPORTABLE, hKey) Then
                Failed("CryptDeriveKey")
            End If

            Return hKey
        Finally
            If Not hHash.Equals(IntPtr.Zero) Then
                WinApi.CryptDestroyHash(hHash)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads GetLastError before any other call can overwrite it. It then asks the system for the
    ''' matching text, up to 500 characters, and uses "N/A." if that call itself throws. The method
    ''' always ends by throwing, so nothing after a Failed call in the calling code runs.
    ''' </summary>
    Private Shared Sub Failed(ByVal command As String)
        Dim errorCode As Integer = WinApi.GetLastError()
        Dim s As New StringBuilder(500)
        Try
            WinApi.FormatMessage(WinApi.FORMAT_MESSAGE_FROM_SYSTEM, Nothing, errorCode, 0, s, 500, Nothing)
        Catch
            s.Append("N/A.")
        End Try
        ' The code is shown in lowercase hex; an error code of 87, for example, appears as "0x57".
        Throw New SystemException(String.Format("{0} failed." & vbNewLine & "Last error - 0x{1:x}." & vbNewLine & "Error message - {2}", command, errorCode, s.ToString()))
    End Sub

    ''' <summary>
    ''' Returns the characters in reverse order: "abc" becomes "cba", and an empty string stays
    ''' empty. Passing Nothing throws, because Length is read.
    ''' </summary>
    Public Shared Function ScrambleKey(ByVal v_strKey As String) As String
        Dim I As Integer
        Dim K As Integer
        Dim strOK As New System.Text.StringBuilder
        For I = 1 To v_strKey.Length
            K = v_strKey.Length - I + 1
            strOK.Append(Mid(v_strKey, K, 1))
        Next I
        Return strOK.ToString
    End Function


    ''' <summary>
    ''' Writes an XML file with a VCard root and Val1 to Val4 children holding the four values. It
    ''' returns True once the elements are written and False on any exception. Finally closes the
    ''' writer, which flushes the file, both on success and after an exception.
    ''' </summary>
    Public Shared Function CreateVCard(ByVal iFileName As String, _
                                 ByVal MyName As String, _
                                 ByVal MyEmail As String, _
                                 ByVal MyProdID As String, _
                                 ByVal MyKey As String) As Boolean

        Dim ObjXMLTextWriter As XmlTextWriter = Nothing

        Try
            ' Creates or overwrites the file, encoded with the system's default ANSI code page.
            ObjXMLTextWriter = New XmlTextWriter(iFileName, System.Text.Encoding.Default)

            With ObjXMLTextWriter
                .Formatting = Formatting.Indented
                .Indentation = 4
                ' The declaration is written as raw text and carries no encoding attribute.
                .WriteRaw("<?xml version=""1.0""?>")
                .WriteComment("ValroLio 2007 - Write VCARD to XML")
                .WriteComment("AUTHOR - Jan Jansen")
                .WriteStartElement("VCard")
                .WriteStartElement("Val1")
                ' Places the name in a "val" attribute bound to the "DS2006" namespace URI. The
                ' writer adds a generated prefix and its xmlns declaration.
                .WriteAttributeString("val", "DS2006", MyName)
                .WriteEndElement()
                .WriteStartElement("Val2")
                ' WriteString escapes markup characters such as & and <, so any text is stored as
                ' element content.
                .WriteString(MyEmail)
                .WriteEndElement()
                .WriteStartElement("Val3")
                .WriteString(MyProdID)
                .WriteEndElement()
                .WriteStartElement("Val4")
                .WriteString(MyKey)
                .WriteEndElement()
                ' Closes the VCard root, so Val1 to Val4 are its only children.
                .WriteEndElement()
            End With

            Return True
        Catch ex As Exception
            Return False
        Finally
            If ObjXMLTextWriter IsNot Nothing Then
                ObjXMLTextWriter.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns each character into two uppercase hex digits of its character code. "A" (65) gives
    ''' "41". Padding to two digits turns code 10 into "0A" instead of "A".
    ''' </summary>
    Public Function ExportEncrypted(ByVal encrypted As String) As String
        Dim sExported As String = ""
        Dim i As Integer

        For i = 1 To Len(encrypted)
            sExported = sExported & Right$("0" & Hex$(Asc(Mid$(encrypted, i, 1))), 2)
        Next

        Return sExported
    End Function

    ''' <summary>
    ''' Reads the text two characters at a time and turns each hex pair back into a character:
    ''' "410A" becomes "A" followed by a line feed. With an odd length, the last character is
    ''' ignored. A pair that is not hex makes the conversion throw.
    ''' </summary>
    Public Function ImportEncrypted(ByVal asExported As String) As String
        Dim sData As String = ""
        Dim i As Integer
        For i = 1 To Len(asExported) - 1 Step 2
            sData = sData & Chr(CInt("&H" & Mid$(asExported, i, 2)))
        Next
        Return sData
    End Function

    ''' <summary>
    ''' Writes two uppercase hex digits per byte, separated by single spaces, then cuts the trailing
    ''' space: {1, 255} becomes "01 FF". An empty array leaves an empty string, and cutting one
    ''' character from it throws.
    ''' </summary>
    Public Shared Function ConvertToHexString(ByVal data As Byte()) As String
        Dim hexString As String = ""

        For Each b As Byte In data
            hexString = hexString & String.Format("{0:X2} ", b)
        Next

        hexString = hexString.Substring(0, hexString.Length - 1)

        Return hexString
    End Function

    ''' <summary>
    ''' Reverses ConvertToHexString: "01 FF" splits into two tokens and parses to {1, 255}. Doubled
    ''' spaces or an empty input produce an empty token, which makes Byte.Parse throw.
    ''' </summary>
    Public Shared Function ConvertFromHexString(ByVal hexString As String) As Byte()
        Dim hexStrings() As String = hexString.Split(" ".ToCharArray())
        Dim data() As Byte = New Byte(hexStrings.Length - 1) {}

        For i As Integer = 0 To hexStrings.Length - 1
            data(i) = Byte.Parse(hexStrings(i), Globalization.NumberStyles.AllowHexSpecifier)
        Next

        Return data
    End Function

End Class
