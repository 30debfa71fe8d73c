' Extends the standard image button so it can be bound to a business-object field and localized.
' The binding settings are held for IWebBusinessBindable, and BindingEditable maps onto Enabled.
' The two features aim at different properties by default: binding writes ImageUrl, while
' PropertyToLocalize starts as Text. On Load, when the key and the property are both non-empty,
' the control passes itself to Localization.SetLocalizationOnControl. Render adds broken-rule
' markup after the button when InError is set.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing

Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI

Namespace UI.Web

    <Designer("VelmeNex.StrataFrame.Extensibility.WebLocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
    <ToolboxBitmap(GetType(System.Web.UI.WebControls.ImageButton)), ToolboxData("<{0}:ImageButton ID=ImageButton1 runat=server></{0}:ImageButton>")> _
    Public Class ImageButton
        Inherits System.Web.UI.WebControls.ImageButton
        Implements IWebBusinessBindable, ILocalizable


        Private _BindingField As String = ""
        ''' <summary>
        ''' Binding goes to the image address, while localization goes to Text. Changing one default
        ''' does not move the other.
        ''' </summary>
        Private _BindingProperty As String = "ImageUrl"
        Private _BindingFormat As String = ""
        Private _BusinessObjectName As String = ""
        Private _BindingDirection As BindingDirections = BindingDirections.BothWay
        Private _ErrorMessage As String = ""
        Private _InError As Boolean = False
        ''' <summary>
        ''' Starts as False like the image and label, while the hyperlink starts with True.
        ''' </summary>
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        Private _LocalizationKey As String = ""
        Private _PropertyToLocalize As String = "Text"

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

        Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(ByVal value As String)
                _LocalizationKey = value
            End Set
        End Property

        Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
            Get
                Return _PropertyToLocalize
            End Get
            Set(ByVal value As String)
                _PropertyToLocalize = value
            End Set
        End Property

        ''' <summary>
        ''' Passes through to MyBase.Enabled, so a binding marked not editable renders a disabled
        ''' button.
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
        ''' Always False, because there is no additional-binding collection on this control.
        ''' </summary>
        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IWebBusinessBindable.HasAdditionalBindings
            Get
                Return False
            End Get
        End Property

        Public Property BindingDirection() As BindingDirections Implements IWebBusinessBindable.BindingDirection
            Get
                Return _BindingDirection
            End Get
            Set(ByVal Value As BindingDirections)
                _BindingDirection = Value
            End Set
        End Property

        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Accepts only the exact, case-sensitive name "Text", whatever PropertyToLocalize holds.
        ''' For example, "Text" assigns LocalizedText and returns True, while "ImageUrl" or "text"
        ''' changes nothing and returns False. A Nothing PropertyName throws NullReferenceException.
        ''' </summary>
        Public Function SetLocalization(PropertyName As String, LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
            Dim result As Boolean = False

            If PropertyName.Equals("Text") Then
                result = True
                Me.Text = LocalizedText
            End If
            Return result

        End Function
        ''' <summary>
        ''' The designer finds this method by name. BindingDirection is serialized only when it
        ''' differs from BothWay, the value ResetBindingDirection restores.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean
            Return _BindingDirection <> BindingDirections.BothWay
        End Function

        Private Sub ResetBindingDirection()
            _BindingDirection = BindingDirections.BothWay
        End Sub

        ''' <summary>
        ''' The button markup is written before any broken-rule output. When InError is False
        ''' nothing is added.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(writer)
            If _InError Then
                writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
                writer.Flush()
            End If
        End Sub

        ''' <summary>
        ''' Handles this control's own Load event. Localization runs only when both strings are
        ''' non-empty, and a Nothing in either makes the Length check throw NullReferenceException.
        ''' </summary>
        Private Sub ImageButton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If _LocalizationKey.Length > 0 AndAlso _PropertyToLocalize.Length > 0 Then
                Localization.SetLocalizationOnControl(Me)
            End If
        End Sub

    End Class

End Namespace
