Imports VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage

Namespace UI.Windows.Forms
''' <summary>
''' Provides a mechanism to present complex wizard-based UI's to the user.
''' </summary>
''' <remarks></remarks>
<ComponentModel.DefaultEvent("NextClicked")>
<System.Drawing.ToolboxBitmap(GetType(IconFinder), "WizardControl.bmp")>
<System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.WizardControlDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
Public Class WizardControl
    Inherits UserControl
#Region "Class Constants"

    ''' <summary>
    ''' The category the properties will be grouped under.  Properites defined in this group will be related to application theming.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const WIZARD_THEMES As String = "StrataFrame: Application Theme"

    ''' <summary>
    ''' The category the properties will be grouped under.  Properites defined in this group will be related to general settings for the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const WIZARD_GENERAL As String = "StrataFrame: General Settings"

    ''' <summary>
    ''' The category the properties will be grouped under.  Properites defined in this group will be related to the header area in the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const WIZARD_HEADER As String = "StrataFrame: Header Settings"

    ''' <summary>
    ''' The category the properties will be grouped under.  Properites defined in this group will be related to the footer area in the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const WIZARD_FOOTER As String = "StrataFrame: Footer Settings"

    ''' <summary>
    ''' The category the properties will be grouped under.  Properites defined in this group will represent various events thrown by the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const WIZARD_EVENTS As String = "StrataFrame Events"

    ''' <summary>
    ''' The category the properties will be grouped under.  Properites defined in this group will represent finer settings of each button at the footer of the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const WIZARD_BUTTONS As String = "StrataFrame: Footer Button Details"

    ''' <summary>
    ''' The category the settings will be grouped under.  Properties defined in this group will represent progress indiciator settings for the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const WIZARD_PROGRESS As String = "StrataFrame: Progress Indicator Settings"
