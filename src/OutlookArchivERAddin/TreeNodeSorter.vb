''' <summary>
''' Orders the folder tree's nodes by their text.
''' </summary>
Public Class TreeNodeSorter
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return String.Compare(CType(x, TreeNode).Text, CType(y, TreeNode).Text)
    End Function

End Class
