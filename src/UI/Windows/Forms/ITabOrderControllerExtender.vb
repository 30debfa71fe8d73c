' Contract for an object that exposes a TabOrderController through a read-only ChildController
' property.
Namespace UI.Windows.Forms
Public Interface ITabOrderControllerExtender
    ReadOnly Property ChildController() As TabOrderController

End Interface
End Namespace
