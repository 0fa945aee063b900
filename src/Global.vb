''' <summary>
''' Static holder that exposes one shared Settings instance built from the defaults table and loads
''' bitmaps from resources embedded in the assembly.
''' </summary>
Public Class [Global]
    Private Shared _settings As New Settings(SettingDefaults.Values)
    Public Shared ReadOnly Property Settings() As Settings
        Get
            Return _settings
        End Get
    End Property
    Public Shared Function LoadImage(ByVal imageName As String) As Bitmap
        ' The resource name is prefixed with "PocketSignature.", so imageName must match the
        ' embedded file name.
        Return New Bitmap(Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("PocketSignature." & imageName))
    End Function
    Private Sub New()   'Prevent instantiation
    End Sub
    Public Class ConstValues
        Public Const EmptyString As String = ""
    End Class

End Class
