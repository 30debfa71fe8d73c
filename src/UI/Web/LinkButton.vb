' Extends the web link button so it can be tied to a business object field and have its caption
' localized. The binding settings are plain values kept in private fields and exposed through the
' IBusinessBindBase members. On Load, the control is handed to
' Localization.SetLocalizationOnControl, but only when both a key and a target property are set.
' SetLocalization accepts only the Text property. Render draws the normal link and then, when
' InError is set, writes the markup produced by BrokenRuleRenderer.
Imports System
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace UI.Web

<Designer("VelmeNex.StrataFrame.Extensibility.WebLocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
<ToolboxBitmap(GetType(System.Web.UI.WebControls.LinkButton))> _
<ToolboxData("<{0}:LinkButton ID=LinkButton1 runat=server Text=""LinkButton""></{0}:LinkButton>")> _
Public Class LinkButton
    Inherits System.Web.UI.WebControls.LinkButton
    Implements IWebBusinessBindable, ILocalizable

    Private _BindingField As String = ""
    ''' <summary>
    ''' Defaults to the link's caption, so a bound value lands in Text unless another property is
    ''' named.
    ''' </summary>
    Private _BindingProperty As String = "Text"
    Private _BindingFormat As String = ""
    Private _BusinessObjectName As String = ""
    ''' <summary>
    ''' ShouldSerializeBindingDirection and ResetBindingDirection compare against this same value,
    ''' so changing the default means changing all three places together.
    ''' </summary>
    Private _BindingDirection As BindingDirections = BindingDirections.ControlDataSource
    Private _ErrorMessage As String = ""
    ''' <summary>
    ''' The setter only stores the flag; Render reads it on every request to decide whether the
    ''' broken-rule markup is written.
    ''' </summary>
    Private _InError As Boolean = False

    Private _IgnoreManageUIReadOnlyState As Boolean = False
    Private _LocalizationKey As String = ""
    ''' <summary>
    ''' Defaults to "Text", the only property name SetLocalization acts on, so in practice only
    ''' LocalizationKey has to be set.
    ''' </summary>
    Private _PropertyToLocalize As String = "Text"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property BindingField() As String Implements IBusinessBindBase.BindingField
        Get
            Return _BindingField
        End Get
        Set(ByVal Value As String)
            _BindingField = Value
        End Set

    End Property

    Public Property BindingProperty() As String Implements IBusinessBindBase.BindingProperty
        Get
            Return _BindingProperty
        End Get
        Set(ByVal Value As String)
            _BindingProperty = Value
        End Set

    End Property

    Public Property BindingFormat() As String Implements IBusinessBindBase.BindingFormat
        Get
            Return _BindingFormat
        End Get
        Set(ByVal Value As String)
            _BindingFormat = Value
        End Set

    End Property

    Public Property BusinessObjectName() As String Implements IBusinessBindBase.BusinessObjectName
        Get
            Return _BusinessObjectName
        End Get
        Set(ByVal Value As String)
            _BusinessObjectName = Value
        End Set

    End Property

    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindBase.IgnoreManageUIReadOnlyState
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
        Set(ByVal Value As String)
            _LocalizationKey = Value
        End Set

    End Property

    Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
        Get
            Return _PropertyToLocalize
        End Get
        Set(ByVal Value As String)
            _PropertyToLocalize = Value
        End Set

    End Property

    ''' <summary>
    ''' No field of its own: making the binding non-editable disables the link itself, and reading
    ''' it reports the current Enabled state.
    ''' </summary>
    Public Property BindingEditable() As Boolean Implements IBusinessBindBase.BindingEditable
        Get
            Return Enabled
        End Get
        Set(ByVal Value As Boolean)
            Enabled = Value
        End Set

    End Property

    Public Property ErrorMessage() As String Implements IBusinessBindBase.ErrorMessage
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal Value As String)
            _ErrorMessage = Value
        End Set

    End Property

    Public Property InError() As Boolean Implements IBusinessBindBase.InError
        Get
            Return _InError
        End Get
        Set(ByVal Value As Boolean)
            _InError = Value
        End Set

    End Property

    ''' <summary>
    ''' Always False, since the control exposes only the single BindingField and BindingProperty
    ''' pair.
    ''' </summary>
    Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IBusinessBindBase.HasAdditionalBindings
        Get
            Return False

        End Get
    End Property

    Public Property BindingDirection() As BindingDirections Implements IBusinessBindBase.BindingDirection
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
    ''' Returns True only when the name is exactly "Text"; the String.Equals comparison is ordinal
    ''' and case-sensitive. For example, "text" or "ToolTip" returns False and leaves the control
    ''' unchanged.
    ''' </summary>
    Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization

        Dim bTextSet As Boolean = False

        If PropertyName.Equals("Text") = True Then
            bTextSet = True
            Text = LocalizedText
        End If

        Return bTextSet

    End Function

    ''' <summary>
    ''' Designers find the ShouldSerialize and Reset methods by name through reflection, so they are
    ''' used even though they are Private. The property is persisted only when it differs from
    ''' ControlDataSource.
    ''' </summary>
    Private Function ShouldSerializeBindingDirection() As Boolean
        Return _BindingDirection <> BindingDirections.ControlDataSource
    End Function

    Private Sub ResetBindingDirection()
        _BindingDirection = BindingDirections.ControlDataSource
    End Sub

    'This function overrides the default rendering and adds in rendering for brokenRules
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' The base markup is written first, so the error output always follows the link in the
        ' page.
        MyBase.Render(writer)

        If _InError Then
            writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
            writer.Flush()
        End If

    End Sub

    Private Sub LinkButton_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Load runs on every request, postbacks included, so the localized text is applied again
        ' each time and overwrites any Text restored from an earlier request.
        If _LocalizationKey.Length > 0 AndAlso _PropertyToLocalize.Length > 0 Then
            Localization.SetLocalizationOnControl(Me)

        End If

    End Sub


End Class

End Namespace
