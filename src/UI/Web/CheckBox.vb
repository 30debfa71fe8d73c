Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace UI.Web

  ''' <summary>
  ''' An implementation of the CheckBox control, with additional
  ''' properties/methods that help in MDA scenarios.
  ''' </summary>
  ''' <seealso cref="CheckBoxList">CheckBoxList</seealso>
  <Designer("VelmeNex.StrataFrame.Extensibility.WebLocalizationDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"),
   ToolboxBitmap(GetType(System.Web.UI.WebControls.CheckBox)),
   ToolboxData("<{0}:CheckBox ID=CheckBox1 runat=server Text=""[CheckBox]""></{0}:CheckBox>")>
  Public Class CheckBox
    Inherits WebControls.CheckBox
    Implements IWebBusinessBindable, ILocalizable

#Region "IWebBusinessBindable Implementation"

    ''' <summary>
    ''' Field/Column to bind value to in the User Interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("")> Public Property BindingField() As String Implements IWebBusinessBindable.BindingField
      Get
        Return _BindingField
      End Get
      Set(ByVal Value As String)
        _BindingField = Value
      End Set
    End Property
    Private _BindingField As String = ""

    ''' <summary>
    ''' Web control property to bind Business object field to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("Checked")> _
    Public Property BindingProperty() As String Implements IWebBusinessBindable.BindingProperty
      Get
        Return _BindingProperty
      End Get
      Set(ByVal Value As String)
        _BindingProperty = Value
      End Set
    End Property
    ''' <summary>
    ''' Checked is a Boolean property, so a field bound through this default needs a value that
    ''' converts to Boolean.
    ''' </summary>
    Private _BindingProperty As String = "Checked"

    ''' <summary>
    ''' Format to be used during binding
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("")> _
    Public Property BindingFormat() As String Implements IWebBusinessBindable.BindingFormat
      Get
        Return _BindingFormat
      End Get
      Set(ByVal Value As String)
        _BindingFormat = Value
      End Set
    End Property
    Private _BindingFormat As String = ""

    ''' <summary>
    ''' Name of the Business Object to create and
    ''' populate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("")> _
    Public Property BusinessObjectName() As String Implements IWebBusinessBindable.BusinessObjectName
      Get
        Return _BusinessObjectName
      End Get
      Set(ByVal Value As String)
        _BusinessObjectName = Value
      End Set
    End Property
    Private _BusinessObjectName As String = ""

    ''' <summary>
    ''' Allows a developer to ignore manageUI's Readonly "Mode" state. If this
    ''' property is set to TRUE, then the control will always be bound regardles
    ''' of the current state of manageUI
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Default is FALSE.</remarks>
    <Browsable(False)> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IWebBusinessBindable.IgnoreManageUIReadOnlyState
      Get
        Return _IgnoreManageUIReadOnlyState
      End Get
      Set(ByVal value As Boolean)
        _IgnoreManageUIReadOnlyState = value
      End Set
    End Property
    Private _IgnoreManageUIReadOnlyState As Boolean = False

    ''' <summary>
    ''' Directional binding to be used during binding
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(True), _
     Category("StrataFrame"), _
     DefaultValue(3)> _
    Public Property BindingDirection() As BindingDirections Implements IWebBusinessBindable.BindingDirection
      Get
        Return _BindingDirection
      End Get
      Set(ByVal Value As BindingDirections)
        _BindingDirection = Value
      End Set
    End Property
    Private _BindingDirection As BindingDirections = BindingDirections.Both

#End Region

