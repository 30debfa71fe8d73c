' Renders one wizard page as a user control and passes its navigation events, header settings and
' localization to the hosting WizardControl. DrawPage builds the page off screen:
' SetThemeProperties resolves colors into the _Draw* fields, then it paints the background, any
' welcome or setup adornments and a translucent watermark. At runtime the result is kept in
' _BufferedImage and OnPaint only copies it, while the designer rebuilds the page on every paint.
' Once Load sets _PageLoaded, resize, move and parent changes rebuild the buffer, and most setters
' redraw into it through RedrawControl, while header setters ask the parent wizard to reapply
' them.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.VisualStyles

Namespace UI.Windows.Forms
''' <summary>
''' The designer is named by an assembly-qualified string, so only the design environment has to
''' resolve it. ToolboxItem(False) keeps pages out of the toolbox, and PageActivated is the event a
''' designer double-click wires up.
''' </summary>
<Designer("VelmeNex.StrataFrame.Extensibility.WizardPageDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
<ToolboxItem(False)> _
<DefaultEvent("PageActivated")> _
Public Class WizardPage
    Implements VelmeNex.StrataFrame.UI.ILocalizable, VelmeNex.StrataFrame.UI.IAdditionalLocalizations

#Region " Constructors "

    ''' <summary>
    ''' The four default flags are captured before VerifyGradientColors runs, because that call may
    ''' replace the gradient colors with fixed values that no longer match ProfessionalColors.
    ''' SystemColorsChanged later reads the flags to decide which colors to refresh from the system.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Track whether the colors are the system defaults
        _GradientBeginIsDefault = Not ShouldSerializeGradientBegin()
        _GradientEndIsDefault = Not ShouldSerializeGradientEnd()
        _SeparatorGradientBeginIsDefault = Not ShouldSerializeSeparatorGradientBegin()
        _SeparatorGradientEndIsDefault = Not ShouldSerializeSeparatorGradientEnd()

        'Verify XP Gradient colors
        VerifyGradientColors()
    End Sub

#End Region

#Region " Page Variables "

    Private _Resources As New System.ComponentModel.ComponentResourceManager(GetType(WizardPage))

    Private _DisplayStyle As WizardPageDisplayStyle = WizardPageDisplayStyle.Standard
    Private _HeaderTitle As String = ""
    Private _HeaderTitleLocalizationKey As String = ""
    Private _HeaderDetailText As String = ""
    Private _HeaderDetailTextLocalizationKey As String = ""
    Private _HeaderImage As System.Drawing.Image = Nothing
    Private _BackgroundStyle As WizardPageBackgroundStyle = WizardPageBackgroundStyle.GradientBackground
    ''' <summary>
    ''' Gradient defaults come from ProfessionalColors, which follow the current system color
    ''' scheme. The matching ShouldSerialize and Reset methods compare against and restore these
    ''' same values.
    ''' </summary>
    Private _GradientBegin As System.Drawing.Color = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin
    Private _GradientEnd As System.Drawing.Color = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd
    Private _GradientDirection As System.Drawing.Drawing2D.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
    Private _NavigationType As WizardPageNavigationType = WizardPageNavigationType.None
    Private _PageDescription As String = "(No Description Given)"
    Private _WatermarkImage As System.Drawing.Image = Nothing
    ''' <summary>
    ''' Opacity as a percentage. DrawWatermark turns it into an alpha scale, so 50 draws the
    ''' watermark at half of its own alpha.
    ''' </summary>
    Private _WatermarkOpacityPercent As Integer = 50
    Private _WatermarkAlignment As System.Drawing.ContentAlignment = ContentAlignment.BottomRight
    Private _WatermarkImageOffset As Integer = 5
    Private _DrawWatermarkWithinLeftArea As Boolean = False
    Private _PageType As WizardPageType = WizardPageType.CustomHeader
    ''' <summary>
    ''' Tiled over the left area of welcome pages by DrawWelcomePageAdornments, which reads its
    ''' Width and Height directly.
    ''' </summary>
    Private _WelcomePageImage As Image = My.Resources.Default_Wizard_Welcome
    Private _SeparatorGradientBegin As System.Drawing.Color = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientBegin
    Private _SeparatorGradientEnd As System.Drawing.Color = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientEnd
    ''' <summary>
    ''' Pixel width of the left area on welcome and setup pages. The separator starts at this x, and
    ''' the gradient background starts just past the separator.
    ''' </summary>
    Private _LeftAreaWidth As Integer = 160 'Controlled by parent control
    Private _SeparatorWidth As Integer = 3

    Private _AllowProgressIndicator As Boolean = True
    Private _ProgressIndicatorItemKey As String = ""
    ''' <summary>
    ''' FollowPackage takes colors, gradient direction and separator width from the active theme.
    ''' DoNotAllowTheme ignores the theme, and any other value takes only the theme colors; see
    ''' SetThemeProperties.
    ''' </summary>
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.FollowPackage
    Private _RenderAsSolidBackground As Boolean = False

    'The following variables track if the colors specified are defaults of the system.  This allows the
    'developer to override a system's color settings on a page level
    Private _GradientBeginIsDefault As Boolean = True
    ''' <summary>
    ''' All four default flags are set only in their declarations and the constructor, and are read
    ''' only by the SystemColorsChanged handler.
    ''' </summary>
    Private _GradientEndIsDefault As Boolean = True
    Private _SeparatorGradientBeginIsDefault As Boolean = True
    Private _SeparatorGradientEndIsDefault As Boolean = True

    'The following variables are used for watermarking only.
    Private _ImageAttr As New System.Drawing.Imaging.ImageAttributes
    ''' <summary>
    ''' A new ColorMatrix starts as the identity, so DrawWatermark only has to change Matrix33, the
    ''' alpha scale, before loading it into the shared ImageAttributes on every draw.
    ''' </summary>
    Private _Matrix As New System.Drawing.Imaging.ColorMatrix

    'The following variables track the loaded state and background image
    Private _PageLoaded As Boolean = False
    ''' <summary>
    ''' _BufferedImage holds the fully built page at runtime. It stays Nothing until
    ''' RedrawBackground or SystemColorsChanged builds it, and OnPaint paints nothing while it is
    ''' Nothing.
    ''' </summary>
    Private _BufferedImage As System.Drawing.Bitmap

    'Variable to determine if the current application is being run in Vista
    Private _isVista As Boolean = VelmeNex.StrataFrame.UI.UIBasics.IsVista()

#End Region

