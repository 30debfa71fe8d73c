' Handler signature for events that carry TabOrderStartReachedEventArgs when a tab order start is
' reached.
Namespace UI.Windows.Forms
Public Delegate Sub TabOrderStartReachedEventHandler(ByVal sender As Object, ByVal e As TabOrderStartReachedEventArgs)
End Namespace