#Region "ILocalizable Implementation"

    ''' <summary>
    ''' The localization key from the SF.xml file for this control.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("The key to use to locate the value to use to replace the existing value in the control's property"), _
     Category("StrataFrame"), _
     DefaultValue("")> _
      Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
      Get
        Return _LocalizationKey
      End Get
      Set(ByVal Value As String)
        _LocalizationKey = Value
      End Set
    End Property
    Private _LocalizationKey As String = ""

    ''' <summary>
    ''' The Property on this control to replace the value of, in
    ''' this case, 'Text'.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("The property of the control to replace with the appropriate localized value"), _
     Category("StrataFrame"), _
     DefaultValue("Text")> _
      Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
      Get
        Return _PropertyToLocalize
      End Get
      Set(ByVal Value As String)
        _PropertyToLocalize = Value
      End Set
    End Property
    Private _PropertyToLocalize As String = "Text"

#End Region

#Region "IBindable Implementation"

    ''' <summary>
    ''' Creates DialogBox and UIMode bindabilty mechanism
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property BindingEditable() As Boolean Implements IWebBusinessBindable.BindingEditable
      Get
        ' Editability is not stored separately; it reads and writes Enabled directly. Browsers do
        ' not submit disabled inputs, so while this is False the check box's state does not come
        ' back on postback.
        Return Enabled
      End Get
      Set(ByVal Value As Boolean)
        Enabled = Value
      End Set
    End Property

    ''' <summary>
    ''' Allows property to be set and used by other methods
    ''' for UI IErrorProvider
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ErrorMessage() As String Implements IWebBusinessBindable.ErrorMessage
      Get
        ' Holds the text for the broken-rule display. Setting it alone shows nothing; Render only
        ' writes the message while InError is True.
        Return _ErrorMessage
      End Get
      Set(ByVal Value As String)
        _ErrorMessage = Value
      End Set
    End Property
    Private _ErrorMessage As String = ""

    ''' <summary>
    ''' ErrorProvider Condition state [true is in error state, false is not in error]
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property InError() As Boolean Implements IWebBusinessBindable.InError
      Get
        Return _InError
      End Get
      Set(ByVal Value As Boolean)
        _InError = Value
      End Set
    End Property
    Private _InError As Boolean = False

    ''' <summary>
    ''' Method that allows a control containing other business object
    ''' information that is not actually bound to the Text property of the
    ''' control in question. This property allows the BusinessBinder to 
    ''' determine how to handle processing.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IBindable.HasAdditionalBindings
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Method that allows a control to contain other information that 
    ''' needs to be localized, but is not actually bound to the
    ''' property specified on the PropertyToLocalize property. The BusinessBinder
    ''' will loop thru each of the properties contained in the collection 
    ''' and set them accordingly.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetLocalization(PropertyName As String, LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
      Dim bResult As Boolean = False
      ' This is an ordinal, case-sensitive match on "Text". Any other property name returns False
      ' and leaves the control unchanged, which tells the caller the name was not handled. A
      ' Nothing PropertyName throws here.
      If PropertyName.Equals("Text") Then
        bResult = True
        Text = LocalizedText
      End If
      Return bResult
    End Function

    ''' <summary>
    ''' Method that allows a control containing other localizable 
    ''' properties or information that is not actually bound to the Text property of the
    ''' control in question. This property allows the localizer to 
    ''' determine how to handle processing additional properties.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
      Get
        Return False
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Override of main rendering process used to display broken rules and other UI Elements
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
      ' The base check box markup is written first, so the broken-rule markup lands directly after
      ' it in the page output.
      MyBase.Render(writer)

      If _InError Then
        ' This only runs while InError is True. Clearing InError hides the message even if
        ' ErrorMessage still holds text.
        writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
        writer.Flush()
      End If

    End Sub

#Region "IDesigner Methods"

    ''' <summary>
    ''' Determines whether some property values should be serialized to the InitializeComponent() method in the parent form
    ''' </summary>
    Private Function ShouldSerializeBindingDirection() As Boolean
      Return _BindingDirection <> BindingDirections.OneWay
    End Function

    ''' <summary>
    ''' Reset routine if the above returns TRUE
    ''' </summary>
    Private Sub ResetBindingDirection()
      _BindingDirection = BindingDirections.OneWay
    End Sub

#End Region

    ''' <summary>
    ''' Standard Load event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CheckBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Both the key and the target property must be non-empty, and setting either one to Nothing
      ' makes .Length throw. This handler runs on every Load, postbacks included, so the localized
      ' Text replaces whatever Text view state restored.
      If _LocalizationKey.Length > 0 AndAlso _PropertyToLocalize.Length > 0 Then
        Localization.SetLocalizationOnControl(Me)
      End If
    End Sub

  End Class

End Namespace
