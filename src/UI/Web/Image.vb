' Extends the standard image so the binding layer can bind a business-object field to it. By
' default the binding targets ImageUrl, so the field supplies the picture's address. The class
' holds the binding settings that IWebBusinessBindable asks for, maps BindingEditable onto Enabled
' and reports no additional bindings. After the normal image markup it writes broken-rule markup
' from BrokenRuleRenderer when InError has been set.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI

Namespace UI.Web


    <ToolboxBitmap(GetType(System.Web.UI.WebControls.Image)), ToolboxData("<{0}:Image ID=Image1 runat=server></{0}:Image>")> _
    Public Class Image : Inherits System.Web.UI.WebControls.Image
        Implements IWebBusinessBindable

        Private _BindingField As String = ""
        ''' <summary>
        ''' With ImageUrl as the target, a bound value such as a path string becomes the src of the
        ''' rendered img element.
        ''' </summary>
        Private _BindingProperty As String = "ImageUrl"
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
        ''' Uses MyBase.Enabled, so setting BindingEditable to False disables the underlying image
        ''' control.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements IWebBusinessBindable.BindingEditable
            Get
                Return MyBase.Enabled
            End Get
            Set(ByVal Value As Boolean)
                MyBase.Enabled = Value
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


        ''' <summary>
        ''' Always False, because this control keeps no additional-binding collection, unlike the
        ''' hyperlink.
        ''' </summary>
        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IWebBusinessBindable.HasAdditionalBindings
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' The designer finds this method by name. BindingDirection is written to markup only when
        ''' it is not BothWay, the value that ResetBindingDirection restores.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean
            Return _BindingDirection <> BindingDirections.BothWay
        End Function

        Private Sub ResetBindingDirection()
            _BindingDirection = BindingDirections.BothWay
        End Sub


        ''' <summary>
        ''' Any broken-rule markup follows the img element. When InError is False only the base
        ''' markup is written.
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