#End Region
#Region "Event Handler Delegates"
    ''' <summary>
    ''' Represents the delegate that steps into the place of the RaisePageActivated subroutine.
    ''' </summary>
    ''' <param name="e">The page event arguments that are passed from within the class.</param>
    ''' <remarks></remarks>
    Public Delegate Sub Deleg_PageActivated(e As PageEventArgs)

    ''' <summary>
    ''' Represents the delegate that steps into the place of the RaiseCancelClicked subroutine.
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub Deleg_CancelClicked()

    ''' <summary>
    ''' Represents the delegate that steps into the place of the RaiseNextClicked subroutine. 
    ''' </summary>
    ''' <param name="e">The next/back event arguments that are passed from within the class.</param>
    ''' <remarks></remarks>
    Public Delegate Sub Deleg_NextClicked(e As NextBackEventArgs)

    ''' <summary>
    ''' Represents the delegate that steps into the place of the RaiseBackClicked subroutine. 
    ''' </summary>
    ''' <param name="e">The next/back event arguments that are passed from within the class.</param>
    ''' <remarks></remarks>
    Public Delegate Sub Deleg_BackClicked(e As NextBackEventArgs)

    ''' <summary>
    ''' Represents the delegate that steps into the place of the RaiseHelpClicked subroutine. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub Deleg_HelpClicked()

    ''' <summary>
    ''' Represents the delegate that steps into the place of the RaiseFinishClicked subroutine. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub Deleg_FinishClicked()
#End Region
#Region "Class Level Variables"


    ''' <summary>
    ''' The resource loader which contains the image resource for the default header image (via the designer).
    ''' </summary>
    ''' <remarks></remarks>
    Private _Resources As New ComponentModel.ComponentResourceManager(GetType(WizardControl))

    ''' <summary>
    ''' The backing variable for the PageConnection property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _PageCollection As New WizardPageCollection

    ''' <summary>
    ''' The backing variable for the CurrentPageIndex property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _CurrentPageIndex As Integer = 0

    ''' <summary>
    ''' The backing variable for the DefaultHeaderTitle property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _DefaultHeaderTitle As String = "Wizard Control"

    ''' <summary>
    ''' The backing variable for the DefaultHeaderDetailText property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _DefaultHeaderDetailText As String = "Use the navigation buttons and the on-screen instructions below to complete the wizard."

    ''' <summary>
    ''' The backing variable for the DefaultHeaderImage property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ResourceHeaderImage As Image = CType(_Resources.GetObject("grdHeader.HeaderImage"), Image)
    Private _DefaultHeaderImage As Image = _ResourceHeaderImage

    ''' <summary>
    ''' The backing varaible for the ShowHeaderImage property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ShowHeaderImage As Boolean = True

    ''' <summary>
    ''' The backing variable for the FormAcceptButton property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _FormAcceptButton As WizardPageAcceptButton = WizardPageAcceptButton.NextOrFinish

    ''' <summary>
    ''' The backing variable for the FormCancelButton property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _FormCancelButton As WizardPageCancelButton = WizardPageCancelButton.Cancel

    ''' <summary>
    ''' The backing variable for the DisableButtonsDuringPageChange.
    ''' </summary>
    ''' <remarks></remarks>
    Private _DisableButtonsDuringPageChange As Boolean = True

    ''' <summary>
    ''' The backing variable for the ProgressIndicatorInstance property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ProgressIndicatorInstance As ProgressIndicator = Nothing

    ''' <summary>
    ''' The backing variable for the ProgressIndicatorLeft property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ProgressIndicatorLeft As Integer = 0

    ''' <summary>
    ''' The backing variable for the ProgressIndicatorTop property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ProgressIndicatorTop As Integer = 0

    ''' <summary>
    ''' The backing variable for the AutoManageProgressIndicator property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _AutoManageIndicator As Boolean = True

    ''' <summary>
    ''' The backing variable for the ThemeSupport property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.FollowApplicationSettings

    ''' <summary>
    ''' The backing variable for the ShowPageNumbersInDesigner.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ShowPageNumbersInDesigner As Boolean = True

    ''' <summary>
    ''' Stores the last page type.
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastFooterType As WizardPageType = WizardPageType.Start

    ''' <summary>
    ''' Determines which direction the control is moving from (forward or backwards).
    ''' </summary>
    ''' <remarks></remarks>
    Private _IndicatorForward As Boolean = True

    ''' <summary>
    ''' True if the indicator keys is in use.  The indicator keys is in-use when the first page with an indicator value is activated.
    ''' </summary>
    ''' <remarks></remarks>
    Private _IndicatorKeysInUse As Boolean = False

    ''' <summary>
    ''' True when the control has been loaded.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ControlLoaded As Boolean = False
#End Region
#Region "Event Declarations"
#Region "PageActivated"

    ''' <summary>
    ''' Raised when a wizard page has been activated.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_EVENTS)>
    <ComponentModel.Description("This event is raised when a page is activated within the wizard control.  This occurs after immediately after the page has been made visible.")>
    Public Event PageActivated(e As PageEventArgs)

    ''' <summary>
    ''' Raises the PageActivated event.
    ''' </summary>
    ''' <param name="e">The page event arguments that are passed into the event.</param>
    ''' <remarks></remarks>
    Private Sub InvokePageActivated(e As PageEventArgs)
        RaiseEvent PageActivated(e)
    End Sub

    ''' <summary>
    ''' Base method for the PageActivated event.  Will route the event to the InvokePageActivated caller.
    ''' </summary>
    ''' <param name="e">The page event arguments that are passed into the event.</param>
    ''' <remarks></remarks>
    Private Sub RaisePageActivated(e As PageEventArgs)
        ' Invoke runs the call on the thread that owns the control's handle and waits for it.
        ' Handlers therefore always run on the UI thread and have finished when this method
        ' returns.
        If InvokeRequired Then
            Invoke(New Deleg_PageActivated(AddressOf InvokePageActivated), e)
            Return
        End If
        InvokePageActivated(e)
    End Sub
#End Region
#Region "CancelClicked"

    ''' <summary>
    ''' Raises the CancelClicked event that is performed on the wizard control level.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_EVENTS)>
    <ComponentModel.Description("Raised when the cancel button is clicked.")>
    Public Event CancelClicked()

    ''' <summary>
    ''' Raises the CancelClicked event from the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InvokeCancelClicked()
        RaiseEvent CancelClicked()
    End Sub

    ''' <summary>
    ''' Base method for the CancelClicked event.  Will route the event to the InvokeCancelClicked caller.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RaiseCancelClicked()
        If InvokeRequired Then
            Invoke(New Deleg_CancelClicked(AddressOf InvokeCancelClicked))
            Return
        End If
        InvokeCancelClicked()
    End Sub
#End Region

#Region "NextClicked"
    ''' <summary>
    ''' Raised when the next button is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_EVENTS)>
    <ComponentModel.Description("Raised when the next button is clicked.  Navigation sequence and cancellations can be performed in this event.")>
    Public Event NextClicked(e As NextBackEventArgs)

    ''' <summary>
    ''' Raises the NextClicked event from the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InvokeNextClicked(e As NextBackEventArgs)
        RaiseEvent NextClicked(e)
    End Sub

    ''' <summary>
    ''' Base method for the NextClicked event.  Will route the event to the InvokeNextClicked caller.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RaiseNextClicked(e As NextBackEventArgs)
        ' Because Invoke is synchronous, a CancelNavigation set by a handler is already in e when
        ' a caller on another thread regains control.
        If InvokeRequired Then
            Invoke(New Deleg_NextClicked(AddressOf InvokeNextClicked), e)
            Return
        End If
        InvokeNextClicked(e)
    End Sub
#End Region

#Region "BackClicked"
    ''' <summary>
    ''' Raised when the back button is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_EVENTS)>
    <ComponentModel.Description("Raised when the back button is clicked.  Navigation sequence and cancellations can be performed in this event.")>
    Public Event BackClicked(e As NextBackEventArgs)

    ''' <summary>
    ''' Raises the BackClicked event from the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InvokeBackClicked(e As NextBackEventArgs)
        RaiseEvent BackClicked(e)
    End Sub

    ''' <summary>
    ''' Base method for the BackClicked event.  Will route the event to the InvokeBackClicked caller.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RaiseBackClicked(e As NextBackEventArgs)
        If InvokeRequired Then
            Invoke(New Deleg_BackClicked(AddressOf InvokeBackClicked), e)
            Return
        End If
        InvokeBackClicked(e)
    End Sub
#End Region


#Region "HelpClicked"
    ''' <summary>
    ''' Raised when the help button is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_EVENTS)>
    <ComponentModel.Description("Raised when the help button is clicked.")>
    Public Event HelpClicked()

    ''' <summary>
    ''' Raises the HelpClicked event from the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InvokeHelpClicked()
        RaiseEvent HelpClicked()
    End Sub

    ''' <summary>
    ''' Base method for the HelpClicked event.  Will route the event to the InvokeHelpClicked caller.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RaiseHelpClicked()
        If InvokeRequired Then
            Invoke(New Deleg_HelpClicked(AddressOf InvokeHelpClicked))
            Return
        End If
        InvokeHelpClicked()
    End Sub
#End Region

#Region "FinishClicked"
    ''' <summary>
    ''' Raised when the finish button is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_EVENTS)>
    <ComponentModel.Description("Raised when the finish button is clicked.")>
    Public Event FinishClicked()

    ''' <summary>
    ''' Raises the FinishClicked event from the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InvokeFinishClicked()
        RaiseEvent FinishClicked()
    End Sub

    ''' <summary>
    ''' Base method for the FinishClicked event.  Will route the event to the InvokeFinishClicked caller.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RaiseFinishClicked()
        If InvokeRequired Then
            Invoke(New Deleg_FinishClicked(AddressOf InvokeFinishClicked))
            Return
        End If
        InvokeFinishClicked()
    End Sub
#End Region
#End Region
#Region "ControlPropertyDeclarations"
#Region "Theme Settings"
    ''' <summary>
    ''' Determines how the control will support the application theme.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_THEMES)>
    <ComponentModel.Description("Determines how the control will support the application theme.")>
    Public Overridable Property ThemeSupport As ApplicationThemeSupport
        Get
            Return Me._ThemeSupport
        End Get
        Set(value As ApplicationThemeSupport)
            Me._ThemeSupport = value
            ' The header receives the value directly. The control and the footer are only
            ' invalidated, so they repaint using it.
            grdHeader.ThemeSupport = value
            Invalidate()
            Navigation.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Determines if the theme support property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeThemeSupport() As Boolean
        ' The designer finds ShouldSerialize and Reset methods by name through reflection, private
        ' ones included. Each pair must keep the exact property name. The default compared here
        ' must match the field initializer and the Reset method, or an unchanged value would be
        ' written into the designer file.
        Return Not _ThemeSupport = ApplicationThemeSupport.FollowApplicationSettings
    End Function
    ''' <summary>
    ''' Resets the theme support property to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetThemeSupport()
        _ThemeSupport = ApplicationThemeSupport.FollowApplicationSettings
        grdHeader.ThemeSupport = ApplicationThemeSupport.FollowApplicationSettings
        Invalidate()
        Navigation.Invalidate()
    End Sub
#End Region


#Region "Navigation Control"
    ''' <summary>
    ''' Returns the navigation control that is being hosted by the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property Navigation As WizardNavigation
        Get
            ' This exposes the hosted navigation control itself, so changes made through it bypass
            ' the wrapping properties of this control.
            Return Me.WizardNavigation1
        End Get
    End Property
#End Region

#Region "Progress Indicator Settings"

    ''' <summary>
    ''' Automatically manages the progress indicator item states when navigating from page to page.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_PROGRESS)>
    <ComponentModel.Description("Automatically manages the progress indicator item states when navigating from page to page.")>
    <ComponentModel.DefaultValue(True)>
    Public Property AutoManageProgressIndicator As Boolean
        Get
            Return _AutoManageIndicator
        End Get
        Set(value As Boolean)
            Me._AutoManageIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' The top position of the progress indicator. (Only managed at run-time)
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_PROGRESS)>
    <ComponentModel.Description("The top position of the progress indicator. (Only managed at run-time)")>
    <ComponentModel.DefaultValue(0)>
    Public Property ProgressIndicatorTop As Integer
        Get
            Return Me._ProgressIndicatorTop
        End Get
        Set(value As Integer)
            Me._ProgressIndicatorTop = value
        End Set
    End Property

    ''' <summary>
    ''' The left position of the progress indicator. (Only managed at run-time)
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_PROGRESS)>
    <ComponentModel.Description("The left position of the progress indicator. (Only managed at run-time)")>
    <ComponentModel.DefaultValue(0)>
    Public Property ProgressIndicatorLeft As Integer
        Get
            Return Me._ProgressIndicatorLeft
        End Get
        Set(value As Integer)
            Me._ProgressIndicatorLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Allows a progress indicator control to be attached to a wizard control.  When set, the progress indicator control will be automatically displayed on pages that allow a progress indicator to appear.  (Only managed at run-time)
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_PROGRESS)>
    <ComponentModel.Description("Allows a progress indicator control to be attached to a wizard control.  When set, the progress indicator control will be automatically displayed on pages that allow a progress indicator to appear.  (Only managed at run-time)")>
    Public Property ProgressIndicatorInstance As ProgressIndicator
        Get
            Return _ProgressIndicatorInstance
        End Get
        Set(value As ProgressIndicator)
            _ProgressIndicatorInstance = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the progress indicator instance property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeProgressIndicatorInstance() As Boolean
        ' The instance is serialized whenever one is attached, because there is no non-Nothing
        ' default.
        Return Not _ProgressIndicatorInstance Is Nothing
    End Function
    ''' <summary>
    ''' Resets the progress indicator instance to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetProgressIndicatorInstance()
        _ProgressIndicatorInstance = Nothing
    End Sub

#End Region
    ''' <summary>
    ''' When True, all buttons will be disabled during a page change and be automatically restored to their existing state once the page is loaded.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_GENERAL)>
    <ComponentModel.Description("When True, all buttons will be disabled during a page change and be automatically restored to their existing state once the page is loaded.")>
    <ComponentModel.DefaultValue(True)>
    Public Property DisableButtonsDuringPageChange As Boolean
        Get
            Return Me._DisableButtonsDuringPageChange
        End Get
        Set(value As Boolean)
            Me._DisableButtonsDuringPageChange = value
        End Set
    End Property
#Region "Form Settings"

    ''' <summary>
    ''' Determines which button will act as the cancel button on the form.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_GENERAL)>
    <ComponentModel.Description("Determines which button will act as the cancel button on the form.")>
    Public Property FormCancelButton As WizardPageCancelButton
        Get
            Return _FormCancelButton
        End Get
        Set(value As WizardPageCancelButton)
            _FormCancelButton = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the form cancel button property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeFormCancelButton() As Boolean
        Return Not _FormCancelButton = WizardPageCancelButton.Cancel
    End Function
    ''' <summary>
    ''' Resets the form cancel button to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetFormCancelButton()
        _FormCancelButton = WizardPageCancelButton.Cancel
    End Sub

    ''' <summary>
    ''' Determines which button will act as the accept button on the form.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_GENERAL)>
    <ComponentModel.Description("Determines which button will act as the accept button on the form.")>
    Public Property FormAcceptButton As WizardPageAcceptButton
        Get
            Return _FormAcceptButton
        End Get
        Set(value As WizardPageAcceptButton)
            _FormAcceptButton = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the form accpet button property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeFormAcceptButton() As Boolean
        Return Not _FormAcceptButton = WizardPageAcceptButton.NextOrFinish
    End Function
    ''' <summary>
    ''' Resets the form accept button to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetFormAcceptButton()
        _FormAcceptButton = WizardPageAcceptButton.NextOrFinish
    End Sub
#End Region

#Region "Footer Settings"
    ''' <summary>
    ''' Determines how the backdrop area of the footer will be drawn on the control
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("Determines how the backdrop area of the footer will be drawn on the control")>
    Public Property SeparatorBackgroundStyle As WizardNavigationBackgroundStyle
        Get
            Return WizardNavigation1.BackgroundStyle
        End Get
        Set(value As WizardNavigationBackgroundStyle)
            WizardNavigation1.BackgroundStyle = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the separator background style will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeSeparatorBackgroundStyle() As Boolean
        Return WizardNavigation1.ShouldSerializeBackgroundStyle
    End Function
    ''' <summary>
    ''' Resets the separator background style to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetSeparatorBackgroundStyle()
        WizardNavigation1.ResetBackgroundStyle()
    End Sub
    ''' <summary>
    ''' Determines if the show separator will be shown when rendering the footer.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("Determines if the separator will be shown when rendering the footer.")>
    <ComponentModel.DefaultValue(True)>
    Public Property ShowSeparator As Boolean
        Get
            Return WizardNavigation1.ShowSeparator
        End Get
        Set(value As Boolean)
            WizardNavigation1.ShowSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' The height that the separator will be drawn.  This is only valid for gradient and
    ''' WindowsXP background styles.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("The height that the separator will be drawn.  This is only valid for gradient and WindowsXP background styles.")>
    <ComponentModel.DefaultValue(2)>
    Public Property SeparatorHeight As Integer
        Get
            Return WizardNavigation1.SeparatorHeight
        End Get
        Set(value As Integer)
            WizardNavigation1.SeparatorHeight = value
        End Set
    End Property

    ''' <summary>
    ''' The beginning color used for drawing the separator.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("The beginning color used for drawing the separator.")>
    Public Property SeparatorGradientBegin As Color
        Get
            Return WizardNavigation1.SeparatorGradientBegin
        End Get
        Set(value As Color)
            WizardNavigation1.SeparatorGradientBegin = value
        End Set
    End Property
    ''' <summary>
    ''' The ending color used for drawing the separator.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("The ending color used for drawing the separator.")>
    Public Property SeparatorGradientEnd As Color
        Get
            Return WizardNavigation1.SeparatorGradientEnd
        End Get
        Set(value As Color)
            WizardNavigation1.SeparatorGradientEnd = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the separator gradient end property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeSeparatorGradientEnd() As Boolean
        Return WizardNavigation1.ShouldSerializeSeparatorGradientEnd()
    End Function
    ''' <summary>
    ''' Resets the separator gradient end to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetSeparatorGradientEnd()
        WizardNavigation1.ResetSeparatorGradientEnd()
    End Sub
    ''' <summary>
    ''' Determines if the separator gradient begin property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeSeparatorGradientBegin() As Boolean
        Return WizardNavigation1.ShouldSerializeSeparatorGradientBegin()
    End Function
    ''' <summary>
    ''' Resets the separator gradient begin to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetSeparatorGradientBegin()
        WizardNavigation1.ResetSeparatorGradientBegin()
    End Sub

    ''' <summary>
    ''' The height of the footer area.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("The height of the footer area.")>
    <ComponentModel.DefaultValue(45)>
    Public Property FooterHeight As Integer
        Get
            Return WizardNavigation1.Height
        End Get
        Set(value As Integer)
            WizardNavigation1.Height = value
            ' Pages are positioned by hand at run time, so a new footer height must reposition the
            ' current page. CurrentPage is Nothing while the collection is empty, which
            ' PositionPage ignores.
            PositionPage(CurrentPage)
        End Set
    End Property
