Namespace UI.Windows.Forms
''' <summary>
''' Tool used to ask source control if a singletonObject has or
''' has not been propertly initialized (and not by any other means).
''' </summary>
''' <remarks></remarks>
Public Interface IInitializeBusinessObject
    ''' <summary>
    ''' Implementers decide when this flag is set and when it is reset.
    ''' </summary>
    Property BusinessObjectEvaluated() As Boolean
End Interface
End Namespace
