' Extends the standard hyperlink so it can take part in business-object binding and text
' localization. Besides the main binding (Text by default), it keeps a collection of additional
' bindings that nested markup can fill, because ParseChildren(True) maps child elements to
' properties. On Load, if both a localization key and a target property are set, the control
' passes itself to Localization.SetLocalizationOnControl. SetLocalization accepts only the Text
' property. Render adds broken-rule markup after the link whenever InError is set.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing

Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI

Namespace UI.Web

    <Designer("VelmeNex.StrataFrame.Extensibility.WebLocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
    <ParseChildren(True)> _
    <ToolboxBitmap(GetType(System.Web.UI.WebControls.HyperLink))> _
    <ToolboxData("<{0}:HyperLink ID=HyperLink runat=server Text=""[HyperLink]"" ></{0}:HyperLink>")> Public Class HyperLink
        Inherits System.Web.UI.WebControls.HyperLink
        Implements IWebBusinessBindable, IWebAdditionalBindings, ILocalizable

        Private _BindingField As String = ""
        Private _BindingProperty As String = "Text"
        Private _BindingFormat As String = ""
        Private _BusinessObjectName As String = ""
        Private _BindingDirection As BindingDirections = BindingDirections.BothWay
        ''' <summary>
        ''' Created with the control and never replaced, because AdditionalBindings is read-only.
        ''' Entries are added to, or cleared from, this one instance.
        ''' </summary>
        Private _AdditionalBindings As WebBindingCollection = New WebBindingCollection
        Private _ErrorMessage As String = ""
        Private _InError As Boolean = False
        ''' <summary>
        ''' Starts as True here, while the image, image button, label and hidden field in this
        ''' folder start with False.
        ''' </summary>
        Private _IgnoreManageUIReadOnlyState As Boolean = True
        Private _LocalizationKey As String = ""
        Private _PropertyToLocalize As String = "Text"

        ''' <summary>
        ''' Lets the designer skip writing AdditionalBindings while it has no entries.
        ''' ResetAdditionalBindings empties the same instance instead of assigning a new one.
        ''' </summary>
        Private Function ShouldSerializeAdditionalBindings() As Boolean
            Return (_AdditionalBindings IsNot Nothing AndAlso _AdditionalBindings.Count > 0)
        End Function

        Private Sub ResetAdditionalBindings()
            _AdditionalBindings.Clear()
        End Sub

        ''' <summary>
        ''' The designer finds this pair by name. BindingDirection is written to markup only when it
        ''' is not BothWay, and a reset puts it back to BothWay.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean
            Return _BindingDirection <> BindingDirections.BothWay
        End Function

        Private Sub ResetBindingDirection()
            _BindingDirection = BindingDirections.BothWay
        End Sub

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

        Public ReadOnly Property AdditionalBindings() As WebBindingCollection Implements IWebAdditionalBindings.AdditionalBindings
            Get
                Return _AdditionalBindings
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

        ''' <summary>
        ''' Maps directly onto Enabled, so marking the binding as not editable disables the rendered
        ''' link.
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
        ''' Becomes True as soon as AdditionalBindings holds one entry. For example, one nested
        ''' binding gives Count 1, so this returns True, and an empty collection returns False.
        ''' </summary>
        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IWebBusinessBindable.HasAdditionalBindings
            Get
                Return (_AdditionalBindings.Count > 0)
            End Get
        End Property

        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Compares PropertyName with "Text" using the exact, case-sensitive String.Equals. So
        ''' "text" returns False and leaves Text unchanged, and a Nothing PropertyName throws
        ''' NullReferenceException. PropertyToLocalize is not checked here. Returns True only when
        ''' Text was assigned.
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
        ''' The link markup comes first and the broken-rule output after it. Nothing extra is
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
        ''' Handles this control's own Load event. Both LocalizationKey and PropertyToLocalize must
        ''' be non-empty. If either is set to Nothing, the Length check throws
        ''' NullReferenceException.
        ''' </summary>
        Private Sub HyperLink_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If _LocalizationKey.Length > 0 AndAlso _PropertyToLocalize.Length > 0 Then
                Localization.SetLocalizationOnControl(Me)
            End If
        End Sub

    End Class

End Namespace