#End Region
#Region "Header Settings"

    ''' <summary>
    ''' The height of the header when displayed.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The height of the header when displayed.")>
    Public Property HeaderHeight As Integer
        Get
            Return pnlHeader.Height
        End Get
        Set(value As Integer)
            pnlHeader.Height = value
            ' Pages are positioned by hand at run time, so a new header height must reposition the
            ' current page.
            PositionPage(CurrentPage)
        End Set
    End Property

    ''' <summary>
    ''' Determines if the header height has changed from the default value.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderHeight() As Boolean
        ' 60 is the header height set in InitializeComponent. This check, ResetHeaderHeight and
        ' the designer value must agree.
        Return Not pnlHeader.Height = 60
    End Function
    ''' <summary>
    ''' Resets the header height to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderHeight()
        pnlHeader.Height = 60
        PositionPage(CurrentPage)
    End Sub


#Region "Button Settings"
    ''' <summary>
    ''' The detailed settings associated with the finish button.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_BUTTONS)>
    <ComponentModel.Description("The detailed settings associated with the finish button.")>
    Public Property FinishButtonSettings As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.FinishButtonSettings
        End Get
        Set(value As WizardNavigationButtonSettings)
            WizardNavigation1.FinishButtonSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the finish button settings will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeFinishButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeFinishButtonSettings()
    End Function
    ''' <summary>
    ''' Resets the finish button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetFinishButtonSettings()
        WizardNavigation1.ResetFinishButtonSettings()
    End Sub

    ''' <summary>
    ''' The detailed settings associated with the help button.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_BUTTONS)>
    <ComponentModel.Description("The detailed settings associated with the help button.")>
    Public Property HelpButtonSettings As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.HelpButtonSettings
        End Get
        Set(value As WizardNavigationButtonSettings)
            WizardNavigation1.HelpButtonSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the help button settings will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeHelpButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeHelpButtonSettings()
    End Function
    ''' <summary>
    ''' Resets the help button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetHelpButtonSettings()
        WizardNavigation1.ResetHelpButtonSettings()
    End Sub

    ''' <summary>
    ''' The detailed settings associated with the cancel button.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_BUTTONS)>
    <ComponentModel.Description("The detailed settings associated with the cancel button.")>
    Public Property CancelButtonSettings As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.CancelButtonSettings
        End Get
        Set(value As WizardNavigationButtonSettings)
            WizardNavigation1.CancelButtonSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the cancel button settings will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeCancelButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeCancelButtonSettings()
    End Function
    ''' <summary>
    ''' Resets the cancel button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetCancelButtonSettings()
        WizardNavigation1.ResetCancelButtonSettings()
    End Sub


    ''' <summary>
    ''' The detailed settings associated with the back button.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_BUTTONS)>
    <ComponentModel.Description("The detailed settings associated with the back button.")>
    Public Property BackButtonSettings As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.BackButtonSettings
        End Get
        Set(value As WizardNavigationButtonSettings)
            WizardNavigation1.BackButtonSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the back button settings will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeBackButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeBackButtonSettings()
    End Function
    ''' <summary>
    ''' Resets the back button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetBackButtonSettings()
        WizardNavigation1.ResetBackButtonSettings()
    End Sub


    ''' <summary>
    ''' The detailed settings associated with the next button.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_BUTTONS)>
    <ComponentModel.Description("The detailed settings associated with the next button.")>
    Public Property NextButtonSettings As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.NextButtonSettings
        End Get
        Set(value As WizardNavigationButtonSettings)
            WizardNavigation1.NextButtonSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the next button settings will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeNextButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeNextButtonSettings()
    End Function
    ''' <summary>
    ''' Resets the next button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetNextButtonSettings()
        WizardNavigation1.ResetNextButtonSettings()
    End Sub
