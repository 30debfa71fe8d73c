Namespace UI

    Public Interface IControlBinding
        Property ControlSourceUpdateMode() As ControlUpdateMode
    End Interface

    ''' <summary>
    ''' A Windows Forms control that its business object binds: BindingProperty of the control
    ''' shows BindingField of the business object's current row.
    ''' </summary>
    Public Interface IBusinessBindable
        Inherits IControlBinding
        Property BusinessObject() As Business.BusinessLayerBase
        Property BindingField() As String
        Property BindingProperty() As String
        Property BindingFormat() As String
        Property BindingUpdateMode() As DataSourceUpdateMode
        Property BindingEditable() As Boolean
        Property IgnoreManageUIReadOnlyState() As Boolean
        Function ShouldSerializeBindingUpdateMode() As Boolean
        Sub ResetBindingUpdateMode()
    End Interface

End Namespace
