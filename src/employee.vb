''' <summary>
''' Holds one name, set by the constructor and read or replaced through Name.
''' </summary>
Public Class employee

    Dim _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Sub New(ByVal nName As String)
        _Name = nName
    End Sub
End Class