#End Region

    ''' <summary>
    ''' Determines whether a separator line will be drawn at the bottom of the header.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("Determines whether a separator line will be drawn at the bottom of the header.")>
    <ComponentModel.DefaultValue(True)>
    Public Property HeaderSeparatorLine As Boolean
        Get
            Return grdHeader.SeparatorLine
        End Get
        Set(value As Boolean)
            grdHeader.SeparatorLine = value
        End Set
    End Property

    ''' <summary>
    ''' The direction the gradient will flow within the header.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The direction the gradient will flow within the header.")>
    Public Property HeaderGradientDirection As Drawing2D.LinearGradientMode
        Get
            Return grdHeader.GradientDirection
        End Get
        Set(value As Drawing2D.LinearGradientMode)
            grdHeader.GradientDirection = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header gradient direction property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderGradientDirection() As Boolean
        Return Not grdHeader.GradientDirection.Equals(Drawing2D.LinearGradientMode.ForwardDiagonal)
    End Function
    ''' <summary>
    ''' Resets the header gradient direction to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderGradientDirection()
        grdHeader.GradientDirection = Drawing2D.LinearGradientMode.ForwardDiagonal
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' The ending gradient use when rendering the header.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The ending gradient use when rendering the header.")>
    Public Property HeaderGradientEnd As Color
        Get
            Return grdHeader.SecondaryGradient
        End Get
        Set(value As Color)
            grdHeader.SecondaryGradient = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header gradient end property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderGradientEnd() As Boolean
        Return Not grdHeader.SecondaryGradient.Equals(SystemColors.GradientInactiveCaption)
    End Function
    ''' <summary>
    ''' Resets the header gradient end to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderGradientEnd()
        grdHeader.SecondaryGradient = SystemColors.GradientInactiveCaption
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' The beginning gradient use when rendering the header.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The beginning gradient use when rendering the header.")>
    Public Property HeaderGradientBegin As Color
        Get
            Return grdHeader.PrimaryGradient
        End Get
        Set(value As Color)
            grdHeader.PrimaryGradient = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header gradient begin property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderGradientBegin() As Boolean
        Return Not grdHeader.PrimaryGradient.Equals(SystemColors.MenuHighlight)
    End Function
    ''' <summary>
    ''' Resets the header gradient begin to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderGradientBegin()
        grdHeader.PrimaryGradient = SystemColors.MenuHighlight
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' The line width used for the heading separator.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The line width used for the heading separator.")>
    <ComponentModel.DefaultValue(2)>
    Public Property HeaderLineWidth As Integer
        Get
            Return grdHeader.LineWidth
        End Get
        Set(value As Integer)
            grdHeader.LineWidth = value
        End Set
    End Property

    ''' <summary>
    ''' The color used for the line separator when rendering.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The color used for the line separator when rendering.")>
    Public Property HeaderLineColor As Color
        Get
            Return grdHeader.LineColor
        End Get
        Set(value As Color)
            grdHeader.LineColor = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header line color property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderLineColor() As Boolean
        Return Not grdHeader.LineColor.Equals(SystemColors.MenuHighlight)
    End Function
    ''' <summary>
    ''' Resets the header line color to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderLineColor()
        grdHeader.LineColor = SystemColors.MenuHighlight
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' Determines whether a shadow will appear behind the title area.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("Determines whether a shadow will appear behind the title area.")>
    <ComponentModel.DefaultValue(True)>
    Public Property HeaderTitleShadow As Boolean
        Get
            Return grdHeader.TitleShadow
        End Get
        Set(value As Boolean)
            grdHeader.TitleShadow = value
        End Set
    End Property

    ''' <summary>
    ''' The font used for the detail text when rendering.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The font used for the detail text when rendering.")>
    Public Property HeaderDetailFont As Font
        Get
            Return grdHeader.DetailFont
        End Get
        Set(value As Font)
            grdHeader.DetailFont = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header detail font property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderDetailFont() As Boolean
        ' The font built here and the one in ResetHeaderDetailFont must stay identical; otherwise
        ' a reset font would still be serialized.
        Using defaultFont As New Font("Arial", 8.0F, FontStyle.Regular, GraphicsUnit.Point)
            Return Not grdHeader.DetailFont.Equals(defaultFont)
        End Using
    End Function
    ''' <summary>
    ''' Resets the header detail font to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderDetailFont()
        grdHeader.DetailFont = New Font("Arial", 8.0F, FontStyle.Regular, GraphicsUnit.Point)
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' The font used for the title text when rendering.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The font used for the title text when rendering.")>
    Public Property HeaderTitleFont As Font
        Get
            Return grdHeader.TitleFont
        End Get
        Set(value As Font)
            grdHeader.TitleFont = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header title font property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderTitleFont() As Boolean
        ' The font built here and the one in ResetHeaderTitleFont must stay identical; otherwise a
        ' reset font would still be serialized.
        Using defaultFont As New Font("Arial", 10.0F, FontStyle.Bold, GraphicsUnit.Point)
            Return Not grdHeader.TitleFont.Equals(defaultFont)
        End Using
    End Function
    ''' <summary>
    ''' Resets the header title font to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderTitleFont()
        grdHeader.TitleFont = New Font("Arial", 10.0F, FontStyle.Bold, GraphicsUnit.Point)
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' The color used for the title text when rendering.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The color used for the title text when rendering.")>
    Public Property HeaderTitleColor As Color
        Get
            Return grdHeader.TitleColor
        End Get
        Set(value As Color)
            grdHeader.TitleColor = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header title color property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeHeaderTitleColor() As Boolean
        Return Not grdHeader.TitleColor.Equals(SystemColors.ActiveCaptionText)
    End Function
    ''' <summary>
    ''' Resets the header title color to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetHeaderTitleColor()
        grdHeader.TitleColor = SystemColors.ActiveCaptionText
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' The localization key used to gather the detail text when rendering the control.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The localization key used to gather the detail text when rendering the control.")>
    <ComponentModel.DefaultValue("")>
    <ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(Drawing.Design.UITypeEditor))>
    Public Property HeaderDetailTextLocalizationKey As String
        Get
            Return grdHeader.DetailTextLocalizationKey
        End Get
        Set(value As String)
            grdHeader.DetailTextLocalizationKey = value
        End Set
    End Property

    ''' <summary>
    ''' The localization key used to gather the title text when rendering the control.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The localization key used to gather the title text when rendering the control.")>
    <ComponentModel.DefaultValue("")>
    <ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(Drawing.Design.UITypeEditor))>
    Public Property HeaderTitleLocalizationKey As String
        Get
            Return grdHeader.LocalizationKey
        End Get
        Set(value As String)
            grdHeader.LocalizationKey = value
        End Set
    End Property

    ''' <summary>
    ''' The number of pixels that will be added to the Y position of the title when rendering.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The number of pixels that will be added to the Y position of the title when rendering.")>
    <ComponentModel.DefaultValue(5)>
    Public Property HeaderTitleYOffset As Integer
        Get
            Return grdHeader.TitleYOffset
        End Get
        Set(value As Integer)
            grdHeader.TitleYOffset = value
        End Set
    End Property

    ''' <summary>
    ''' The number of pixels that will be added to the X position of the title when rendering.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The number of pixels that will be added to the X position of the title when rendering.")>
    <ComponentModel.DefaultValue(0)>
    Public Property HeaderTitleXOffset As Integer
        Get
            Return grdHeader.TitleXOffset
        End Get
        Set(value As Integer)
            grdHeader.TitleXOffset = value
        End Set
    End Property

    ''' <summary>
    ''' The top position in pixels of the image.  This is only used when
    ''' the ImageLocation property is set to Manual.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The top position in pixels of the image.  This is only used when the ImageLocation property is set to Manual.")>
    <ComponentModel.DefaultValue(0)>
    Public Property HeaderImageTop As Integer
        Get
            Return grdHeader.ImageTop
        End Get
        Set(value As Integer)
            grdHeader.ImageTop = value
        End Set
    End Property

    ''' <summary>
    ''' The left position in pixels of the image.  This is only used when
    ''' the ImageLocation is set to Manual or AutomaticTopManualLeft.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The left position in pixels of the image.  This is only used when the ImageLocation property is set to Manual or AutomaticTopManualLeft.")>
    <ComponentModel.DefaultValue(0)>
    Public Property HeaderImageLeft As Integer
        Get
            Return grdHeader.ImageLeft
        End Get
        Set(value As Integer)
            grdHeader.ImageLeft = value
        End Set
    End Property

    ''' <summary>
    ''' The location that the header image will be rendered.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The location that the header image will be rendered.")>
    Public Property HeaderImageLocation As HeaderImagePosition
        Get
            Return grdHeader.HeaderImageLocation
        End Get
        Set(value As HeaderImagePosition)
            grdHeader.HeaderImageLocation = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the header image location property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeHeaderImageLocation() As Boolean
        Return Not grdHeader.HeaderImageLocation = HeaderImagePosition.AutomaticTopRight
    End Function
    ''' <summary>
    ''' Resets the header image location to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetHeaderImageLocation()
        grdHeader.HeaderImageLocation = HeaderImagePosition.AutomaticTopRight
    End Sub

    ''' <summary>
    ''' Determines if the cancel button will be visible.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("Determines if the cancel button will be visible.")>
    Public Property ShowCancelButton As Boolean
        Get
            Return WizardNavigation1.ShowCancelButton
        End Get
        Set(value As Boolean)
            WizardNavigation1.ShowCancelButton = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the show cancel button property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeShowCancelButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowCancelButton()
    End Function
    ''' <summary>
    ''' Resets the show cancel button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetShowCancelButton()
        WizardNavigation1.ResetShowCancelButton()
    End Sub

    ''' <summary>
    ''' Determines if the next button will be visible.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("Determines if the next button will be visible.")>
    Public Property ShowNextButton As Boolean
        Get
            Return WizardNavigation1.ShowNextButton
        End Get
        Set(value As Boolean)
            WizardNavigation1.ShowNextButton = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the show Next button property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeShowNextButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowNextButton()
    End Function
    ''' <summary>
    ''' Resets the show Next button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetShowNextButton()
        WizardNavigation1.ResetShowNextButton()
    End Sub

    ''' <summary>
    ''' Determines if the Back button will be visible.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("Determines if the Back button will be visible.")>
    Public Property ShowBackButton As Boolean
        Get
            Return WizardNavigation1.ShowBackButton
        End Get
        Set(value As Boolean)
            WizardNavigation1.ShowBackButton = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the show Back button property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeShowBackButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowBackButton()
    End Function
    ''' <summary>
    ''' Resets the show Back button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetShowBackButton()
        WizardNavigation1.ResetShowBackButton()
    End Sub

    ''' <summary>
    ''' Determines if the help button will be visible.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("Determines if the help button will be visible.")>
    Public Property ShowHelpButton As Boolean
        Get
            Return WizardNavigation1.ShowHelpButton
        End Get
        Set(value As Boolean)
            WizardNavigation1.ShowHelpButton = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the show Help button property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeShowHelpButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowHelpButton()
    End Function
    ''' <summary>
    ''' Resets the show Help button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetShowHelpButton()
        WizardNavigation1.ResetShowHelpButton()
    End Sub

    ''' <summary>
    ''' Determines if the finish button will act as a distinct button.  If this value is
    ''' True the acceptbuttonon the form will be set to the finish button and only the finish button
    ''' will be shown.  If this value is False, the next button will be displayed first and the finish
    ''' button will be displayed in place of the next button when lastpage/distinct is true.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("")>
    Public Property ShowFinishAsDistinctButton As Boolean
        Get
            Return WizardNavigation1.ShowFinishAsDistinctButton
        End Get
        Set(value As Boolean)
            WizardNavigation1.ShowFinishAsDistinctButton = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the show Finish button property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeShowFinishAsDistinctButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowFinishAsDistinctButton()
    End Function
    ''' <summary>
    ''' Resets the show Finish button settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetShowFinishAsDistinctButton()
        WizardNavigation1.ResetShowFinishAsDistinctButton()
    End Sub

    ''' <summary>
    ''' When True, the help button will be display on the left side of the control.  This is only
    ''' valid when the ShowHelpButton property is set to True.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("When True, the help button will be display on the left side of the control.  This is only valid when the ShowHelpButton property is set to True.")>
    Public Property HelpButtonOnLeft As Boolean
        Get
            Return WizardNavigation1.HelpButtonOnLeft
        End Get
        Set(value As Boolean)
            WizardNavigation1.HelpButtonOnLeft = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the show Help button on left property will be serializesd.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ShouldSerializeHelpButtonOnLeft() As Boolean
        Return WizardNavigation1.ShouldSerializeHelpButtonOnLeft()
    End Function
    ''' <summary>
    ''' Resets the show Help button on left settings to the default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetHelpButtonOnLeft()
        WizardNavigation1.ResetHelpButtonOnLeft()
    End Sub

    ''' <summary>
    ''' The direction the footer gradient will flow.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("The direction the footer gradient will flow.")>
    Public Property FooterGradientDirection As Drawing2D.LinearGradientMode
        Get
            Return WizardNavigation1.GradientDirection
        End Get
        Set(value As Drawing2D.LinearGradientMode)
            WizardNavigation1.GradientDirection = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the footer gradient direction property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeFooterGradientDirection() As Boolean
        Return WizardNavigation1.ShouldSerializeGradientDirection
    End Function
    ''' <summary>
    ''' Resets the footer gradient direction to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetFooterGradientDirection()
        WizardNavigation1.ResetGradientDirection()
    End Sub

    ''' <summary>
    ''' The beginning gradient for the footer area.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("The beginning gradient for the footer area.")>
    Public Property FooterGradientBegin As Color
        Get
            Return WizardNavigation1.GradientBegin
        End Get
        Set(value As Color)
            WizardNavigation1.GradientBegin = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the footer gradient begin property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeFooterGradientBegin() As Boolean
        Return WizardNavigation1.ShouldSerializeGradientBegin
    End Function
    ''' <summary>
    ''' Resets the footer gradient begin to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetFooterGradientBegin()
        WizardNavigation1.ResetGradientBegin()
    End Sub

    ''' <summary>
    ''' The ending gradient for the footer area.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_FOOTER)>
    <ComponentModel.Description("The ending gradient for the footer area.")>
    Public Property FooterGradientEnd As Color
        Get
            Return WizardNavigation1.GradientEnd
        End Get
        Set(value As Color)
            WizardNavigation1.GradientEnd = value
        End Set
    End Property
    ''' <summary>
    ''' Determines if the footer gradient end property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeFooterGradientEnd() As Boolean
        Return WizardNavigation1.ShouldSerializeGradientEnd
    End Function
    ''' <summary>
    ''' Resets the footer gradient end to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetFooterGradientEnd()
        WizardNavigation1.ResetGradientEnd()
    End Sub

    ''' <summary>
    ''' Determines if the header image will be shown.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("Determines if the header image will be shown.")>
    <ComponentModel.DefaultValue(True)>
    Public Property ShowHeaderImage As Boolean
        Get
            Return _ShowHeaderImage
        End Get
        Set(ByVal value As Boolean)
            _ShowHeaderImage = value
            ' The header image is recomputed at once and still lets the current page's own image
            ' take precedence.
            SetHeaderImage()
        End Set
    End Property

    ''' <summary>
    ''' The default header image for the wizard control.  This can be over-written on a per-page level.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The default header image for the wizard control.  This can be over-written on a per-page level.")>
    Public Property DefaultHeaderImage As Image
        Get
            Return Me._DefaultHeaderImage
        End Get
        Set(ByVal value As Image)
            Me._DefaultHeaderImage = value
            SetHeaderImage()
        End Set
    End Property
    ''' <summary>
    ''' Determines if the default header image property will be serialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeDefaultHeaderImage() As Boolean
        Return Not _DefaultHeaderImage Is _ResourceHeaderImage
    End Function
    ''' <summary>
    ''' Resets the default header image property to the default value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetDefaultHeaderImage()
        _DefaultHeaderImage = _ResourceHeaderImage
        SetHeaderImage()

    End Sub

    ''' <summary>
    ''' The default title for the Wizard Control.  This can be over-written on a per-page level.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The default title for the Wizard Control.  This can be over-written on a per-page level.")>
    <ComponentModel.DefaultValue("Wizard Control")>
    Public Property DefaultHeaderTitle As String
        Get
            Return Me._DefaultHeaderTitle
        End Get
        Set(ByVal value As String)
            Me._DefaultHeaderTitle = value
            ' The title is pushed to the header at once, but a page HeaderTitle or any
            ' localization key still overrides it.
            SetHeaderTitle()
        End Set
    End Property
    ''' <summary>
    ''' The default detail text for the Wizard Control.  This can be over-written on a per-page level.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_HEADER)>
    <ComponentModel.Description("The default detail text for the Wizard Control.  This can be over-written on a per-page level.")>
    <ComponentModel.DefaultValue("Use the navigation buttons and the on-screen instructions below to complete the wizard.")>
    Public Property DefaultHeaderDetailText As String
        Get
            Return Me._DefaultHeaderDetailText
        End Get
        Set(ByVal value As String)
            Me._DefaultHeaderDetailText = value
            ' The detail text is pushed to the header at once, but a page HeaderDetailText or any
            ' localization key still overrides it.
            SetHeaderDetailText()
        End Set
    End Property

    ''' <summary>
    ''' The collection of wizard pages that will be used during the wizard operations of this control
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Category(WIZARD_GENERAL)>
    <ComponentModel.Description("The collection of wizard pages that will be used during the wizard operations of this control")>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property PageCollection As WizardPageCollection
        Get
            Return Me._PageCollection
        End Get
        Set(ByVal value As WizardPageCollection)
            ' Replacing the collection does not activate a page or move the page handlers. The
            ' stored index is kept, and CurrentPage reads from the new collection.
            Me._PageCollection = value
        End Set
    End Property
