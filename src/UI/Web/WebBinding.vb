Namespace UI

    ''' <summary>
    ''' Which way a web binding copies its value: from the business object to the control (when the
    ''' page renders), from the control to the business object (when the page is posted back), or
    ''' both. The names for the same value are the spellings the controls use.
    ''' </summary>
    <Flags()>
    Public Enum BindingDirections
        None = 0
        ''' <summary>From the business object's field to the control.</summary>
        BoToUi = 1
        OneWay = 1
        ''' <summary>The business object is the control's data source: it only shows the field.</summary>
        ControlDataSource = 1
        ''' <summary>From the control to the business object's field.</summary>
        UiToBo = 2
        Both = 3
        BothWay = 3
        TwoWay = 3
        Bidirectional = 3
        ToAndFromUI = 3
    End Enum

    ''' <summary>
    ''' One binding of a web control property (BindingProperty) to a field of a business object
    ''' (BindingField) that the page holds under BusinessObjectName.
    ''' </summary>
    Public Interface IWebBinding
        Property BindingField() As String
        Property BindingProperty() As String
        Property BindingFormat() As String
        Property BusinessObjectName() As String
        Property BindingDirection() As BindingDirections
    End Interface

    ''' <summary>
    ''' A bound control that may carry bindings besides its own.
    ''' </summary>
    Public Interface IBindable
        ReadOnly Property HasAdditionalBindings() As Boolean
    End Interface

    Public Interface IHasAdditionBindingLocalization
        Inherits IBindable
    End Interface

    ''' <summary>
    ''' A bound control whose editability the business object's editing state sets.
    ''' </summary>
    Public Interface IUIEditable
        Property BindingEditable() As Boolean
    End Interface

    ''' <summary>
    ''' A bound control that shows the broken rule of its field while InError.
    ''' </summary>
    Public Interface IUIBrokenRuleDisplay
        Property ErrorMessage() As String
        Property InError() As Boolean
    End Interface

    ''' <summary>
    ''' A control bound through its own binding: it is its own IWebBinding.
    ''' </summary>
    Public Interface IBusinessBindBase
        Inherits IWebBinding, IUIEditable, IUIBrokenRuleDisplay, IHasAdditionBindingLocalization
        Property IgnoreManageUIReadOnlyState() As Boolean
    End Interface

    ''' <summary>
    ''' A web control that a BasePage binds to one of its business objects.
    ''' </summary>
    Public Interface IWebBusinessBindable
        Inherits IBusinessBindBase
    End Interface

    ''' <summary>
    ''' A bound web control with more bindings than its own, in AdditionalBindings.
    ''' </summary>
    Public Interface IWebAdditionalBindings
        ReadOnly Property AdditionalBindings() As WebBindingCollection
    End Interface

    Public Class WebBindingCollection
        Inherits System.Collections.ObjectModel.Collection(Of IWebBinding)
    End Class

End Namespace

Namespace UI.Web

    ''' <summary>
    ''' An additional binding of a web control: another of its properties bound to a field, written
    ''' in markup as an item of the control's AdditionalBindings.
    ''' </summary>
    Public Class WebBinding
        Implements IWebBinding

        Public Property BindingField As String = "" Implements IWebBinding.BindingField
        Public Property BindingProperty As String = "" Implements IWebBinding.BindingProperty
        Public Property BindingFormat As String = "" Implements IWebBinding.BindingFormat
        Public Property BusinessObjectName As String = "" Implements IWebBinding.BusinessObjectName
        Public Property BindingDirection As BindingDirections = BindingDirections.BoToUi Implements IWebBinding.BindingDirection
    End Class

End Namespace
