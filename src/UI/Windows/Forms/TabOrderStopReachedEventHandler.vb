' Handler signature for events that carry TabOrderStopReachedEventArgs when a tab order stop is
' reached.
Namespace UI.Windows.Forms
Public Delegate Sub TabOrderStopReachedEventHandler(ByVal sender As Object, ByVal e As TabOrderStopReachedEventArgs)
End Namespace