#End Region

#Region "Properties Not Serialized Into Code"
    ''' <summary>
    ''' Returns the wizard page associated with the current page index or null
    ''' if the page collection is empty;
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Browsable(False)>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property CurrentPage As WizardPage
        Get
            ' Returns Nothing both when the collection is empty and when the stored index points
            ' past the end, for example after pages were removed. Callers that dereference
            ' CurrentPage rely on there being a page at the current index.
            If PageCollection.Count > 0 AndAlso CurrentPageIndex <= (PageCollection.Count - 1) Then
                Return PageCollection.Item(CurrentPageIndex)
            Else
                Return Nothing
            End If
        End Get
        Set(value As WizardPage)
            ' The page must belong to PageCollection. IndexOf gives -1 for any other page, and
            ' SetActivePage takes its index unchecked.
            SetActivePage(PageCollection.IndexOf(value))
        End Set
    End Property

    ''' <summary>
    ''' Represents the active page index.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComponentModel.Browsable(False)>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property CurrentPageIndex As Integer
        Get
            Return _CurrentPageIndex
        End Get
        Set(value As Integer)
            ' SetActivePage writes the field itself, after it builds the PageEventArgs and removes
            ' the handler, so both refer to the page being left. Writing it again here would undo a
            ' page move made by a PageActivated handler.
            SetActivePage(value)
        End Set
    End Property

    ''' <summary>
    ''' Determines if the page number will be shown in the design environment.
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Browsable(False)>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)>
    Public Property ShowPageNumbersInDesigner As Boolean
        Get
            Return _ShowPageNumbersInDesigner
        End Get
        Set(value As Boolean)
            _ShowPageNumbersInDesigner = value
        End Set
    End Property
#End Region
#End Region
#Region "Page Management"

    ''' <summary>
    ''' Handles the page activated event from the wizard page.
    ''' </summary>
    ''' <param name="e">The event arguments that are passed into the event.</param>
    ''' <remarks></remarks>
    Private Sub HandlePageActivated(e As PageEventArgs)
        RaisePageActivated(e)
    End Sub

    ''' <summary>
    ''' Adds the page level event handlers to the lower level controls that are managed
    ''' at the wizard control level.
    ''' </summary>
    ''' <param name="Page">The page to add the handlers to.</param>
    ''' <remarks></remarks>
    Private Sub AddPageHandlers(Page As WizardPage)
        ' Only the active page is subscribed. SetActivePage detaches the outgoing page before
        ' attaching the new one.
        AddHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

    ''' <summary>
    ''' Removes the page level event handlers from the lower level controls that are managed
    ''' at the wizard control level.
    ''' </summary>
    ''' <param name="Page">The page to remove the handlers from.</param>
    ''' <remarks></remarks>
    Private Sub RemovePageHandlers(Page As WizardPage)
        RemoveHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

    ''' <summary>
    ''' Moves the wizard control to the specified page index.
    ''' </summary>
    ''' <param name="Index">The index in which to jump to.</param>
    ''' <remarks></remarks>
    Public Sub SetActivePage(Index As Integer)
        ' Order matters in this routine. The index is written straight to _CurrentPageIndex, not
        ' through CurrentPageIndex, because that setter calls back into SetActivePage and would
        ' recurse. Every step before that write sees the old page through CurrentPage, and every
        ' step after it sees the new one. SetHeaderVisibility, SetHeader, SetFooter and
        ' SetProgressIndicator must therefore stay below it. The page is positioned before it is
        ' made visible, so it first appears at its final bounds. The saved button states are
        ' restored before SetFooter runs, so whatever SetFooter sets on the navigation control is
        ' not overwritten by them. Index must be a valid position in PageCollection, since nothing
        ' here checks the range.
        Dim i As Integer
        ' This is built before the index changes, so it carries the page at the old index, which
        ' is the page being left. On the first activation from Load the old and new index are both
        ' 0, so it holds the page being activated.
        Dim PageEvent As New PageEventArgs(CurrentPage)

        ' Detaching here and attaching again below keeps each page subscribed at most once.
        ' Reactivating the same index removes and re-adds the single handler instead of stacking a
        ' second one, which would forward PageActivated twice.
        If Not CurrentPage Is Nothing Then RemovePageHandlers(CurrentPage)

        'Disable the buttons.
        If DisableButtonsDuringPageChange Then WizardNavigation1.SaveButtonEnabledStates()

        'Add the next page into the view.
        If Not Controls.Contains(_PageCollection.Item(Index)) Then Controls.Add(_PageCollection.Item(Index))

        'Position the page for the form.
        PositionPage(_PageCollection.Item(Index))

        'Show the page.
        _PageCollection.Item(Index).Visible = True

        'Set the current page index to the new index.
        _CurrentPageIndex = Index

        'Set visiblity of the header.
        SetHeaderVisibility()

        'Hide the remaining wizard pages.
        For i = 0 To _PageCollection.Count - 1
            ' This loop covers every page in the collection, including pages never added to
            ' Controls, so only the active page stays visible. Pages added on earlier activations
            ' stay in Controls and are hidden rather than removed.
            If Not i = Index Then _PageCollection.Item(i).Visible = False
        Next

        'Set the new page to the top, just in case of overlapping page areas.
        CurrentPage.BringToFront()

        'Set the selected page to the "top" in the tab order.
        CurrentPage.TabIndex = 0

        'Set the header area.
        SetHeader()

        'Restore the buttons.
        If DisableButtonsDuringPageChange Then WizardNavigation1.RestoreButtonStates()

        'Setup the footer.
        SetFooter()

        ' Setup the progress indicator.
        SetProgressIndicator(_IndicatorForward)

        'Add updated handlers.
        If Not CurrentPage Is Nothing Then AddPageHandlers(CurrentPage)

        ' AddPageHandlers runs just above this call. Anything it raises through the page's
        ' PageActivated therefore reaches the control-level PageActivated through
        ' HandlePageActivated. It is skipped in the designer, so switching pages at design time
        ' runs no page-level handlers.
        If Not DesignMode Then CurrentPage.RaisePageActivated(PageEvent)
    End Sub

    ''' <summary>
    ''' Positions the page for display.
    ''' </summary>
    ''' <param name="Page">The specified page to position.</param>
    ''' <remarks></remarks>
    Friend Sub PositionPage(Page As WizardPage)
        Dim PageArea As Rectangle

        ' Nothing is accepted here because HeaderHeight, FooterHeight and ResetHeaderHeight pass
        ' CurrentPage, which is Nothing while the collection is empty.
        If Not Page Is Nothing Then
            ' Dock is cleared first because a docked control is laid out by its parent and ignores
            ' the bounds assigned below. In the designer it is set back to Fill afterwards, so the
            ' page fills the control there regardless of the computed rectangle.
            With Page
                'Reset the dock position.
                .Dock = DockStyle.None

                If .DisplayStyle = WizardPageDisplayStyle.DisplayHeader Then
                    ' With the designer sizes (control 517 x 371, header 60, footer 45), a header
                    ' page gets Top 60 and Height 371 - (60 + 45) = 266. These are the same bounds
                    ' pnlPageArea has in the designer.
                    PageArea = New Rectangle(0, pnlHeader.Bottom, Width, Height - (pnlHeader.Height + WizardNavigation1.Height))
                Else
                    ' A page without the header area starts at the top edge and only the footer is
                    ' taken off. With the designer sizes that gives 517 x (371 - 45) = 517 x 326.
                    PageArea = New Rectangle(0, 0, Width, Height - WizardNavigation1.Height)
                End If

                .Left = PageArea.Left
                .Top = PageArea.Top
                .Width = PageArea.Width
                .Height = PageArea.Height

                If DesignMode Then .Dock = DockStyle.Fill
                .RedrawBackground(False)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Sets the progress indicator to point to the next item.
    ''' </summary>
    ''' <param name="Forward">True to move forward, False to move back.</param>
    ''' <remarks></remarks>
    Friend Sub SetProgressIndicator(ByVal Forward As Boolean)
        ' Only acts at run time with an indicator attached. The one indicator instance is moved
        ' onto whichever page is active. In auto-managed mode it is stepped, or has item statuses
        ' set, according to _IndicatorForward. That flag holds the direction of the last Next or
        ' Back click, so moves made in code, such as MoveToFirstPage, reuse that direction. Before
        ' any click the direction is forward.
        Dim LastPage As WizardPage

        ' Exit out if running in design mode.
        If DesignMode Then Exit Sub

        ' Exit out if there is no instance assigned to the control.
        If _ProgressIndicatorInstance Is Nothing Then Exit Sub

        If Not _ProgressIndicatorInstance Is Nothing Then
            ' Remove the progress control from wherever it currently exists.
            Try
                ' A control has only one parent, so the indicator is taken off its previous page
                ' before the new page decides whether to show it. A page that disallows the
                ' indicator therefore never keeps it from an earlier page. When the indicator has
                ' no parent, Parent is Nothing, and the exception that raises is swallowed here.
                _ProgressIndicatorInstance.Parent.Controls.Remove(_ProgressIndicatorInstance)
            Catch ex As Exception
                ' Continue processing. The indicator control was not assigned to any pages.
            End Try

            ' Add the progress control to the page, if it is allowed.
            If CurrentPage.AllowProgressIndicator Then
                ' Left and Top apply relative to the page, so ProgressIndicatorLeft and
                ' ProgressIndicatorTop are page coordinates. They are applied again on every
                ' activation.
                CurrentPage.Controls.Add(_ProgressIndicatorInstance)
                _ProgressIndicatorInstance.Left = _ProgressIndicatorLeft
                _ProgressIndicatorInstance.Top = _ProgressIndicatorTop
            End If

            ' LastPage is the index neighbour opposite to the direction of travel. It is not
            ' necessarily the page actually left: after a jump with SetActivePage it is simply the
            ' page before or after the new one. Sequential mode steps the indicator one item per
            ' page that allows it. It holds only until a page with a ProgressIndicatorItemKey is
            ' reached. From then on _IndicatorKeysInUse stays True, because this class never
            ' clears it, and every later activation uses keyed mode, even on pages whose key is
            ' empty.
            If _AutoManageIndicator Then
                ' Set the last page based on our direction.
                If Forward Then
                    LastPage = GetPreviousPage()
                Else
                    LastPage = GetNextPage()
                End If

                ' Perform the auto-step.
                If _IndicatorKeysInUse = False AndAlso CurrentPage.ProgressIndicatorItemKey.Length = 0 Then
                    ' Single index management. Keys are running in sequential mode.
                    If CurrentPage.AllowProgressIndicator Then
                        ' For example, moving forward through pages A (allowed), B (not allowed)
                        ' and C (allowed) steps twice, once on A and once on C. Page B leaves the
                        ' indicator where it is.
                        _ProgressIndicatorInstance.PerformStep(Forward)
                    End If

                    ' For example, going back from C onto B, page B does not allow the indicator
                    ' but its next neighbour C does. The step back still happens here; without it
                    ' the indicator would stay one item ahead.
                    If Not Forward AndAlso Not CurrentPage.AllowProgressIndicator Then
                        ' This is an edge case. If the user is going "backwards" to a page that has an ID, we need to
                        ' update the indicator control.
                        If Not LastPage Is Nothing AndAlso LastPage.AllowProgressIndicator Then
                            _ProgressIndicatorInstance.PerformStep(Forward)
                        End If

                    End If
                Else
                    ' Multiple index management. Keys are assigned to pages.
                    _IndicatorKeysInUse = True

                    ' Current page.
                    _ProgressIndicatorInstance.SetItemStatus(CurrentPage.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.Current)

                    ' In keyed mode, moving forward marks the previous neighbour's key Completed.
                    ' Moving backward marks the next neighbour's key Incomplete, which undoes that
                    ' earlier completion. A neighbour with an empty key is left alone in both
                    ' directions.
                    If Forward Then
                        ' Last page.
                        If Not LastPage Is Nothing AndAlso LastPage.ProgressIndicatorItemKey.Length > 0 Then _ProgressIndicatorInstance.SetItemStatus(LastPage.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.Completed)
                    Else
                        ' When moving backwards, instad of setting the last page to complete, we set it back to incomplete.
                        If Not LastPage Is Nothing AndAlso LastPage.ProgressIndicatorItemKey.Length > 0 Then _ProgressIndicatorInstance.SetItemStatus(LastPage.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.Incomplete)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the visibility of the header display.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetHeaderVisibility()
        ' Only StandardPage hides the header panel; every other display style shows it. This
        ' requires a current page.
        If CurrentPage.DisplayStyle = WizardPageDisplayStyle.StandardPage Then
            pnlHeader.Visible = False
        Else
            pnlHeader.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the wizard control to the specified page.
    ''' </summary>
    ''' <param name="Page">The wizard page to display.</param>
    ''' <remarks></remarks>
    Public Sub SetActivePage(Page As WizardPage)
        ' Membership is checked by Name, while the position is looked up by instance with IndexOf.
        ' A page whose name is not in the collection is ignored silently.
        If PageCollection.Contains(Page.Name) Then SetActivePage(PageCollection.IndexOf(Page))
    End Sub

    ''' <summary>
    ''' Activates the next page in the design collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MoveToNextPage()
        Dim Index As Integer = _CurrentPageIndex + 1

        ' At the last page this does nothing: it never wraps and raises no event.
        If _PageCollection.Count > 0 AndAlso Index <= _PageCollection.Count - 1 Then SetActivePage(Index)
    End Sub

    ''' <summary>
    ''' Gets the next wizard page that will appear after the current page.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetNextPage() As WizardPage
        Dim NextPageIndex As Integer = _CurrentPageIndex + 1

        ' Returns Nothing on the last page or with an empty collection.
        If _PageCollection.Count > 0 AndAlso NextPageIndex <= _PageCollection.Count - 1 Then
            Return _PageCollection.Item(NextPageIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Activates the previous page in the design collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MoveToPreviousPage()
        Dim Index As Integer = _CurrentPageIndex - 1

        ' On the first page the index is clamped to 0. This reactivates page 0 instead of doing
        ' nothing, which re-runs the whole activation sequence, including PageActivated.
        If Index < 0 Then Index = 0

        If _PageCollection.Count > 0 Then
            ' An index past the end is pulled back onto the last page, for example after pages
            ' were removed. With 3 pages and a current index of 5, Index starts at 4 and ends at
            ' 2.
            Do While Index > _PageCollection.Count - 1
                Index -= 1
            Loop
        End If

        ' Only an empty collection skips activation here, since Index is already clamped to at
        ' least 0.
        If Index >= 0 AndAlso _PageCollection.Count > 0 Then SetActivePage(Index)
    End Sub

    ''' <summary>
    ''' Gets the previous wizard page that will appear after the current page. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetPreviousPage() As WizardPage
        Dim PreviousPageIndex As Integer = _CurrentPageIndex - 1

        If _PageCollection.Count > 0 Then
            ' This is the same clamping as in MoveToPreviousPage but without the floor at 0. On
            ' the first page the index is -1 and Nothing is returned.
            Do While PreviousPageIndex > _PageCollection.Count - 1
                PreviousPageIndex -= 1
            Loop
        End If

        If PreviousPageIndex >= 0 AndAlso _PageCollection.Count > 0 Then
            Return _PageCollection.Item(PreviousPageIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Activates the last page in the design collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MoveToLastPage()
        ' An empty collection is ignored.
        If _PageCollection.Count > 0 Then SetActivePage(_PageCollection.Count - 1)
    End Sub

    ''' <summary>
    ''' Activates the first page in the design collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MoveToFirstPage()
        ' An empty collection is ignored.
        If _PageCollection.Count > 0 Then SetActivePage(0)
    End Sub

    ''' <summary>
    ''' Sets the navigation control for the wizard.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetFooter()
        ' With one page, or none, the current page is flagged as both start and finish page. With
        ' several pages, only index 0 counts as the start page.
        If _PageCollection.Count > 1 Then
            WizardNavigation1.SetStartPage(_CurrentPageIndex <= 0)
        Else
            WizardNavigation1.SetStartPage(True)
        End If

        If _PageCollection.Count > 1 Then
            ' A page whose NavigationType is AllowBackwardsNavigation (the default) is flagged as a
            ' finish page only when it is the last in the collection. Any other page is always
            ' flagged, which lets a wizard finish early from such a page.
            If CurrentPage.NavigationType = WizardPageNavigationType.AllowBackwardsNavigation Then
                WizardNavigation1.SetFinishPage(_CurrentPageIndex = _PageCollection.Count - 1)
            Else
                WizardNavigation1.SetFinishPage(True)
            End If
        Else
            WizardNavigation1.SetFinishPage(True)
        End If

        ' The navigation control is repainted only when the page type differs from the last one
        ' drawn. _LastFooterType starts as Start, so a first page of type Start does not cause a
        ' repaint here.
        If _PageCollection.Count > 0 AndAlso _LastFooterType <> CurrentPage.PageType Then
            _LastFooterType = CurrentPage.PageType
            WizardNavigation1.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Sets the header for the wizard control.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetHeader()
        SetHeaderTitle()
        SetHeaderDetailText()
        SetHeaderImage()
    End Sub

    ''' <summary>
    ''' Sets the text that will appear in the header title bar.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetHeaderTitle()
        Dim HeaderTitle As String = String.Empty

        ' The title comes from the first match, highest first: the page's localization key, then
        ' the page's own HeaderTitle, then the control's title localization key, and finally
        ' DefaultHeaderTitle. Keys are not looked up in the designer, so design view shows literal
        ' titles. For example, a page with HeaderTitle "Options" and no key shows "Options" even
        ' when the control has a key of its own.
        If _PageCollection.Count > 0 AndAlso CurrentPage.LocalizationKey.Length > 0 AndAlso Not DesignMode Then
            HeaderTitle = Localization.RetrieveTextValue(CurrentPage.LocalizationKey)
        ElseIf _PageCollection.Count > 0 AndAlso CurrentPage.HeaderTitle.Length > 0 Then
            HeaderTitle = CurrentPage.HeaderTitle
        ElseIf Not grdHeader.LocalizationKey.Length = 0 AndAlso Not DesignMode Then
            HeaderTitle = Localization.RetrieveTextValue(grdHeader.LocalizationKey)
        Else
            HeaderTitle = _DefaultHeaderTitle
        End If

        grdHeader.Title = HeaderTitle
    End Sub

    ''' <summary>
    ''' Sets the text that will appear in the header description area.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetHeaderDetailText()
        Dim DetailText As String = String.Empty

        ' Uses the same precedence as SetHeaderTitle, applied to the detail-text keys and texts.
        If _PageCollection.Count > 0 AndAlso CurrentPage.HeaderDetailTextLocalizationKey.Length > 0 AndAlso Not DesignMode Then
            DetailText = Localization.RetrieveTextValue(CurrentPage.HeaderDetailTextLocalizationKey)
        ElseIf _PageCollection.Count > 0 AndAlso CurrentPage.HeaderDetailText.Length > 0 Then
            DetailText = CurrentPage.HeaderDetailText
        ElseIf Not grdHeader.DetailTextLocalizationKey.Length = 0 AndAlso Not DesignMode Then
            DetailText = Localization.RetrieveTextValue(grdHeader.DetailTextLocalizationKey)
        Else
            DetailText = _DefaultHeaderDetailText
        End If

        grdHeader.DetailText = DetailText
    End Sub

    ''' <summary>
    ''' Sets the image that will appear the upper right corner of the form header.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetHeaderImage()
        ' Starts from the default, so a page without its own image inherits DefaultHeaderImage. A
        ' page image replaces it only while ShowHeaderImage is True. Turning ShowHeaderImage off
        ' clears the header image even when the page has one.
        Dim HeaderImage As Image = _DefaultHeaderImage

        If _ShowHeaderImage Then
            If _PageCollection.Count > 0 AndAlso Not CurrentPage.HeaderImage Is Nothing Then HeaderImage = CurrentPage.HeaderImage
            grdHeader.HeaderImage = HeaderImage
        Else
            grdHeader.HeaderImage = Nothing
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Creates a new instance of the WizardControl.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Activates the first page in the control when loaded.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WizardControl_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' pnlPageArea only marks the page area in the designer and never hosts pages.
        ' SetActivePage adds pages straight to this control's Controls, so at run time the panel
        ' is taken out of the Fill area they occupy.
        If Not DesignMode Then Controls.Remove(pnlPageArea)

        ' With no pages nothing is activated, and CurrentPage stays Nothing.
        If _PageCollection.Count > 0 Then SetActivePage(0)
        ' This flag is set only after the first activation. Resize events raised during
        ' construction and loading therefore do not reposition a page early.
        _ControlLoaded = True
    End Sub

    ''' <summary>
    ''' Controls the event logic when the back button is clicked.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WizardNavigation1_BackClicked(e As NextBackEventArgs) Handles WizardNavigation1.BackClicked
        ' The direction is recorded before any handler runs. A page change made inside the Back
        ' handlers therefore steps the progress indicator backwards.
        _IndicatorForward = False  'Progress Indicator Handling

        ' The page-level BackClicked runs first and can veto. The control-level event is raised
        ' only when e.CancelNavigation is still False afterwards.
        CurrentPage.RaiseBackClicked(e)
        If e.CancelNavigation = False Then RaiseBackClicked(e)
    End Sub

    ''' <summary>
    ''' Controls the event logic when the cancel button is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub WizardNavigation1_CancelClicked() Handles WizardNavigation1.CancelClicked
        RaiseCancelClicked()
    End Sub

    ''' <summary>
    ''' Controls the event logic when the finish button is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub WizardNavigation1_FinishClicked() Handles WizardNavigation1.FinishClicked
        RaiseFinishClicked()
    End Sub

    ''' <summary>
    ''' Controls the event logic when the help button is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub WizardNavigation1_HelpClicked() Handles WizardNavigation1.HelpClicked
        RaiseHelpClicked()
    End Sub

    ''' <summary>
    ''' Controls the event logic when the next button is clicked.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WizardNavigation1_NextClicked(e As NextBackEventArgs) Handles WizardNavigation1.NextClicked
        ' The direction is recorded before any handler runs. A page change made inside the Next
        ' handlers therefore steps the progress indicator forwards.
        _IndicatorForward = True

        ' The page-level NextClicked runs first and can veto. The control-level event is raised
        ' only when e.CancelNavigation is still False afterwards.
        CurrentPage.RaiseNextClicked(e)
        If e.CancelNavigation = False Then RaiseNextClicked(e)
    End Sub

    ''' <summary>
    ''' Positions the page dynamically as the control is resized.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WizardControl_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        ' Pages are sized by hand rather than docked at run time, so every resize has to
        ' reposition the current page.
        If _ControlLoaded AndAlso Not CurrentPage Is Nothing Then PositionPage(CurrentPage)
    End Sub

    ''' <summary>
    ''' Points the host form's AcceptButton and CancelButton at the footer buttons. Only a visible
    ''' button is assigned; when the chosen button is hidden, the form keeps whatever it had before.
    ''' Nothing happens in the designer or when the control is not on a Form.
    ''' </summary>
    Friend Sub SetFormAcceptAndCancelButtons()
        If Not DesignMode AndAlso Not ParentForm Is Nothing Then
            'AcceptButton definitions:
            Select Case _FormAcceptButton
                Case WizardPageAcceptButton.FinishOnly
                    If WizardNavigation1.cmdFinish.Visible = True Then ParentForm.AcceptButton = WizardNavigation1.cmdFinish
                Case WizardPageAcceptButton.NextOnly
                    If WizardNavigation1.cmdNext.Visible = True Then ParentForm.AcceptButton = WizardNavigation1.cmdNext
                ' Next wins when both buttons are visible. Finish is used only when Next is
                ' hidden.
                Case WizardPageAcceptButton.NextOrFinish
                    If WizardNavigation1.cmdNext.Visible = True Then
                        ParentForm.AcceptButton = WizardNavigation1.cmdNext
                    ElseIf WizardNavigation1.cmdFinish.Visible = True Then
                        ParentForm.AcceptButton = WizardNavigation1.cmdFinish
                    End If
            End Select

            'CancelButton definitions:
            Select Case _FormCancelButton
                ' Only the Cancel setting assigns a button. Any other value leaves the form's
                ' CancelButton unchanged.
                Case WizardPageCancelButton.Cancel
                    If WizardNavigation1.cmdCancel.Visible = True Then ParentForm.CancelButton = WizardNavigation1.cmdCancel
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sets the overall status of the buttons on the wizard.
    ''' </summary>
    ''' <param name="Buttons"></param>
    ''' <param name="Status"></param>
    ''' <remarks>
    ''' This routine uses when navigating on a page, during wizard backs
    ''' and next navigations, to goverment to the overall state of the
    ''' button.  If the status is set to a known state (therefore, disabled)
    ''' the back or next routine interprates the states as constants and
    ''' does not validate against existing state of the buttons returned
    ''' by the control.  If the status is set to Unknown, back and next
    ''' are taken on the page-level properties, either the backwards
    ''' navigation type or the pertinence of the next button being
    ''' the last page; this value ultimately gets massaged by the
    ''' wizard navigation control.
    ''' </remarks>
    Public Sub SetNavigationButtonStatus(Buttons As WizardNavigationButtons, Status As WizardNavigationButtonStatus)
        'First, handle the back button.  On the back button, look for a set state
        'of Unknown.  If a set state of Unknown has been set, set the interanl
        'boolean variable to calculate the state again.  Otherwise, set the
        'variable so that wizard navigation does not attempt to recalculate
        'the state of the back button.
        If (Buttons And WizardNavigationButtons.cmdBack) Then
            ' Unknown hands the back button back to the navigation control. The flag is cleared
            ' and the enabled state is recomputed immediately from DoesBackAllowEnabled. Any other
            ' status sets the flag and fixes the state through SetButtonStatus.
            If Status = WizardNavigationButtonStatus.Unknown Then
                WizardNavigation1._BackStatusInUserControl = False
                WizardNavigation1.cmdBack.Enabled = WizardNavigation1.DoesBackAllowEnabled
            Else
                WizardNavigation1._BackStatusInUserControl = True
                SetButtonStatus(WizardNavigation1.cmdBack, Status)
            End If
        End If

        'Handle cancel button.
        If (Buttons And WizardNavigationButtons.cmdCancel) Then SetButtonStatus(WizardNavigation1.cmdCancel, Status)

        'Handle Finish button.
        If (Buttons And WizardNavigationButtons.cmdFinish) Then SetButtonStatus(WizardNavigation1.cmdFinish, Status)

        'Handle next button.
        If (Buttons And WizardNavigationButtons.cmdNext) Then
            'Like the back button above, work the next button: if unknown, internal
            'calculations will be performed; otherwise, do not recalculate NEXT.
            If Status = WizardNavigationButtonStatus.Unknown Then
                ' Follows the same rule as the back button, using the next-button flag and
                ' DoesNextAllowEnabled.
                WizardNavigation1._NextStatusInUserControl = False
                WizardNavigation1.cmdNext.Enabled = WizardNavigation1.DoesNextAllowEnabled
            Else
                WizardNavigation1._NextStatusInUserControl = True
                SetButtonStatus(WizardNavigation1.cmdNext, Status)
            End If
        End If

        'Handle help button.
        If (Buttons And WizardNavigationButtons.cmdHelp) Then SetButtonStatus(WizardNavigation1.cmdHelp, Status)

    End Sub
    Private Sub UpdateSavedButtonState(UpdateButton As Button, EnabledState As Boolean)
        ' Only a button already held in ButtonStates is updated; a button not captured there is
        ' not added.
        If WizardNavigation1.ButtonStates.ContainsKey(UpdateButton) = True Then
            WizardNavigation1.ButtonStates.Item(UpdateButton) = EnabledState
        End If
    End Sub
    Private Sub SetButtonStatus(NavigationButton As Button, Status As WizardNavigationButtonStatus)
        ' The button is enabled only for Unknown; every other status disables it. For the cancel,
        ' finish and help buttons, Unknown simply enables the button without any recalculation.
        NavigationButton.Enabled = Status = WizardNavigationButtonStatus.Unknown
        ' Also updates the state captured by SaveButtonEnabledStates. A page change in progress
        ' then restores this status instead of the one saved earlier.
        UpdateSavedButtonState(NavigationButton, NavigationButton.Enabled)
        ' Refresh repaints at once, so the change shows even while the UI thread stays busy
        ' afterwards.
        NavigationButton.Refresh()
    End Sub
End Class
End Namespace
