' Extends the web radio button with the settings a business-object binder reads (field, property,
' format, object name, direction), plus text localization and broken-rule display. By default
' binding targets the Checked property in both directions. On Load, a control with a localization
' key is passed to Localization.SetLocalizationOnControl, and when flagged in error, rendering
' appends broken-rule markup after the radio button.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Drawing.Design
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.Business


Namespace UI.Web

    <ToolboxBitmap(GetType(System.Web.UI.WebControls.RadioButton)), ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.WebLocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), _
      ToolboxData("<{0}:RadioButton ID=RadioButton1 runat=server Text=""[RadioButton]""></{0}:RadioButton>")> _
    Public Class RadioButton
        Inherits System.Web.UI.WebControls.RadioButton
        Implements IWebBusinessBindable
        Implements ILocalizable

#Region " Private Variables "

        Private _BindingField As String = ""
        ''' <summary>
        ''' Defaults to Checked, so binding targets the selected state rather than the caption.
        ''' </summary>
        Private _BindingProperty As String = "Checked"
        Private _BindingFormat As String = ""
        Private _BusinessObjectName As String = ""
        ''' <summary>
        ''' Bidirectional is the default; ShouldSerializeBindingDirection persists only other
        ''' values.
        ''' </summary>
        Private _BindingDirection As BindingDirections = BindingDirections.Bidirectional
        Private _ErrorMessage As String = ""
        ''' <summary>
        ''' Set from outside through InError; when True, Render appends the broken-rule output.
        ''' </summary>
        Private _InError As Boolean = False
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        Private _LocalizationKey As String = ""
        ''' <summary>
        ''' Text is the only property name SetLocalization accepts, so this default matches it.
        ''' </summary>
        Private _PropertyToLocalize As String = "Text"

#End Region

#Region " IBusinessBindable "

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

        ''' <summary>
        ''' Determines how the property should be read.
        ''' </summary>
        <Category("StrataFrame: Data Binding"), _
          Description("Determines the direction(s) databinding occurs.")> _
        Public Property BindingDirection() As VelmeNex.StrataFrame.UI.BindingDirections Implements IWebBusinessBindable.BindingDirection
            Get
                Return _BindingDirection
            End Get
            Set(ByVal Value As VelmeNex.StrataFrame.UI.BindingDirections)
                _BindingDirection = Value
            End Set
        End Property

#End Region

#Region " ILocalizable "

        Public Property LocalizationKey() As String Implements VelmeNex.StrataFrame.UI.ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(ByVal Value As String)
                _LocalizationKey = Value
            End Set
        End Property

        Public Property PropertyToLocalize() As String Implements VelmeNex.StrataFrame.UI.ILocalizable.PropertyToLocalize
            Get
                Return _PropertyToLocalize
            End Get
            Set(ByVal Value As String)
                _PropertyToLocalize = Value
            End Set
        End Property


#End Region

#Region " IUIEditable "

        ''' <summary>
        ''' Editability maps straight onto Enabled, so making the binding not editable disables the
        ''' radio button.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements IUIEditable.BindingEditable
            Get
                Return MyBase.Enabled
            End Get
            Set(ByVal Value As Boolean)
                MyBase.Enabled = Value
            End Set
        End Property

#End Region

#Region " IUIBrokenRuleDisplay "

        Public Property ErrorMessage() As String Implements UI.IUIBrokenRuleDisplay.ErrorMessage
            Get
                Return _ErrorMessage
            End Get
            Set(ByVal Value As String)
                _ErrorMessage = Value
            End Set
        End Property

        Public Property InError() As Boolean Implements UI.IUIBrokenRuleDisplay.InError
            Get
                Return _InError
            End Get
            Set(ByVal Value As Boolean)
                _InError = Value
            End Set
        End Property

#End Region

#Region " IHasAdditionBindingLocalization "

        ''' <summary>
        ''' Always False; this control declares no bindings beyond those above.
        ''' </summary>
        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IHasAdditionBindingLocalization.HasAdditionalBindings
            Get
                Return False
            End Get
        End Property

#End Region

#Region " IHasAdditonalLocalizedFields Implementation "

        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements IHasAdditionalLocalizations.HasAdditionalLocalizations
            Get
                Return False
            End Get
        End Property

#End Region

#Region " ILocalizable Implementation "

        ''' <summary>
        ''' Applies the text only when PropertyName equals "Text" exactly, case-sensitive, and
        ''' returns whether it did; any other name leaves the control unchanged and returns False.
        ''' </summary>
        Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements VelmeNex.StrataFrame.UI.ILocalizable.SetLocalization
            Dim _LocalizationSet As Boolean = False

            If PropertyName.Equals("Text") Then
                _LocalizationSet = True
                MyBase.Text = LocalizedText
            End If

            Return _LocalizationSet
        End Function

#End Region

#Region " Rendering "

        ''' <summary>
        ''' The base radio button markup is written first so the broken-rule output follows it.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            MyBase.Render(writer)

            If Me._InError Then
                'Now tack on a red asterisk
                writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
                writer.Flush()
            End If
        End Sub

#End Region


#Region " Designer Interaction (persistence) "

        ''' <summary>
        ''' Designer persistence pair: only a direction other than Bidirectional is written to
        ''' markup, and Reset restores Bidirectional.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean
            Return Not (Me._BindingDirection = BindingDirections.Bidirectional)
        End Function

        Private Sub ResetBindingDirection()
            Me._BindingDirection = VelmeNex.StrataFrame.UI.BindingDirections.Bidirectional
        End Sub

#End Region

        ''' <summary>
        ''' Localization is requested only when both a key and a target property name are set; an
        ''' empty key leaves the markup text in place.
        ''' </summary>
        Private Sub RadioButton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If Me._LocalizationKey.Length > 0 AndAlso Me._PropertyToLocalize.Length > 0 Then
                Localization.SetLocalizationOnControl(Me)
            End If
        End Sub


    End Class

End Namespace
