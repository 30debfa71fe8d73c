' Extends the standard hidden form field so the business-object binding layer can read and write
' it. The IWebBusinessBindable members hold which business object, field and control property to
' bind (Value by default), the direction and the format. Code outside this class sets InError and
' ErrorMessage. Render then writes the normal hidden input and, only when InError is True, adds
' the markup that BrokenRuleRenderer builds for this control. The ShouldSerialize/Reset pair lets
' the designer leave BindingDirection out of the markup while it is BothWay.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI

Namespace UI.Web


    <ToolboxData("<{0}:HiddenField ID=HiddenField1 runat=server></{0}:HiddenField>"), _
     ToolboxBitmap(GetType(System.Web.UI.WebControls.HiddenField))> _
    Public Class HiddenField
        Inherits System.Web.UI.WebControls.HiddenField
        Implements IWebBusinessBindable


        ''' <summary>
        ''' String settings start empty rather than Nothing, so reading them before anything is
        ''' assigned gives a zero-length string.
        ''' </summary>
        Private _BindingField As String = ""
        ''' <summary>
        ''' Value is the hidden field's own posted value, so by default the bound data goes into and
        ''' comes back out of the form field.
        ''' </summary>
        Private _BindingProperty As String = "Value"
        Private _BindingFormat As String = ""
        Private _BusinessObjectName As String = ""
        Private _BindingDirection As BindingDirections = BindingDirections.BothWay
        Private _ErrorMessage As String = ""
        Private _InError As Boolean = False
        Private _IgnoreManageUIReadOnlyState As Boolean = False

        Public Property BindingField() As String Implements IWebBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal Value As String)
                _BindingField = Value
            End Set
        End Property

        Public Property BindingProperty() As String Implements IWebBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal Value As String)
                _BindingProperty = Value
            End Set
        End Property


        Public Property BindingFormat() As String Implements IWebBusinessBindable.BindingFormat
            Get
                Return _BindingFormat
            End Get
            Set(ByVal Value As String)
                _BindingFormat = Value
            End Set
        End Property

        Public Property BusinessObjectName() As String Implements IWebBusinessBindable.BusinessObjectName
            Get
                Return _BusinessObjectName
            End Get
            Set(ByVal Value As String)
                _BusinessObjectName = Value
            End Set
        End Property

        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IWebBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal Value As Boolean)
                _IgnoreManageUIReadOnlyState = Value
            End Set
        End Property

        Public Property BindingDirection() As BindingDirections Implements IWebBusinessBindable.BindingDirection
            Get
                Return _BindingDirection
            End Get
            Set(ByVal Value As BindingDirections)
                _BindingDirection = Value
            End Set
        End Property
        ''' <summary>
        ''' Always reports True and ignores any assignment, so setting BindingEditable never changes
        ''' this field's Enabled state.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements IWebBusinessBindable.BindingEditable
            Get
                Return True
            End Get
            Set(ByVal Value As Boolean)
                Return
            End Set
        End Property
        Public Property ErrorMessage() As String Implements IWebBusinessBindable.ErrorMessage
            Get
                Return _ErrorMessage
            End Get
            Set(ByVal Value As String)
                _ErrorMessage = Value
            End Set
        End Property

        Public Property InError() As Boolean Implements IWebBusinessBindable.InError
            Get
                Return _InError
            End Get
            Set(ByVal Value As Boolean)
                _InError = Value
            End Set
        End Property


        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IWebBusinessBindable.HasAdditionalBindings
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The designer serializer finds this method by its name. BindingDirection is written to
        ''' markup only when it differs from BothWay, which is both the starting value and the value
        ''' ResetBindingDirection restores.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean
            Return _BindingDirection <> BindingDirections.BothWay
        End Function

        Private Sub ResetBindingDirection()
            _BindingDirection = BindingDirections.BothWay
        End Sub

        ''' <summary>
        ''' The base markup is written first, so any broken-rule output follows the hidden input.
        ''' When InError is False nothing extra is written.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(writer)
            If _InError Then
                writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
                writer.Flush()
            End If
        End Sub

    End Class


End Namespace