#Region " Page Properties "

    ''' <summary>
    ''' When True, DrawBackground treats the page as Standard whatever BackgroundStyle says. It
    ''' clears the page with BackColor or with the theme's SolidBackground color.
    ''' </summary>
    <Category("StrataFrame: Application Theme")> _
    <Description("Determines if the page will be rendered as a solid background and ignore the gradient properties altogether.  This property will pull from Themes if an active Theme is selected, otherwise the BaseBackground color property is used for the solid color.")> _
    <DefaultValue(False)> _
    Public Property RenderAsSolidBackground() As Boolean
        Get
            Return _RenderAsSolidBackground
        End Get
        Set(ByVal Value As Boolean)
            _RenderAsSolidBackground = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Every change redraws, since SetThemeProperties reads this value each time the page is built.
    ''' </summary>
    <Category("StrataFrame: Application Theme")> _
    <Description("Determines how the control will support the application theme.")> _
    Public Overridable Property ThemeSupport() As VelmeNex.StrataFrame.UI.ApplicationThemeSupport
        Get
            Return _ThemeSupport
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.UI.ApplicationThemeSupport)
            _ThemeSupport = Value

            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; changing it causes no redraw.
    ''' </summary>
    <Category("StrataFrame: Progress Indicator")> _
    <Description("The item key that will be used to set the progress indicator status on the wizard control.  Leave this property blank for the wizard control to automatically step in a top down sequence.")> _
    <DefaultValue("")> _
    Public Property ProgressIndicatorItemKey() As String
        Get
            Return _ProgressIndicatorItemKey
        End Get
        Set(ByVal Value As String)
            _ProgressIndicatorItemKey = Value
        End Set
    End Property

    <Category("StrataFrame: Progress Indicator")> _
    <Description("Determines whether a progress indicator will be shown on this form when being auto-managed by the Wizard Control.  Setting this property to false will prevent the indicator from appearing on this page.")> _
    <DefaultValue(True)> _
    Public Property AllowProgressIndicator() As Boolean
        Get
            Return _AllowProgressIndicator
        End Get
        Set(ByVal Value As Boolean)
            _AllowProgressIndicator = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the watermark area shrinks. DrawWatermark then uses a rectangle that starts at the left
    ''' edge, is LeftAreaWidth wide and full height, and it does this only for SetupPage and
    ''' WelcomePage.
    ''' </summary>
    <Category("StrataFrame: Watermark Settings")> _
    <Description("When True, the watermark will be draw within the bounds of the left area.  This setting is only used when the PageType is set to WelcomePage or SetupPage.")> _
    <DefaultValue(False)> _
    Public Property DrawWatermarkWithinLeftArea() As Boolean
        Get
            Return _DrawWatermarkWithinLeftArea
        End Get
        Set(ByVal Value As Boolean)
            _DrawWatermarkWithinLeftArea = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' DrawGradientBackground uses this value directly to place the gradient. The separator itself
    ''' is drawn with _DrawSeparatorWidth, which a FollowPackage theme may replace with its own
    ''' width.
    ''' </summary>
    <Category("StrataFrame: Welcome and Setup Pages")> _
    <DefaultValue(3)> _
    <Description("The width of the separator line that divides the page into two distinct sides.  This setting is only used when the PageType is set to WelcomePage or SetupPage.")> _
    Public Property SeparatorWidth() As Integer
        Get
            Return _SeparatorWidth
        End Get
        Set(ByVal Value As Integer)
            _SeparatorWidth = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. The drawing code uses it for the left fill, the ellipse, the welcome tiles,
    ''' the separator position and the watermark area.
    ''' </summary>
    <Category("StrataFrame: Welcome and Setup Pages")> _
    <Description("This setting is only used when the PageType is set to WelcomePage or SetupPage.  This property indicates the width of that area.")> _
    <DefaultValue(160)> _
    Public Property LeftAreaWidth() As Integer
        Get
            Return _LeftAreaWidth
        End Get
        Set(ByVal Value As Integer)
            _LeftAreaWidth = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' DrawPageSeparator blends from SeparatorGradientBegin at the top to this color at mid-height,
    ''' and back to the begin color at the bottom.
    ''' </summary>
    <Category("StrataFrame: Welcome and Setup Pages")> _
   <Description("The ending gradient color used for the area separator.")> _
    Public Property SeparatorGradientEnd() As System.Drawing.Color
        Get
            Return _SeparatorGradientEnd
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _SeparatorGradientEnd = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' The constructor and SystemColorsChanged may replace the default of this pair through
    ''' VerifyGradientColors.
    ''' </summary>
    <Category("StrataFrame: Welcome and Setup Pages")> _
    <Description("The beginning gradient color used for the area separator.")> _
    Public Property SeparatorGradientBegin() As System.Drawing.Color
        Get
            Return _SeparatorGradientBegin
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _SeparatorGradientBegin = Value
            RedrawControl(True)
        End Set
    End Property

    <Category("StrataFrame: Welcome and Setup Pages")> _
    <Description("The image that will be displayed on the left side of the control when rendering a welcome page.")> _
    Public Property WelcomePageImage() As System.Drawing.Image
        Get
            Return _WelcomePageImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            _WelcomePageImage = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' CustomHeader paints only the background over the full page. WelcomePage adds tiled images
    ''' and SetupPage a radial ellipse on the left area, both followed by the separator. Any type
    ''' other than CustomHeader starts the gradient to the right of the separator.
    ''' </summary>
    <Category("StrataFrame: Page Settings")> _
    <Description("Determines the format of the page and how the page will be rendered.")> _
    Public Property PageType() As VelmeNex.StrataFrame.UI.WizardPageType
        Get
            Return _PageType
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.UI.WizardPageType)
            _PageType = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' DrawWatermark places the image for each of the nine ContentAlignment values.
    ''' </summary>
    <Category("StrataFrame: Watermark Settings")> _
    <Description("The position on the page where the watermark will appear.")> _
    <Editor(GetType(System.Drawing.Design.ContentAlignmentEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property WatermarkAlignment() As System.Drawing.ContentAlignment
        Get
            Return _WatermarkAlignment
        End Get
        Set(ByVal Value As System.Drawing.ContentAlignment)
            _WatermarkAlignment = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' The gap in pixels kept between the watermark and each edge it is aligned to. A centered axis
    ''' ignores it.
    ''' </summary>
    <Category("StrataFrame: Watermark Settings")> _
    <Description("The offset of the watermark when drawn on the page.  This is basically the pixel buffer from the sides of the control.")> _
    <DefaultValue(5)> _
    Public Property WatermarkImageOffset() As Integer
        Get
            Return _WatermarkImageOffset
        End Get
        Set(ByVal Value As Integer)
            _WatermarkImageOffset = Value
            RedrawControl(True)
        End Set
    End Property

    <Category("StrataFrame: Watermark Settings")> _
    <Description("The transparency percentage of the watermark drawn on the page.  The only valid values for this property are 0 to 100.")> _
    <DefaultValue(50)> _
    Public Property WatermarkOpacityPercent() As Integer
        Get
            Return _WatermarkOpacityPercent
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 100 are dropped without an error. Setting 150 keeps the previous
            ' value and does not redraw.
            If Value >= 0 AndAlso Value <= 100 Then
                _WatermarkOpacityPercent = Value
                RedrawControl(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no watermark: DrawPage skips DrawWatermark then, and the designer serializes
    ''' the property only when an image is set.
    ''' </summary>
    <Category("StrataFrame: Watermark Settings")> _
    <Description("The watermark image that will appear on the page.")> _
    Public Property WatermarkImage() As System.Drawing.Image
        Get
            Return _WatermarkImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            _WatermarkImage = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Only stored; no drawing depends on it.
    ''' </summary>
    <Category("StrataFrame: Page Settings")> _
    <Description("This is for identification purposes only and will not appear anywhere on the control.  This value will be used when identifying pages through the wizard control designers.")> _
    <DefaultValue("(No Description Given)")> _
    Public Property PageDescription() As String
        Get
            Return _PageDescription
        End Get
        Set(ByVal Value As String)
            _PageDescription = Value
        End Set
    End Property

    <Category("StrataFrame: Page Settings")> _
    <Description("Determines how the navigation buttons will behave for this page.  This setting will allow the developer to force a page as a ""Finish"" page which will allow multiple direction paths in a wizard.")> _
    Public Property NavigationType() As VelmeNex.StrataFrame.UI.WizardPageNavigationType
        Get
            Return _NavigationType
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.UI.WizardPageNavigationType)
            _NavigationType = Value

            'Reset the footer navigation if this is different from the designer
            If Not Me.DesignMode Then
                If Not Wizard Is Nothing Then
                    Wizard.SetFooter()
                End If
            End If
        End Set
    End Property

    <Category("StrataFrame: Page Settings")> _
    <Description("The direction the gradient will flow.  This is only used when the BackgroundStyle is set to Gradient.")> _
    Public Property GradientDirection() As System.Drawing.Drawing2D.LinearGradientMode
        Get
            Return _GradientDirection
        End Get
        Set(ByVal Value As System.Drawing.Drawing2D.LinearGradientMode)
            _GradientDirection = Value
            ' With any other background style the gradient is not painted, so a redraw would
            ' change nothing.
            If _BackgroundStyle = WizardPageBackgroundStyle.GradientBackground Then RedrawControl(True)
        End Set
    End Property

    <Category("StrataFrame: Page Settings")> _
    <Description("The ending color used when drawing the gradient background.  This is only used when the BackgroundStyle is set to Gradient.")> _
    Public Property GradientEnd() As System.Drawing.Color
        Get
            Return _GradientEnd
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _GradientEnd = Value
            If _BackgroundStyle = WizardPageBackgroundStyle.GradientBackground Then RedrawControl(True)
        End Set
    End Property

    <Category("StrataFrame: Page Settings")> _
    <Description("The beginning color used when drawing the gradient background.  This is only used when the BackgroundStyle is set to Gradient.")> _
    Public Property GradientBegin() As System.Drawing.Color
        Get
            Return _GradientBegin
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _GradientBegin = Value
            If _BackgroundStyle = WizardPageBackgroundStyle.GradientBackground Then RedrawControl(True)
        End Set
    End Property

    <Category("StrataFrame: Page Settings")> _
    <Description("The style that will be used when drawing the background of the page.")> _
    Public Property BackgroundStyle() As VelmeNex.StrataFrame.UI.WizardPageBackgroundStyle
        Get
            Return _BackgroundStyle
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.UI.WizardPageBackgroundStyle)
            _BackgroundStyle = Value
            RedrawControl(True) 'Force page draw since background style may have changed

            'Update the parent control in case there are any background images that need redrawing
            If Not Parent Is Nothing AndAlso Parent.GetType Is GetType(WizardControl) Then
                ' The type check is exact, so a parent derived from WizardControl is not
                ' refreshed.
                Parent.Refresh()
            End If
        End Set
    End Property

    <Category("StrataFrame: Header Settings")> _
    <Description("The image that will appear in the header of the wizard control.  Leave blank to use the default image from the wizard control.")> _
    Public Property HeaderImage() As System.Drawing.Image
        Get
            Return _HeaderImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            ' The header belongs to the parent WizardControl. The page only stores the image and,
            ' when a WizardControl is its direct parent, asks it to reapply the header image.
            _HeaderImage = Value

            'Verify if this page is active
            If IsParentWiardControl() Then CType(Parent, WizardControl).SetHeaderImage()
        End Set
    End Property

    <Category("StrataFrame: Header Settings")> _
    <DefaultValue("")> _
    <Description("The title that will appear in the header of the wizard control.  Leave blank to use the default title from the wizard control.")> _
    Public Property HeaderTitle() As String
        Get
            Return _HeaderTitle
        End Get
        Set(ByVal Value As String)
            ' SetLocalization also assigns through this setter, so a localized title reaches the
            ' header the same way as a typed one.
            _HeaderTitle = Value

            'Verify if this page is active
            If IsParentWiardControl() Then CType(Parent, WizardControl).SetHeaderTitle()
        End Set
    End Property

    <Category("StrataFrame: Header Settings")> _
    <DefaultValue("")> _
    <Description("The detail text description that will appear in the header of the wizard control when this page is active.  Leave blank for the default value to be used.")> _
    Public Property HeaderDetailText() As String
        Get
            Return _HeaderDetailText
        End Get
        Set(ByVal Value As String)
            ' SetLocalization assigns localized detail text through this setter too.
            _HeaderDetailText = Value

            'Verify if this page is active
            If IsParentWiardControl() Then CType(Parent, WizardControl).SetHeaderDetailText()
        End Set
    End Property

    <Category("StrataFrame: Page Settings")> _
     <Description("Determines how the page will display within the wizard control.")> _
     Public Property DisplayStyle() As VelmeNex.StrataFrame.UI.WizardPageDisplayStyle
        Get
            Return _DisplayStyle
        End Get
        Set(ByVal Value As VelmeNex.StrataFrame.UI.WizardPageDisplayStyle)
            ' A display style change can affect both header visibility and page placement. The
            ' parent therefore recomputes the header first and then repositions this page.
            _DisplayStyle = Value

            'Verify if this page is active
            If IsParentWiardControl() Then
                CType(Parent, WizardControl).SetHeaderVisibility()
                CType(Parent, WizardControl).PositionPage(Me)
            End If
        End Set
    End Property

    <[ReadOnly](True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property [DisplayName]() As String
        Get
            ' Site is assigned when the page is placed in a container such as the designer.
            ' Without one there is no name to read.
            Return (Site.Name)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Wizard() As WizardControl
        Get
            ' CType returns Nothing when there is no parent, and throws InvalidCastException when
            ' the parent is some other control type.
            Return CType(Parent, WizardControl)
        End Get
    End Property

    ''' <summary>
    ''' Dock is shadowed only to hide it from the property grid; get and set pass straight to the
    ''' base control.
    ''' </summary>
    <Browsable(False)> _
    Public Shadows Property Dock() As DockStyle
        Get
            Return MyBase.Dock
        End Get
        Set(ByVal Value As DockStyle)
            MyBase.Dock = Value
        End Set
    End Property

#End Region

#Region " Control Initialization "

    Protected Overrides Sub InitializeObject()
        MyBase.InitializeObject()
        ' Runs the page through the shared localization step once base initialization has
        ' finished.
        Localization.SetLocalizationOnControl(Me)
    End Sub

#End Region

#Region " Page Events "

    <Category("StrataFrame: Events")> _
    <Description("This event is raised when a page is activated within the wizard control.  This occurs after immediately after the page has been made visible.")> _
    Public Event PageActivated(ByVal e As PageEventArgs)

    <Category("StrataFrame: Events")> _
    <Description("Raised when the next button is clicked.  Navigation sequence and cancellations can be performed in this event.")> _
    Public Event NextClicked(ByVal e As NextBackEventArgs)

    <Category("StrataFrame: Events")> _
    <Description("Raised when the back button is clicked.  Navigation sequence and cancellations can be performed in this event.")> _
    Public Event BackClicked(ByVal e As NextBackEventArgs)

    ''' <summary>
    ''' Raised again from the hosting form's FormClosed, which the Load handler subscribes to.
    ''' </summary>
    Public Event ParentFormClosed As System.Windows.Forms.FormClosedEventHandler

    ''' <summary>
    ''' Typed delegates let the Raise methods marshal each event onto the control's thread with
    ''' Control.Invoke.
    ''' </summary>
    Private Delegate Sub Deleg_NextClicked(ByVal e As NextBackEventArgs)
    Private Delegate Sub Deleg_PageActivated(ByVal e As PageEventArgs)
    Private Delegate Sub Deleg_BackClicked(ByVal e As NextBackEventArgs)

    Private Sub InvokeNextClicked(ByVal e As NextBackEventArgs)
        RaiseEvent NextClicked(e)
    End Sub

    Private Sub InvokePageActivated(ByVal e As PageEventArgs)
        RaiseEvent PageActivated(e)
    End Sub

    Private Sub InvokeBackClicked(ByVal e As NextBackEventArgs)
        RaiseEvent BackClicked(e)
    End Sub

    Private Sub InvokeParentFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        RaiseEvent ParentFormClosed(sender, e)
    End Sub

    ''' <summary>
    ''' When called from another thread, Invoke runs the handlers on the page's UI thread and waits
    ''' for them. In both branches the caller therefore sees e as the handlers left it, for example
    ''' with a cancellation set.
    ''' </summary>
    Friend Sub RaiseNextClicked(ByVal e As NextBackEventArgs)
        If InvokeRequired() Then
            Invoke(New Deleg_NextClicked(AddressOf InvokeNextClicked), e)
        Else
            InvokeNextClicked(e)
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling as RaiseNextClicked.
    ''' </summary>
    Friend Sub RaisePageActivated(ByVal e As PageEventArgs)
        If InvokeRequired() Then
            Invoke(New Deleg_PageActivated(AddressOf InvokePageActivated), e)
        Else
            InvokePageActivated(e)
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling as RaiseNextClicked.
    ''' </summary>
    Friend Sub RaiseBackClicked(ByVal e As NextBackEventArgs)
        If InvokeRequired() Then
            Invoke(New Deleg_BackClicked(AddressOf InvokeBackClicked), e)
        Else
            InvokeBackClicked(e)
        End If
    End Sub

    ''' <summary>
    ''' Subscribed to the parent form's FormClosed in the Load handler. The original sender and
    ''' arguments are passed on, marshalled to the UI thread when needed.
    ''' </summary>
    Friend Sub OnParentFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If InvokeRequired() Then
            Invoke(New FormClosedEventHandler(AddressOf InvokeParentFormClosed), sender, e)
        Else
            InvokeParentFormClosed(sender, e)
        End If
    End Sub

#End Region

#Region " Property Serialization "

    ''' <summary>
    ''' Designers find ShouldSerializeX and ResetX methods by name even when they are private.
    ''' Returning False keeps the default out of the generated code, and Reset restores it from the
    ''' property grid.
    ''' </summary>
    Private Function ShouldSerializeThemeSupport() As Boolean
        If _ThemeSupport <> ApplicationThemeSupport.FollowPackage Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The Reset methods invalidate directly instead of calling RedrawControl. At runtime that
    ''' repaints from the existing buffer without rebuilding it.
    ''' </summary>
    Private Sub ResetThemeSupport()
        _ThemeSupport = ApplicationThemeSupport.FollowPackage
        Me.Invalidate()
    End Sub

    Private Function ShouldSerializeSeparatorGradientEnd() As Boolean
        If _SeparatorGradientEnd <> System.Windows.Forms.ProfessionalColors.OverflowButtonGradientEnd Then Return True
        Return False
    End Function

    Private Sub ResetSeparatorGradientEnd()
        _SeparatorGradientEnd = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientEnd
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The constructor and VerifyGradientColors also use these separator checks to tell whether the
    ''' page still has the system colors.
    ''' </summary>
    Private Function ShouldSerializeSeparatorGradientBegin() As Boolean
        If _SeparatorGradientBegin <> System.Windows.Forms.ProfessionalColors.OverflowButtonGradientBegin Then Return True
        Return False
    End Function

    Private Sub ResetSeparatorGradientBegin()
        _SeparatorGradientBegin = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientBegin
        Me.Invalidate()
    End Sub

    Private Function ShouldSerializePageType() As Boolean
        If _PageType <> WizardPageType.CustomHeader Then Return True
        Return False
    End Function

    Private Sub ResetPageType()
        _PageType = WizardPageType.CustomHeader
        Me.Invalidate()
    End Sub

    Private Function ShouldSerializeWatermarkImageOffset() As Boolean
        If _WatermarkImageOffset <> 5 Then Return True
        Return False
    End Function

    Private Sub ResetWatermarkImageOffset()
        _WatermarkImageOffset = 5
        Me.Invalidate()
    End Sub

    Private Function ShouldSerializeWatermarkAlignment() As Boolean
        If _WatermarkAlignment <> ContentAlignment.BottomRight Then Return True
        Return False
    End Function

    Private Sub ResetWatermarkAlignment()
        _WatermarkAlignment = ContentAlignment.BottomRight
        Me.Invalidate()
    End Sub

    Private Function ShouldSerializeWatermarkOpacityPercent() As Boolean
        If _WatermarkOpacityPercent <> 50 Then Return True
        Return False
    End Function

    Private Sub ResetWatermarkOpacityPercent()
        _WatermarkOpacityPercent = 50
        Me.Invalidate()
    End Sub

    Private Function ShouldSerializeWatermarkImage() As Boolean
        If _WatermarkImage Is Nothing Then Return False
        Return True
    End Function

    Private Sub ResetWatermarkImage()
        _WatermarkImage = Nothing
        Me.Invalidate()
    End Sub

    Private Function ShouldSerializeNavigationType() As Boolean
        If _NavigationType <> WizardPageNavigationType.None Then Return True
        Return False
    End Function

    Private Sub ResetNavigationType()
        _NavigationType = WizardPageNavigationType.None
    End Sub

    ''' <summary>
    ''' Besides the designer, the constructor, VerifyGradientColors and UpdateColorsForVista call
    ''' this as their test for whether the begin color is still the system default.
    ''' </summary>
    Private Function ShouldSerializeGradientBegin() As Boolean
        If _GradientBegin <> System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin Then Return True
        Return False
    End Function

    Private Sub ResetGradientBegin()
        _GradientBegin = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin
        If _BackgroundStyle = WizardPageBackgroundStyle.GradientBackground Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeGradientEnd() As Boolean
        If _GradientEnd <> System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd Then Return True
        Return False
    End Function

    Private Sub ResetGradientEnd()
        _GradientEnd = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd
        If _BackgroundStyle = WizardPageBackgroundStyle.GradientBackground Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeGradientDirection() As Boolean
        If _GradientDirection <> System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal Then Return True
        Return False
    End Function

    Private Sub ResetGradientDirection()
        _GradientDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        If _BackgroundStyle = WizardPageBackgroundStyle.GradientBackground Then Me.Invalidate()
    End Sub

    Private Function ShouldSerializeBackgroundStyle() As Boolean
        If _BackgroundStyle <> WizardPageBackgroundStyle.GradientBackground Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Works like the BackgroundStyle setter but only invalidates, then refreshes a WizardControl
    ''' parent the same way.
    ''' </summary>
    Private Sub ResetBackgroundStyle()
        _BackgroundStyle = WizardPageBackgroundStyle.GradientBackground
        Me.Invalidate()

        'Update the parent control in case there are any background images that need redrawing
        If Not Parent Is Nothing AndAlso Parent.GetType Is GetType(WizardControl) Then
            Parent.Refresh()
        End If
    End Sub

    Private Function ShouldSerializeHeaderImage() As Boolean
        If _HeaderImage Is Nothing Then Return False
        Return True
    End Function

    Private Sub ResetHeaderImage()
        _HeaderImage = Nothing

        'Verify if this page is active
        If IsParentWiardControl() Then CType(Parent, WizardControl).SetHeaderImage()
    End Sub

    Private Function ShouldSerializeDisplayStyle() As Boolean
        If _DisplayStyle <> WizardPageDisplayStyle.Standard Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Works like the DisplayStyle setter: the parent recomputes the header and repositions the
    ''' page.
    ''' </summary>
    Private Sub ResetDisplayStyle()
        _DisplayStyle = WizardPageDisplayStyle.Standard

        'Verify if this page is active
        If IsParentWiardControl() Then
            CType(Parent, WizardControl).SetHeaderVisibility()
            CType(Parent, WizardControl).PositionPage(Me)
        End If
    End Sub

#End Region

#Region " Page Management "

    ''' <summary>
    ''' Matches only when Parent's runtime type is exactly WizardControl. A derived wizard type
    ''' returns False, and so does having no parent.
    ''' </summary>
    Private Function IsParentWiardControl() As Boolean
        Dim ReturnValue As Boolean = False
        If Not Parent Is Nothing AndAlso Parent.GetType Is GetType(WizardControl) Then
            ReturnValue = True
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' MemberwiseClone copies fields shallowly. The clone shares the same image objects, buffer,
    ''' ImageAttributes and ColorMatrix as this page, together with the base control's field values.
    ''' </summary>
    Public Overloads Function Clone() As WizardPage
        Return CType(MemberwiseClone(), WizardPage)
    End Function

#End Region

#Region " Drawing Methods "

    'These properties are used for drawing the control to avoid overriding the user's settings.
    Private _DrawGradientBegin As Color
    ''' <summary>
    ''' The _Draw* fields are recomputed by SetThemeProperties before every build. Theme or system
    ''' colors are applied for drawing without overwriting the public properties.
    ''' </summary>
    Private _DrawGradientEnd As Color
    Private _DrawGradientDirection As System.Drawing.Drawing2D.LinearGradientMode
    Private _DrawSetupPageAdornmentBackColor As Color
    ''' <summary>
    ''' Must hold exactly three colors. The ColorBlend positions in DrawSetupPageAdornments have
    ''' three entries, and GDI+ requires the two arrays to have equal lengths.
    ''' </summary>
    Private _DrawSetupPageAdornmentRadialColors() As Color
    Private _DrawSeparatorGradientBegin As Color
    Private _DrawSeparatorGradientEnd As Color
    ''' <summary>
    ''' Starts at 3 like SeparatorWidth and is overwritten from it on every build.
    ''' </summary>
    Private _DrawSeparatorWidth As Integer = 3

    ''' <summary>
    ''' This procedure set's the default drawing properties used to render this page.  These values should be updates if this page
    ''' is used to extend the WizardPage object.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDrawingProperties()

        'Populate the drawing properties with the page property values
        _DrawGradientBegin = _GradientBegin
        ' Page values are copied first, so SetThemeProperties can overwrite only what the theme
        ' controls.
        _DrawGradientEnd = _GradientEnd
        _DrawGradientDirection = _GradientDirection

        'Set the color based on the Visual Style information
        If VisualStyleInformation.ColorScheme.Equals("Metallic") Then
            ' The adornment colors follow the visual style's color scheme name. "Metallic" is
            ' compared case-sensitively and "Homestead" ignoring case, and any other scheme uses
            ' the InactiveCaption colors. Alphas 0, 50 and 100 run from the edge of the ellipse to
            ' its center.
            _DrawSetupPageAdornmentBackColor = SystemColors.InactiveCaptionText
            _DrawSetupPageAdornmentRadialColors = New Color() {Color.FromArgb(0, SystemColors.InactiveCaptionText), Color.FromArgb(50, SystemColors.InactiveCaptionText), Color.FromArgb(100, SystemColors.InactiveCaption)}
        ElseIf VisualStyleInformation.ColorScheme.Equals("Homestead", StringComparison.OrdinalIgnoreCase) Then
            _DrawSetupPageAdornmentBackColor = SystemColors.ActiveCaption
            _DrawSetupPageAdornmentRadialColors = New Color() {Color.FromArgb(0, SystemColors.ActiveCaption), Color.FromArgb(50, SystemColors.ActiveCaption), Color.FromArgb(100, SystemColors.InactiveCaptionText)}
        Else
            _DrawSetupPageAdornmentBackColor = SystemColors.InactiveCaption
            _DrawSetupPageAdornmentRadialColors = New Color() {Color.FromArgb(0, SystemColors.InactiveCaption), Color.FromArgb(50, SystemColors.InactiveCaption), Color.FromArgb(100, SystemColors.InactiveCaptionText)}
        End If

        'Set the separator color property settings
        _DrawSeparatorGradientBegin = _SeparatorGradientBegin
        _DrawSeparatorGradientEnd = _SeparatorGradientEnd
        ' Separator settings are copied last. With a FollowPackage theme the width is later
        ' replaced by the theme's width.
        _DrawSeparatorWidth = _SeparatorWidth
    End Sub

    ''' <summary>
    ''' Set's the visual properties for the instance of the page.  Properties set (depending on theme availability) include:
    ''' Background, Welcome and Setup Page properties and page drawing dimensions.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetThemeProperties()

        'Start by setting the drawing properties for this instance
        SetDrawingProperties()

        'Determine if we should draw with the current system colors or go with the theme
        If _ThemeSupport = VelmeNex.StrataFrame.UI.ApplicationThemeSupport.DoNotAllowTheme OrElse _
        ApplicationTheme.Theme = VelmeNex.StrataFrame.UI.ApplicationThemeName.NoTheme OrElse _
        Not Me.DesignMode AndAlso Not Wizard Is Nothing AndAlso Wizard.ThemeSupport = VelmeNex.StrataFrame.UI.ApplicationThemeSupport.DoNotAllowTheme Then

            'Update drawing colors for Vista if required
            UpdateColorsForVista()

            'Theme is not being used
            Exit Sub

        End If

        'Populate the values from the theme
        _DrawGradientBegin = ApplicationTheme.ThemeProperties.WizardPageGradientBegin
        ' Reached only when the page allows themes, a theme is active and the parent wizard does
        ' not forbid themes. In Visual Basic, AndAlso binds tighter than OrElse, so the wizard
        ' check applies only at runtime with a non-Nothing Wizard. The early exit keeps the page
        ' colors, adjusted by UpdateColorsForVista.
        _DrawGradientEnd = ApplicationTheme.ThemeProperties.WizardPageGradientEnd
        _DrawSetupPageAdornmentBackColor = ApplicationTheme.ThemeProperties.WizardPageSetupPageAdornmentBackColor
        _DrawSetupPageAdornmentRadialColors = ApplicationTheme.ThemeProperties.WizardPageSetupPageAdornmentRadialColors
        _DrawSeparatorGradientBegin = ApplicationTheme.ThemeProperties.WizardPageSeparatorGradientBegin
        _DrawSeparatorGradientEnd = ApplicationTheme.ThemeProperties.WizardPageSeparatorGradientEnd

        'Update the other drawing properties as required
        If _ThemeSupport = VelmeNex.StrataFrame.UI.ApplicationThemeSupport.FollowPackage Then
            ' Only FollowPackage adopts the theme's gradient direction and separator width. Other
            ' values that allow themes keep the page's own.
            _DrawGradientDirection = ApplicationTheme.ThemeProperties.WizardPageGradientDirection
            _DrawSeparatorWidth = ApplicationTheme.ThemeProperties.WizardPageSeparatorWidth
        End If

        'Alter the colors for Vista systems
        If ApplicationTheme.Theme = VelmeNex.StrataFrame.UI.ApplicationThemeName.AutoTheme OrElse _
        ApplicationTheme.Theme = VelmeNex.StrataFrame.UI.ApplicationThemeName.VelmeNexAqua Then UpdateColorsForVista()


    End Sub

    ''' <summary>
    ''' Redraws the background and fores the actual repaint event
    ''' </summary>
    ''' <param name="ForcePageRedrawAtRunTime">Boolean - Force the background to update</param>
    ''' <remarks></remarks>
    Private Sub RedrawControl(ByVal ForcePageRedrawAtRunTime As Boolean)
        ' In the designer OnPaint renders the page each time, so invalidating is enough. At
        ' runtime the existing buffer is redrawn in place only after Load, at the size it already
        ' has, and the page is then invalidated so the screen shows it. Passing
        ' False does nothing at runtime.
        If Me.DesignMode Then
            Me.Invalidate()     'We need the invalidate in the designer
            Exit Sub
        End If

        If _PageLoaded Then
            If ForcePageRedrawAtRunTime AndAlso Not Me.Disposing AndAlso Not _BufferedImage Is Nothing Then
                ' DrawPage builds a new bitmap of the page's current size and copies it into the
                ' buffer from the top left.
                Using bufferGraphics As Graphics = Graphics.FromImage(_BufferedImage)
                    DrawPage(bufferGraphics)
                End Using
                Me.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example with a 500 by 300 page, a 100 by 50 image and offset 5: BottomRight gives x = 500 -
    ''' 105 = 395 and y = 300 - 55 = 245, and MiddleCenter gives x = 200 and y = 125. When the left
    ''' area is used on a welcome or setup page, the area is only LeftAreaWidth wide, so x is
    ''' measured within it.
    ''' </summary>
    Private Sub DrawWatermark(ByVal DrawObj As System.Drawing.Graphics)
        'Determine if we should watermark only the left side
        Dim WMArea As New Rectangle(0, 0, Me.Width, Me.Height)
        If _PageType = WizardPageType.SetupPage OrElse _PageType = WizardPageType.WelcomePage Then
            If _DrawWatermarkWithinLeftArea Then
                WMArea = New Rectangle(0, 0, _LeftAreaWidth, Me.Height)
            End If
        End If

        'Update the values for the watermark 
        _Matrix.Matrix33 = CSng(_WatermarkOpacityPercent / 100)
        ' The shared matrix is updated on every draw, so the current opacity always wins.
        _ImageAttr.SetColorMatrix(_Matrix)

        'Determine the image offsets used for the watermark.  This value will be used to center the watermark
        'within the bounds of the control
        Dim WMImgOffsetX As Integer
        Dim WMImgOffsetY As Integer

        'Create a switch statement for determining the offset values for the image
        Select Case _WatermarkAlignment
            Case ContentAlignment.BottomCenter
                ' The / operator yields a Double, which is converted to Integer with banker's
                ' rounding. A 501-pixel width and a 100-pixel image give 200.5, which is stored as
                ' 200.
                WMImgOffsetX = (WMArea.Width - _WatermarkImage.Width) / 2
                WMImgOffsetY = (WMArea.Height - (_WatermarkImage.Height + _WatermarkImageOffset))

            Case ContentAlignment.BottomLeft
                WMImgOffsetX = _WatermarkImageOffset
                WMImgOffsetY = (WMArea.Height - (_WatermarkImage.Height + _WatermarkImageOffset))

            Case ContentAlignment.BottomRight
                WMImgOffsetX = (WMArea.Width - (_WatermarkImage.Width + _WatermarkImageOffset))
                WMImgOffsetY = (WMArea.Height - (_WatermarkImage.Height + _WatermarkImageOffset))

            Case ContentAlignment.MiddleCenter
                WMImgOffsetX = (WMArea.Width - _WatermarkImage.Width) / 2
                WMImgOffsetY = (WMArea.Height - _WatermarkImage.Height) / 2

            Case ContentAlignment.MiddleLeft
                WMImgOffsetX = _WatermarkImageOffset
                WMImgOffsetY = (WMArea.Height - _WatermarkImage.Height) / 2

            Case ContentAlignment.MiddleRight
                WMImgOffsetX = (WMArea.Width - (_WatermarkImage.Width + _WatermarkImageOffset))
                WMImgOffsetY = (WMArea.Height - _WatermarkImage.Height) / 2

            Case ContentAlignment.TopCenter
                WMImgOffsetX = (WMArea.Width - _WatermarkImage.Width) / 2
                WMImgOffsetY = _WatermarkImageOffset

            Case ContentAlignment.TopLeft
                WMImgOffsetX = _WatermarkImageOffset
                WMImgOffsetY = _WatermarkImageOffset

            Case ContentAlignment.TopRight
                WMImgOffsetX = (WMArea.Width - (_WatermarkImage.Width + _WatermarkImageOffset))
                WMImgOffsetY = _WatermarkImageOffset
        End Select

        'Draw the image
        DrawObj.DrawImage(_WatermarkImage, New Rectangle(WMImgOffsetX, WMImgOffsetY, _WatermarkImage.Width, _WatermarkImage.Height), 0, 0, _WatermarkImage.Width, _WatermarkImage.Height, System.Drawing.GraphicsUnit.Pixel, _ImageAttr)
    End Sub

    ''' <summary>
    ''' Leaving this empty skips the base class's background fill, so the area is painted only once,
    ''' by OnPaint.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Designer paints build the page every time. At runtime a TextureBrush over _BufferedImage
        ' fills just the clip rectangle. The texture is anchored at the control's origin, so each
        ' buffer pixel lands at the same position on screen, and it repeats if the control is
        ' larger than the buffer.
        If Me.DesignMode Then
            'In design time draw us as we're called
            DrawPage(e.Graphics)
        Else
            'Prevent errors while the page disposes
            If Me.Disposing OrElse _BufferedImage Is Nothing Then Exit Sub

            'At runtime, we fill it in so it's faster
            Dim backBrush As New TextureBrush(_BufferedImage)

            'Fill the image
            e.Graphics.FillRectangle(backBrush, e.ClipRectangle)

            'Dispose of the brush
            backBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds the page in a temporary bitmap the size of the page, in a fixed order where later
    ''' layers cover earlier ones: resolved colors, background, page-type adornments, then the
    ''' watermark on top. The result is copied to DrawObj at 0, 0, which is the screen in the
    ''' designer or the runtime buffer. Width and Height must be positive for the Bitmap to be
    ''' created.
    ''' </summary>
    Private Sub DrawPage(ByVal DrawObj As System.Drawing.Graphics)
        'Create a bitmap object that we will create the background image in
        Dim BGImage As New System.Drawing.Bitmap(Me.Width, Me.Height)
        Dim DrawObj2 As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BGImage)

        'Set the colors before drawing
        SetThemeProperties()

        'Draw the background
        DrawBackground(DrawObj2)

        'Draw any adornments related to the style of the page
        Select Case _PageType
            Case WizardPageType.WelcomePage : DrawWelcomePageAdornments(DrawObj2)
            Case WizardPageType.SetupPage : DrawSetupPageAdornments(DrawObj2)
        End Select

        'Draw the watermark
        If Not _WatermarkImage Is Nothing Then DrawWatermark(DrawObj2)

        'Redraw the background
        DrawObj.DrawImage(BGImage, New Rectangle(0, 0, BGImage.Width, BGImage.Height))    'The Rectangle is added to make the image look decent in designer.

        'Dispose
        BGImage.Dispose()
        DrawObj2.Dispose()
    End Sub

    ''' <summary>
    ''' The separator is a strip _DrawSeparatorWidth wide at x = LeftAreaWidth, over the full
    ''' height. InterpolationColors replaces the two colors given to the brush constructor, so on a
    ''' 300-pixel page the strip runs Begin at y 0, End at y 150 and Begin again at y 300.
    ''' </summary>
    Private Sub DrawPageSeparator(ByVal DrawObj As Graphics)
        Dim SBrush As System.Drawing.Drawing2D.LinearGradientBrush
        Dim SColorBlend As New System.Drawing.Drawing2D.ColorBlend(3)

        'We only need the range of 0 to <Page Width>/2 because when the watermark is drawn
        'the only portion of the left side of the image will be visible.
        Dim SRect As New Rectangle(_LeftAreaWidth, 0, _DrawSeparatorWidth, Me.Height)
        SBrush = New System.Drawing.Drawing2D.LinearGradientBrush(SRect, _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        SColorBlend.Colors = New Color() {_DrawSeparatorGradientBegin, _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin}
        SColorBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
        SBrush.InterpolationColors = SColorBlend

        'Let's draw the page separator
        DrawObj.FillRectangle(SBrush, SRect)

        'Dispose of the brush
        SBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the left area with the adornment back color, then fills the ellipse inscribed in that
    ''' area with a path gradient whose center is moved to the middle of the area's right edge. In a
    ''' path gradient, blend position 0 is the ellipse edge and 1 is the center, so the third radial
    ''' color shows at the separator. For example, LeftAreaWidth 160 and height 300 give a 160 by
    ''' 300 ellipse centered at 160, 150.
    ''' </summary>
    Private Sub DrawSetupPageAdornments(ByVal DrawObj As Graphics)
        Dim rectWidth As Integer = Me.Width           'Needs to fill the page
        Dim rectHeight As Integer = Me.Width

        Dim PColorBlend As New System.Drawing.Drawing2D.ColorBlend(3)
        Dim PRect As Rectangle = New Rectangle(0, 0, LeftAreaWidth, Me.Height)
        Dim WColor As Color = Color.FromArgb(100, SystemColors.Highlight)
        Dim PBrush As System.Drawing.Drawing2D.GraphicsPath
        Dim PPathBrush As System.Drawing.Drawing2D.PathGradientBrush
        Dim PSBrush As SolidBrush = New SolidBrush(_DrawSetupPageAdornmentBackColor)

        'Perform the background fill
        DrawObj.FillRectangle(PSBrush, PRect)

        'Create the gradient for the watermark
        PColorBlend.Colors = _DrawSetupPageAdornmentRadialColors
        PColorBlend.Positions = New Single() {0.0F, 0.1F, 1.0F}

        PBrush = New System.Drawing.Drawing2D.GraphicsPath
        PBrush.AddEllipse(PRect)
        PPathBrush = New System.Drawing.Drawing2D.PathGradientBrush(PBrush)
        PPathBrush.InterpolationColors = PColorBlend
        PPathBrush.CenterPoint = New PointF(_LeftAreaWidth, Me.Height / 2)

        'Draw the rectangle to the screen
        DrawObj.FillEllipse(PPathBrush, PRect)

        'Dispose of the variables
        PBrush.Dispose()
        PPathBrush.Dispose()
        PSBrush.Dispose()

        'Add additional graphics
        DrawPageSeparator(DrawObj)
    End Sub

    ''' <summary>
    ''' Tiles WelcomePageImage from the top left over the left area, clipping the last column and
    ''' row. Example: LeftAreaWidth 160, height 300 and a 100 by 120 image give AcrossCount =
    ''' Ceiling(1.6) = 2 and DownCount = Ceiling(2.5) = 3. The second column is 60 wide and the
    ''' third row 60 high, and each clipped tile shows the top-left part of the image because the
    ''' source rectangle starts at 0, 0.
    ''' </summary>
    Private Sub DrawWelcomePageAdornments(ByVal DrawObj As System.Drawing.Graphics)
        'Create variables used for drawing
        Dim xOffset As Integer = 0
        Dim yOffset As Integer = 0
        Dim AcrossCount As Integer = 1
        Dim DownCount As Integer = 1
        Dim LoopX As Integer, LoopY As Integer
        Dim DrawRect As Rectangle
        Dim DrawWidth As Integer
        Dim DrawHeight As Integer

        'We need to determine how many times to draw the image to fill the area.  It
        'will ensure all space is filled between the left area and the page separators
        If _LeftAreaWidth > _WelcomePageImage.Width Then
            'We need to draw additional images
            AcrossCount = Math.Ceiling(CDec(_LeftAreaWidth / _WelcomePageImage.Width))
        End If

        ' Rows are counted the same way against the page height. An image at least as tall as the
        ' page gives one row.
        If Me.Height > _WelcomePageImage.Height Then
            'We need to draw additional images
            DownCount = Math.Ceiling(CDec(Me.Height / _WelcomePageImage.Height))
        End If

        'Now we can start drawing
        For LoopY = 1 To DownCount
            ' xOffset restarts for each row, while yOffset keeps growing.
            xOffset = 0

            For LoopX = 1 To AcrossCount
                'Start by setting the Rectangle coordinates and size.
                'Verify the x offset.  If we're already further then the page area, then reduce the size of the draw space
                If xOffset + _WelcomePageImage.Width > _LeftAreaWidth Then
                    DrawWidth = _LeftAreaWidth - xOffset
                Else
                    DrawWidth = _WelcomePageImage.Width
                End If

                'Verify the heights
                If yOffset + _WelcomePageImage.Height > Me.Height Then
                    DrawHeight = Me.Height - yOffset
                Else
                    DrawHeight = _WelcomePageImage.Height
                End If

                'Now set the drawing rectangle.
                DrawRect = New Rectangle(xOffset, yOffset, DrawWidth, DrawHeight)

                'Draw the background image now
                DrawObj.DrawImage(_WelcomePageImage, DrawRect, New Rectangle(0, 0, DrawWidth, DrawHeight), System.Drawing.GraphicsUnit.Pixel)

                'Update the x coordinate offeset
                xOffset += _WelcomePageImage.Width
            Next

            'Now update the Y coordinate
            yOffset += _WelcomePageImage.Height
        Next

        ' The separator is drawn after the tiles, so it sits on top of them.
        DrawPageSeparator(DrawObj)
    End Sub

    Private Sub DrawBackground(ByVal DrawObj As System.Drawing.Graphics)
        ' RenderAsSolidBackground overrides the chosen style for this draw without changing the
        ' property.
        Dim WPBgStyle As WizardPageBackgroundStyle = _BackgroundStyle

        'Verify if we need to render this as a solid background or not.  Overrides background style choices
        If _RenderAsSolidBackground Then WPBgStyle = WizardPageBackgroundStyle.Standard

        'Fill the entire page with the standard color
        Select Case WPBgStyle
            Case WizardPageBackgroundStyle.Standard
                DrawStandardBackground(DrawObj)

            Case WizardPageBackgroundStyle.GradientBackground
                DrawGradientBackground(DrawObj)

            Case WizardPageBackgroundStyle.XPStyle
                DrawXPStyleBackground(DrawObj)

        End Select
    End Sub

    Private Sub DrawStandardBackground(ByVal DrawObj As Graphics)
        Dim BGColor As Color

        ' Unlike SetThemeProperties, this check looks only at the page's own ThemeSupport and the
        ' active theme, not at the parent wizard's setting. Clear then fills the whole bitmap with
        ' the chosen color.
        If Me.ThemeSupport = VelmeNex.StrataFrame.UI.ApplicationThemeSupport.DoNotAllowTheme OrElse _
        ApplicationTheme.Theme = VelmeNex.StrataFrame.UI.ApplicationThemeName.NoTheme Then
            BGColor = Me.BackColor
        Else
            BGColor = ApplicationTheme.ThemeProperties.SolidBackground
        End If

        DrawObj.Clear(BGColor)
    End Sub

    Private Sub DrawGradientBackground(ByVal DrawObj As Graphics)
        'Fill the entire page with the color
        Dim DrawingRectangle As Rectangle

        ' On welcome and setup pages the gradient rectangle starts past the left area and the
        ' separator. With width 500, LeftAreaWidth 160 and SeparatorWidth 3 it starts at x 163 and
        ' is 337 wide. The brush still fills the whole page, so its pattern repeats to the left of
        ' that rectangle, where the adornments are drawn over it.
        If _PageType = WizardPageType.CustomHeader Then
            DrawingRectangle = New Rectangle(0, 0, Me.Width, Me.Height)
        Else
            DrawingRectangle = New Rectangle(_LeftAreaWidth + _SeparatorWidth, 0, Me.Width - (_LeftAreaWidth + _SeparatorWidth), Me.Height)
        End If

        Dim SetupPageBackground As New System.Drawing.Drawing2D.LinearGradientBrush(DrawingRectangle, _DrawGradientBegin, _DrawGradientEnd, _DrawGradientDirection)

        'Draw the background
        DrawObj.FillRectangle(SetupPageBackground, New Rectangle(0, 0, Me.Width, Me.Height))
        SetupPageBackground.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the page with InactiveCaption, then paints a path gradient circle of diameter Width
    ''' centered on the top-left corner. It runs from transparent at its edge to InactiveCaptionText
    ''' at alpha 200 at the corner. A 500-pixel-wide page gives the rectangle -250, -250, 500, 500;
    ''' an odd width such as 501 gives -250.5, which banker's rounding turns into -250.
    ''' </summary>
    Private Sub DrawXPStyleBackground(ByVal DrawObj As Graphics)
        Dim rectWidth As Integer = Me.Width
        Dim rectHeight As Integer = Me.Width

        Dim PColorBlend As New System.Drawing.Drawing2D.ColorBlend(3)
        Dim PRect As Rectangle = New Rectangle(rectWidth / 2 * -1, rectHeight / 2 * -1, rectWidth, rectHeight)
        Dim WColor As Color = Color.FromArgb(100, SystemColors.Highlight)
        Dim PBrush As System.Drawing.Drawing2D.GraphicsPath
        Dim PPathBrush As System.Drawing.Drawing2D.PathGradientBrush

        'Perform the background fill
        DrawObj.FillRectangle(SystemBrushes.InactiveCaption, New Rectangle(0, 0, Me.Width, Me.Height))

        'Create the gradient for the watermark
        PColorBlend.Colors = New Color() {Color.FromArgb(0, SystemColors.InactiveCaption), Color.FromArgb(100, SystemColors.InactiveCaption), Color.FromArgb(200, SystemColors.InactiveCaptionText)}
        PColorBlend.Positions = New Single() {0.0F, 0.1F, 1.0F}

        PBrush = New System.Drawing.Drawing2D.GraphicsPath
        PBrush.AddEllipse(PRect)
        PPathBrush = New System.Drawing.Drawing2D.PathGradientBrush(PBrush)
        PPathBrush.InterpolationColors = PColorBlend

        'Draw the rectangle to the screen
        DrawObj.FillEllipse(PPathBrush, PRect)

        'Dispose of the variables
        PBrush.Dispose()
        PPathBrush.Dispose()
    End Sub

#End Region

#Region " Page Events "

    ''' <summary>
    ''' Applies only while both colors of a pair still equal the ProfessionalColors defaults and the
    ''' visual style's display name is not "Windows XP Style"; a fixed RGB pair then replaces them.
    ''' After that, ShouldSerialize no longer reports them as defaults, so the designer keeps them.
    ''' SystemColorsChanged first restores the flagged defaults so this check can run again.
    ''' </summary>
    Private Sub VerifyGradientColors()
        'Verify if the xp gradient colors should be set
        If Not ShouldSerializeGradientBegin() AndAlso _
        Not ShouldSerializeGradientEnd() AndAlso _
        Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase) Then
            _GradientBegin = Color.FromArgb(227, 239, 255)
            _GradientEnd = Color.FromArgb(123, 164, 224)
        End If

        'Verify if the Separator colors should be set
        If Not ShouldSerializeSeparatorGradientBegin() AndAlso _
        Not ShouldSerializeSeparatorGradientEnd() AndAlso _
        Not VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase) Then
            _SeparatorGradientBegin = Color.FromArgb(127, 177, 250)
            _SeparatorGradientEnd = Color.FromArgb(0, 53, 145)
        End If
    End Sub

    ''' <summary>
    ''' Passing False for RequirePageLoaded builds the buffer even before Load. A zero or negative
    ''' size returns before anything, including the invalidate. In the designer no buffer is kept
    ''' and only the invalidate runs.
    ''' </summary>
    Friend Sub RedrawBackground(ByVal RequirePageLoaded As Boolean)

        'Re-draw the background
        Dim RedrawActive As Boolean = _PageLoaded
        If Not RequirePageLoaded Then RedrawActive = True

        'Verify size
        If Me.Width <= 0 OrElse Me.Height <= 0 Then Exit Sub

        ' The new buffer is assigned before the old one is disposed, so _BufferedImage never
        ' refers to a disposed bitmap, and a page that is being disposed allocates nothing.
        If Not Me.DesignMode AndAlso RedrawActive AndAlso Not Me.Disposing Then
            'Create a new buffered image and draw the image to it
            Dim oldImage As Bitmap = _BufferedImage
            _BufferedImage = New Bitmap(Me.Width, Me.Height)
            Using bufferGraphics As Graphics = Graphics.FromImage(_BufferedImage)
                DrawPage(bufferGraphics)
            End Using
            If oldImage IsNot Nothing Then oldImage.Dispose()
        End If

        'Set the repaint request
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' When _isVista is set, the drawn gradient begin color becomes GradientActiveCaption only
    ''' while the page's GradientBegin is still the system default, and the setup adornment colors
    ''' are replaced in every case; the end color is left alone. It runs after the page or theme
    ''' colors are resolved, so it overrides them.
    ''' </summary>
    Private Sub UpdateColorsForVista()
        If _isVista Then
            'Check if we should reset the default color for the gradient
            If ShouldSerializeGradientBegin() = False Then _DrawGradientBegin = SystemColors.GradientActiveCaption
            _DrawSetupPageAdornmentBackColor = SystemColors.InactiveCaption
            _DrawSetupPageAdornmentRadialColors = New Color() {Color.FromArgb(0, SystemColors.GradientActiveCaption), Color.FromArgb(50, SystemColors.GradientActiveCaption), Color.FromArgb(100, Color.White)}
        End If
    End Sub

    Private Sub WizardPage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Marks the page ready for buffered drawing. The buffer itself is built by a later
        ' RedrawBackground, not here.
        _PageLoaded = True

        ' The FormClosed relay is wired only if the page is already on a form when Load runs.
        If Not Me.ParentForm Is Nothing Then AddHandler Me.ParentForm.FormClosed, AddressOf OnParentFormClosed
    End Sub

    Private Sub WizardPage_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        ' Any move, including the parent placing the page, rebuilds the buffer once the page is
        ' loaded.
        RedrawBackground(True)
    End Sub

    ''' <summary>
    ''' Redraws the control if the background is changed due to resizing of the windows
    ''' </summary>
    ''' <param name="sender">Control that raised the event</param>
    ''' <param name="e">Events arguments passed </param>
    ''' <remarks>The page object's size is controlled by the parent control and should be updated by the parent control</remarks>
    Private Sub WizardPage_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'Verify we are in design mode and this is not an extended type
        If Me.DesignMode AndAlso Not Me.Parent Is Nothing AndAlso Me.Parent.GetType Is GetType(WizardControl) Then
            'Verify size is valid
            If Not Me.Size.Equals(Wizard.pnlPageArea.Size) Then
                'Size is invalid, update
                Me.Size = Wizard.pnlPageArea.Size
            End If
        End If

        'Redraw the background
        RedrawBackground(True)
    End Sub

    ''' <summary>
    ''' Forces the control to redraw itself based on the parent's background setting.
    ''' </summary>
    ''' <param name="sender">Object that raised the event</param>
    ''' <param name="e">Event arguments of the event</param>
    Private Sub WizardPage_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' A new parent can change what SetThemeProperties sees through Wizard, such as the
        ' wizard's theme setting, so the buffer is rebuilt.
        RedrawBackground(True)
    End Sub

    ''' <summary>
    ''' Restores each color still flagged as a system default from the current ProfessionalColors
    ''' and runs VerifyGradientColors again. It then rebuilds the buffer the same way
    ''' RedrawBackground(True) does.
    ''' </summary>
    Private Sub WizardPage_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        'Check if we should reset the default color for the gradient
        If _GradientBeginIsDefault Then _GradientBegin = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin
        If _GradientEndIsDefault Then _GradientEnd = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd
        If _SeparatorGradientBeginIsDefault Then _SeparatorGradientBegin = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientBegin
        If _SeparatorGradientEndIsDefault Then _SeparatorGradientEnd = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientEnd

        'Verify XP Gradient colors
        VerifyGradientColors()

        If Not Me.DesignMode AndAlso _PageLoaded AndAlso Not Me.Disposing Then
            'Create a new buffered image and draw the image to it
            Dim oldImage As Bitmap = _BufferedImage
            _BufferedImage = New Bitmap(Me.Width, Me.Height)
            Using bufferGraphics As Graphics = Graphics.FromImage(_BufferedImage)
                DrawPage(bufferGraphics)
            End Using
            If oldImage IsNot Nothing Then oldImage.Dispose()
        End If

        'Set the repaint request
        Me.Invalidate()
    End Sub

    Private Sub ParentForm_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

#End Region

#Region " ILocalizable Implementation "

    ''' <summary>
    ''' Key for HeaderTitle, the property named by PropertyToLocalize. At runtime the shared
    ''' localization step runs again at once, and any exception it throws is discarded, so the key
    ''' is stored either way.
    ''' </summary>
    <Category("StrataFrame: Header Settings")> _
    <DefaultValue("")> _
    <Description("The localization key used to retrieve the localization string for the header title.")> _
    <Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property LocalizationKey() As String Implements UI.ILocalizable.LocalizationKey
        Get
            Return _HeaderTitleLocalizationKey
        End Get
        Set(ByVal Value As String)
            _HeaderTitleLocalizationKey = Value

            Try
                If Not Me.DesignMode Then Localization.SetLocalizationOnControl(Me)
            Catch ex As Exception
                'We will just ignore this for now
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Fixed at HeaderTitle; assignments are ignored.
    ''' </summary>
    Public Property PropertyToLocalize() As String Implements UI.ILocalizable.PropertyToLocalize
        Get
            Return "HeaderTitle"
        End Get
        Set(ByVal Value As String)
            'Do nothing
        End Set
    End Property

#End Region

#Region " IAdditionalLocalization Implementation "

    ''' <summary>
    ''' Key for HeaderDetailText, reported through AdditionalLocalizations, and set and applied the
    ''' same way as LocalizationKey.
    ''' </summary>
    <Category("StrataFrame: Header Settings")> _
    <DefaultValue("")> _
    <Description("The localization key used to retrieve the localization string for the header detail text.")> _
    <Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> _
   Public Property HeaderDetailTextLocalizationKey() As String
        Get
            Return _HeaderDetailTextLocalizationKey
        End Get
        Set(ByVal Value As String)
            _HeaderDetailTextLocalizationKey = Value

            Try
                If Not Me.DesignMode Then Localization.SetLocalizationOnControl(Me)
            Catch ex As Exception
                'We will just ignore this for now
            End Try
        End Set
    End Property

    Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements UI.IAdditionalLocalizations.HasAdditionalLocalizations
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Sends localized text through the HeaderTitle and HeaderDetailText setters, so the header of
    ''' a parent WizardControl updates too. Names are matched case-sensitively, and any other name
    ''' returns False with no change. PropertyName must not be Nothing.
    ''' </summary>
    Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements UI.IAdditionalLocalizations.SetLocalization
        Dim ReturnValue As Boolean = True

        If PropertyName.Equals("HeaderTitle") Then
            HeaderTitle = LocalizedText
        ElseIf PropertyName.Equals("HeaderDetailText") Then
            HeaderDetailText = LocalizedText
        Else
            ReturnValue = False
        End If

        'Return our value
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Builds a new one-item list on each read, pairing the detail-text key with the
    ''' HeaderDetailText name. The title is covered by LocalizationKey and PropertyToLocalize.
    ''' </summary>
    Public ReadOnly Property AdditionalLocalizations() As System.Collections.Generic.List(Of VelmeNex.StrataFrame.UI.IPropertyLocalization) Implements UI.IAdditionalLocalizations.AdditionalLocalizations
        Get
            'Create the return value
            Dim ReturnValue As New List(Of IPropertyLocalization)

            'Add the locazation for the detail text
            Dim Localization As New ProperyLocalization
            Localization.LocalizationKey = _HeaderDetailTextLocalizationKey
            Localization.PropertyToLocalize = "HeaderDetailText"

            ReturnValue.Add(Localization)

            Return ReturnValue
        End Get
    End Property

#End Region

End Class
End Namespace
