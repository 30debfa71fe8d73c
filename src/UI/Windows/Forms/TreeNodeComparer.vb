' Orders TreeNodes by Text using a culture-aware comparer that can ignore case. The non-generic
' Compare checks the argument types and then forwards to the generic one.
Namespace UI.Windows.Forms
    Public Class TreeNodeComparer : Implements IComparer, IComparer(Of TreeNode)
        Private _StringComparer As StringComparer

        Public Sub New(ByVal IgnoreCase As Boolean)
            ' Uses the culture that is current when the comparer is built, not when Compare runs.
            _StringComparer = System.StringComparer.Create(System.Globalization.CultureInfo.CurrentCulture, IgnoreCase)
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' The type must match exactly, so TreeNode subclasses are rejected. A Nothing argument
            ' throws NullReferenceException here.
            If x.GetType IsNot GetType(TreeNode) OrElse y.GetType IsNot GetType(TreeNode) Then
                Throw New System.Exception("The TreeNodeComparer can only used to compare one System.Windows.Forms.TreeNode to another.")
            End If

            Return Compare(CType(x, TreeNode), CType(y, TreeNode))
        End Function

        Public Function Compare(ByVal x As System.Windows.Forms.TreeNode, ByVal y As System.Windows.Forms.TreeNode) As Integer Implements System.Collections.Generic.IComparer(Of System.Windows.Forms.TreeNode).Compare
            Return _StringComparer.Compare(x.Text, y.Text)
        End Function

    End Class
End Namespace
