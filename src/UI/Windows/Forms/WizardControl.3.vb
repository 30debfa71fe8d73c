' Hosts a sequence of wizard pages inside a user control, showing one page at a time between a
' header panel (grdHeader inside pnlHeader) and a navigation footer (WizardNavigation1). Most
' appearance properties store nothing locally and forward straight to the header or footer child,
' and the ShouldSerialize/Reset pairs tell the designer which of those values differ from their
' defaults. SetActivePage is the central path for every page change: it adds and sizes the chosen
' page, hides the rest, then refreshes the header text and image, the footer's start and finish
' state and the progress indicator, and finally raises the page's activation. Footer button clicks
' reach the current page first and reach this control's own events only if the page did not cancel
' navigation, and those events are raised on the control's owning thread. Resizing the control or
' changing header or footer height re-runs PositionPage, so the page always fills the area between
' header and footer.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports System.Windows.Forms.Design

Namespace UI.Windows.Forms
#Region " Control "

    <Designer("VelmeNex.StrataFrame.Extensibility.WizardControlDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.0.0, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), DefaultEvent("NextClicked"), ToolboxBitmap(GetType(VelmeNex.StrataFrame.IconFinder), "WizardControl.bmp")> _
    Partial Public Class WizardControl
        Inherits UserControl

#Region " Private Fields "
        ''' <summary>
        ''' Resource manager keyed on this control's type; its only use here is to load the built-in
        ''' header image in the next field.
        ''' </summary>
        Private _Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardControl))
        ''' <summary>
        ''' Built-in header image read from the "grdHeader.HeaderImage" resource; it is the image
        ''' shown whenever the current page supplies none, until DefaultHeaderImage is assigned.
        ''' </summary>
        Private _DefaultHeaderImage As Image = CType(_Resources.GetObject("grdHeader.HeaderImage"), System.Drawing.Image)
        ''' <summary>
        ''' Holds on to the resource image so ShouldSerializeDefaultHeaderImage can compare by
        ''' reference and ResetDefaultHeaderImage can restore it. Assigning any other Image object
        ''' counts as a change, even if its pixels are identical.
        ''' </summary>
        Private _ResourceHeaderImage As Image = _DefaultHeaderImage
        ''' <summary>
        ''' Starts at the same value that ResetFormAcceptButton restores and
        ''' ShouldSerializeFormAcceptButton compares against, so a new control writes nothing for
        ''' this property.
        ''' </summary>
        Private _FormAcceptButton As WizardPageAcceptButton = WizardPageAcceptButton.Continue_or_Finish
        ''' <summary>
        ''' Starts at the value ShouldSerializeThemeSupport treats as unchanged.
        ''' </summary>
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.InheritFromParent
        ''' <summary>
        ''' Page type the footer was last drawn for. SetFooter repaints the navigation control only
        ''' when the current page's PageType differs from this, so moving between pages of the same
        ''' type causes no footer repaint.
        ''' </summary>
        Private _LastFooterType As WizardPageType = WizardPageType.Standard
#End Region

