' Hosts a sequence of wizard pages between a header panel and a footer navigation bar, showing one
' page at a time and keeping the header text, header image, footer buttons and an optional
' attached progress indicator in step with the active page. Most designer-visible properties pass
' straight through to the grdHeader header or the WizardNavigation1 footer, and each is paired
' with ShouldSerialize/Reset methods that the forms designer uses to decide what to persist. A
' footer button click goes first to the current page's own handler and then, unless that handler
' sets CancelNavigation, out through this control's events, marshalled to the UI thread when
' needed. Every page change goes through SetActivePage, which positions and shows the page, hides
' the others, refreshes header and footer, updates the progress indicator and finally raises
' PageActivated on the new page. _IndicatorForward, set by the Next and Back handlers before any
' page change, tells the indicator logic which way the user moved.
Namespace UI.Windows.Forms
<System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.WizardControlDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"),  _
 System.Drawing.ToolboxBitmap(GetType(VelmeNex.StrataFrame.IconFinder), "WizardControl.bmp"), System.ComponentModel.DefaultEvent("NextClicked")> Partial Public Class WizardControl
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.UserControl

#Region "Control Properties"

    ''' <summary>
    ''' The value is kept in _ThemeSupport and also pushed to grdHeader. Both this control and the
    ''' footer are then invalidated so the header, body and navigation bar all repaint with the new
    ''' theme setting together.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Application Theme"), System.ComponentModel.Description("Determines how the control will support the application theme.")> Public Overridable Property ThemeSupport() As ApplicationThemeSupport
        Get
            Return _ThemeSupport
        End Get
        Set(ByVal Value As ApplicationThemeSupport)
            _ThemeSupport = Value
            grdHeader.ThemeSupport = Value
            Invalidate()
            Navigation.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Exposes the footer navigation control itself so code can reach members that are not wrapped
    ''' here. It is hidden from the property grid because the footer's settings are already surfaced
    ''' one by one below.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Navigation() As WizardNavigation
        Get
            Return WizardNavigation1
        End Get
    End Property

    ''' <summary>
    ''' Read by SetProgressIndicator on each page activation. When False, the indicator is still
    ''' moved onto pages that allow it, but no steps or item statuses are changed.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Progress Indicator Settings"), System.ComponentModel.Description("Automatically manages the progress indicator item states when navigating from page to page."), System.ComponentModel.DefaultValue(True)> Public Property AutoManageProgressIndicator() As Boolean
        Get
            Return _AutoManageIndicator
        End Get
        Set(ByVal Value As Boolean)
            _AutoManageIndicator = Value
        End Set
    End Property

    ''' <summary>
    ''' Applied to the indicator's Top inside SetProgressIndicator each time it is re-parented onto
    ''' a page. Setting it here does not move an indicator that is already showing.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Progress Indicator Settings"), System.ComponentModel.Description("The top position of the progress indicator. (Only managed at run-time)"), System.ComponentModel.DefaultValue(0)> Public Property ProgressIndicatorTop() As Integer
        Get
            Return _ProgressIndicatorTop
        End Get
        Set(ByVal Value As Integer)
            _ProgressIndicatorTop = Value
        End Set
    End Property

    ''' <summary>
    ''' Applied to the indicator's Left inside SetProgressIndicator, in the coordinates of the page
    ''' the indicator is added to, not of this control.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Progress Indicator Settings"), System.ComponentModel.Description("The left position of the progress indicator. (Only managed at run-time)"), System.ComponentModel.DefaultValue(0)> Public Property ProgressIndicatorLeft() As Integer
        Get
            Return _ProgressIndicatorLeft
        End Get
        Set(ByVal Value As Integer)
            _ProgressIndicatorLeft = Value
        End Set
    End Property

    ''' <summary>
    ''' The indicator is a single instance that SetProgressIndicator removes from its current parent
    ''' and re-adds to each page that allows it. It therefore lives inside the active page's
    ''' Controls collection rather than on this control.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Progress Indicator Settings"), System.ComponentModel.Description("Allows a progress indicator control to be attached to a wizard control.  When set, the progress indicator control will be automatically displayed on pages that allow a progress indicator to appear.  (Only managed at run-time)")>
    Public Property ProgressIndicatorInstance() As ProgressIndicator
        Get
            Return _ProgressIndicatorInstance
        End Get
        Set(ByVal Value As ProgressIndicator)
            _ProgressIndicatorInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, SetActivePage snapshots the footer buttons' enabled states before switching pages
    ''' and restores them once the new page's header is set.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: General Settings"), System.ComponentModel.Description("When True, all buttons will be disabled during a page change and be automatically restored to their existing state once the page is loaded."), System.ComponentModel.DefaultValue(True)> Public Property DisableButtonsDuringPageChange() As Boolean
        Get
            Return _DisableButtonsDuringPageChange
        End Get
        Set(ByVal Value As Boolean)
            _DisableButtonsDuringPageChange = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by SetFormAcceptAndCancelButtons. Only the Cancel value maps a button onto the parent
    ''' form; any other value leaves the form's CancelButton untouched.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: General Settings"), System.ComponentModel.Description("Determines which button will act as the cancel button on the form.")> Public Property FormCancelButton() As WizardPageCancelButton
        Get
            Return _FormCancelButton
        End Get
        Set(ByVal Value As WizardPageCancelButton)
            _FormCancelButton = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by SetFormAcceptAndCancelButtons to choose which visible footer button becomes the
    ''' parent form's AcceptButton.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: General Settings"), System.ComponentModel.Description("Determines which button will act as the accept button on the form.")> Public Property FormAcceptButton() As WizardPageAcceptButton
        Get
            Return _FormAcceptButton
        End Get
        Set(ByVal Value As WizardPageAcceptButton)
            _FormAcceptButton = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the following footer properties keep no state of their own; they read and write
    ''' WizardNavigation1, and their designer defaults are answered by the footer's own
    ''' ShouldSerialize/Reset methods.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("Determines how the backdrop area of the footer will be drawn on the control")> Public Property SeparatorBackgroundStyle() As WizardNavigationBackgroundStyle
        Get
            Return WizardNavigation1.BackgroundStyle
        End Get
        Set(ByVal Value As WizardNavigationBackgroundStyle)
            WizardNavigation1.BackgroundStyle = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("Determines if the separator will be shown when rendering the footer."), System.ComponentModel.DefaultValue(True)> Public Property ShowSeparator() As Boolean
        Get
            Return WizardNavigation1.ShowSeparator
        End Get
        Set(ByVal Value As Boolean)
            WizardNavigation1.ShowSeparator = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("The height that the separator will be drawn.  This is only valid for gradient and WindowsXP background styles."), System.ComponentModel.DefaultValue(2)> Public Property SeparatorHeight() As Integer
        Get
            Return WizardNavigation1.SeparatorHeight
        End Get
        Set(ByVal Value As Integer)
            WizardNavigation1.SeparatorHeight = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("The beginning color used for drawing the separator.")> Public Property SeparatorGradientBegin() As System.Drawing.Color
        Get
            Return WizardNavigation1.SeparatorGradientBegin
        End Get
        Set(ByVal Value As System.Drawing.Color)
            WizardNavigation1.SeparatorGradientBegin = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("The ending color used for drawing the separator.")> Public Property SeparatorGradientEnd() As System.Drawing.Color
        Get
            Return WizardNavigation1.SeparatorGradientEnd
        End Get
        Set(ByVal Value As System.Drawing.Color)
            WizardNavigation1.SeparatorGradientEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' The footer height is also the amount PositionPage subtracts from this control's height, so
    ''' the current page is repositioned immediately to stay clear of the resized footer.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("The height of the footer area."), System.ComponentModel.DefaultValue(45)> Public Property FooterHeight() As Integer
        Get
            Return WizardNavigation1.Height
        End Get
        Set(ByVal Value As Integer)
            WizardNavigation1.Height = Value
            PositionPage(CurrentPage)
        End Set
    End Property

    ''' <summary>
    ''' The header panel's height sets where managed pages start, so the current page is
    ''' repositioned right away. PositionPage does nothing when there is no current page.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The height of the header when displayed.")> Public Property HeaderHeight() As Integer
        Get
            Return pnlHeader.Height
        End Get
        Set(ByVal Value As Integer)
            pnlHeader.Height = Value
            PositionPage(CurrentPage)
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Button Details"), System.ComponentModel.Description("The detailed settings associated with the finish button.")> Public Property FinishButtonSettings() As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.FinishButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            WizardNavigation1.FinishButtonSettings = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Button Details"), System.ComponentModel.Description("The detailed settings associated with the help button.")> Public Property HelpButtonSettings() As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.HelpButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            WizardNavigation1.HelpButtonSettings = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Button Details"), System.ComponentModel.Description("The detailed settings associated with the cancel button.")> Public Property CancelButtonSettings() As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.CancelButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            WizardNavigation1.CancelButtonSettings = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Button Details"), System.ComponentModel.Description("The detailed settings associated with the back button.")> Public Property BackButtonSettings() As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.BackButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            WizardNavigation1.BackButtonSettings = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Button Details"), System.ComponentModel.Description("The detailed settings associated with the next button.")> Public Property NextButtonSettings() As WizardNavigationButtonSettings
        Get
            Return WizardNavigation1.NextButtonSettings
        End Get
        Set(ByVal Value As WizardNavigationButtonSettings)
            WizardNavigation1.NextButtonSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the following header appearance properties store nothing here; grdHeader holds the
    ''' values, and the ShouldSerialize/Reset pairs below compare against fixed defaults.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("Determines whether a separator line will be drawn at the bottom of the header."), System.ComponentModel.DefaultValue(True)> Public Property HeaderSeparatorLine() As Boolean
        Get
            Return grdHeader.SeparatorLine
        End Get
        Set(ByVal Value As Boolean)
            grdHeader.SeparatorLine = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The direction the gradient will flow within the header.")> Public Property HeaderGradientDirection() As System.Drawing.Drawing2D.LinearGradientMode
        Get
            Return grdHeader.GradientDirection
        End Get
        Set(ByVal Value As System.Drawing.Drawing2D.LinearGradientMode)
            grdHeader.GradientDirection = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The ending gradient use when rendering the header.")> Public Property HeaderGradientEnd() As System.Drawing.Color
        Get
            Return grdHeader.SecondaryGradient
        End Get
        Set(ByVal Value As System.Drawing.Color)
            grdHeader.SecondaryGradient = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The beginning gradient use when rendering the header.")> Public Property HeaderGradientBegin() As System.Drawing.Color
        Get
            Return grdHeader.PrimaryGradient
        End Get
        Set(ByVal Value As System.Drawing.Color)
            grdHeader.PrimaryGradient = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The line width used for the heading separator."), System.ComponentModel.DefaultValue(2)> Public Property HeaderLineWidth() As Integer
        Get
            Return grdHeader.LineWidth
        End Get
        Set(ByVal Value As Integer)
            grdHeader.LineWidth = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The color used for the line separator when rendering.")> Public Property HeaderLineColor() As System.Drawing.Color
        Get
            Return grdHeader.LineColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            grdHeader.LineColor = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("Determines whether a shadow will appear behind the title area."), System.ComponentModel.DefaultValue(True)> Public Property HeaderTitleShadow() As Boolean
        Get
            Return grdHeader.TitleShadow
        End Get
        Set(ByVal Value As Boolean)
            grdHeader.TitleShadow = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The font used for the detail text when rendering.")> Public Property HeaderDetailFont() As System.Drawing.Font
        Get
            Return grdHeader.DetailFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            grdHeader.DetailFont = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The font used for the title text when rendering.")> Public Property HeaderTitleFont() As System.Drawing.Font
        Get
            Return grdHeader.TitleFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            grdHeader.TitleFont = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The color used for the title text when rendering.")> Public Property HeaderTitleColor() As System.Drawing.Color
        Get
            Return grdHeader.TitleColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            grdHeader.TitleColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Used by SetHeaderDetailText only at run time and only when the current page supplies neither
    ''' its own detail localization key nor its own detail text.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.DefaultValue(""), System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Description("The localization key used to gather the detail text when rendering the control.")> Public Property HeaderDetailTextLocalizationKey() As String
        Get
            Return grdHeader.DetailTextLocalizationKey
        End Get
        Set(ByVal Value As String)
            grdHeader.DetailTextLocalizationKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Used by SetHeaderTitle only at run time and only when the current page supplies neither its
    ''' own localization key nor its own header title.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.DefaultValue(""), System.ComponentModel.Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Description("The localization key used to gather the title text when rendering the control.")> Public Property HeaderTitleLocalizationKey() As String
        Get
            Return grdHeader.LocalizationKey
        End Get
        Set(ByVal Value As String)
            grdHeader.LocalizationKey = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The number of pixels that will be added to the Y position of the title when rendering."), System.ComponentModel.DefaultValue(5)> Public Property HeaderTitleYOffset() As Integer
        Get
            Return grdHeader.TitleYOffset
        End Get
        Set(ByVal Value As Integer)
            grdHeader.TitleYOffset = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The number of pixels that will be added to the X position of the title when rendering."), System.ComponentModel.DefaultValue(0)> Public Property HeaderTitleXOffset() As Integer
        Get
            Return grdHeader.TitleXOffset
        End Get
        Set(ByVal Value As Integer)
            grdHeader.TitleXOffset = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The top position in pixels of the image.  This is only used when the ImageLocation property is set to Manual."), System.ComponentModel.DefaultValue(0)> Public Property HeaderImageTop() As Integer
        Get
            Return grdHeader.ImageTop
        End Get
        Set(ByVal Value As Integer)
            grdHeader.ImageTop = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The left position in pixels of the image.  This is only used when the ImageLocation property is set to Manual or AutomaticTopManualLeft."), System.ComponentModel.DefaultValue(0)> Public Property HeaderImageLeft() As Integer
        Get
            Return grdHeader.ImageLeft
        End Get
        Set(ByVal Value As Integer)
            grdHeader.ImageLeft = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The location that the header image will be rendered.")> Public Property HeaderImageLocation() As VelmeNex.StrataFrame.UI.HeaderImagePosition
        Get
            Return grdHeader.HeaderImageLocation
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.UI.HeaderImagePosition)
            grdHeader.HeaderImageLocation = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("Determines if the cancel button will be visible.")> Public Property ShowCancelButton() As Boolean
        Get
            Return WizardNavigation1.ShowCancelButton
        End Get
        Set(ByVal Value As Boolean)
            WizardNavigation1.ShowCancelButton = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("Determines if the next button will be visible.")> Public Property ShowNextButton() As Boolean
        Get
            Return WizardNavigation1.ShowNextButton
        End Get
        Set(ByVal Value As Boolean)
            WizardNavigation1.ShowNextButton = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("Determines if the Back button will be visible.")> Public Property ShowBackButton() As Boolean
        Get
            Return WizardNavigation1.ShowBackButton
        End Get
        Set(ByVal Value As Boolean)
            WizardNavigation1.ShowBackButton = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("Determines if the help button will be visible.")> Public Property ShowHelpButton() As Boolean
        Get
            Return WizardNavigation1.ShowHelpButton
        End Get
        Set(ByVal Value As Boolean)
            WizardNavigation1.ShowHelpButton = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("When True, the help button will be display on the left side of the control.  This is only valid when the ShowHelpButton property is set to True.")> Public Property HelpButtonOnLeft() As Boolean
        Get
            Return WizardNavigation1.HelpButtonOnLeft
        End Get
        Set(ByVal Value As Boolean)
            WizardNavigation1.HelpButtonOnLeft = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("")> Public Property ShowFinishAsDistinctButton() As Boolean
        Get
            Return WizardNavigation1.ShowFinishAsDistinctButton
        End Get
        Set(ByVal Value As Boolean)
            WizardNavigation1.ShowFinishAsDistinctButton = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("The direction the footer gradient will flow.")> Public Property FooterGradientDirection() As System.Drawing.Drawing2D.LinearGradientMode
        Get
            Return WizardNavigation1.GradientDirection
        End Get
        Set(ByVal Value As System.Drawing.Drawing2D.LinearGradientMode)
            WizardNavigation1.GradientDirection = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("The beginning gradient for the footer area.")> Public Property FooterGradientBegin() As System.Drawing.Color
        Get
            Return WizardNavigation1.GradientBegin
        End Get
        Set(ByVal Value As System.Drawing.Color)
            WizardNavigation1.GradientBegin = Value
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Footer Settings"), System.ComponentModel.Description("The ending gradient for the footer area.")> Public Property FooterGradientEnd() As System.Drawing.Color
        Get
            Return WizardNavigation1.GradientEnd
        End Get
        Set(ByVal Value As System.Drawing.Color)
            WizardNavigation1.GradientEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' Re-runs SetHeaderImage, which clears grdHeader's image when this is False and otherwise
    ''' shows the page image or the default.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("Determines if the header image will be shown."), System.ComponentModel.DefaultValue(True)> Public Property ShowHeaderImage() As Boolean
        Get
            Return _ShowHeaderImage
        End Get
        Set(ByVal Value As Boolean)
            _ShowHeaderImage = Value
            SetHeaderImage()
        End Set
    End Property

    ''' <summary>
    ''' Page-level images take priority, so changing this value only shows on pages whose
    ''' HeaderImage is Nothing, or when there are no pages.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The default header image for the wizard control.  This can be over-written on a per-page level.")> Public Property DefaultHeaderImage() As System.Drawing.Image
        Get
            Return _DefaultHeaderImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            _DefaultHeaderImage = Value
            SetHeaderImage()
        End Set
    End Property

    ''' <summary>
    ''' The last fallback in SetHeaderTitle; it is shown only when neither the page nor the control
    ''' localization key, nor a page title, supplies text.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The default title for the Wizard Control.  This can be over-written on a per-page level."), System.ComponentModel.DefaultValue("Wizard Control")> Public Property DefaultHeaderTitle() As String
        Get
            Return _DefaultHeaderTitle
        End Get
        Set(ByVal Value As String)
            _DefaultHeaderTitle = Value
            SetHeaderTitle()
        End Set
    End Property

    ''' <summary>
    ''' The last fallback in SetHeaderDetailText, used when no page key, page detail text or control
    ''' detail key yields text.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Header Settings"), System.ComponentModel.Description("The default detail text for the Wizard Control.  This can be over-written on a per-page level."), System.ComponentModel.DefaultValue("Use the navigation buttons and the on-screen instructions below to complete the wizard.")> Public Property DefaultHeaderDetailText() As String
        Get
            Return _DefaultHeaderDetailText
        End Get
        Set(ByVal Value As String)
            _DefaultHeaderDetailText = Value
            SetHeaderDetailText()
        End Set
    End Property

    ''' <summary>
    ''' Content serialization makes the designer write out the pages inside the collection rather
    ''' than assign a new collection. Every navigation method indexes into this collection, so it
    ''' must not be Nothing.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: General Settings"), System.ComponentModel.Description("The collection of wizard pages that will be used during the wizard operations of this control"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> Public Property PageCollection() As WizardPageCollection
        Get
            Return _PageCollection
        End Get
        Set(ByVal Value As WizardPageCollection)
            _PageCollection = Value
        End Set
    End Property
    ''' <summary>
    ''' Resource manager scoped to this control's type, used once below to load the header image the
    ''' designer stored for grdHeader.
    ''' </summary>
    Private _Resources As New System.ComponentModel.ComponentResourceManager(GetType(WizardControl))
    ''' <summary>
    ''' Holding this one loaded instance lets ShouldSerializeDefaultHeaderImage test by reference
    ''' whether DefaultHeaderImage still points at the resource image.
    ''' </summary>
    Private _ResourceHeaderImage As System.Drawing.Image = CType(_Resources.GetObject("grdHeader.HeaderImage"), System.Drawing.Image)
    ''' <summary>
    ''' This starts as the image loaded once from the same resource key as the designer's header image.
    ''' ShouldSerializeDefaultHeaderImage and ResetDefaultHeaderImage compare against and restore
    ''' this same source.
    ''' </summary>
    Private _DefaultHeaderImage As System.Drawing.Image = _ResourceHeaderImage
    ''' <summary>
    ''' The starting value matches ShouldSerializeFormAcceptButton and ResetFormAcceptButton, so an
    ''' untouched control writes nothing for this property.
    ''' </summary>
    Private _FormAcceptButton As WizardPageAcceptButton = WizardPageAcceptButton.Default
    ''' <summary>
    ''' Inherit is the value ShouldSerializeThemeSupport treats as the default and ResetThemeSupport
    ''' restores.
    ''' </summary>
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Inherit
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised through RaisePageActivated, which HandlePageActivated calls when the current page
    ''' raises its own PageActivated at the end of SetActivePage.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame Events"), System.ComponentModel.Description("This event is raised when a page is activated within the wizard control.  This occurs after immediately after the page has been made visible.")> Public Event PageActivated(ByVal e As VelmeNex.StrataFrame.UI.PageEventArgs)
    <System.ComponentModel.Category("StrataFrame Events"), System.ComponentModel.Description("Raised when the cancel button is clicked.")> Public Event CancelClicked()
    ''' <summary>
    ''' The same NextBackEventArgs instance the current page's handler already saw is passed here,
    ''' so a page that sets CancelNavigation keeps this event from being raised at all.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame Events"), System.ComponentModel.Description("Raised when the next button is clicked.  Navigation sequence and cancellations can be performed in this event.")> Public Event NextClicked(ByVal e As NextBackEventArgs)
    <System.ComponentModel.Category("StrataFrame Events"), System.ComponentModel.Description("Raised when the back button is clicked.  Navigation sequence and cancellations can be performed in this event.")> Public Event BackClicked(ByVal e As NextBackEventArgs)
    <System.ComponentModel.Category("StrataFrame Events"), System.ComponentModel.Description("Raised when the help button is clicked.")> Public Event HelpClicked()
    <System.ComponentModel.Category("StrataFrame Events"), System.ComponentModel.Description("Raised when the finish button is clicked.")> Public Event FinishClicked()

    ''' <summary>
    ''' Each private delegate mirrors one event's signature so the Raise methods can hand the
    ''' matching Invoke method to Control.Invoke for marshalling.
    ''' </summary>
    Private Delegate Sub Deleg_PageActivated(ByVal e As PageEventArgs)
    Private Delegate Sub Deleg_CancelClicked()
    Private Delegate Sub Deleg_HelpClicked()
    Private Delegate Sub Deleg_FinishClicked()
    Private Delegate Sub Deleg_NextClicked(ByVal e As NextBackEventArgs)
    Private Delegate Sub Deleg_BackClicked(ByVal e As NextBackEventArgs)

    ''' <summary>
    ''' The Invoke methods are the single place each event is actually raised; the Raise methods
    ''' route here either directly or through Control.Invoke.
    ''' </summary>
    Private Sub InvokePageActivated(ByVal e As VelmeNex.StrataFrame.UI.PageEventArgs)
        RaiseEvent PageActivated(e)
    End Sub
    Private Sub InvokeCancelClicked()
        RaiseEvent CancelClicked()
    End Sub

    Private Sub InvokeHelpClicked()
        RaiseEvent HelpClicked()
    End Sub

    Private Sub InvokeFinishClicked()
        RaiseEvent FinishClicked()
    End Sub
    Private Sub InvokeNextClicked(ByVal e As VelmeNex.StrataFrame.UI.NextBackEventArgs)
        RaiseEvent NextClicked(e)
    End Sub

    Private Sub InvokeBackClicked(ByVal e As VelmeNex.StrataFrame.UI.NextBackEventArgs)
        RaiseEvent BackClicked(e)
    End Sub

    ''' <summary>
    ''' Control.Invoke runs the delegate synchronously on the thread that owns the control's handle,
    ''' so handlers always run on the UI thread and the caller waits until they finish.
    ''' </summary>
    Private Sub RaisePageActivated(ByVal e As PageEventArgs)
        If Me.InvokeRequired = True Then
            'I only need to call the delegate.  If I try and raise the event with this code,
            'the processing sequence of when the code is called will happen incorrectly.
            Invoke(New Deleg_PageActivated(AddressOf InvokePageActivated), New Object() {e})
        Else
            InvokePageActivated(e)
        End If
    End Sub
    ''' <summary>
    ''' Same marshalling pattern as RaisePageActivated, with no arguments to forward.
    ''' </summary>
    Private Sub RaiseCancelClicked()
        If Me.InvokeRequired = True Then
            'I only need to call the delegate.  If I try and raise the event with this code,
            'the processing sequence of when the code is called will happen incorrectly.
            Invoke(New Deleg_CancelClicked(AddressOf InvokeCancelClicked))
        Else
            InvokeCancelClicked()
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling pattern; help clicks are forwarded without any page-level handler being
    ''' consulted first.
    ''' </summary>
    Private Sub RaiseHelpClicked()
        If Me.InvokeRequired = True Then
            'I only need to call the delegate.  If I try and raise the event with this code,
            'the processing sequence of when the code is called will happen incorrectly.
            Invoke(New Deleg_HelpClicked(AddressOf InvokeHelpClicked))
        Else
            InvokeHelpClicked()
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling pattern; finish clicks are forwarded without any page-level handler being
    ''' consulted first.
    ''' </summary>
    Private Sub RaiseFinishClicked()
        If Me.InvokeRequired = True Then
            'I only need to call the delegate.  If I try and raise the event with this code,
            'the processing sequence of when the code is called will happen incorrectly.
            Invoke(New Deleg_FinishClicked(AddressOf InvokeFinishClicked))
        Else
            InvokeFinishClicked()
        End If
    End Sub

    ''' <summary>
    ''' The argument array carries the shared NextBackEventArgs, so changes a handler makes to it
    ''' are visible to the caller after Invoke returns.
    ''' </summary>
    Private Sub RaiseNextClicked(ByVal e As VelmeNex.StrataFrame.UI.NextBackEventArgs)
        If Me.InvokeRequired = True Then
            'I only need to call the delegate.  If I try and raise the event with this code,
            'the processing sequence of when the code is called will happen incorrectly.
            Invoke(New Deleg_NextClicked(AddressOf InvokeNextClicked), New Object() {e})
        Else
            InvokeNextClicked(e)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors RaiseNextClicked for the Back button, forwarding the same event-args object across
    ''' threads.
    ''' </summary>
    Private Sub RaiseBackClicked(ByVal e As VelmeNex.StrataFrame.UI.NextBackEventArgs)
        If Me.InvokeRequired = True Then
            'I only need to call the delegate.  If I try and raise the event with this code,
            'the processing sequence of when the code is called will happen incorrectly.
            Invoke(New Deleg_BackClicked(AddressOf InvokeBackClicked), New Object() {e})
        Else
            InvokeBackClicked(e)
        End If
    End Sub

#End Region

#Region "Designer"
    ''' <summary>
    ''' The forms designer finds ShouldSerializeX and ResetX methods by name, even when private, and
    ''' uses them to decide whether to persist property X and how to restore it.
    ''' </summary>
    Private Function ShouldSerializeThemeSupport() As Boolean
        Return Not _ThemeSupport = ApplicationThemeSupport.Inherit
    End Function

    ''' <summary>
    ''' Restores Inherit on both this control and the header, then repaints both so the reset is
    ''' visible at once, mirroring the ThemeSupport setter.
    ''' </summary>
    Private Sub ResetThemeSupport()
        _ThemeSupport = ApplicationThemeSupport.Inherit
        grdHeader.ThemeSupport = ApplicationThemeSupport.Inherit
        Invalidate()
        Navigation.Invalidate()
    End Sub

    ''' <summary>
    ''' Only a non-Nothing reference is persisted; resetting detaches the control from any
    ''' indicator.
    ''' </summary>
    Private Function ShouldSerializeProgressIndicatorInstance() As Boolean
        Return Not _ProgressIndicatorInstance Is Nothing
    End Function

    Private Sub ResetProgressIndicatorInstance()
        _ProgressIndicatorInstance = Nothing
    End Sub

    ''' <summary>
    ''' Cancel is the default value here, although the backing field is declared without an
    ''' initializer in this file.
    ''' </summary>
    Private Function ShouldSerializeFormCancelButton() As Boolean
        Return Not _FormCancelButton = WizardPageCancelButton.Cancel
    End Function
    Private Sub ResetFormCancelButton()
        _FormCancelButton = WizardPageCancelButton.Cancel
    End Sub

    Private Function ShouldSerializeFormAcceptButton() As Boolean
        Return Not _FormAcceptButton = WizardPageAcceptButton.Default
    End Function
    Private Sub ResetFormAcceptButton()
        _FormAcceptButton = WizardPageAcceptButton.Default
    End Sub

    ''' <summary>
    ''' Footer-backed properties defer both the persistence test and the reset to WizardNavigation1,
    ''' so the defaults live in the footer control.
    ''' </summary>
    Private Function ShouldSerializeSeparatorBackgroundStyle() As Boolean
        Return WizardNavigation1.ShouldSerializeBackgroundStyle()
    End Function
    Private Sub ResetSeparatorBackgroundStyle()
        WizardNavigation1.ResetBackgroundStyle()
    End Sub

    Private Function ShouldSerializeSeparatorGradientEnd() As Boolean
        Return WizardNavigation1.ShouldSerializeSeparatorGradientEnd()
    End Function
    Private Sub ResetSeparatorGradientEnd()
        WizardNavigation1.ResetSeparatorGradientEnd()
    End Sub

    Private Function ShouldSerializeSeparatorGradientBegin() As Boolean
        Return WizardNavigation1.ShouldSerializeSeparatorGradientBegin()
    End Function
    Private Sub ResetSeparatorGradientBegin()
        WizardNavigation1.ResetSeparatorGradientBegin()
    End Sub

    ''' <summary>
    ''' 60 pixels is the header height treated as the default; any other height is written to the
    ''' designer code.
    ''' </summary>
    Private Function ShouldSerializeHeaderHeight() As Boolean
        Return Not pnlHeader.Height = 60
    End Function
    ''' <summary>
    ''' The page is repositioned after resetting because managed pages start at the header's bottom
    ''' edge.
    ''' </summary>
    Private Sub ResetHeaderHeight()
        pnlHeader.Height = 60
        PositionPage(CurrentPage)
    End Sub

    ''' <summary>
    ''' The button settings pairs are Friend rather than Private, so other code in the assembly can
    ''' call them as well as the designer.
    ''' </summary>
    Friend Function ShouldSerializeFinishButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeFinishButtonSettings()
    End Function
    Friend Sub ResetFinishButtonSettings()
        WizardNavigation1.ResetFinishButtonSettings()
    End Sub

    Friend Function ShouldSerializeHelpButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeHelpButtonSettings()
    End Function
    Friend Sub ResetHelpButtonSettings()
        WizardNavigation1.ResetHelpButtonSettings()
    End Sub

    Friend Function ShouldSerializeCancelButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeCancelButtonSettings()
    End Function
    Friend Sub ResetCancelButtonSettings()
        WizardNavigation1.ResetCancelButtonSettings()
    End Sub

    Friend Function ShouldSerializeBackButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeBackButtonSettings()
    End Function
    Friend Sub ResetBackButtonSettings()
        WizardNavigation1.ResetBackButtonSettings()
    End Sub

    Friend Function ShouldSerializeNextButtonSettings() As Boolean
        Return WizardNavigation1.ShouldSerializeNextButtonSettings()
    End Function
    Friend Sub ResetNextButtonSettings()
        WizardNavigation1.ResetNextButtonSettings()
    End Sub

    ''' <summary>
    ''' Header colour defaults are system colours, so the comparison is against the current system
    ''' palette rather than fixed RGB values.
    ''' </summary>
    Private Function ShouldSerializeHeaderGradientBegin() As Boolean
        Return Not grdHeader.PrimaryGradient.Equals(System.Drawing.SystemColors.MenuHighlight)
    End Function
    ''' <summary>
    ''' Each header reset invalidates grdHeader because assigning the value alone is not shown to
    ''' trigger a repaint.
    ''' </summary>
    Private Sub ResetHeaderGradientBegin()
        grdHeader.PrimaryGradient = System.Drawing.SystemColors.MenuHighlight
        grdHeader.Invalidate()
    End Sub

    Private Function ShouldSerializeHeaderGradientEnd() As Boolean
        Return Not grdHeader.SecondaryGradient.Equals(System.Drawing.SystemColors.GradientInactiveCaption)
    End Function
    Private Sub ResetHeaderGradientEnd()
        grdHeader.SecondaryGradient = System.Drawing.SystemColors.GradientInactiveCaption
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' ForwardDiagonal is the gradient direction treated as the default for the header.
    ''' </summary>
    Private Function ShouldSerializeHeaderGradientDirection() As Boolean
        Return Not grdHeader.GradientDirection.Equals(System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
    End Function
    Private Sub ResetHeaderGradientDirection()
        grdHeader.GradientDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        grdHeader.Invalidate()
    End Sub

    Private Function ShouldSerializeHeaderLineColor() As Boolean
        Return Not grdHeader.LineColor.Equals(System.Drawing.SystemColors.MenuHighlight)
    End Function
    Private Sub ResetHeaderLineColor()
        grdHeader.LineColor = System.Drawing.SystemColors.MenuHighlight
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' A temporary font with the default face, size and style is built only for the Equals
    ''' comparison and is disposed by the Using block once the result is known.
    ''' </summary>
    Private Function ShouldSerializeHeaderTitleFont() As Boolean
        Using defaultFont As New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
            Return Not grdHeader.TitleFont.Equals(defaultFont)
        End Using
    End Function
    ''' <summary>
    ''' A new font is created on each reset and handed to grdHeader, which keeps the reference.
    ''' </summary>
    Private Sub ResetHeaderTitleFont()
        grdHeader.TitleFont = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' Same comparison technique as the title font, with 8 point regular as the default detail
    ''' font.
    ''' </summary>
    Private Function ShouldSerializeHeaderDetailFont() As Boolean
        Using defaultFont As New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
            Return Not grdHeader.DetailFont.Equals(defaultFont)
        End Using
    End Function
    Private Sub ResetHeaderDetailFont()
        grdHeader.DetailFont = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        grdHeader.Invalidate()
    End Sub

    ''' <summary>
    ''' ActiveCaptionText is the title colour treated as the default.
    ''' </summary>
    Private Function ShouldSerializeHeaderTitleColor() As Boolean
        Return Not grdHeader.TitleColor.Equals(System.Drawing.SystemColors.ActiveCaptionText)
    End Function
    Private Sub ResetHeaderTitleColor()
        grdHeader.TitleColor = System.Drawing.SystemColors.ActiveCaptionText
        grdHeader.Invalidate()
    End Sub


    ''' <summary>
    ''' AutomaticRight is the image position treated as the default; the reset does not invalidate
    ''' the header.
    ''' </summary>
    Friend Function ShouldSerializeHeaderImageLocation() As Boolean
        Return Not grdHeader.HeaderImageLocation = HeaderImagePosition.AutomaticRight
    End Function
    Friend Sub ResetHeaderImageLocation()
        grdHeader.HeaderImageLocation = HeaderImagePosition.AutomaticRight
    End Sub

    ''' <summary>
    ''' The Show*Button pairs defer to the footer, which owns both the visibility flags and their
    ''' defaults.
    ''' </summary>
    Friend Function ShouldSerializeShowCancelButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowCancelButton()
    End Function
    Friend Sub ResetShowCancelButton()
        WizardNavigation1.ResetShowCancelButton()
    End Sub

    Friend Function ShouldSerializeShowNextButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowNextButton()
    End Function
    Friend Sub ResetShowNextButton()
        WizardNavigation1.ResetShowNextButton()
    End Sub

    Friend Function ShouldSerializeShowBackButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowBackButton()
    End Function
    Friend Sub ResetShowBackButton()
        WizardNavigation1.ResetShowBackButton()
    End Sub

    Friend Function ShouldSerializeShowHelpButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowHelpButton()
    End Function
    Friend Sub ResetShowHelpButton()
        WizardNavigation1.ResetShowHelpButton()
    End Sub

    Friend Function ShouldSerializeShowFinishAsDistinctButton() As Boolean
        Return WizardNavigation1.ShouldSerializeShowFinishAsDistinctButton()
    End Function
    Friend Sub ResetShowFinishAsDistinctButton()
        WizardNavigation1.ResetShowFinishAsDistinctButton()
    End Sub

    Friend Function ShouldSerializeHelpButtonOnLeft() As Boolean
        Return WizardNavigation1.ShouldSerializeHelpButtonOnLeft()
    End Function
    Friend Sub ResetHelpButtonOnLeft()
        WizardNavigation1.ResetHelpButtonOnLeft()
    End Sub

    ''' <summary>
    ''' Footer gradient pairs also delegate to WizardNavigation1, matching the FooterGradient*
    ''' property pass-throughs.
    ''' </summary>
    Private Function ShouldSerializeFooterGradientDirection() As Boolean
        Return WizardNavigation1.ShouldSerializeGradientDirection()
    End Function
    Private Sub ResetFooterGradientDirection()
        WizardNavigation1.ResetGradientDirection()
    End Sub

    Private Function ShouldSerializeFooterGradientBegin() As Boolean
        Return WizardNavigation1.ShouldSerializeGradientBegin()
    End Function
    Private Sub ResetFooterGradientBegin()
        WizardNavigation1.ResetGradientBegin()
    End Sub

    Private Function ShouldSerializeFooterGradientEnd() As Boolean
        Return WizardNavigation1.ShouldSerializeGradientEnd()
    End Function
    Private Sub ResetFooterGradientEnd()
        WizardNavigation1.ResetGradientEnd()
    End Sub

    ''' <summary>
    ''' Returns True when the image was cleared to Nothing or replaced by any other instance, so
    ''' only the exact resource image object counts as the default.
    ''' </summary>
    Private Function ShouldSerializeDefaultHeaderImage() As Boolean
        Return _DefaultHeaderImage Is Nothing OrElse Not _DefaultHeaderImage Is _ResourceHeaderImage
    End Function
    ''' <summary>
    ''' Reassigns the cached resource image instead of reloading it, which keeps the reference test
    ''' in ShouldSerializeDefaultHeaderImage true afterwards, then refreshes the header.
    ''' </summary>
    Private Sub ResetDefaultHeaderImage()
        _DefaultHeaderImage = _ResourceHeaderImage
        SetHeaderImage()
    End Sub

#End Region

    ''' <summary>
    ''' Derived from CurrentPageIndex rather than stored, and hidden from serialization because
    ''' pages are activated at run time.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentPage() As WizardPage
        Get
            ' Returns Nothing when the collection is empty or the stored index is past the last
            ' page, for example index 3 with only 3 pages.
            If _PageCollection.Count > 0 AndAlso CurrentPageIndex <= _PageCollection.Count - 1 Then
                Return _PageCollection.Item(CurrentPageIndex)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As WizardPage)
            ' IndexOf is passed straight to SetActivePage, so the page must already be in
            ' PageCollection.
            SetActivePage(_PageCollection.IndexOf(Value))
        End Set
    End Property

    ''' <summary>
    ''' Reading returns the last index stored by SetActivePage; assigning routes through
    ''' SetActivePage so the whole page-change sequence runs.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentPageIndex() As Integer
        Get
            Return _CurrentPageIndex
        End Get
        Set(ByVal Value As Integer)
            ' The field is stored inside SetActivePage. Storing it again here would undo a page
            ' move made by a PageActivated handler. Value must be a valid page index.
            'Not good to set via the property...it should be set explicity with the setactivepage command.
            SetActivePage(Value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid but still serialized, so the designer keeps the flag in
    ''' generated code; this file only stores it.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ShowPageNumbersInDesigner() As Boolean
        Get
            Return _ShowPageNumbersInDesigner
        End Get
        Set(ByVal Value As Boolean)
            _ShowPageNumbersInDesigner = Value
        End Set
    End Property

#Region "Methods"

    ''' <summary>
    ''' Bridges a page's PageActivated event to this control's event, with marshalling, so callers
    ''' can subscribe once on the wizard rather than on every page.
    ''' </summary>
    Private Sub HandlePageActivated(ByVal e As VelmeNex.StrataFrame.UI.PageEventArgs)
        RaisePageActivated(e)
    End Sub
    ''' <summary>
    ''' Handlers are attached only to the current page and detached when it is left, so only the
    ''' active page's PageActivated is forwarded.
    ''' </summary>
    Private Sub AddPageHandlers(ByVal Page As WizardPage)
        AddHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

    Private Sub RemovePageHandlers(ByVal Page As WizardPage)
        RemoveHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

    ''' <summary>
    ''' The single path for changing pages; the overload taking a page, the Move methods, both
    ''' property setters and the Load handler all end here.
    ''' </summary>
    Public Sub SetActivePage(ByVal Index As Integer)
        Dim pageCount As Integer
        ' Built before the switch, so the args carry the page being left, or Nothing on first
        ' activation, while the event is raised on the page being entered.
        Dim PageEndArgs As New PageEventArgs(CurrentPage)

        ' Detaching first ensures the old page's PageActivated is no longer relayed once another
        ' page is current.
        If CurrentPage IsNot Nothing Then RemovePageHandlers(CurrentPage)

        ' The snapshot is taken before any page work so that RestoreButtonStates later puts back
        ' the states from before the change.
        If _DisableButtonsDuringPageChange = True Then WizardNavigation1.SaveButtonEnabledStates()

        ' Pages join this control's Controls collection lazily, the first time each one is
        ' activated, and stay there afterwards.
        If Not Me.Controls.Contains(_PageCollection(Index)) Then Me.Controls.Add(_PageCollection(Index))
        ' Positioning before Visible is set means the page first appears at its final bounds.
        PositionPage(_PageCollection(Index))
        _PageCollection(Index).Visible = True
        ' The index is stored only after the page is sized and shown, and every step below reads
        ' the new page through CurrentPage.
        _CurrentPageIndex = Index

        ' Hides the header for full-stretch pages, since PositionPage lays those pages over the
        ' header area.
        SetHeaderVisibility()

        ' Every page except the new one is hidden, including pages never activated and not yet
        ' added to Controls.
        For pageCount = 0 To _PageCollection.Count - 1
            If pageCount <> Index Then
                _PageCollection(pageCount).Visible = False
            End If
        Next

        ' Bringing the page to the front puts it above the header panel and any other sibling,
        ' which matters for full-stretch pages that overlap the header.
        CurrentPage.BringToFront()

        ' TabIndex 0 places the page first in this control's tab order.
        CurrentPage.TabIndex = 0

        SetHeader()

        ' Restoration happens after the header is set but before the footer is updated, so
        ' SetFooter starts from the saved enabled states.
        If _DisableButtonsDuringPageChange = True Then WizardNavigation1.RestoreButtonStates()

        SetFooter()
        ' _IndicatorForward was set by the last Next or Back click; for moves made any other way
        ' it keeps whatever value it last held.
        SetProgressIndicator(_IndicatorForward)

        ' The new page's handler is attached just before the page raises PageActivated, so this
        ' control relays that event on to its own subscribers.
        If CurrentPage IsNot Nothing Then AddPageHandlers(CurrentPage)
        ' Page activation events are suppressed in the designer so page handlers do not run while
        ' a page is merely being edited.
        If Not DesignMode Then CurrentPage.RaisePageActivated(PageEndArgs)
    End Sub

    ''' <summary>
    ''' Sizes a page to fill the area between header and footer, or from the top for non-managed
    ''' pages, and does nothing when given Nothing.
    ''' </summary>
    Friend Sub PositionPage(ByVal Page As WizardPage)
        If Not Page Is Nothing Then
            Dim rect As System.Drawing.Rectangle
            With Page
                ' Docking is cleared first so the explicit bounds set below take effect.
                .Dock = DockStyle.None

                If .DisplayStyle = WizardPageDisplayStyle.Managed Then
                    ' For a 400-pixel-tall control with a 60-pixel header and a 45-pixel footer, a
                    ' managed page starts at the header's bottom, 60, and is 400 − (60 + 45) = 295
                    ' pixels tall.
                    rect = New System.Drawing.Rectangle(0, pnlHeader.Bottom, Width, Height - (pnlHeader.Height + WizardNavigation1.Height))
                Else
                    'When we go to full stretch, do NOT count the header area.
                    rect = New System.Drawing.Rectangle(0, 0, Width, Height - WizardNavigation1.Height)
                End If

                .Left = rect.Left
                .Top = rect.Top
                .Width = rect.Width
                .Height = rect.Height

                ' In the designer the page is docked to fill instead, so the bounds computed above
                ' are overridden there.
                If DesignMode Then .Dock = DockStyle.Fill

                .RedrawBackground(False)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Re-parents the shared progress indicator onto the current page and, when auto-managed,
    ''' updates its steps or item statuses based on the direction of travel.
    ''' </summary>
    Friend Sub SetProgressIndicator(ByVal Forward As Boolean)
        Dim iterator As WizardPage
        If Not DesignMode Then
            If Not _ProgressIndicatorInstance Is Nothing Then
                Try
                    ' Removal is attempted unconditionally; any exception, such as when the
                    ' indicator has no parent yet, is swallowed so the add below can proceed.
                    _ProgressIndicatorInstance.Parent.Controls.Remove(_ProgressIndicatorInstance)
                Catch ex As Exception
                    'Unload the existing progress indicator...we do not care otherwise if the item could not be removed because it did not exist.
                End Try
                ' When the new page does not allow the indicator it stays detached, because it was
                ' already removed from its previous parent above.
                If CurrentPage.AllowProgressIndicator Then
                    CurrentPage.Controls.Add(_ProgressIndicatorInstance)
                    _ProgressIndicatorInstance.Left = _ProgressIndicatorLeft
                    _ProgressIndicatorInstance.Top = _ProgressIndicatorTop
                End If

                If _AutoManageIndicator = True Then
                    'Show the keys in the top mark off as complete
                    If Forward = True Then
                        ' Going forward the neighbour before the current page is inspected, going
                        ' back the neighbour after it; with single-step moves that is the page
                        ' just left.
                        iterator = GetPreviousPage()
                    Else
                        iterator = GetNextPage()
                    End If
                    ' Step mode applies only while no page with an indicator key has been seen.
                    ' Once any keyed page is activated, the latch at _IndicatorKeysInUse switches
                    ' to key mode for good.
                    If _IndicatorKeysInUse = False AndAlso CurrentPage.ProgressIndicatorItemKey.Length = 0 Then
                        If CurrentPage.AllowProgressIndicator = True Then
                            _ProgressIndicatorInstance.PerformStep(Forward)
                        End If

                        ' Moving back onto a page that hides the indicator steps back once more if
                        ' the following page shows it. For example, going back from page 3
                        ' (allowed) to page 2 (not allowed) steps back because page 3 allowed it.
                        If Forward = False AndAlso CurrentPage.AllowProgressIndicator = False Then
                            'We were on a page that had indicator not allowed and we are moving back.  We need 
                            'to skip back to the page that allowed an indicator and draw that page marked off.
                            If Not iterator Is Nothing Then
                                If iterator.AllowProgressIndicator = True Then
                                    _ProgressIndicatorInstance.PerformStep(Forward)
                                End If
                            End If
                        End If
                    Else
                        ' Latches key mode so later pages use SetItemStatus even if their keys are
                        ' empty.
                        _IndicatorKeysInUse = True
                        _ProgressIndicatorInstance.SetItemStatus(CurrentPage.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.Selected)
                        If Forward = True Then
                            If Not iterator Is Nothing Then
                                If iterator.ProgressIndicatorItemKey.Length > 0 Then
                                    ' Moving forward marks the page before the current one, when
                                    ' it has a key, as completed-and-selected.
                                    _ProgressIndicatorInstance.SetItemStatus(iterator.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.SelectCompleted)
                                End If
                            End If
                        Else
                            If Not iterator Is Nothing Then
                                If iterator.ProgressIndicatorItemKey.Length > 0 Then
                                    ' Moving back marks the page after the current one, when it
                                    ' has a key, as PendingCompleted.
                                    _ProgressIndicatorInstance.SetItemStatus(iterator.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.PendingCompleted)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only FullStretch hides the header; any other display style shows it.
    ''' </summary>
    Friend Sub SetHeaderVisibility()
        If CurrentPage.DisplayStyle = WizardPageDisplayStyle.FullStretch Then
            pnlHeader.Visible = False
        Else
            pnlHeader.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Membership is checked by the page's Name; when the name is not in the collection the call is
    ''' silently ignored.
    ''' </summary>
    Public Sub SetActivePage(ByVal Page As WizardPage)
        If _PageCollection.Contains(Page.Name) Then
            SetActivePage(_PageCollection.IndexOf(Page))
        End If
    End Sub

    ''' <summary>
    ''' On the last page, or with no pages, the computed index is out of range and nothing happens.
    ''' </summary>
    Public Sub MoveToNextPage()
        Dim pageIndex As Integer = _CurrentPageIndex + 1
        If _PageCollection.Count > 0 Then
            If pageIndex <= _PageCollection.Count - 1 Then
                SetActivePage(pageIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the page after the current index, or Nothing when the current page is last or the
    ''' collection is empty; it never changes the active page.
    ''' </summary>
    Friend Function GetNextPage() As WizardPage
        Dim pageIndex As Integer = _CurrentPageIndex + 1
        If _PageCollection.Count > 0 Then
            If pageIndex <= _PageCollection.Count - 1 Then
                Return _PageCollection(pageIndex)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The target is clamped to a valid index rather than rejected, so on the first page this
    ''' re-activates page 0 and repeats the full activation sequence.
    ''' </summary>
    Public Sub MoveToPreviousPage()
        Dim pageIndex As Integer = _CurrentPageIndex - 1
        If pageIndex < 0 Then pageIndex = 0
        If _PageCollection.Count > 0 Then
            ' If the stored index is beyond the end, for example 5 with 3 pages, the target is
            ' walked down to 2, the last valid index.
            Do While pageIndex > _PageCollection.Count - 1
                pageIndex = pageIndex - 1
            Loop
        End If
        If pageIndex < 0 Then Exit Sub
        If _PageCollection.Count > 0 Then
            SetActivePage(pageIndex)
        End If
    End Sub

    ''' <summary>
    ''' Like MoveToPreviousPage but without clamping to 0, so the first page yields Nothing instead
    ''' of itself.
    ''' </summary>
    Friend Function GetPreviousPage() As WizardPage
        Dim pageIndex As Integer = _CurrentPageIndex - 1
        If _PageCollection.Count > 0 Then
            Do While pageIndex > _PageCollection.Count - 1
                pageIndex = pageIndex - 1
            Loop
        End If
        If pageIndex < 0 Then
            Return Nothing
        ElseIf _PageCollection.Count > 0 Then
            Return _PageCollection(pageIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Does nothing for an empty collection; otherwise jumps straight to the last index without
    ''' visiting the pages in between.
    ''' </summary>
    Public Sub MoveToLastPage()
        If _PageCollection.Count > 0 Then
            SetActivePage(_PageCollection.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing for an empty collection; otherwise re-runs activation for page 0 even if it is
    ''' already current.
    ''' </summary>
    Public Sub MoveToFirstPage()
        If _PageCollection.Count > 0 Then
            SetActivePage(0)
        End If
    End Sub
    ''' <summary>
    ''' Tells the footer whether the current page is the start page and whether it counts as a
    ''' finish page, then repaints the footer only when the page type changes.
    ''' </summary>
    Friend Sub SetFooter()
        If _PageCollection.Count > 1 Then
            ' With several pages, index 0 or below counts as the start page; a single-page wizard
            ' is always treated as the start page.
            WizardNavigation1.SetStartPage(_CurrentPageIndex <= 0)
        Else
            WizardNavigation1.SetStartPage(True)
        End If


        If _PageCollection.Count > 1 Then
            ' A Finish-type page is flagged only when it is also the last page; every non-Finish
            ' page, and every page of a single-page wizard, passes True.
            If CurrentPage.NavigationType = WizardPageNavigationType.Finish Then
                WizardNavigation1.SetFinishPage(_CurrentPageIndex = _PageCollection.Count - 1)
            Else
                WizardNavigation1.SetFinishPage(True)
            End If

        Else
            WizardNavigation1.SetFinishPage(True)
        End If

        If _PageCollection.Count > 0 Then
            ' _LastFooterType remembers the previous page type, so moving between two pages of the
            ' same type skips the footer repaint.
            If Not _LastFooterType = CurrentPage.PageType Then
                _LastFooterType = CurrentPage.PageType
                WizardNavigation1.Invalidate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes title, detail text and image in that order from the current page, falling back to
    ''' control-level settings.
    ''' </summary>
    Friend Sub SetHeader()
        SetHeaderTitle()
        SetHeaderDetailText()
        SetHeaderImage()
    End Sub

    ''' <summary>
    ''' The title is chosen in priority order: the page's localization key at run time, then the
    ''' page's own title, then the control's localization key at run time, then DefaultHeaderTitle.
    ''' </summary>
    Friend Sub SetHeaderTitle()
        Dim headerTitle As String = String.Empty

        ' Localization lookups are skipped in the designer, so the design surface shows literal
        ' titles or the default instead of resolved text.
        If _PageCollection.Count > 0 AndAlso CurrentPage.LocalizationKey.Length > 0 AndAlso Not Me.DesignMode Then
            headerTitle = Localization.RetrieveTextValue(CurrentPage.LocalizationKey)
        ElseIf Not _PageCollection.Count = 0 AndAlso CurrentPage.HeaderTitle.Length > 0 Then
            headerTitle = CurrentPage.HeaderTitle
        ElseIf grdHeader.LocalizationKey.Length > 0 AndAlso Not Me.DesignMode Then
            headerTitle = Localization.RetrieveTextValue(grdHeader.LocalizationKey)
        Else
            headerTitle = _DefaultHeaderTitle
        End If
        grdHeader.Title = headerTitle
    End Sub

    ''' <summary>
    ''' The detail text uses the same four-level fallback as SetHeaderTitle, using the detail-text
    ''' key and text at each level.
    ''' </summary>
    Friend Sub SetHeaderDetailText()
        Dim headerDetail As String = String.Empty

        If _PageCollection.Count > 0 AndAlso CurrentPage.HeaderDetailTextLocalizationKey.Length > 0 AndAlso Not Me.DesignMode Then
            headerDetail = Localization.RetrieveTextValue(CurrentPage.HeaderDetailTextLocalizationKey)
        ElseIf Not _PageCollection.Count = 0 AndAlso CurrentPage.HeaderDetailText.Length > 0 Then
            headerDetail = CurrentPage.HeaderDetailText
        ElseIf grdHeader.DetailTextLocalizationKey.Length > 0 AndAlso Not Me.DesignMode Then
            headerDetail = Localization.RetrieveTextValue(grdHeader.DetailTextLocalizationKey)
        Else
            headerDetail = _DefaultHeaderDetailText
        End If
        grdHeader.DetailText = headerDetail

    End Sub

    ''' <summary>
    ''' A page image replaces the default only when the page sets one; when ShowHeaderImage is False
    ''' the header gets no image at all.
    ''' </summary>
    Friend Sub SetHeaderImage()
        Dim workImage As System.Drawing.Image = _DefaultHeaderImage
        If _ShowHeaderImage = True Then
            If Not _PageCollection.Count = 0 AndAlso Not CurrentPage.HeaderImage Is Nothing Then
                workImage = CurrentPage.HeaderImage
            End If
            grdHeader.HeaderImage = workImage
        Else
            grdHeader.HeaderImage = Nothing
        End If
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add initialization information here.
    End Sub

    ''' <summary>
    ''' At run time the design-time placeholder panel pnlPageArea is removed, since pages are added
    ''' to this control directly by SetActivePage.
    ''' </summary>
    Private Sub WizardControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            Me.Controls.Remove(pnlPageArea)
        End If
        If _PageCollection.Count > 0 Then
            ' The first page is activated on load, which runs the full header, footer and
            ' indicator setup and raises its PageActivated.
            SetActivePage(0)
        End If
        ' Set last so the Resize handler ignores resize events that occur before the first page
        ' has been activated.
        _ControlLoaded = True
    End Sub

    ''' <summary>
    ''' Direction is recorded before the page handler runs, because a handler that changes pages
    ''' relies on _IndicatorForward inside SetProgressIndicator.
    ''' </summary>
    Private Sub WizardNavigation1_BackClicked(ByVal e As NextBackEventArgs) Handles WizardNavigation1.BackClicked
        _IndicatorForward = False
        ' The current page sees the click first; if its handler sets CancelNavigation, the
        ' control-level BackClicked event is not raised.
        CurrentPage.RaiseBackClicked(e)
        If e.CancelNavigation = False Then RaiseBackClicked(e)
    End Sub

    ''' <summary>
    ''' Cancel, finish and help clicks skip the page-level step and go straight to the control's
    ''' events.
    ''' </summary>
    Private Sub WizardNavigation1_CancelClicked() Handles WizardNavigation1.CancelClicked
        RaiseCancelClicked()
    End Sub

    Private Sub WizardNavigation1_FinishClicked() Handles WizardNavigation1.FinishClicked
        RaiseFinishClicked()
    End Sub

    Private Sub WizardNavigation1_HelpClicked() Handles WizardNavigation1.HelpClicked
        RaiseHelpClicked()
    End Sub

    ''' <summary>
    ''' Same ordering as Back: set the direction, let the current page handle or cancel, then raise
    ''' the control-level NextClicked.
    ''' </summary>
    Private Sub WizardNavigation1_NextClicked(ByVal e As NextBackEventArgs) Handles WizardNavigation1.NextClicked
        _IndicatorForward = True
        CurrentPage.RaiseNextClicked(e)
        If e.CancelNavigation = False Then RaiseNextClicked(e)
    End Sub

    ''' <summary>
    ''' Keeps the current page filling the body area as the control is resized, but only after Load
    ''' has activated a page.
    ''' </summary>
    Private Sub WizardControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If _ControlLoaded = True AndAlso Not CurrentPage Is Nothing Then
            PositionPage(CurrentPage)
        End If
    End Sub

    ''' <summary>
    ''' Starts at Beginning, so the first SetFooter call repaints the footer only when the first
    ''' page's type is something else.
    ''' </summary>
    Private _LastFooterType As WizardPageType = WizardPageType.Beginning

    ''' <summary>
    ''' Maps the footer's visible buttons onto the parent form's AcceptButton and CancelButton
    ''' according to FormAcceptButton and FormCancelButton; it does nothing in the designer or
    ''' without a parent form.
    ''' </summary>
    Friend Sub SetFormAcceptAndCancelButtons()
        If Not DesignMode Then
            If Not ParentForm Is Nothing Then
                Select Case _FormAcceptButton
                    Case WizardPageAcceptButton.Finish
                        If WizardNavigation1.cmdFinish.Visible = True Then
                            ParentForm.AcceptButton = WizardNavigation1.cmdFinish
                        End If
                    Case WizardPageAcceptButton.Next
                        If WizardNavigation1.cmdNext.Visible = True Then
                            ParentForm.AcceptButton = WizardNavigation1.cmdNext
                        End If
                    ' Default prefers Next and falls back to Finish; when neither is visible the
                    ' form's AcceptButton is left as it was.
                    Case WizardPageAcceptButton.Default
                        If WizardNavigation1.cmdNext.Visible = True Then
                            ParentForm.AcceptButton = WizardNavigation1.cmdNext
                        ElseIf WizardNavigation1.cmdFinish.Visible = True Then
                            ParentForm.AcceptButton = WizardNavigation1.cmdFinish
                        End If
                End Select

                Select Case _FormCancelButton
                    Case WizardPageCancelButton.Cancel
                        If WizardNavigation1.cmdCancel.Visible = True Then
                            ParentForm.CancelButton = WizardNavigation1.cmdCancel
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Buttons is treated as a set of flags, so one call can change several buttons; each flag is
    ''' tested with a bitwise And.
    ''' </summary>
    Public Sub SetNavigationButtonStatus(ByVal Buttons As WizardNavigationButtons, ByVal Status As WizardNavigationButtonStatus)
        If (Buttons And WizardNavigationButtons.Back) = WizardNavigationButtons.Back Then
            ' Enabling Back hands control back to the footer, which decides from its own rules
            ' through DoesBackAllowEnabled; disabling marks Back as held by the caller.
            If Status = WizardNavigationButtonStatus.Enable Then
                WizardNavigation1._BackStatusInUserControl = False
                WizardNavigation1.cmdBack.Enabled = WizardNavigation1.DoesBackAllowEnabled()
            Else
                WizardNavigation1._BackStatusInUserControl = True
                SetButtonStatus(WizardNavigation1.cmdBack, Status)
            End If
        End If
        If (Buttons And WizardNavigationButtons.Cancel) = WizardNavigationButtons.Cancel Then
            SetButtonStatus(WizardNavigation1.cmdCancel, Status)
        End If
        If (Buttons And WizardNavigationButtons.Finish) = WizardNavigationButtons.Finish Then
            SetButtonStatus(WizardNavigation1.cmdFinish, Status)
        End If
        If (Buttons And WizardNavigationButtons.Next) = WizardNavigationButtons.Next Then
            ' Next follows the same pattern as Back: enabling defers to DoesNextAllowEnabled,
            ' disabling records that the caller has taken control of the button.
            If Status = WizardNavigationButtonStatus.Enable Then
                WizardNavigation1._NextStatusInUserControl = False
                WizardNavigation1.cmdNext.Enabled = WizardNavigation1.DoesNextAllowEnabled()
            Else
                WizardNavigation1._NextStatusInUserControl = True
                SetButtonStatus(WizardNavigation1.cmdNext, Status)
            End If
        End If
        If (Buttons And WizardNavigationButtons.Help) = WizardNavigationButtons.Help Then
            SetButtonStatus(WizardNavigation1.cmdHelp, Status)
        End If
    End Sub

    ''' <summary>
    ''' Writes the new state into the footer's saved snapshot, but only for buttons already in it,
    ''' so a later RestoreButtonStates does not bring back the old value.
    ''' </summary>
    Private Sub UpdateSavedButtonState(ByVal UpdateButton As Button, ByVal EnabledState As Boolean)
        If WizardNavigation1.ButtonStates.ContainsKey(UpdateButton) Then
            WizardNavigation1.ButtonStates.Item(UpdateButton) = EnabledState
        End If
    End Sub

    ''' <summary>
    ''' Enabled becomes True only for the Enable status; every other status disables the button. The
    ''' saved snapshot is updated and the button repainted immediately.
    ''' </summary>
    Private Sub SetButtonStatus(ByVal NavigationButton As Button, ByVal Status As WizardNavigationButtonStatus)
        NavigationButton.Enabled = Status = WizardNavigationButtonStatus.Enable
        UpdateSavedButtonState(NavigationButton, NavigationButton.Enabled)
        NavigationButton.Refresh()
    End Sub

End Class
End Namespace
