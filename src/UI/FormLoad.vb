Namespace UI

    ''' <summary>
    ''' An object that its container initializes when the container's form loads: first
    ''' ParentFormLoading is raised, then InitializeObject runs, lowest InitializationPriority first.
    ''' </summary>
    Public Interface IInitOnFormLoad
        Delegate Sub ParentFormLoadingEventHandler()
        Event ParentFormLoading As ParentFormLoadingEventHandler
        Property ParentContainer() As Windows.Forms.IContainerControl
        Property InitializationPriority() As Integer
        Sub RaiseParentFormLoadingEvent()
        Sub InitializeObject()
    End Interface

    ''' <summary>
    ''' An object initialized before every ordinary IInitOnFormLoad object of its form.
    ''' </summary>
    Public Interface IPreInitOnFormLoad
        Inherits IInitOnFormLoad
    End Interface

    ''' <summary>
    ''' A container that can run the initialization of the objects it collected itself.
    ''' </summary>
    Public Interface INestedInitOnFormLoad
        Sub ExplicitInitializeFormLoadObjects()
    End Interface

    ''' <summary>
    ''' Orders form-load objects by InitializationPriority, lowest first.
    ''' </summary>
    Public Class LoadPriorityComparer
        Implements IComparer(Of IInitOnFormLoad)

        Public Function Compare(ByVal x As IInitOnFormLoad, ByVal y As IInitOnFormLoad) As Integer Implements IComparer(Of IInitOnFormLoad).Compare
            Return x.InitializationPriority.CompareTo(y.InitializationPriority)
        End Function
    End Class

End Namespace

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The framework's container (a form or a user control) that collects the form-load objects
    ''' placed on it and initializes them when its form loads.
    ''' </summary>
    Public Interface IContainerControl
        Property ParentContainer() As IContainerControl
        Sub AddObjectToInitOnLoad(ByVal ObjectToInit As IInitOnFormLoad)
        Sub AddObjectToPreInitOnLoad(ByVal ObjectToPreInit As IPreInitOnFormLoad)
        Sub RemoveObjectFromInitOnFormLoad(ByVal ObjectToRemove As IInitOnFormLoad)
        Sub SetIgnoreObjectInitOrder(ByVal ignoreInitialzationOrders As Boolean)
        Sub AddBusinessObject(ByVal BusinessObject As Business.BusinessLayerBase)
        Sub RemoveBusinessObject(ByVal BusinessObject As Business.BusinessLayerBase)
    End Interface

End Namespace