#Region " General Settings "

        <Description("Determines how the control will support the application theme."), Category("StrataFrame: Application Theme")> _
        Public Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal Value As ApplicationThemeSupport)
                _ThemeSupport = Value
                ' The header keeps its own copy of the setting, so it is pushed down here; both
                ' this control and the footer are then invalidated so they repaint with the new
                ' theme handling.
                Me.grdHeader.ThemeSupport = Value
                Me.Invalidate()
                Me.Navigation.Invalidate()
            End Set
        End Property


        ''' <summary>
        ''' Gives callers direct access to the footer control; hidden from the property grid because
        ''' every useful footer setting is already exposed through the forwarding properties below.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property Navigation() As WizardNavigation
            Get
                Return Me.WizardNavigation1
            End Get
        End Property

        ''' <summary>
        ''' Read by SetProgressIndicator. When False the indicator is still moved onto each page
        ''' that allows it, but no steps are performed and no item statuses are changed.
        ''' </summary>
        <Description("Automatically manages the progress indicator item states when navigating from page to page."), DefaultValue(True), Category("StrataFrame: Progress Indicator Settings")> _
        Public Property AutoManageProgressIndicator() As Boolean
            Get
                Return _AutoManageIndicator
            End Get
            Set(ByVal Value As Boolean)
                _AutoManageIndicator = Value
            End Set
        End Property


        <Description("The top position of the progress indicator. (Only managed at run-time)"), DefaultValue(0), Category("StrataFrame: Progress Indicator Settings")> _
        Public Property ProgressIndicatorTop() As Integer
            Get
                Return _ProgressIndicatorTop
            End Get
            Set(ByVal Value As Integer)
                ' Applied as the indicator's Top each time SetProgressIndicator places it on a
                ' page, so it is relative to the page, not to this control.
                _ProgressIndicatorTop = Value
            End Set
        End Property


        <DefaultValue(0), Category("StrataFrame: Progress Indicator Settings"), Description("The left position of the progress indicator. (Only managed at run-time)")> _
        Public Property ProgressIndicatorLeft() As Integer
            Get
                Return _ProgressIndicatorLeft
            End Get
            Set(ByVal Value As Integer)
                ' Applied as the indicator's Left each time SetProgressIndicator places it on a
                ' page, so it is relative to the page, not to this control.
                _ProgressIndicatorLeft = Value
            End Set
        End Property


        <Description("Allows a progress indicator control to be attached to a wizard control.  When set, the progress indicator control will be automatically displayed on pages that allow a progress indicator to appear.  (Only managed at run-time)"), Category("StrataFrame: Progress Indicator Settings")> _
        Public Property ProgressIndicatorInstance() As ProgressIndicator
            Get
                Return _ProgressIndicatorInstance
            End Get
            Set(ByVal Value As ProgressIndicator)
                ' The instance is moved from its current parent into the current page's Controls
                ' on every page change at run time; SetProgressIndicator does nothing in the
                ' designer, so it is never moved there.
                _ProgressIndicatorInstance = Value
            End Set
        End Property

        <Category("StrataFrame: General Settings"), Description("When True, all buttons will be disabled during a page change and be automatically restored to their existing state once the page is loaded."), DefaultValue(True)> _
        Public Property DisableButtonsDuringPageChange() As Boolean
            Get
                Return _DisableButtonsDuringPageChange
            End Get
            Set(ByVal Value As Boolean)
                ' When True, SetActivePage saves the footer buttons' enabled states before
                ' switching and restores them afterwards; SetButtonStatus updates those saved
                ' states so changes made by code during the switch are not undone by the restore.
                _DisableButtonsDuringPageChange = Value
            End Set
        End Property

        <Category("StrataFrame: General Settings"), Description("Determines which button will act as the cancel button on the form.")> _
        Public Property FormCancelButton() As WizardPageCancelButton
            Get
                Return _FormCancelButton
            End Get
            Set(ByVal Value As WizardPageCancelButton)
                ' Only takes effect when SetFormAcceptAndCancelButtons runs, which copies the
                ' matching footer button into the parent form's CancelButton.
                _FormCancelButton = Value
            End Set
        End Property

        <Description("Determines which button will act as the accept button on the form."), Category("StrataFrame: General Settings")> _
        Public Property FormAcceptButton() As WizardPageAcceptButton
            Get
                Return _FormAcceptButton
            End Get
            Set(ByVal Value As WizardPageAcceptButton)
                ' Only takes effect when SetFormAcceptAndCancelButtons runs, which picks the
                ' parent form's AcceptButton from the visible footer buttons according to this
                ' mode.
                _FormAcceptButton = Value
            End Set
        End Property

#End Region
#Region " Footer "

        <Description("Determines how the backdrop area of the footer will be drawn on the control"), Category("StrataFrame: Footer Settings")> _
        Public Property SeparatorBackgroundStyle() As WizardNavigationBackgroundStyle
            Get
                ' Footer properties from here on keep no state of their own; the navigation
                ' control holds the value and decides its defaults through its own
                ' ShouldSerialize/Reset methods.
                Return Me.WizardNavigation1.BackgroundStyle()
            End Get
            Set(ByVal Value As WizardNavigationBackgroundStyle)
                Me.WizardNavigation1.BackgroundStyle = Value
            End Set
        End Property

        <Description("Determines if the separator will be shown when rendering the footer."), Category("StrataFrame: Footer Settings"), DefaultValue(True)> _
        Public Property ShowSeparator() As Boolean
            Get
                Return Me.WizardNavigation1.ShowSeparator()
            End Get
            Set(ByVal Value As Boolean)
                Me.WizardNavigation1.ShowSeparator = Value
            End Set
        End Property
        <Category("StrataFrame: Footer Settings"), Description("The height that the separator will be drawn.  This is only valid for gradient and WindowsXP background styles."), DefaultValue(2)> _
                Public Property SeparatorHeight() As Integer
            Get
                Return Me.WizardNavigation1.SeparatorHeight()
            End Get
            Set(ByVal Value As Integer)
                Me.WizardNavigation1.SeparatorHeight = Value
            End Set
        End Property

        <Description("The beginning color used for drawing the separator."), Category("StrataFrame: Footer Settings")> _
        Public Property SeparatorGradientBegin() As Color
            Get
                Return Me.WizardNavigation1.SeparatorGradientBegin()
            End Get
            Set(ByVal Value As Color)
                WizardNavigation1.SeparatorGradientBegin = Value
            End Set
        End Property

        <Category("StrataFrame: Footer Settings"), Description("The ending color used for drawing the separator.")> _
        Public Property SeparatorGradientEnd() As Color
            Get
                Return Me.WizardNavigation1.SeparatorGradientEnd()
            End Get
            Set(ByVal Value As Color)
                Me.WizardNavigation1.SeparatorGradientEnd = Value
            End Set
        End Property

        <Category("StrataFrame: Footer Settings"), Description("The height of the footer area."), DefaultValue(45)> _
        Public Property FooterHeight() As Integer
            Get
                Return Me.WizardNavigation1.Height
            End Get
            Set(ByVal Value As Integer)
                ' Changing the footer height changes the space left for the page, so the current
                ' page is laid out again. With a 400-pixel control, a 60-pixel header and the
                ' footer set to 45, a page showing the header gets Top 60 and Height 295.
                Me.WizardNavigation1.Height = Value
                ' PositionPage returns at once when given Nothing, so with no current page this
                ' only resizes the footer.
                Me.PositionPage(Me.CurrentPage)
            End Set
        End Property


#End Region
#Region " Header "

        <Description("The height of the header when displayed."), Category("StrataFrame: Header Settings")> _
        Public Property HeaderHeight() As Integer
            Get
                Return Me.pnlHeader.Height
            End Get
            Set(ByVal Value As Integer)
                Me.pnlHeader.Height = Value
                ' The page's top edge and height depend on the header's height, so the current
                ' page is laid out again right away.
                Me.PositionPage(Me.CurrentPage)
            End Set
        End Property
#End Region
#Region " Footer Buttons "

        <Description("The detailed settings associated with the finish button."), Category("StrataFrame: Footer Button Details")> _
        Public Property FinishButtonSettings() As WizardNavigationButtonSettings
            Get
                ' Button settings are held by the navigation control; these five properties only
                ' pass the settings objects through.
                Return Me.WizardNavigation1.FinishButtonSettings
            End Get
            Set(ByVal Value As WizardNavigationButtonSettings)
                Me.WizardNavigation1.FinishButtonSettings = Value
            End Set
        End Property

        <Description("The detailed settings associated with the help button."), Category("StrataFrame: Footer Button Details")> _
        Public Property HelpButtonSettings() As WizardNavigationButtonSettings
            Get
                Return Me.WizardNavigation1.HelpButtonSettings
            End Get
            Set(ByVal Value As WizardNavigationButtonSettings)
                Me.WizardNavigation1.HelpButtonSettings = Value
            End Set
        End Property

        <Description("The detailed settings associated with the cancel button."), Category("StrataFrame: Footer Button Details")> _
        Public Property CancelButtonSettings() As WizardNavigationButtonSettings
            Get
                Return Me.WizardNavigation1.CancelButtonSettings
            End Get
            Set(ByVal Value As WizardNavigationButtonSettings)
                Me.WizardNavigation1.CancelButtonSettings = Value
            End Set
        End Property

        <Description("The detailed settings associated with the back button."), Category("StrataFrame: Footer Button Details")> _
        Public Property BackButtonSettings() As WizardNavigationButtonSettings
            Get
                Return Me.WizardNavigation1.BackButtonSettings
            End Get
            Set(ByVal Value As WizardNavigationButtonSettings)
                Me.WizardNavigation1.BackButtonSettings = Value
            End Set
        End Property

        <Description("The detailed settings associated with the next button."), Category("StrataFrame: Footer Button Details")> _
        Public Property NextButtonSettings() As WizardNavigationButtonSettings
            Get
                Return Me.WizardNavigation1.NextButtonSettings
            End Get
            Set(ByVal Value As WizardNavigationButtonSettings)
                Me.WizardNavigation1.NextButtonSettings = Value
            End Set
        End Property
#End Region

        <Description("Determines whether a separator line will be drawn at the bottom of the header."), Category("StrataFrame: Header Settings"), DefaultValue(True)> _
        Public Property HeaderSeparatorLine() As Boolean
            Get
                ' Header properties from here on forward directly to the header control, which
                ' owns the stored values; the reset methods further down define which values count
                ' as defaults.
                Return Me.grdHeader.SeparatorLine()
            End Get
            Set(ByVal Value As Boolean)
                Me.grdHeader.SeparatorLine() = Value
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), Description("The direction the gradient will flow within the header.")> _
        Public Property HeaderGradientDirection() As LinearGradientMode
            Get
                Return Me.grdHeader.GradientDirection
            End Get
            Set(ByVal Value As LinearGradientMode)
                Me.grdHeader.GradientDirection = Value
            End Set
        End Property

        <Description("The ending gradient use when rendering the header."), Category("StrataFrame: Header Settings")> _
        Public Property HeaderGradientEnd() As System.Drawing.Color
            Get
                Return Me.grdHeader.SecondaryGradient
            End Get
            Set(ByVal Value As System.Drawing.Color)
                Me.grdHeader.SecondaryGradient = Value
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), Description("The beginning gradient use when rendering the header.")> _
        Public Property HeaderGradientBegin() As System.Drawing.Color
            Get
                Return Me.grdHeader.PrimaryGradient
            End Get
            Set(ByVal Value As System.Drawing.Color)
                Me.grdHeader.PrimaryGradient = Value
            End Set
        End Property

        <Description("The line width used for the heading separator."), Category("StrataFrame: Header Settings"), DefaultValue(2)> _
        Public Property HeaderLineWidth() As Integer
            Get
                Return Me.grdHeader.LineWidth
            End Get
            Set(ByVal Value As Integer)
                Me.grdHeader.LineWidth() = Value
            End Set
        End Property

        <Description("The color used for the line separator when rendering."), Category("StrataFrame: Header Settings")> _
        Public Property HeaderLineColor() As System.Drawing.Color
            Get
                Return Me.grdHeader.LineColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                Me.grdHeader.LineColor = Value
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), Description("Determines whether a shadow will appear behind the title area."), DefaultValue(True)> _
        Public Property HeaderTitleShadow() As Boolean
            Get
                Return Me.grdHeader.TitleShadow
            End Get
            Set(ByVal Value As Boolean)
                Me.grdHeader.TitleShadow = Value
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), Description("The font used for the detail text when rendering.")> _
        Public Property HeaderDetailFont() As System.Drawing.Font
            Get
                Return Me.grdHeader.DetailFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                Me.grdHeader.DetailFont = Value
            End Set
        End Property

        <Description("The font used for the title text when rendering."), Category("StrataFrame: Header Settings")> _
        Public Property HeaderTitleFont() As System.Drawing.Font
            Get
                Return Me.grdHeader.TitleFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                Me.grdHeader.TitleFont = Value
            End Set
        End Property

        <Description("The color used for the title text when rendering."), Category("StrataFrame: Header Settings")> _
        Public Property HeaderTitleColor() As System.Drawing.Color
            Get
                Return Me.grdHeader.TitleColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                Me.grdHeader.TitleColor = Value
            End Set
        End Property

        <Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.7.0.0, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), DefaultValue(""), Category("StrataFrame: Header Settings"), Description("The localization key used to gather the detail text when rendering the control.")> _
        Public Property HeaderDetailTextLocalizationKey() As String
            Get
                ' Used by SetHeaderDetailText only at run time, and only when the current page
                ' supplies neither its own detail-text key nor literal detail text.
                Return Me.grdHeader.DetailTextLocalizationKey
            End Get
            Set(ByVal Value As String)
                Me.grdHeader.DetailTextLocalizationKey = Value
            End Set
        End Property

        <Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.7.0.0, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor)), Category("StrataFrame: Header Settings"), Description("The localization key used to gather the title text when rendering the control."), DefaultValue("")> _
        Public Property HeaderTitleLocalizationKey() As String
            Get
                ' Used by SetHeaderTitle only at run time, and only when the current page supplies
                ' neither its own title key nor a literal title.
                Return Me.grdHeader.LocalizationKey
            End Get
            Set(ByVal Value As String)
                Me.grdHeader.LocalizationKey = Value
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), Description("The number of pixels that will be added to the Y position of the title when rendering."), DefaultValue(5)> _
        Public Property HeaderTitleYOffset() As Integer
            Get
                Return Me.grdHeader.TitleYOffset
            End Get
            Set(ByVal Value As Integer)
                Me.grdHeader.TitleYOffset = Value
            End Set
        End Property

        <DefaultValue(0), Description("The number of pixels that will be added to the X position of the title when rendering."), Category("StrataFrame: Header Settings")> _
        Public Property HeaderTitleXOffset() As Integer
            Get
                Return Me.grdHeader.TitleXOffset
            End Get
            Set(ByVal Value As Integer)
                Me.grdHeader.TitleXOffset = Value
            End Set
        End Property

        <Description("The top position in pixels of the image.  This is only used when the ImageLocation property is set to Manual."), Category("StrataFrame: Header Settings"), DefaultValue(0)> _
        Public Property HeaderImageTop() As Integer
            Get
                ' Forwarded to the header control, which decides how ImageTop combines with
                ' HeaderImageLocation.
                Return Me.grdHeader.ImageTop()
            End Get
            Set(ByVal Value As Integer)
                Me.grdHeader.ImageTop() = Value
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), DefaultValue(0), Description("The left position in pixels of the image.  This is only used when the ImageLocation property is set to Manual or AutomaticTopManualLeft.")> _
        Public Property HeaderImageLeft() As Integer
            Get
                Return Me.grdHeader.ImageLeft()
            End Get
            Set(ByVal Value As Integer)
                Me.grdHeader.ImageLeft() = Value
            End Set
        End Property

        <Description("The location that the header image will be rendered."), Category("StrataFrame: Header Settings")> _
        Public Property HeaderImageLocation() As HeaderImagePosition
            Get
                ' Default is Right, as ShouldSerializeHeaderImageLocation and
                ' ResetHeaderImageLocation show.
                Return Me.grdHeader.HeaderImageLocation
            End Get
            Set(ByVal Value As HeaderImagePosition)
                Me.grdHeader.HeaderImageLocation = Value
            End Set
        End Property

        <Description("Determines if the cancel button will be visible."), Category("StrataFrame: Footer Settings")> _
        Public Property ShowCancelButton() As Boolean
            Get
                ' Button visibility properties forward to the navigation control;
                ' SetFormAcceptAndCancelButtons later checks the buttons' Visible flags when
                ' choosing the form's accept and cancel buttons.
                Return Me.WizardNavigation1.ShowCancelButton()
            End Get
            Set(ByVal Value As Boolean)
                Me.WizardNavigation1.ShowCancelButton() = Value
            End Set
        End Property

        <Category("StrataFrame: Footer Settings"), Description("Determines if the next button will be visible.")> _
        Public Property ShowNextButton() As Boolean
            Get
                Return Me.WizardNavigation1.ShowNextButton()
            End Get
            Set(ByVal Value As Boolean)
                Me.WizardNavigation1.ShowNextButton() = Value
            End Set
        End Property

        <Category("StrataFrame: Footer Settings"), Description("Determines if the Back button will be visible.")> _
        Public Property ShowBackButton() As Boolean
            Get
                Return Me.WizardNavigation1.ShowBackButton()
            End Get
            Set(ByVal Value As Boolean)
                Me.WizardNavigation1.ShowBackButton() = Value
            End Set
        End Property

        <Category("StrataFrame: Footer Settings"), Description("Determines if the help button will be visible.")> _
        Public Property ShowHelpButton() As Boolean
            Get
                Return Me.WizardNavigation1.ShowHelpButton()
            End Get
            Set(ByVal Value As Boolean)
                Me.WizardNavigation1.ShowHelpButton() = Value
            End Set
        End Property

        <Description("When True, the help button will be display on the left side of the control.  This is only valid when the ShowHelpButton property is set to True."), Category("StrataFrame: Footer Settings")> _
        Public Property HelpButtonOnLeft() As Boolean
            Get
                Return Me.WizardNavigation1.HelpButtonOnLeft()
            End Get
            Set(ByVal Value As Boolean)
                Me.WizardNavigation1.HelpButtonOnLeft() = Value
            End Set
        End Property

        <Category("StrataFrame: Footer Settings"), Description("")> _
        Public Property ShowFinishAsDistinctButton() As Boolean
            Get
                Return Me.WizardNavigation1.ShowFinishAsDistinctButton()
            End Get
            Set(ByVal Value As Boolean)
                Me.WizardNavigation1.ShowFinishAsDistinctButton() = Value
            End Set
        End Property

        <Description("The direction the footer gradient will flow."), Category("StrataFrame: Footer Settings")> _
        Public Property FooterGradientDirection() As LinearGradientMode
            Get
                ' Footer gradient settings are stored and drawn by the navigation control.
                Return Me.WizardNavigation1.GradientDirection()
            End Get
            Set(ByVal Value As LinearGradientMode)
                Me.WizardNavigation1.GradientDirection = Value
            End Set
        End Property

        <Category("StrataFrame: Footer Settings"), Description("The beginning gradient for the footer area.")> _
        Public Property FooterGradientBegin() As Color
            Get
                Return Me.WizardNavigation1.GradientBegin
            End Get
            Set(ByVal Value As Color)
                Me.WizardNavigation1.GradientBegin = Value
            End Set
        End Property

        <Description("The ending gradient for the footer area."), Category("StrataFrame: Footer Settings")> _
        Public Property FooterGradientEnd() As Color
            Get
                Return Me.WizardNavigation1.GradientEnd
            End Get
            Set(ByVal Value As Color)
                Me.WizardNavigation1.GradientEnd = Value
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), DefaultValue(True), Description("Determines if the header image will be shown.")> _
        Public Property ShowHeaderImage() As Boolean
            Get
                Return Me._ShowHeaderImage
            End Get
            Set(ByVal Value As Boolean)
                ' SetHeaderImage runs at once so the header reflects the change; setting False
                ' clears the header image but leaves the header panel itself visible.
                Me._ShowHeaderImage = Value
                Me.SetHeaderImage()
            End Set
        End Property

        <Category("StrataFrame: Header Settings"), Description("The default header image for the wizard control.  This can be over-written on a per-page level.")> _
        Public Property DefaultHeaderImage() As Image
            Get
                Return Me._DefaultHeaderImage
            End Get
            Set(ByVal Value As Image)
                ' Becomes the fallback image for every page whose HeaderImage is Nothing;
                ' assigning Nothing here leaves such pages with no header image.
                Me._DefaultHeaderImage = Value
                Me.SetHeaderImage()
            End Set
        End Property

        <DefaultValue("Wizard Control"), Category("StrataFrame: Header Settings"), Description("The default title for the Wizard Control.  This can be over-written on a per-page level.")> _
        Public Property DefaultHeaderTitle() As String
            Get
                Return Me._DefaultHeaderTitle
            End Get
            Set(ByVal Value As String)
                ' Refreshes the header at once; this text is the last fallback in SetHeaderTitle,
                ' used only when the current page and the header's localization key supply
                ' nothing.
                Me._DefaultHeaderTitle = Value
                Me.SetHeaderTitle()
            End Set
        End Property

        <DefaultValue("Use the navigation buttons and the on-screen instructions below to complete the wizard."), Category("StrataFrame: Header Settings"), Description("The default detail text for the Wizard Control.  This can be over-written on a per-page level.")> _
        Public Property DefaultHeaderDetailText() As String
            Get
                Return Me._DefaultHeaderDetailText
            End Get
            Set(ByVal Value As String)
                ' Refreshes the header at once; this text is the last fallback in
                ' SetHeaderDetailText, used only when the current page and the header's
                ' localization key supply nothing.
                Me._DefaultHeaderDetailText = Value
                Me.SetHeaderDetailText()
            End Set
        End Property

      ''' <summary>
      ''' Content serialization makes the designer write code for the pages inside the collection
      ''' rather than assign a new collection object.
      ''' </summary>
      <Category("StrataFrame: General Settings"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("The collection of wizard pages that will be used during the wizard operations of this control")> _
      Public Property PageCollection() As WizardPageCollection
         Get
            Return _PageCollection
         End Get
         Set(ByVal Value As WizardPageCollection)
            ' Only the reference is replaced; no page is activated, positioned or hooked up until
            ' SetActivePage runs.
            _PageCollection = Value
         End Set
      End Property


      ''' <summary>
      ''' Raised from the current page's own PageActivated event, which this control forwards
      ''' through HandlePageActivated while that page is active.
      ''' </summary>
      <Description("This event is raised when a page is activated within the wizard control.  This occurs after immediately after the page has been made visible."), Category("StrataFrame Events")> Public Event PageActivated(ByVal e As PageEventArgs)
        <Description("Raised when the cancel button is clicked."), Category("StrataFrame Events")> Public Event CancelClicked()
        ''' <summary>
        ''' Receives the same arguments the current page already handled in its own NextClicked;
        ''' raised only when the page left CancelNavigation False.
        ''' </summary>
        <Description("Raised when the next button is clicked.  Navigation sequence and cancellations can be performed in this event."), Category("StrataFrame Events")> Public Event NextClicked(ByVal e As NextBackEventArgs)
        ''' <summary>
        ''' Receives the same arguments the current page already handled in its own BackClicked;
        ''' raised only when the page left CancelNavigation False.
        ''' </summary>
        <Description("Raised when the back button is clicked.  Navigation sequence and cancellations can be performed in this event."), Category("StrataFrame Events")> Public Event BackClicked(ByVal e As NextBackEventArgs)
        <Category("StrataFrame Events"), Description("Raised when the help button is clicked.")> Public Event HelpClicked()
        <Category("StrataFrame Events"), Description("Raised when the finish button is clicked.")> Public Event FinishClicked()

#Region " Invokers "

        ''' <summary>
        ''' The Invoke* methods are the only places these events are raised; the Raise* methods
        ''' below call them either directly or through Control.Invoke.
        ''' </summary>
        Private Sub InvokePageActivated(ByVal e As PageEventArgs)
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

        Private Sub InvokeNextClicked(ByVal e As NextBackEventArgs)
            RaiseEvent NextClicked(e)
        End Sub

        Private Sub InvokeBackClicked(ByVal e As NextBackEventArgs)
            RaiseEvent BackClicked(e)
        End Sub

        ''' <summary>
        ''' Delegate types matching the Invoke* signatures, needed so those methods can be passed to
        ''' Control.Invoke.
        ''' </summary>
        Private Delegate Sub Deleg_PageActivated(ByVal e As PageEventArgs)
        Private Delegate Sub Deleg_CancelClicked()
        Private Delegate Sub Deleg_HelpClicked()
        Private Delegate Sub Deleg_FinishClicked()
        Private Delegate Sub Deleg_NextClicked(ByVal e As NextBackEventArgs)
        Private Delegate Sub Deleg_BackClicked(ByVal e As NextBackEventArgs)

        ''' <summary>
        ''' When called from a thread other than the one that owns the control's handle, Invoke runs
        ''' the raise on the owning thread and blocks until all handlers return; otherwise the event
        ''' is raised directly.
        ''' </summary>
        Private Sub RaisePageActivated(ByVal e As PageEventArgs)
            If Me.InvokeRequired Then
                Me.Invoke(New Deleg_PageActivated(AddressOf InvokePageActivated), New Object() {e})
                Exit Sub
            End If
            Me.InvokePageActivated(e)
        End Sub

        ''' <summary>
        ''' Same thread check as RaisePageActivated, for an event with no arguments.
        ''' </summary>
        Private Sub RaiseCancelClicked()
            If Me.InvokeRequired Then
                Me.Invoke(New Deleg_CancelClicked(AddressOf InvokeCancelClicked))
                Exit Sub
            Else
                Me.InvokeCancelClicked()
            End If
        End Sub

        Private Sub RaiseHelpClicked()
            If Me.InvokeRequired Then
                Me.Invoke(New Deleg_HelpClicked(AddressOf InvokeHelpClicked))
                Exit Sub
            Else
                Me.InvokeHelpClicked()
            End If
        End Sub

        Private Sub RaiseFinishClicked()
            If Me.InvokeRequired Then
                Me.Invoke(New Deleg_FinishClicked(AddressOf InvokeFinishClicked))
                Exit Sub
            Else
                Me.InvokeFinishClicked()
            End If
        End Sub

        ''' <summary>
        ''' Same thread check; because Invoke waits for the handlers, the caller continues only
        ''' after every NextClicked handler has run.
        ''' </summary>
        Private Sub RaiseNextClicked(ByVal e As NextBackEventArgs)
            If Me.InvokeRequired Then
                Me.Invoke(New Deleg_NextClicked(AddressOf InvokeNextClicked), New Object() {e})
                Exit Sub
            End If
            Me.InvokeNextClicked(e)
        End Sub

        Private Sub RaiseBackClicked(ByVal e As NextBackEventArgs)
            If Me.InvokeRequired Then
                Me.Invoke(New Deleg_BackClicked(AddressOf InvokeBackClicked), New Object() {e})
                Exit Sub
            End If
            Me.InvokeBackClicked(e)
        End Sub
#End Region
#Region " Resetters/Serializers "
        ''' <summary>
        ''' ShouldSerializeX/ResetX pairs are found by name by the designer: the first decides
        ''' whether property X is written to the form's code, the second backs the Reset command in
        ''' the property grid. Private ones are found as well.
        ''' </summary>
        Private Function ShouldSerializeThemeSupport() As Boolean
            Return (Me._ThemeSupport <> ApplicationThemeSupport.InheritFromParent)
        End Function

        ''' <summary>
        ''' Repeats the setter's side effects directly so the header and both surfaces end up in the
        ''' same state as after assigning the default through the property.
        ''' </summary>
        Private Sub ResetThemeSupport()
            Me._ThemeSupport = ApplicationThemeSupport.InheritFromParent
            Me.grdHeader.ThemeSupport = ApplicationThemeSupport.InheritFromParent
            Me.Invalidate()
            Me.Navigation.Invalidate()
        End Sub

        Private Function ShouldSerializeProgressIndicatorInstance() As Boolean
            ' A progress indicator reference is written only when one has been attached.
            Return (Me._ProgressIndicatorInstance IsNot Nothing)
        End Function

        Private Sub ResetProgressIndicatorInstance()
            Me._ProgressIndicatorInstance = Nothing
        End Sub

        Private Function ShouldSerializeFormCancelButton() As Boolean
            Return (Me._FormCancelButton <> WizardPageCancelButton.Cancel)
        End Function

        Private Sub ResetFormCancelButton()
            Me._FormCancelButton = WizardPageCancelButton.Cancel
        End Sub

        Private Function ShouldSerializeFormAcceptButton() As Boolean
            Return (Me._FormAcceptButton <> WizardPageAcceptButton.Continue_or_Finish)
        End Function

        Private Sub ResetFormAcceptButton()
            Me._FormAcceptButton = WizardPageAcceptButton.Continue_or_Finish
        End Sub

        Private Function ShouldSerializeSeparatorBackgroundStyle() As Boolean
            ' Footer-backed properties defer to the navigation control's own default checks, so
            ' the defaults live in one place.
            Return Me.WizardNavigation1.ShouldSerializeBackgroundStyle()
        End Function

        Private Sub ResetSeparatorBackgroundStyle()
            Me.WizardNavigation1.ResetBackgroundStyle()
        End Sub

        Private Function ShouldSerializeSeparatorGradientEnd() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeSeparatorGradientEnd()
        End Function

        Private Sub ResetSeparatorGradientEnd()
            Me.WizardNavigation1.ResetSeparatorGradientEnd()
        End Sub

        Private Function ShouldSerializeSeparatorGradientBegin() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeSeparatorGradientBegin()
        End Function

        Private Sub ResetSeparatorGradientBegin()
            Me.WizardNavigation1.ResetSeparatorGradientBegin()
        End Sub

        ''' <summary>
        ''' 60 is the header height taken as default. A header of 80 is serialized; resetting it to
        ''' 60 moves a header-showing page's top from 80 to 60 (with the header at the top) and
        ''' makes the page 20 pixels taller.
        ''' </summary>
        Private Function ShouldSerializeHeaderHeight() As Boolean
            Return Me.pnlHeader.Height() <> 60
        End Function

        Private Sub ResetHeaderHeight()
            Me.pnlHeader.Height() = 60
            ' Re-lays out the current page because its top and height depend on the header's
            ' height.
            Me.PositionPage(Me.CurrentPage)
        End Sub

        ''' <summary>
        ''' These button-settings and visibility pairs are Friend rather than Private, so other code
        ''' in the same assembly can call them too; all of them delegate to the navigation control.
        ''' </summary>
        Friend Function ShouldSerializeFinishButtonSettings() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeFinishButtonSettings()
        End Function

        Friend Sub ResetFinishButtonSettings()
            Me.WizardNavigation1.ResetFinishButtonSettings()
        End Sub

        Friend Function ShouldSerializeHelpButtonSettings() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeHelpButtonSettings()
        End Function

        Friend Sub ResetHelpButtonSettings()
            Me.WizardNavigation1.ResetHelpButtonSettings()
        End Sub

        Friend Function ShouldSerializeCancelButtonSettings() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeCancelButtonSettings()
        End Function

        Friend Sub ResetCancelButtonSettings()
            Me.WizardNavigation1.ResetCancelButtonSettings()
        End Sub

        Friend Function ShouldSerializeBackButtonSettings() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeBackButtonSettings()
        End Function

        Friend Sub ResetBackButtonSettings()
            Me.WizardNavigation1.ResetBackButtonSettings()
        End Sub

        Friend Function ShouldSerializeNextButtonSettings() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeNextButtonSettings()
        End Function

        Friend Sub ResetNextButtonSettings()
            Me.WizardNavigation1.ResetNextButtonSettings()
        End Sub

        Private Function ShouldSerializeHeaderGradientBegin() As Boolean
            ' Defaults are system colors, so a header left at the default is not written into code
            ' and follows the user's current color scheme.
            Return Not (Me.grdHeader.PrimaryGradient.Equals(SystemColors.MenuHighlight))
        End Function

        Private Sub ResetHeaderGradientBegin()
            Me.grdHeader.PrimaryGradient = SystemColors.MenuHighlight
            ' Each header reset invalidates the header so it repaints with the restored value at
            ' once.
            Me.grdHeader.Invalidate()
        End Sub

        Private Function ShouldSerializeHeaderGradientEnd() As Boolean
            Return (Not (Me.grdHeader.SecondaryGradient.Equals(SystemColors.GradientInactiveCaption)))
        End Function

        Private Sub ResetHeaderGradientEnd()
            Me.grdHeader.SecondaryGradient = SystemColors.GradientInactiveCaption
            Me.grdHeader.Invalidate()
        End Sub

        Private Function ShouldSerializeHeaderGradientDirection() As Boolean
            Return Not (Me.grdHeader.GradientDirection.Equals(LinearGradientMode.ForwardDiagonal))
        End Function

        Private Sub ResetHeaderGradientDirection()
            Me.grdHeader.GradientDirection = LinearGradientMode.ForwardDiagonal
            Me.grdHeader.Invalidate()
        End Sub

        Private Function ShouldSerializeHeaderLineColor() As Boolean
            Return Not (Me.grdHeader.LineColor.Equals(SystemColors.MenuHighlight))
        End Function

        Private Sub ResetHeaderLineColor()
            Me.grdHeader.LineColor = SystemColors.MenuHighlight
            Me.grdHeader.Invalidate()
        End Sub

        Private Function ShouldSerializeHeaderTitleFont() As Boolean
            ' Font.Equals compares family, size, style and unit, so a title font that matches
            ' Arial 10 point bold counts as unchanged even though it is a different object.
            Return (Not (Me.grdHeader.TitleFont.Equals(New Font("Arial", 10, FontStyle.Bold, GraphicsUnit.Point))))
        End Function

        Private Sub ResetHeaderTitleFont()
            Me.grdHeader.TitleFont = New Font("Arial", 10, FontStyle.Bold, GraphicsUnit.Point)
            Me.grdHeader.Invalidate()
        End Sub

        Private Function ShouldSerializeHeaderDetailFont() As Boolean
            ' Same comparison for the detail font against Arial 8 point regular.
            Return Not (Me.grdHeader.DetailFont.Equals(New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)))
        End Function

        Private Sub ResetHeaderDetailFont()
            Me.grdHeader.DetailFont = New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)
            Me.grdHeader.Invalidate()
        End Sub

        Private Function ShouldSerializeHeaderTitleColor() As Boolean
            Return Not (Me.grdHeader.TitleColor.Equals(SystemColors.ActiveCaptionText))
        End Function

        Private Sub ResetHeaderTitleColor()
            Me.grdHeader.TitleColor = SystemColors.ActiveCaptionText
            Me.grdHeader.Invalidate()
        End Sub

        Friend Function ShouldSerializeHeaderImageLocation() As Boolean
            ' Right is the default position; any other position is serialized.
            Return Me.grdHeader.HeaderImageLocation <> HeaderImagePosition.Right
        End Function

        Friend Sub ResetHeaderImageLocation()
            Me.grdHeader.HeaderImageLocation = HeaderImagePosition.Right
        End Sub

        Friend Function ShouldSerializeShowCancelButton() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeShowCancelButton()
        End Function

        Friend Sub ResetShowCancelButton()
            Me.WizardNavigation1.ResetShowCancelButton()
        End Sub

        Friend Function ShouldSerializeShowNextButton() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeShowNextButton()
        End Function

        Friend Sub ResetShowNextButton()
            Me.WizardNavigation1.ResetShowNextButton()
        End Sub

        Friend Function ShouldSerializeShowBackButton() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeShowBackButton()
        End Function

        Friend Sub ResetShowBackButton()
            Me.WizardNavigation1.ResetShowBackButton()
        End Sub

        Friend Function ShouldSerializeShowHelpButton() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeShowHelpButton()
        End Function

        Friend Sub ResetShowHelpButton()
            Me.WizardNavigation1.ResetShowHelpButton()
        End Sub

        Friend Function ShouldSerializeShowFinishAsDistinctButton() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeShowFinishAsDistinctButton()
        End Function

        Friend Sub ResetShowFinishAsDistinctButton()
            Me.WizardNavigation1.ResetShowFinishAsDistinctButton()
        End Sub

        Friend Function ShouldSerializeHelpButtonOnLeft() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeHelpButtonOnLeft()
        End Function

        Friend Sub ResetHelpButtonOnLeft()
            Me.WizardNavigation1.ResetHelpButtonOnLeft()
        End Sub

        Private Function ShouldSerializeFooterGradientDirection() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeGradientDirection()
        End Function

        Private Sub ResetFooterGradientDirection()
            Me.WizardNavigation1.ResetGradientDirection()
        End Sub

        Private Function ShouldSerializeFooterGradientBegin() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeGradientBegin()
        End Function

        Private Sub ResetFooterGradientBegin()
            Me.WizardNavigation1.ResetGradientBegin()
        End Sub

        Private Function ShouldSerializeFooterGradientEnd() As Boolean
            Return Me.WizardNavigation1.ShouldSerializeGradientEnd()
        End Function

        Private Sub ResetFooterGradientEnd()
            Me.WizardNavigation1.ResetGradientEnd()
        End Sub

        Private Function ShouldSerializeDefaultHeaderImage() As Boolean
            ' Reference comparison: the image counts as unchanged only while it is the exact
            ' object loaded from resources.
            Return (Me._DefaultHeaderImage IsNot Me._ResourceHeaderImage)
        End Function

        Private Sub ResetDefaultHeaderImage()
            ' Restores the resource image and pushes it to the header, where it is shown unless
            ' the current page has its own image or header images are turned off.
            Me._DefaultHeaderImage = Me._ResourceHeaderImage
            Me.SetHeaderImage()
        End Sub

#End Region

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Property CurrentPage() As WizardPage
            Get
                ' Returns Nothing when there are no pages or the stored index is past the end;
                ' with 3 pages and an index of 3 the result is Nothing.
                If _PageCollection.Count > 0 AndAlso CurrentPageIndex <= _PageCollection.Count - 1 Then
                    Return _PageCollection(CurrentPageIndex)
                End If
                Return Nothing
            End Get
            Set(ByVal Value As WizardPage)
                ' Setting goes through SetActivePage with the page's position, so every side
                ' effect of a page change also happens here.
                Me.SetActivePage(_PageCollection.IndexOf(Value))
            End Set
        End Property


        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Property CurrentPageIndex() As Integer
            Get
                ' Hidden from the property grid and from serialization; the page position is a
                ' run-time state set through SetActivePage.
                Return _CurrentPageIndex
            End Get
            Set(ByVal Value As Integer)
                ' The field is set inside SetActivePage. The value must be a
                ' valid page position.
                Me.SetActivePage(Value)
            End Set
        End Property

        ''' <summary>
        ''' Visible serialization but not browsable: the designer writes this value into code while
        ''' the property grid does not show it.
        ''' </summary>
        <DesignerSerializationVisibility( _
            System.ComponentModel.DesignerSerializationVisibility.Visible), _
        Browsable(False)> _
        Public Property ShowPageNumbersInDesigner() As Boolean
            Get
                Return _ShowPageNumbersInDesigner
            End Get
            Set(ByVal Value As Boolean)
                _ShowPageNumbersInDesigner = Value
            End Set
        End Property

#Region " Event Handlers "
        ''' <summary>
        ''' Attached only to the currently active page, so only that page's activation is forwarded
        ''' as this control's PageActivated.
        ''' </summary>
        Private Sub HandlePageActivated(ByVal e As PageEventArgs)
            Me.RaisePageActivated(e)
        End Sub
#End Region
#Region " Event Control "
        Private Sub AddPageHandlers(ByVal Page As WizardPage)
            ' AddPageHandlers and RemovePageHandlers must use the same method so RemoveHandler
            ' detaches exactly the delegate added earlier; SetActivePage calls them around each
            ' page change.
            AddHandler Page.PageActivated, AddressOf HandlePageActivated
        End Sub

        Private Sub RemovePageHandlers(ByVal Page As WizardPage)
            RemoveHandler Page.PageActivated, AddressOf HandlePageActivated
        End Sub
#End Region

        ''' <summary>
        ''' Performs a full page change to the given position. The event arguments are built while
        ''' CurrentPage still returns the page being left, so the activated page receives arguments
        ''' that carry the previously current page.
        ''' </summary>
        Public Sub SetActivePage(ByVal Index As Integer)
            Dim NewE As New PageEventArgs(Me.CurrentPage)

            ' Detaches from the outgoing page first so its later activations no longer reach this
            ' control.
            If Me.CurrentPage IsNot Nothing Then Me.RemovePageHandlers(Me.CurrentPage)
            ' Saved before anything changes so RestoreButtonStates can put the enabled flags back
            ' after the switch.
            If Me._DisableButtonsDuringPageChange = True Then Me.WizardNavigation1.SaveButtonEnabledStates()

            ' Pages join this control's Controls only when first activated; the Contains check
            ' keeps a page from being added twice.
            If Not (Me.Controls.Contains(Me._PageCollection(Index))) Then Me.Controls.Add(Me._PageCollection(Index))
            ' The page is sized before it is made visible, so it first appears at its final
            ' bounds.
            Me.PositionPage(Me._PageCollection(Index))
            Me._PageCollection(Index).Visible = True
            ' From here on CurrentPage returns the new page; SetHeaderVisibility and every call
            ' after it depend on this.
            Me._CurrentPageIndex = Index

            Me.SetHeaderVisibility()

            ' Hides every other page in the collection, including pages never yet added to
            ' Controls.
            For i As Integer = 0 To Me._PageCollection.Count - 1
                If i <> Index Then
                    Me._PageCollection(i).Visible = False
                End If
            Next

            ' Brings the new page to the top of the z-order and makes it first in the tab order.
            Me.CurrentPage.BringToFront()
            Me.CurrentPage.TabIndex = 0

            ' Header text and image first, then the saved button states are restored, then
            ' SetFooter applies start and finish state on top of them, then the progress indicator
            ' moves in the direction recorded by the last Next or Back click.
            Me.SetHeader()
            If Me._DisableButtonsDuringPageChange = True Then Me.WizardNavigation1.RestoreButtonStates()
            Me.SetFooter()
            ' _IndicatorForward is set only by the footer click handlers, so a change made from
            ' code (for example MoveToNextPage) uses whatever direction the last click recorded.
            Me.SetProgressIndicator(Me._IndicatorForward)

            If Me.CurrentPage IsNot Nothing Then Me.AddPageHandlers(Me.CurrentPage)

            ' In the designer the page's activation is not raised, so no user handler runs on the
            ' design surface.
            If Me.DesignMode() = True Then
                Exit Sub
            End If
            ' Raising through the page is what reaches HandlePageActivated, which was attached to
            ' this page just above, and from there this control's PageActivated.
            Me.CurrentPage.RaisePageActivated(NewE)
        End Sub

        ''' <summary>
        ''' Gives the page one of two layouts. With a 500×400 control, a 60-pixel header at the top
        ''' and a 45-pixel footer, a ShowHeader page gets (0, 60, 500, 295) and any other display
        ''' style gets (0, 0, 500, 355), running under the hidden header.
        ''' </summary>
        Friend Sub PositionPage(ByVal Page As WizardPage)
            Dim NewSize As Rectangle

            ' Nothing is allowed so callers can pass CurrentPage without checking for an empty
            ' collection.
            If Page Is Nothing Then
                Exit Sub
            End If
            With Page

                ' Docking is cleared first so the explicit bounds set below are not overridden by
                ' layout.
                .Dock = DockStyle.None
                If .DisplayStyle = WizardPageDisplayStyle.ShowHeader Then
                    NewSize = New Rectangle(0, Me.pnlHeader.Bottom, Me.Width(), Me.Height() - (Me.pnlHeader.Height + Me.WizardNavigation1.Height))
                Else
                    NewSize = New Rectangle(0, 0, Me.Width(), Me.Height() - Me.WizardNavigation1.Height())
                End If
                .Left = NewSize.Left
                .Top = NewSize.Top
                .Width = NewSize.Width
                .Height = NewSize.Height

                ' In the designer the page is docked to fill instead, so it follows the design
                ' surface as that is resized.
                If Me.DesignMode Then
                    .Dock = DockStyle.Fill
                End If
                .RedrawBackground(False)
            End With

        End Sub

        ''' <summary>
        ''' Moves the shared progress indicator onto the current page and updates its state; Forward
        ''' tells whether the change came from Next (True) or Back (False).
        ''' </summary>
        Friend Sub SetProgressIndicator(ByVal Forward As Boolean)
            If Me.DesignMode Then Exit Sub
            Dim Previous As WizardPage

            ' Runs only at run time and only when an indicator is attached.
            If Me._ProgressIndicatorInstance Is Nothing Then Exit Sub
            ' Detaches the indicator from wherever it was last placed; the Try absorbs the failure
            ' when it has no parent yet, as on the first page change.
            Try
                Me._ProgressIndicatorInstance.Parent.Controls.Remove(Me._ProgressIndicatorInstance)
            Catch ex As Exception

            End Try
            ' Only pages that allow it get the indicator; on other pages it stays detached and so
            ' is not shown.
            If Me.CurrentPage.AllowProgressIndicator = True Then
                Me.CurrentPage.Controls.Add(Me._ProgressIndicatorInstance)
                Me._ProgressIndicatorInstance.Left = Me._ProgressIndicatorLeft
                Me._ProgressIndicatorInstance.Top = Me._ProgressIndicatorTop
            End If
            ' Previous is the neighbour by position that was presumably just left: the page before
            ' when moving forward, the page after when moving back. It is based on adjacency, so
            ' after MoveToLastPage from page 0 of 5 the page at index 3 is treated as the one just
            ' left.
            If Me._AutoManageIndicator = True Then
                If Forward Then
                    Previous = Me.GetPreviousPage()
                Else
                    Previous = Me.GetNextPage()
                End If

                ' Step mode applies while no page has yet used an item key and the current page
                ' has none; once any page uses a key, _IndicatorKeysInUse stays True and every
                ' later change, even to a page without a key, goes through the key branch.
                If Me._IndicatorKeysInUse = False AndAlso Me.CurrentPage.ProgressIndicatorItemKey.Length = 0 Then
                    If Me.CurrentPage.AllowProgressIndicator = True Then
                        ' Step mode: entering a page that allows the indicator steps once in the
                        ' travel direction.
                        Me._ProgressIndicatorInstance.PerformStep(Forward)
                    End If
                    ' Going back onto a page without the indicator steps back once if the page
                    ' left had it. With page 0 not allowing and page 1 allowing, Next steps
                    ' forward on entering page 1 and Back steps back on leaving it, for a net of
                    ' zero.
                    If Forward = False AndAlso Me.CurrentPage.AllowProgressIndicator = False Then
                        If Previous IsNot Nothing AndAlso Previous.AllowProgressIndicator = True Then
                            Me._ProgressIndicatorInstance.PerformStep(Forward)
                        End If
                    End If
                Else
                    ' Key mode: the current page's item becomes Current, and the page left becomes
                    ' Complete going forward or NextUp going back, provided it has a key.
                    Me._IndicatorKeysInUse = True
                    Me._ProgressIndicatorInstance.SetItemStatus(Me.CurrentPage.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.Current)
                    If Forward = True Then
                        If Previous IsNot Nothing AndAlso Previous.ProgressIndicatorItemKey.Length > 0 Then
                            Me._ProgressIndicatorInstance.SetItemStatus(Previous.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.Complete)
                        End If
                    Else
                        If Previous IsNot Nothing AndAlso Previous.ProgressIndicatorItemKey.Length > 0 Then
                            Me._ProgressIndicatorInstance.SetItemStatus(Previous.ProgressIndicatorItemKey, ProgressIndicatorItemStatus.NextUp)
                        End If
                    End If
                End If
            End If
        End Sub

        Friend Sub SetHeaderVisibility()
            ' Only NoHeader hides the header panel; every other display style shows it.
            If Me.CurrentPage.DisplayStyle = WizardPageDisplayStyle.NoHeader Then
                Me.pnlHeader.Visible = False
            Else
                Me.pnlHeader.Visible = True
            End If

        End Sub

        ''' <summary>
        ''' Checks membership by the page's Name, then finds the position with IndexOf; a page whose
        ''' name is not in the collection is silently ignored.
        ''' </summary>
        Public Sub SetActivePage(ByVal Page As WizardPage)
            If Me._PageCollection.Contains(Page.Name) Then
                Me.SetActivePage(Me._PageCollection.IndexOf(Page))
            End If
        End Sub

        ''' <summary>
        ''' Activates the following page; on the last page nothing happens (3 pages at index 2 gives
        ''' 3, which is past 2). NextClicked is not raised by this call.
        ''' </summary>
        Public Sub MoveToNextPage()
            Dim Index As Integer = Me._CurrentPageIndex + 1

            If Me._PageCollection.Count > 0 AndAlso Index <= (Me._PageCollection.Count - 1) Then
                Me.SetActivePage(Index)
            End If
        End Sub

        ''' <summary>
        ''' Same bounds check as MoveToNextPage, but only returns the page without changing state.
        ''' </summary>
        Friend Function GetNextPage() As WizardPage
            Dim Index As Integer = Me._CurrentPageIndex + 1

            If Me._PageCollection.Count > 0 AndAlso Index <= (Me._PageCollection.Count - 1) Then
                Return Me._PageCollection(Index)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The index is clamped to 0, so on the first page this re-activates page 0 and repeats all
        ''' of SetActivePage's side effects.
        ''' </summary>
        Public Sub MoveToPreviousPage()
            Dim Index As Integer = Me._CurrentPageIndex - 1

            If Index < 0 Then
                Index = 0
            End If

            ' Pulls the index down to the last valid position if it is past the end; with 3 pages
            ' and a stored index of 5, 4 is lowered to 2.
            If Me._PageCollection.Count > 0 Then
                While Not (Index <= (Me._PageCollection.Count - 1))
                    Index -= 1
                End While
            End If

            If Index >= 0 AndAlso Me._PageCollection.Count > 0 Then
                Me.SetActivePage(Index)
            End If
        End Sub

        ''' <summary>
        ''' Unlike MoveToPreviousPage there is no clamp to 0, so on the first page the index is -1
        ''' and Nothing is returned.
        ''' </summary>
        Friend Function GetPreviousPage() As WizardPage
            Dim Index As Integer = Me._CurrentPageIndex - 1

            If Me._PageCollection.Count > 0 Then
                While Not (Index <= (Me._PageCollection.Count - 1))
                    Index -= 1
                End While
            End If


            If Index >= 0 AndAlso Me._PageCollection.Count > 0 Then
                Return Me._PageCollection(Index)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Jumps straight to the final page; SetProgressIndicator then treats the page just before
        ''' the last as the one left.
        ''' </summary>
        Public Sub MoveToLastPage()
            If Me._PageCollection.Count > 0 Then
                Me.SetActivePage(Me._PageCollection.Count - 1)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing when the collection is empty.
        ''' </summary>
        Public Sub MoveToFirstPage()
            If Me._PageCollection.Count > 0 Then
                Me.SetActivePage(0)
            End If
        End Sub

        Friend Sub SetFooter()
            ' Start-page state is on at index 0 (or below), and always on when there is at most
            ' one page.
            If _PageCollection.Count > 1 Then
                Me.WizardNavigation1.SetStartPage(Me._CurrentPageIndex <= 0)
            Else
                WizardNavigation1.SetStartPage(True)
            End If
            ' Finish-page state: for a Standard navigation page only at the last index (4 pages at
            ' index 3 gives True); any other navigation type shows it on every page; a single page
            ' is both start and finish.
            If Me._PageCollection.Count > 1 Then
                If Me.CurrentPage.NavigationType = WizardPageNavigationType.Standard Then
                    Me.WizardNavigation1.SetFinishPage(Me._CurrentPageIndex = _PageCollection.Count - 1)
                Else
                    Me.WizardNavigation1.SetFinishPage(True)
                End If
            Else
                Me.WizardNavigation1.SetFinishPage(True)
            End If

            ' Repaints the footer only when the page type changes, keeping _LastFooterType in step
            ' with what was last drawn.
            If Me._PageCollection.Count > 0 Then
                If Me._LastFooterType <> Me.CurrentPage.PageType Then
                    Me._LastFooterType = Me.CurrentPage.PageType
                    Me.WizardNavigation1.Invalidate()
                End If
            End If
        End Sub

        Friend Sub SetHeader()
            Me.SetHeaderTitle()
            Me.SetHeaderDetailText()
            Me.SetHeaderImage()
        End Sub

        ''' <summary>
        ''' Title priority: the page's localization key (run time only), the page's literal
        ''' HeaderTitle, the header's localization key (run time only), then DefaultHeaderTitle.
        ''' Keys are skipped in the designer so literal titles are what show on the design surface.
        ''' </summary>
        Friend Sub SetHeaderTitle()
            Dim Title As String = String.Empty

            If Me._PageCollection.Count > 0 AndAlso Me.CurrentPage.LocalizationKey.Length > 0 AndAlso Me.DesignMode = False Then
                Title = Localization.RetrieveTextValue(Me.CurrentPage.LocalizationKey)
            ElseIf Me._PageCollection.Count > 0 AndAlso Me.CurrentPage.HeaderTitle.Length > 0 Then
                Title = Me.CurrentPage.HeaderTitle
            ElseIf Me.grdHeader.LocalizationKey.Length > 0 AndAlso Me.DesignMode = False Then
                Title = Localization.RetrieveTextValue(Me.grdHeader.LocalizationKey)
            Else
                Title = Me._DefaultHeaderTitle
            End If

            Me.grdHeader.Title = Title
        End Sub

        ''' <summary>
        ''' Same priority for detail text: page key at run time, page literal text, header key at
        ''' run time, then DefaultHeaderDetailText.
        ''' </summary>
        Friend Sub SetHeaderDetailText()
            Dim DetailText As String = String.Empty

            If Me._PageCollection.Count > 0 AndAlso Me.CurrentPage.HeaderDetailTextLocalizationKey.Length > 0 AndAlso Me.DesignMode = False Then
                DetailText = Localization.RetrieveTextValue(Me.CurrentPage.HeaderDetailTextLocalizationKey)
            ElseIf Me._PageCollection.Count > 0 AndAlso Me.CurrentPage.HeaderDetailText.Length > 0 Then
                DetailText = Me.CurrentPage.HeaderDetailText
            ElseIf Me.grdHeader.DetailTextLocalizationKey.Length > 0 AndAlso Me.DesignMode = False Then
                DetailText = Localization.RetrieveTextValue(Me.grdHeader.DetailTextLocalizationKey)
            Else
                DetailText = Me._DefaultHeaderDetailText
            End If

            Me.grdHeader.DetailText() = DetailText
        End Sub

        ''' <summary>
        ''' A page's own HeaderImage overrides the default; when ShowHeaderImage is False the header
        ''' image is cleared whatever the page supplies.
        ''' </summary>
        Friend Sub SetHeaderImage()
            Dim HdrImage As Image = Me._DefaultHeaderImage

            If Me._ShowHeaderImage = True Then
                If Me._PageCollection.Count > 0 AndAlso Me.CurrentPage.HeaderImage IsNot Nothing Then
                    HdrImage = Me.CurrentPage.HeaderImage
                End If
                Me.grdHeader.HeaderImage = HdrImage
            Else
                Me.grdHeader.HeaderImage = Nothing
            End If
        End Sub

        Public Sub New()
            Me.InitializeComponent()
        End Sub

        ''' <summary>
        ''' At run time pnlPageArea is removed because pages are added to this control's Controls
        ''' directly by SetActivePage. The first page is then activated, and _ControlLoaded is set
        ''' last so Resize events before that point do no layout.
        ''' </summary>
        Private Sub WizardControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If Me.DesignMode = False Then
                Me.Controls.Remove(Me.pnlPageArea)
            End If

            If Me._PageCollection.Count > 0 Then
                Me.SetActivePage(0)
            End If
            Me._ControlLoaded = True
        End Sub

        ''' <summary>
        ''' The direction is recorded before the page sees the click so SetProgressIndicator knows
        ''' it on the next page change. This handler changes no page itself; the page's BackClicked
        ''' can set CancelNavigation to keep this control's BackClicked from being raised.
        ''' </summary>
        Private Sub WizardNavigation1_BackClicked(ByVal e As NextBackEventArgs) Handles WizardNavigation1.BackClicked
            Me._IndicatorForward = False
            Me.CurrentPage.RaiseBackClicked(e)

            If e.CancelNavigation = False Then
                Me.RaiseBackClicked(e)
            End If
        End Sub

        ''' <summary>
        ''' Cancel, Finish and Help go straight to this control's events without passing through the
        ''' current page.
        ''' </summary>
        Private Sub WizardNavigation1_CancelClicked() Handles WizardNavigation1.CancelClicked
            Me.RaiseCancelClicked()
        End Sub

        Private Sub WizardNavigation1_FinishClicked() Handles WizardNavigation1.FinishClicked
            Me.RaiseFinishClicked()
        End Sub

        Private Sub WizardNavigation1_HelpClicked() Handles WizardNavigation1.HelpClicked
            Me.RaiseHelpClicked()
        End Sub

        ''' <summary>
        ''' Marks forward travel for the progress indicator, then gives the page first say; the
        ''' page's NextClicked can set CancelNavigation to keep this control's NextClicked from
        ''' being raised.
        ''' </summary>
        Private Sub WizardNavigation1_NextClicked(ByVal e As NextBackEventArgs) Handles WizardNavigation1.NextClicked
            Me._IndicatorForward = True

            Me.CurrentPage.RaiseNextClicked(e)
            If e.CancelNavigation = False Then
                Me.RaiseNextClicked(e)
            End If
        End Sub


        ''' <summary>
        ''' Skips layout until Load has run and a page is current, then keeps the page filling the
        ''' space between header and footer.
        ''' </summary>
        Private Sub WizardControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
            If Me._ControlLoaded = True AndAlso Me.CurrentPage IsNot Nothing Then
                Me.PositionPage(Me.CurrentPage)
            End If
        End Sub

        ''' <summary>
        ''' Copies footer buttons into the parent form's AcceptButton and CancelButton. Only visible
        ''' buttons are assigned; when none qualifies the form keeps whatever it had. Does nothing
        ''' in the designer or when the control is not on a form.
        ''' </summary>
        Friend Sub SetFormAcceptAndCancelButtons()
            If Me.DesignMode = True Then
                Exit Sub
            End If

            If Me.ParentForm Is Nothing Then Exit Sub

            Select Case Me._FormAcceptButton
                Case WizardPageAcceptButton.Finished_or_Nothing
                    If Me.WizardNavigation1.cmdFinish.Visible = True Then
                        Me.ParentForm.AcceptButton = Me.WizardNavigation1.cmdFinish
                    End If
                Case WizardPageAcceptButton.Continue_Only
                    If Me.WizardNavigation1.cmdNext.Visible = True Then
                        Me.ParentForm.AcceptButton = Me.WizardNavigation1.cmdNext
                    End If
                ' Prefers Next and falls back to Finish; on a last page where Next is hidden and
                ' Finish visible, Finish becomes the accept button.
                Case WizardPageAcceptButton.Continue_or_Finish
                    If Me.WizardNavigation1.cmdNext.Visible = True Then
                        Me.ParentForm.AcceptButton = Me.WizardNavigation1.cmdNext
                    Else
                        If Me.WizardNavigation1.cmdFinish.Visible = True Then
                            Me.ParentForm.AcceptButton = Me.WizardNavigation1.cmdFinish
                        End If
                    End If
            End Select

            ' Only the Cancel mode assigns anything; any other mode leaves the form's CancelButton
            ' unchanged.
            Select Case Me._FormCancelButton
                Case WizardPageCancelButton.Cancel
                    If Me.WizardNavigation1.cmdCancel.Visible = True Then
                        Me.ParentForm.CancelButton = Me.WizardNavigation1.cmdCancel
                    End If
            End Select
        End Sub


        ''' <summary>
        ''' Buttons is a flag combination, so one call can update several buttons; each flag is
        ''' tested with And.
        ''' </summary>
        Public Sub SetNavigationButtonStatus(ByVal Buttons As WizardNavigationButtons, ByVal Status As WizardNavigationButtonStatus)
            If (Buttons And WizardNavigationButtons.Back) = WizardNavigationButtons.Back Then
                ' Enabling Back clears the flag that marks its state as set by code, then enables
                ' it only if the navigation control allows it on the current page; disabling sets
                ' that flag so the navigation control knows the state was forced.
                If Status = WizardNavigationButtonStatus.Enabled Then
                    Me.WizardNavigation1._BackStatusInUserControl = False
                    Me.WizardNavigation1.cmdBack.Enabled = Me.WizardNavigation1.DoesBackAllowEnabled()
                Else
                    Me.WizardNavigation1._BackStatusInUserControl = True
                    Me.SetButtonStatus(Me.WizardNavigation1.cmdBack, Status)
                End If
            End If
            If (Buttons And WizardNavigationButtons.Cancel) = WizardNavigationButtons.Cancel Then
                Me.SetButtonStatus(Me.WizardNavigation1.cmdCancel, Status)
            End If
            If (Buttons And WizardNavigationButtons.Finish) = WizardNavigationButtons.Finish Then
                Me.SetButtonStatus(Me.WizardNavigation1.cmdFinish, Status)
            End If
            If (Buttons And WizardNavigationButtons.Next) = WizardNavigationButtons.Next Then
                ' Next follows the same rule as Back: Enabled hands control back to the navigation
                ' control's own check, any other status forces the state through SetButtonStatus.
                If Status = WizardNavigationButtonStatus.Enabled Then
                    Me.WizardNavigation1._NextStatusInUserControl = False
                    Me.WizardNavigation1.cmdNext.Enabled = Me.WizardNavigation1.DoesNextAllowEnabled()
                Else
                    Me.WizardNavigation1._NextStatusInUserControl = True
                    Me.SetButtonStatus(Me.WizardNavigation1.cmdNext, Status)
                End If
            End If
            If (Buttons And WizardNavigationButtons.Help) = WizardNavigationButtons.Help Then
                Me.SetButtonStatus(Me.WizardNavigation1.cmdHelp, Status)
            End If
        End Sub

        ''' <summary>
        ''' Updates a saved state only if that button was already saved; while a page change is in
        ''' progress this keeps RestoreButtonStates from undoing a status set by code.
        ''' </summary>
        Private Sub UpdateSavedButtonState(ByVal UpdateButton As Button, ByVal EnabledState As Boolean)
            If (Me.WizardNavigation1.ButtonStates.ContainsKey(UpdateButton)) Then
                Me.WizardNavigation1.ButtonStates(UpdateButton) = EnabledState
            End If
        End Sub

        ''' <summary>
        ''' Any status other than Enabled disables the button; Refresh repaints it at once instead
        ''' of waiting for the next paint.
        ''' </summary>
        Private Sub SetButtonStatus(ByVal NavigationButton As Button, ByVal Status As WizardNavigationButtonStatus)

            NavigationButton.Enabled = (Status = WizardNavigationButtonStatus.Enabled)
            Me.UpdateSavedButtonState(NavigationButton, NavigationButton.Enabled)
            NavigationButton.Refresh()
        End Sub

    End Class
#End Region
End Namespace
