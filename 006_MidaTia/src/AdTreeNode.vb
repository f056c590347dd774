''' <summary>
''' A directory tree node of frmAD: the node shows DisplayName and carries the object's
''' distinguished name and kind. Nodes sort by DisplayName.
''' </summary>
Public Class AdTreeNode
    Inherits TreeNode
    Implements IComparable(Of AdTreeNode)

    Public Enum AdObjectType
        Domain
        OU
        Container
        Unknown
    End Enum

    Public Property DistinguishedName As String
    Public Property Type As AdObjectType = AdObjectType.Unknown

    Public Property DisplayName As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Function CompareTo(ByVal other As AdTreeNode) As Integer Implements IComparable(Of AdTreeNode).CompareTo
        Return String.Compare(Me.DisplayName, other.DisplayName, StringComparison.CurrentCultureIgnoreCase)
    End Function
End Class
