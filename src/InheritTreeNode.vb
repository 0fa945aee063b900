''' <summary>
''' Extends a Windows Forms tree node with a text field, notitie, and two Boolean flags, ItemNode
''' and QtyNode. The class only stores these values and adds no behaviour of its own. Callers set
''' the fields and read them back.
''' </summary>
Public Class InheritTreeNode
    Inherits System.Windows.Forms.TreeNode
    Private _notitie As String
    Private _ItemNode As Boolean
    Private _QtyNode As Boolean

    Public Property notitie() As String
        Get
            Return _notitie
        End Get
        Set(ByVal Value As String)
            _notitie = Value
        End Set
    End Property

    Public Property ItemNode() As Boolean
        Get
            Return _ItemNode
        End Get
        Set(ByVal Value As Boolean)
            _ItemNode = Value
        End Set

    End Property

    Public Property QtyNode() As Boolean
        Get
            Return _QtyNode
        End Get
        Set(ByVal Value As Boolean)
            _QtyNode = Value
        End Set
    End Property

End Class
