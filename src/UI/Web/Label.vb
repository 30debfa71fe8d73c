' Extends the standard label so it can show a business-object field and be localized. The binding
' settings are held for IWebBusinessBindable, and both binding and localization target Text by
' default. On Load, when a localization key and a target property are both set, the control passes
' itself to Localization.SetLocalizationOnControl. SetLocalization then accepts only the Text
' property. Render adds the markup that BrokenRuleRenderer builds after the label text whenever
' InError has been set. The ShouldSerialize/Reset pair keeps a BothWay BindingDirection out of the
' designer markup.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing

Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI

Namespace UI.Web

    <Designer("VelmeNex.StrataFrame.Extensibility.WebLocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
    <ToolboxBitmap(GetType(System.Web.UI.WebControls.Label)), ToolboxData("<{0}:Label ID=Label1 runat=server Text=""[Label]""></{0}:Label>")> _
    Public Class Label
        Inherits System.Web.UI.WebControls.Label
        Implements IWebBusinessBindable, ILocalizable

        Private _BindingField As String = ""
        ''' <summary>
        ''' Binding and localization both default to Text, so a bound value and a localized string
        ''' are written to the same property.
        ''' </summary>
        Private _BindingProperty As String = "Text"
        Private _BindingFormat As String = ""
        Private _BusinessObjectName As String = ""
        Private _BindingDirection As BindingDirections = BindingDirections.BothWay
        Private _ErrorMessage As String = ""
        Private _InError As Boolean = False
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

        Public Property BindingDirection() As BindingDirections Implements IWebBusinessBindable.BindingDirection
            Get
                Return _BindingDirection
            End Get
            Set(ByVal Value As BindingDirections)
                _BindingDirection = Value
            End Set
        End Property

        ''' <summary>
        ''' Maps onto Enabled, so a binding marked not editable renders the label as disabled.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements IWebBusinessBindable.BindingEditable
            Get
                Return Me.Enabled
            End Get
            Set(ByVal Value As Boolean)
                Me.Enabled = Value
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
        ''' Always False, because the label keeps no additional-binding collection.
        ''' </summary>
        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IWebBusinessBindable.HasAdditionalBindings
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Compares PropertyName with "Text" exactly and case-sensitively, ignoring
        ''' PropertyToLocalize. For example, "Text" sets the label and returns True, while "Tooltip"
        ''' or "text" returns False and changes nothing. A Nothing PropertyName throws
        ''' NullReferenceException.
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
        ''' The label markup comes first and the broken-rule output after it. Nothing extra is
        ''' written while InError is False.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(writer)
            If _InError Then
                writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
                writer.Flush()
            End If
        End Sub

        ''' <summary>
        ''' The designer finds this method by name. BindingDirection is written only when it is not
        ''' BothWay, the value ResetBindingDirection restores.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean
            Return _BindingDirection <> BindingDirections.BothWay
        End Function

        Private Sub ResetBindingDirection()
            _BindingDirection = BindingDirections.BothWay
        End Sub

        ''' <summary>
        ''' Handles this control's own Load event. Both LocalizationKey and PropertyToLocalize must
        ''' have length above zero, and either set to Nothing makes the Length check throw
        ''' NullReferenceException.
        ''' </summary>
        Private Sub Label_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If _LocalizationKey.Length > 0 AndAlso _PropertyToLocalize.Length > 0 Then
                Localization.SetLocalizationOnControl(Me)
            End If
        End Sub

    End Class

End Namespace
