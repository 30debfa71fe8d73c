' Draws one page of a wizard as a user control and links it to its parent WizardControl. At run
' time DrawPage renders the page once into _BufferedImage, and OnPaint copies from that image; in
' the designer OnPaint calls DrawPage on every paint. DrawPage first resolves the _Draw fields
' from the page's properties, the application theme and Vista adjustments. It then paints the
' background, the welcome or setup left area with its separator, and the watermark. The buffer is
' built only after Load sets _PageLoaded. Header, display style and navigation changes go to the
' parent wizard, and navigation events are marshalled to the UI thread.
Imports System.ComponentModel
Imports System
Imports System.Drawing
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.UI
Imports System.Drawing.Design
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms

    <Designer("VelmeNex.StrataFrame.Extensibility.WizardPageDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), _
    ToolboxItem(False), DefaultEvent("PageActivated")> _
    Partial Public Class WizardPage
        Inherits UserControl
        Implements ILocalizable
        Implements IAdditionalLocalizations

        ''' <summary>
        ''' Category names that group this page's settings in the property grid.
        ''' </summary>
        Private Const WIZARD_THEMES As String = "StrataFrame: Application Theme"
        Private Const WIZARD_PAGE As String = "StrataFrame: Page Settings"
        Private Const WIZARD_HEADER As String = "StrataFrame: Header Settings"
        Private Const WIZARD_EVENTS As String = "StrataFrame: Events"
        Private Const WIZARD_WATERMARK As String = "StrataFrame: Watermark Settings"
        Private Const WIZARD_WELCOME As String = "StrataFrame: Welcome and Setup Pages"
        Private Const WIZARD_PROGRESS As String = "StrataFrame: Progress Indicator"

#Region " Delegates "

        ''' <summary>
        ''' The Deleg_ delegates have the same signatures as the public handler types in the Events
        ''' region. RaiseBackClicked, RaiseNextClicked and RaisePageActivated pass them to
        ''' Control.Invoke when a call has to be moved onto the UI thread.
        ''' </summary>
        Public Delegate Sub Deleg_BackClicked(ByVal e As NextBackEventArgs)

        Public Delegate Sub Deleg_NextClicked(ByVal e As NextBackEventArgs)

        Public Delegate Sub Deleg_PageActivated(ByVal e As PageEventArgs)

#End Region

#Region " Private Members "

        Private _Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardPage))

        Private _DisplayStyle As WizardPageDisplayStyle = WizardPageDisplayStyle.DefaultValue
        Private _HeaderTitle As String = ""
        Private _HeaderTitleLocalizationKey As String = ""
        Private _HeaderDetailText As String = ""
        Private _HeaderDetailTextLocalizationKey As String = ""
        Private _HeaderImage As Image = Nothing
        Private _BackgroundStyle As WizardPageBackgroundStyle = WizardPageBackgroundStyle.Gradient
        ''' <summary>
        ''' These default gradient colors come from ProfessionalColors.
        ''' ShouldSerializeGradientBegin/End and ResetGradientBegin/End compare against these same
        ''' values and restore them. The constructor may replace them through VerifyGradientColors.
        ''' </summary>
        Private _GradientBegin As Color = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin
        Private _GradientEnd As Color = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd
        Private _GradientDirection As System.Drawing.Drawing2D.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Private _NavigationType As WizardPageNavigationType = WizardPageNavigationType.DefaultValue
        Private _PageDescription As String = "(No Description Given)"
        Private _WatermarkImage As Image = Nothing
        ''' <summary>
        ''' The WatermarkOpacityPercent setter keeps this within 0..100. DrawWatermark divides it by
        ''' 100 to get the alpha factor of the color matrix.
        ''' </summary>
        Private _WatermarkOpacityPercent As Integer = 50
        Private _WatermarkAlignment As ContentAlignment = ContentAlignment.BottomRight
        Private _WatermarkImageOffset As Integer = 5
        Private _DrawWatermarkWithinLeftArea As Boolean = False
        Private _PageType As WizardPageType = WizardPageType.DefaultValue
        ''' <summary>
        ''' This is the default left-area image. DrawWelcomePageAdornments reads its Width and
        ''' Height, so a WelcomePage needs it to be non-Nothing.
        ''' </summary>
        Private _WelcomePageImage As System.Drawing.Image = My.Resources.Default_Wizard_Welcome
        Private _SeparatorGradientBegin As Color = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientBegin
        Private _SeparatorGradientEnd As Color = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientEnd
        ''' <summary>
        ''' Width in pixels of the left area for WelcomePage and SetupPage. The separator starts at
        ''' this x. For those page types the gradient background starts at this value plus
        ''' SeparatorWidth.
        ''' </summary>
        Private _LeftAreaWidth As Integer = 160
        Private _SeparatorWidth As Integer = 3
        Private _AllowProgressIndicator As Boolean = True
        Private _ProgressIndicatorItemKey As String = ""
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.UseParentForm
        Private _RenderAsSolidBackground As Boolean = False

        ''' <summary>
        ''' Each flag records whether its color still equalled the ProfessionalColors default when
        ''' the constructor ran. They are written only in the constructor and read only in
        ''' WizardPage_SystemColorsChanged. There they decide which colors are reloaded from the
        ''' system.
        ''' </summary>
        Private _GradientBeginIsDefault As Boolean = True
        Private _GradientEndIsDefault As Boolean = True
        Private _SeparatorGradientBeginIsDefault As Boolean = True
        Private _SeparatorGradientEndIsDefault As Boolean = True


        ''' <summary>
        ''' Both objects are reused for every watermark draw. A new ColorMatrix is the identity
        ''' matrix, so setting only Matrix33 scales alpha and leaves the red, green and blue
        ''' channels unchanged.
        ''' </summary>
        Private _ImageAttr As System.Drawing.Imaging.ImageAttributes = New System.Drawing.Imaging.ImageAttributes
        Private _Matrix As System.Drawing.Imaging.ColorMatrix = New System.Drawing.Imaging.ColorMatrix
        ''' <summary>
        ''' Run-time rendering of the whole page, copied to the screen by OnPaint. RedrawBackground
        ''' and WizardPage_SystemColorsChanged replace it with a new bitmap of the current size.
        ''' RedrawControl draws over the existing one in place.
        ''' </summary>
        Private _BufferedImage As System.Drawing.Image
        ''' <summary>
        ''' Set in WizardPage_Load. Until then, at run time, RedrawControl does nothing and
        ''' RedrawBackground(True) does not build the buffer.
        ''' </summary>
        Private _PageLoaded As Boolean = False
        ''' <summary>
        ''' Evaluated once, when the instance is constructed. UpdateColorsForVista changes colors
        ''' only when this is True.
        ''' </summary>
        Private _isVista As Boolean = UIBasics.IsVista()

        'The following properties will be used for drawing and will be used to store
        'any alterations I need to make to the standard drawing properties when
        'dealing with theme property overrides.
        Private _DrawGradientBegin As Color
        Private _DrawGradientEnd As Color
        Private _DrawGradientDirection As System.Drawing.Drawing2D.LinearGradientMode
        Private _DrawSetupPageAdornmentBackColor As Color
        Private _DrawSetupPageAdornmentRadialColors As Color()
        Private _DrawSeparatorGradientBegin As Color
        Private _DrawSeparatorGradientEnd As Color
        ''' <summary>
        ''' Starts equal to the SeparatorWidth default. SetDrawingProperties overwrites it on every
        ''' DrawPage, and an active theme may replace it again when ThemeSupport is UseParentForm.
        ''' </summary>
        Private _DrawSeparatorWidth As Integer = 3

#End Region

#Region " Constructor "

        Public Sub New()
            MyBase.New()

            'Initialize the component
            InitializeComponent()
            ' The flags are captured after InitializeComponent and before VerifyGradientColors.
            ' VerifyGradientColors can swap the ProfessionalColors defaults for fixed colors.
            ' After that swap the ShouldSerialize checks would report the colors as changed, and
            ' the flags would be wrong.
            _GradientBeginIsDefault = Not (ShouldSerializeGradientBegin())
            _GradientEndIsDefault = Not (ShouldSerializeGradientEnd())
            _SeparatorGradientBeginIsDefault = Not (ShouldSerializeSeparatorGradientBegin())
            _SeparatorGradientEndIsDefault = Not (ShouldSerializeSeparatorGradientEnd())
            VerifyGradientColors()
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Browsable(False) and Hidden keep Dock out of the property grid and out of
        ''' designer-generated code for this page.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property Dock() As DockStyle
            Get
                Return MyBase.Dock
            End Get
            Set(ByVal value As DockStyle)
                MyBase.Dock = value
                ' Undocked, Mono puts back the bounds the page had before it was docked without
                ' moving its window, so a later move to those bounds would be skipped; reading the
                ' window's bounds back keeps the two in step.
                If value = DockStyle.None AndAlso IsHandleCreated Then UpdateBounds()
            End Set
        End Property

#End Region

#Region " Public Properties "

        <Category(WIZARD_THEMES), _
         Description("Determines if the page will be rendered as a solid background and ignore the gradient properties altogether.  This property will pull from Themes if an active Theme is selected, otherwise the BaseBackground color property is used for the solid color."), _
         DefaultValue(False)> _
        Public Property RenderAsSolidBackground() As Boolean
            Get
                Return _RenderAsSolidBackground
            End Get
            Set(ByVal value As Boolean)
                _RenderAsSolidBackground = value
                ' RedrawControl(True) redraws the existing buffer at run time once the page has
                ' loaded. In the designer it only invalidates, because OnPaint draws the page
                ' directly there. Most appearance setters below follow the same pattern.
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' There is no DefaultValue attribute here. ShouldSerializeThemeSupport and
        ''' ResetThemeSupport supply the UseParentForm default instead, and the same applies to the
        ''' other properties below that lack the attribute.
        ''' </summary>
        <Category(WIZARD_THEMES), _
         Description("Determines how the control will support the application theme.")> _
        Public Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal value As ApplicationThemeSupport)
                ' ThemeSupport decides three ways in SetThemeProperties. DoNotUseTheme ignores the
                ' theme. UseParentForm takes every theme value. Any other value takes the theme
                ' colors but keeps this page's GradientDirection and SeparatorWidth.
                _ThemeSupport = value
                RedrawControl(True)
            End Set
        End Property

        <Category(WIZARD_PROGRESS), _
        Description("The item key that will be used to set the progress indicator status on the wizard control.  Leave this property blank for the wizard control to automatically step in a top down sequence."), _
        DefaultValue("")> _
        Public Property ProgressIndicatorItemKey() As String
            Get
                Return _ProgressIndicatorItemKey
            End Get
            Set(ByVal value As String)
                ' Only stored; nothing in this class's drawing reads it, so no redraw follows.
                _ProgressIndicatorItemKey = value
            End Set
        End Property

        <Category(WIZARD_PROGRESS), _
        Description("Determines whether a progress indicator will be shown on this form when being auto-managed by the Wizard Control.  Setting this property to false will prevent the indicator from appearing on this page."), _
        DefaultValue(True)> _
        Public Property AllowProgressIndicator() As Boolean
            Get
                Return _AllowProgressIndicator
            End Get
            Set(ByVal value As Boolean)
                ' Only stored; the drawing code here does not use it.
                _AllowProgressIndicator = value
            End Set
        End Property

        <Category(WIZARD_WATERMARK), _
                 DefaultValue(False), _
                 Description("When True, the watermark will be draw within the bounds of the left area.  This setting is only used when the PageType is set to WelcomePage or SetupPage.")> _
        Public Property DrawWatermarkWithinLeftArea() As Boolean
            Get
                Return _DrawWatermarkWithinLeftArea
            End Get
            Set(ByVal value As Boolean)
                ' Only WelcomePage and SetupPage are affected, since DrawWatermark checks the page
                ' type before narrowing its area. The redraw runs for every page type all the
                ' same.
                _DrawWatermarkWithinLeftArea = value
                RedrawControl(True)
            End Set
        End Property

        <Category(WIZARD_WELCOME), _
         Description("The width of the separator line that divides the page into two distinct sides.  This setting is only used when the PageType is set to WelcomePage or SetupPage."), _
         DefaultValue(3)> _
        Public Property SeparatorWidth() As Integer
            Get
                Return _SeparatorWidth
            End Get
            Set(ByVal value As Integer)
                ' A value of 0 leaves no visible separator. DrawPageSeparator fills a rectangle of
                ' this width, while its brush is built at least 1 pixel wide.
                _SeparatorWidth = value
                RedrawControl(True)
            End Set
        End Property

        <Category(WIZARD_WELCOME), _
        Description("This setting is only used when the PageType is set to WelcomePage or SetupPage.  This property indicates the width of that area."), _
        DefaultValue(160)> _
        Public Property LeftAreaWidth() As Integer
            Get
                Return _LeftAreaWidth
            End Get
            Set(ByVal value As Integer)
                ' This width is used by the setup-page fill and ellipse, the welcome-page tiling,
                ' the separator position and the gradient offset. It also sets the watermark area
                ' when DrawWatermarkWithinLeftArea is True.
                _LeftAreaWidth = value
                RedrawControl(True)
            End Set
        End Property

        <Category(WIZARD_WELCOME), _
        Description("The ending gradient color used for the area separator.")> _
        Public Property SeparatorGradientEnd() As Color
            Get
                Return _SeparatorGradientEnd
            End Get
            Set(ByVal value As Color)
                ' DrawPageSeparator puts this color at the vertical middle of the separator, with
                ' SeparatorGradientBegin at both the top and the bottom.
                _SeparatorGradientEnd = value
                RedrawControl(True)
            End Set
        End Property

        <Category(WIZARD_WELCOME), _
        Description("The beginning gradient color used for the area separator.")> _
        Public Property SeparatorGradientBegin() As Color
            Get
                Return _SeparatorGradientBegin
            End Get
            Set(ByVal value As Color)
                _SeparatorGradientBegin = value
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' Hidden from serialization, so the designer does not write an image chosen there into the
        ''' form's code. A reloaded page starts again from the default resource image.
        ''' </summary>
        <Category(WIZARD_WELCOME), _
        Description("The image that will be displayed on the left side of the control when rendering a welcome page."), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property WelcomePageImage() As Image
            Get
                Return _WelcomePageImage
            End Get
            Set(ByVal value As Image)
                _WelcomePageImage = value
                RedrawControl(True)
            End Set
        End Property

        <Category(WIZARD_PAGE), _
        Description("Determines the format of the page and how the page will be rendered.")> _
        Public Property PageType() As WizardPageType
            Get
                Return _PageType
            End Get
            Set(ByVal Value As WizardPageType)

                ' DrawPage chooses its adornments from this value. DrawGradientBackground starts
                ' the gradient after the left area for any value other than DefaultValue.
                _PageType = Value
                RedrawControl(True)

            End Set
        End Property

        <Category(WIZARD_WATERMARK), _
         Description("The position on the page where the watermark will appear."), _
         Editor(GetType(ContentAlignmentEditor), GetType(UITypeEditor))> _
        Public Property WatermarkAlignment() As ContentAlignment
            Get
                Return _WatermarkAlignment
            End Get
            Set(ByVal Value As ContentAlignment)

                ' DrawWatermark handles all nine ContentAlignment values. The center alignments
                ' ignore WatermarkImageOffset on the axis where they center.
                _WatermarkAlignment = Value
                RedrawControl(True)

            End Set
        End Property

        <Category(WIZARD_WATERMARK), _
         Description("The offset of the watermark when drawn on the page.  This is basically the pixel buffer from the sides of the control."), _
         DefaultValue(5)> _
        Public Property WatermarkImageOffset() As Integer
            Get
                Return _WatermarkImageOffset
            End Get
            Set(ByVal Value As Integer)

                ' Distance in pixels between the watermark and the area edges for the edge
                ' alignments. A negative value pushes the image partly past that edge.
                _WatermarkImageOffset = Value
                RedrawControl(True)

            End Set
        End Property

        <Category(WIZARD_WATERMARK), _
         Description("The transparency percentage of the watermark drawn on the page.  The only valid values for this property are 0 to 100."), _
         DefaultValue(50)> _
        Public Property WatermarkOpacityPercent() As Integer
            Get
                Return _WatermarkOpacityPercent
            End Get
            Set(ByVal Value As Integer)

                ' Values outside 0..100 are dropped silently. The field and the page stay as they
                ' were, and no exception is raised.
                If Value >= 0 AndAlso Value <= 100 Then
                    _WatermarkOpacityPercent = Value
                    RedrawControl(True)
                End If

            End Set
        End Property

        <Category(WIZARD_WATERMARK), _
         Description("The watermark image that will appear on the page.")> _
        Public Property WatermarkImage() As Image
            Get
                Return _WatermarkImage
            End Get
            Set(ByVal Value As Image)

                ' Nothing turns the watermark off, because DrawPage calls DrawWatermark only when
                ' the image is not Nothing.
                _WatermarkImage = Value
                RedrawControl(True)

            End Set
        End Property

        <Category(WIZARD_PAGE), _
         Description("This is for identification purposes only and will not appear anywhere on the control.  This value will be used when identifying pages through the wizard control designers."), _
         DefaultValue("(No Description Given)")> _
        Public Property PageDescription() As String
            Get
                Return _PageDescription
            End Get
            Set(ByVal Value As String)
                ' Only stored; no drawing uses it.
                _PageDescription = Value
            End Set
        End Property

        <Category(WIZARD_PAGE), _
         Description("Determines how the navigation buttons will behave for this page.  This setting will allow the developer to force a page as a ""Finish"" page which will allow multiple direction paths in a wizard.")> _
        Public Property NavigationType() As WizardPageNavigationType
            Get
                Return _NavigationType
            End Get
            Set(ByVal Value As WizardPageNavigationType)

                _NavigationType = Value

                ' At run time with a wizard parent, SetFooter runs after the new value is stored.
                ' Wizard is a DirectCast of Parent, so it is Nothing when the page has no parent.
                If Not (DesignMode) AndAlso Not (Wizard Is Nothing) Then
                    Wizard.SetFooter()
                End If

            End Set
        End Property

        <Category(WIZARD_PAGE), _
        Description("The direction the gradient will flow.  This is only used when the BackgroundStyle is set to Gradient.")> _
        Public Property GradientDirection() As System.Drawing.Drawing2D.LinearGradientMode
            Get
                Return _GradientDirection
            End Get
            Set(ByVal Value As System.Drawing.Drawing2D.LinearGradientMode)
                _GradientDirection = Value

                'If we are currently using a gradient as the background style, redraw the control
                If (_BackgroundStyle = WizardPageBackgroundStyle.Gradient) Then
                    ' The gradient color and direction setters redraw only while BackgroundStyle
                    ' is Gradient. With another style the value is kept, and it appears at the
                    ' next full render once the style is Gradient again.
                    RedrawControl(True)
                End If
            End Set
        End Property

        <Category(WIZARD_PAGE), _
        Description("The ending color used when drawing the gradient background.  This is only used when the BackgroundStyle is set to Gradient.")> _
        Public Property GradientEnd() As Color
            Get
                Return _GradientEnd
            End Get
            Set(ByVal Value As Color)
                _GradientEnd = Value
                'If we are currently using a gradient as the background style, redraw the control
                If (_BackgroundStyle = WizardPageBackgroundStyle.Gradient) Then
                    RedrawControl(True)
                End If
            End Set
        End Property

        <Category(WIZARD_PAGE), _
        Description("The beginning color used when drawing the gradient background.  This is only used when the BackgroundStyle is set to Gradient.")> _
        Public Property GradientBegin() As Color
            Get
                Return _GradientBegin
            End Get
            Set(ByVal Value As Color)
                _GradientBegin = Value
                'If we are currently using a gradient as the background style, redraw the control
                If (_BackgroundStyle = WizardPageBackgroundStyle.Gradient) Then
                    RedrawControl(True)
                End If
            End Set
        End Property

        <Category(WIZARD_PAGE), _
        Description("The style that will be used when drawing the background of the page.")> _
        Public Property BackgroundStyle() As WizardPageBackgroundStyle
            Get
                Return _BackgroundStyle
            End Get
            Set(ByVal Value As WizardPageBackgroundStyle)

                _BackgroundStyle = Value
                ' The page's own buffer is redrawn before the parent is refreshed, so the parent's
                ' repaint already meets the new page image.
                RedrawControl(True)

                'Forces the Wizard parent (if this is really a child page) to refresh itself to process the SafeBackroung theme setting
                If TypeOf Me.Parent Is WizardControl Then
                    Me.Parent.Refresh()
                End If

            End Set
        End Property

        <Category(WIZARD_HEADER), _
        Description("The image that will appear in the header of the wizard control.  Leave blank to use the default image from the wizard control.")> _
        Public Property HeaderImage() As Image
            Get
                Return _HeaderImage
            End Get
            Set(ByVal Value As Image)
                _HeaderImage = Value

                ' Without a WizardControl parent the header properties only store the value. With
                ' one, the wizard is asked to refresh the matching part of its header.
                If (IsParentWiardControl()) Then
                    CType(Me.Parent, WizardControl).SetHeaderImage()
                End If

            End Set
        End Property

        <Category(WIZARD_HEADER), _
         Description("The title that will appear in the header of the wizard control.  Leave blank to use the default title from the wizard control."), _
         DefaultValue("")> _
        Public Property HeaderTitle() As String
            Get
                Return _HeaderTitle
            End Get
            Set(ByVal Value As String)
                _HeaderTitle = Value

                If (IsParentWiardControl()) Then
                    CType(Me.Parent, WizardControl).SetHeaderTitle()
                End If

            End Set
        End Property

        <Category(WIZARD_HEADER), _
         Description("The detail text description that will appear in the header of the wizard control when this page is active.  Leave blank for the default value to be used."), _
         DefaultValue("")> _
        Public Property HeaderDetailText() As String
            Get
                Return _HeaderDetailText
            End Get
            Set(ByVal Value As String)
                _HeaderDetailText = Value
                If (IsParentWiardControl()) Then
                    CType(Me.Parent, WizardControl).SetHeaderDetailText()
                End If
            End Set
        End Property

        <Category(WIZARD_PAGE), _
    Description("Determines how the page will display within the wizard control.")> _
        Public Property DisplayStyle() As WizardPageDisplayStyle
            Get
                Return _DisplayStyle
            End Get
            Set(ByVal Value As WizardPageDisplayStyle)

                _DisplayStyle = Value

                ' The wizard updates header visibility first and then repositions this page.
                ' ResetDisplayStyle uses the same order.
                If (IsParentWiardControl()) Then
                    CType(Me.Parent, WizardControl).SetHeaderVisibility()
                    CType(Me.Parent, WizardControl).PositionPage(Me)
                End If

            End Set
        End Property

        <[ReadOnly](True), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DisplayName() As String
            Get
                ' Site is only set while the component is sited, as in a designer. On an unsited
                ' page, reading Site.Name throws a NullReferenceException.
                Return Me.Site.Name
            End Get
        End Property


#End Region

#Region " Internal Properties "

        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Wizard() As WizardControl
            Get
                ' DirectCast gives Nothing when Parent is Nothing and throws an
                ' InvalidCastException for a parent of another type. IsParentWiardControl is the
                ' check to make first where the parent may differ.
                Return DirectCast(Me.Parent, WizardControl)
            End Get
        End Property

#End Region

#Region " Protected Overrides "

        Protected Overrides Sub InitializeObject()
            MyBase.InitializeObject()
            ' Localization is applied only after the base initialization has finished.
            Localization.SetLocalizationOnControl(Me)
        End Sub

#End Region

#Region " Events "

        ''' <summary>
        ''' Public handler types for the three navigation events. Their signatures match the Deleg_
        ''' delegates declared at the top.
        ''' </summary>
        Public Delegate Sub PageActivatedEventHandler(ByVal e As PageEventArgs)

        <Category("StrataFrame: Events"), _
         Description("This event is raised when a page is activated within the wizard control.  This occurs after immediately after the page has been made visible.")> _
        Public Event PageActivated As PageActivatedEventHandler


        Public Delegate Sub NextClickedEventHandler(ByVal e As NextBackEventArgs)

        <Category("StrataFrame: Events"), _
         Description("Raised when the next button is clicked.  Navigation sequence and cancellations can be performed in this event.")> _
        Public Event NextClicked As NextClickedEventHandler

        Public Delegate Sub BackClickedEventHandler(ByVal e As NextBackEventArgs)

        <Category("StrataFrame: Events"), _
         Description("Raised when the back button is clicked.  Navigation sequence and cancellations can be performed in this event.")> _
        Public Event BackClicked As BackClickedEventHandler

#End Region

#Region " Private Event Methods "

        ''' <summary>
        ''' Raised again from the parent form's FormClosed, which WizardPage_Load connects through
        ''' OnParentFormClosed.
        ''' </summary>
        Public Event ParentFormClosed As System.Windows.Forms.FormClosedEventHandler

        Private Sub InvokeNextClicked(ByVal e As NextBackEventArgs)
            ' RaiseEvent does nothing when no handler is attached, so the Raise methods can be
            ' called whether or not a page subscribes.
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

#End Region

#Region " Internal Event Methods "

        Friend Sub RaiseNextClicked(ByVal e As NextBackEventArgs)

            ' From a non-UI thread the call is marshalled with Control.Invoke, which blocks until
            ' the handlers finish. Any change the handlers make to e is therefore visible to the
            ' caller when this returns.
            If (Me.InvokeRequired) Then
                Me.Invoke(New Deleg_NextClicked(AddressOf Me.InvokeNextClicked), e)
            Else
                Me.InvokeNextClicked(e)
            End If

        End Sub

        Friend Sub RaisePageActivated(ByVal e As PageEventArgs)

            If (Me.InvokeRequired) Then
                ' Same marshalling as RaiseNextClicked, so PageActivated handlers always run on
                ' the page's UI thread.
                Me.Invoke(New Deleg_PageActivated(AddressOf Me.InvokePageActivated), e)
            Else
                Me.InvokePageActivated(e)
            End If

        End Sub

        Friend Sub RaiseBackClicked(ByVal e As NextBackEventArgs)

            If (Me.InvokeRequired) Then
                Me.Invoke(New Deleg_BackClicked(AddressOf Me.InvokeBackClicked), e)
            Else
                Me.InvokeBackClicked(e)
            End If

        End Sub

        ''' <summary>
        ''' Connected to the parent form's FormClosed in WizardPage_Load. It passes the form as
        ''' sender, together with the original arguments, to ParentFormClosed handlers on the UI
        ''' thread.
        ''' </summary>
        Friend Sub OnParentFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

            If (Me.InvokeRequired) Then
                Me.Invoke(New System.Windows.Forms.FormClosedEventHandler(AddressOf Me.InvokeParentFormClosed), sender, e)
            Else
                Me.InvokeParentFormClosed(sender, e)
            End If

        End Sub

#End Region

#Region " Serialization Helper Methods "

        ' Local property reset and serialization helper functions
        Private Function ShouldSerializeThemeSupport() As Boolean
            ' Windows Forms designers find ShouldSerializeX and ResetX methods by name through
            ' reflection, even when they are private. They decide whether X is written to designer
            ' code and what Reset does in the property grid.
            Return (_ThemeSupport <> ApplicationThemeSupport.UseParentForm)
        End Function

        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.UseParentForm
            ' The Reset methods invalidate directly. In the designer OnPaint renders through
            ' DrawPage on every paint, so invalidating is enough to show the restored value there.
            Me.Invalidate()
        End Sub


        Private Function ShouldSerializeSeparatorGradientEnd() As Boolean
            ' This compares with the live ProfessionalColors value, so a change of system colors
            ' can change which separator colors count as default.
            Return (_SeparatorGradientEnd <> ProfessionalColors.OverflowButtonGradientEnd)
        End Function

        Private Sub ResetSeparatorGradientEnd()
            _SeparatorGradientEnd = ProfessionalColors.OverflowButtonGradientEnd
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeSeparatorGradientBegin() As Boolean
            Return (_SeparatorGradientBegin <> ProfessionalColors.OverflowButtonGradientBegin)
        End Function

        Private Sub ResetSeparatorGradientBegin()
            _SeparatorGradientBegin = ProfessionalColors.OverflowButtonGradientBegin
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializePageType() As Boolean
            Return _PageType <> WizardPageType.DefaultValue
        End Function
        Private Sub ResetPageType()
            _PageType = WizardPageType.DefaultValue
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeWatermarkImageOffset() As Boolean
            ' The literals here (5, BottomRight, 50) mirror the field initializers and
            ' DefaultValue attributes, and they have to be changed together with them.
            Return _WatermarkImageOffset <> 5
        End Function
        Private Sub ResetWatermarkImageOffset()
            _WatermarkImageOffset = 5
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeWatermarkAlignment() As Boolean
            Return _WatermarkAlignment <> ContentAlignment.BottomRight
        End Function
        Private Sub ResetWatermarkAlignment()
            _WatermarkAlignment = ContentAlignment.BottomRight
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeWatermarkOpacityPercent() As Boolean
            Return _WatermarkOpacityPercent <> 50
        End Function
        Private Sub ResetWatermarkOpacityPercent()
            _WatermarkOpacityPercent = 50
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeWatermarkImage() As Boolean
            ' Any assigned image is serialized; resetting clears it, which also stops the
            ' watermark from being drawn.
            Return Not _WatermarkImage Is Nothing
        End Function
        Private Sub ResetWatermarkImage()
            _WatermarkImage = Nothing
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeNavigationType() As Boolean
            Return _NavigationType <> WizardPageNavigationType.DefaultValue
        End Function
        Private Sub ResetNavigationType()
            _NavigationType = WizardPageNavigationType.DefaultValue
        End Sub

        ''' <summary>
        ''' The constructor, VerifyGradientColors and UpdateColorsForVista also use this to test
        ''' whether GradientBegin still holds the ProfessionalColors default.
        ''' </summary>
        Private Function ShouldSerializeGradientBegin() As Boolean
            Return _GradientBegin <> System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin
        End Function

        Private Sub ResetGradientBegin()
            _GradientBegin = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin
            ' Like the GradientBegin setter, this only invalidates while BackgroundStyle is
            ' Gradient.
            If (_BackgroundStyle = WizardPageBackgroundStyle.Gradient) Then
                Me.Invalidate()
            End If
        End Sub

        Private Function ShouldSerializeGradientEnd() As Boolean
            Return _GradientEnd <> System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd
        End Function

        Private Sub ResetGradientEnd()
            _GradientEnd = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd
            If (_BackgroundStyle = WizardPageBackgroundStyle.Gradient) Then
                Me.Invalidate()
            End If
        End Sub

        Private Function ShouldSerializeGradientDirection() As Boolean
            Return _GradientDirection <> System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        End Function

        Private Sub ResetGradientDirection()
            _GradientDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
            If (_BackgroundStyle = WizardPageBackgroundStyle.Gradient) Then
                Me.Invalidate()
            End If
        End Sub

        Private Function ShouldSerializeBackgroundStyle() As Boolean
            ' Gradient is the default style, matching the _BackgroundStyle field initializer.
            Return _BackgroundStyle <> WizardPageBackgroundStyle.Gradient
        End Function
        Private Sub ResetBackgroundStyle()
            _BackgroundStyle = WizardPageBackgroundStyle.Gradient
            Me.Invalidate()

            'Forces the Wizard parent (if this is really a child page) to refresh itself to process the SafeBackroung theme setting
            If TypeOf Me.Parent Is WizardControl Then
                Me.Parent.Refresh()
            End If

        End Sub

        Private Function ShouldSerializeHeaderImage() As Boolean
            Return Not _HeaderImage Is Nothing
        End Function
        Private Sub ResetHeaderImage()
            ' This clears the page's own image. With a wizard parent, SetHeaderImage then lets the
            ' wizard show its own header image.
            _HeaderImage = Nothing

            If (IsParentWiardControl()) Then
                CType(Me.Parent, WizardControl).SetHeaderImage()
            End If

        End Sub

        Private Function ShouldSerializeDisplayStyle() As Boolean
            Return (_DisplayStyle <> WizardPageDisplayStyle.DefaultValue)
        End Function
        Private Sub ResetDisplayStyle()
            _DisplayStyle = WizardPageDisplayStyle.DefaultValue

            If (IsParentWiardControl()) Then
                CType(Me.Parent, WizardControl).SetHeaderVisibility()
                CType(Me.Parent, WizardControl).PositionPage(Me)
            End If

        End Sub

#End Region

#Region " UI Helper Methods "

        ''' <summary>
        ''' The match is by inheritance, so a class derived from WizardControl also matches.
        ''' </summary>
        Private Function IsParentWiardControl() As Boolean

            Dim _Result As Boolean = False

            'Check whether the parent of this page is a wizard control
            If TypeOf Me.Parent Is WizardControl Then
                _Result = True
            End If

            Return _Result

        End Function

#End Region

#Region " Public Methods "

        Public Function Clone() As WizardPage
            ' MemberwiseClone makes a shallow copy. Reference fields such as the images,
            ' _BufferedImage, _ImageAttr, _Matrix and the event handler lists are shared with the
            ' original, not duplicated.
            Return DirectCast(Me.MemberwiseClone(), WizardPage)
        End Function

#End Region

#Region " Private UI Helper Routines "

        ''' <summary>
        ''' SetThemeProperties calls this first on every DrawPage. Every _Draw field therefore
        ''' starts from this page's own property values before any theme or Vista override is
        ''' applied.
        ''' </summary>
        Private Sub SetDrawingProperties()

            'Set the drawing properties using the property values.  Normally, these values will be 
            'overridden by the theme support. This guarnatees we have base settings for all properties.
            _DrawGradientBegin = _GradientBegin
            _DrawGradientEnd = _GradientEnd
            _DrawGradientDirection = _GradientDirection

            'Determine the setup page adornment colors from the visual styles information
            If (System.Windows.Forms.VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic")) Then
                ' The adornment colors depend on the current visual style color scheme: Metallic
                ' and Homestead get their own caption colors. Each array holds three colors to
                ' match the three blend positions in DrawSetupPageAdornments, with alpha rising 0,
                ' 50, 100 from the ellipse edge toward its center point.
                _DrawSetupPageAdornmentBackColor = System.Drawing.SystemColors.InactiveCaptionText
                _DrawSetupPageAdornmentRadialColors = New Color() { _
                        System.Drawing.Color.FromArgb(0, System.Drawing.SystemColors.InactiveCaptionText), _
                        System.Drawing.Color.FromArgb(50, System.Drawing.SystemColors.InactiveCaptionText), _
                        System.Drawing.Color.FromArgb(100, System.Drawing.SystemColors.InactiveCaption)}
            ElseIf (System.Windows.Forms.VisualStyles.VisualStyleInformation.ColorScheme.Equals("Homestead", StringComparison.OrdinalIgnoreCase)) Then
                _DrawSetupPageAdornmentBackColor = System.Drawing.SystemColors.ActiveCaption
                _DrawSetupPageAdornmentRadialColors = New Color() { _
                        System.Drawing.Color.FromArgb(0, System.Drawing.SystemColors.ActiveCaption), _
                        System.Drawing.Color.FromArgb(50, System.Drawing.SystemColors.ActiveCaption), _
                        System.Drawing.Color.FromArgb(100, System.Drawing.SystemColors.InactiveCaptionText)}
            Else
                ' Any scheme other than Metallic or Homestead uses InactiveCaption as the back
                ' color and fades toward InactiveCaptionText.
                _DrawSetupPageAdornmentBackColor = System.Drawing.SystemColors.InactiveCaption
                _DrawSetupPageAdornmentRadialColors = New Color() { _
                        System.Drawing.Color.FromArgb(0, System.Drawing.SystemColors.InactiveCaption), _
                        System.Drawing.Color.FromArgb(50, System.Drawing.SystemColors.InactiveCaption), _
                        System.Drawing.Color.FromArgb(100, System.Drawing.SystemColors.InactiveCaptionText)}
            End If

            _DrawSeparatorGradientBegin = _SeparatorGradientBegin
            _DrawSeparatorGradientEnd = _SeparatorGradientEnd

            ' The separator colors and width come straight from the properties.
            ' VerifyGradientColors may already have replaced the stored colors.
            _DrawSeparatorWidth = _SeparatorWidth

        End Sub

        ''' <summary>
        ''' Resolves the _Draw fields in three layers: the property values, then the application
        ''' theme, then the Vista adjustments.
        ''' </summary>
        Private Sub SetThemeProperties()

            'Set the drawing properties with their default values
            SetDrawingProperties()

            'Check to see if themes are disabled
            If (_ThemeSupport = ApplicationThemeSupport.DoNotUseTheme) OrElse (ApplicationTheme.Theme = ApplicationThemeName.None) OrElse _
            (Not (Me.DesignMode) AndAlso Not (Me.Wizard Is Nothing) AndAlso Me.Wizard.ThemeSupport = ApplicationThemeSupport.DoNotUseTheme) Then
                ' This branch is reached when the page opts out of themes, when no application
                ' theme is active, or when, at run time, the parent wizard opts out. Only the
                ' Vista adjustment is then laid over the property values.
                UpdateColorsForVista()
                Return
            End If

            'Themes are enabled
            'Get the theme settings and store the values into the draw properties
            _DrawGradientBegin = ApplicationTheme.ThemeProperties.WizardPageGradientBegin
            ' With a theme active, these colors replace the page's own properties for every
            ' ThemeSupport value except DoNotUseTheme.
            _DrawGradientEnd = ApplicationTheme.ThemeProperties.WizardPageGradientEnd
            _DrawSetupPageAdornmentBackColor = ApplicationTheme.ThemeProperties.WizardPageSetupPageAdornmentBackColor
            _DrawSetupPageAdornmentRadialColors = ApplicationTheme.ThemeProperties.WizardPageSetupPageAdornmentRadialColors
            _DrawSeparatorGradientBegin = ApplicationTheme.ThemeProperties.WizardPageSeparatorGradientBegin
            _DrawSeparatorGradientEnd = ApplicationTheme.ThemeProperties.WizardPageSeparatorGradientEnd

            'To honor theme overriding, check the ThemeSupport property of the Wizard Page object
            If (_ThemeSupport = ApplicationThemeSupport.UseParentForm) Then
                'Redraw this page using the draw properties used by the parent
                _DrawGradientDirection = ApplicationTheme.ThemeProperties.WizardPageGradientDirection
                ' Direction and separator width follow the theme only for UseParentForm. Any other
                ' enabled setting keeps the page's own GradientDirection and SeparatorWidth.
                _DrawSeparatorWidth = ApplicationTheme.ThemeProperties.WizardPageSeparatorWidth
            End If

            If ApplicationTheme.Theme = ApplicationThemeName.VistaAero OrElse ApplicationTheme.Theme = ApplicationThemeName.VistaClassic Then
                ' Only the two Vista themes get the Vista adjustment. Other active themes keep the
                ' theme colors just assigned.
                UpdateColorsForVista()
            End If

        End Sub

        Private Sub RedrawControl(ByVal ForcePageRedrawAtRunTime As Boolean)

            If (Me.DesignMode) Then
                'At design time, the images are scaled as needed for each separate drawing.  Therefore, we can redraw at that point.
                Me.Invalidate()
            Else
                ' At run time nothing happens before Load. After Load, a False argument makes the
                ' call a no-op.
                If (_PageLoaded) Then
                    'At run time, the images should be scaled at load time so the form does not flicker.  Therefore, if something changes at run
                    'time, the draw would potentially cause scaling from the original image again. So, only force redraw if desired.
                    If (ForcePageRedrawAtRunTime) AndAlso Not (Me.Disposing) AndAlso Not (_BufferedImage Is Nothing) Then
                        ' This draws into the existing buffer and then invalidates the page, so
                        ' the change shows at once.
                        Using _Gfx As Graphics = Graphics.FromImage(_BufferedImage)
                            ' DrawPage renders into its own temporary bitmap the size of the page
                            ' and copies that onto this buffer. A buffer whose size no longer
                            ' matches the page is replaced by RedrawBackground from the Resize
                            ' handler, not here.
                            DrawPage(_Gfx)
                        End Using
                        Me.Invalidate()
                    End If
                End If
            End If

        End Sub

#End Region

#Region " Private Draw Routines "

        ''' <summary>
        ''' Expects _WatermarkImage to be non-Nothing; DrawPage checks this before calling. With
        ''' WatermarkOpacityPercent 50, Matrix33 becomes 0.5, so each watermark pixel is drawn at
        ''' half its own alpha; 0 hides it and 100 leaves it unchanged.
        ''' </summary>
        Private Sub DrawWatermark(ByVal DrawObj As System.Drawing.Graphics)

            Dim _Left As Integer
            Dim _Top As Integer
            Dim _AreaBounds As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)

            ' The area is the whole page. A WelcomePage or SetupPage that keeps the watermark
            ' within the left area narrows it to LeftAreaWidth, still starting at (0,0).
            If (_PageType = WizardPageType.WelcomePage OrElse _PageType = WizardPageType.SetupPage) Then
                If (_DrawWatermarkWithinLeftArea = True) Then
                    _AreaBounds = New Rectangle(0, 0, _LeftAreaWidth, Me.Height)
                End If
            End If

            'Set the opacity percentage as a decimal choice in the third row, third column of the matrix.
            'For the opacity to work, you must redraw the ImageAttr with the matrix set.
            _Matrix.Matrix33 = CSng(_WatermarkOpacityPercent / 100)

            'Set the color matrix and redraw the image attribute with the color matrix.
            _ImageAttr.SetColorMatrix(_Matrix)

            'Set top and left coordinates based on the alignment property
            Select Case _WatermarkAlignment
                ' Example on a 500x300 area with a 100x50 image and offset 5: BottomCenter gives
                ' left (500-100)/2 = 200 and top 300-(50+5) = 245.
                Case ContentAlignment.BottomCenter
                    _Left = CInt((_AreaBounds.Width - _WatermarkImage.Width) / 2)
                    _Top = _AreaBounds.Height - (_WatermarkImage.Height + _WatermarkImageOffset)
                Case ContentAlignment.BottomLeft
                    _Left = _WatermarkImageOffset
                    _Top = _AreaBounds.Height - (_WatermarkImage.Height + _WatermarkImageOffset)
                Case ContentAlignment.BottomRight
                    ' Same example for BottomRight: left 500-(100+5) = 395 and top 245, so the
                    ' image ends 5 pixels inside the right and bottom edges.
                    _Left = _AreaBounds.Width - (_WatermarkImage.Width + _WatermarkImageOffset)
                    _Top = _AreaBounds.Height - (_WatermarkImage.Height + _WatermarkImageOffset)
                Case ContentAlignment.MiddleCenter
                    ' CInt rounds halves to even. On a 401-wide area a 100-wide image gives 301/2
                    ' = 150.5, which becomes left 150.
                    _Left = CInt((_AreaBounds.Width - _WatermarkImage.Width) / 2)
                    _Top = CInt((_AreaBounds.Height - _WatermarkImage.Height) / 2)
                Case ContentAlignment.MiddleLeft
                    _Left = _WatermarkImageOffset
                    _Top = CInt((_AreaBounds.Height - _WatermarkImage.Height) / 2)
                Case ContentAlignment.MiddleRight
                    _Left = _AreaBounds.Width - (_WatermarkImage.Width + _WatermarkImageOffset)
                    _Top = CInt((_AreaBounds.Height - _WatermarkImage.Height) / 2)
                Case ContentAlignment.TopCenter
                    _Left = CInt((_AreaBounds.Width - _WatermarkImage.Width) / 2)
                    _Top = _WatermarkImageOffset
                Case ContentAlignment.TopLeft
                    _Left = _WatermarkImageOffset
                    _Top = _WatermarkImageOffset
                Case ContentAlignment.TopRight
                    _Left = _AreaBounds.Width - (_WatermarkImage.Width + _WatermarkImageOffset)
                    _Top = _WatermarkImageOffset
            End Select

            'Draw the image with the opacity set.
            DrawObj.DrawImage(_WatermarkImage, _
                    New Rectangle(_Left, _Top, _WatermarkImage.Width, _WatermarkImage.Height), 0, 0, _
                    _WatermarkImage.Width, _WatermarkImage.Height, GraphicsUnit.Pixel, _ImageAttr)
        End Sub

#End Region

#Region " Protected Draw Routines "

        ''' <summary>
        ''' The base background paint is skipped so the area is not first filled with BackColor
        ''' before the page image is drawn over it. At run time, when no buffer exists yet, nothing
        ''' paints this area.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            'Do not run base class implementation.  Exclude base paint background functions
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            If (Me.DesignMode) Then
                ' In the designer the page is rendered on every paint. That is why the design-time
                ' branches elsewhere only invalidate.
                DrawPage(e.Graphics)
            Else
                If Not (Me.Disposing) AndAlso Not (_BufferedImage Is Nothing) Then
                    ' The texture starts at the control's (0,0) and has the control's size, so
                    ' filling only e.ClipRectangle copies the buffer pixels at the same place. For
                    ' example, a clip of (100,50,20,20) shows buffer pixels x 100..119 and y
                    ' 50..69.
                    Dim _Brush As TextureBrush = New TextureBrush(_BufferedImage)
                    e.Graphics.FillRectangle(_Brush, e.ClipRectangle)
                    _Brush.Dispose()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Renders the full page into a temporary bitmap the size of the control and then copies it
        ''' onto DrawObj. The painting order is background, then page-type adornments, then
        ''' watermark, so the watermark lies on top of everything else.
        ''' </summary>
        Private Sub DrawPage(ByVal DrawObj As System.Drawing.Graphics)

            Dim _buffer As Bitmap
            Dim _Draw As Graphics

            _buffer = New Bitmap(Me.Width, Me.Height)
            _Draw = Graphics.FromImage(_buffer)

            'Set the draw properties before drawing the page 
            SetThemeProperties()

            ' SetThemeProperties must run before this call, because the background and adornments
            ' read the _Draw fields it has just set.
            DrawBackground(_Draw)

            'Draw the page type decorations based on the page type
            Select Case (_PageType)
                Case WizardPageType.WelcomePage
                    DrawWelcomePageAdornments(_Draw)
                Case WizardPageType.SetupPage
                    DrawSetupPageAdornments(_Draw)
                ' DefaultValue and any other page type get only the background and the watermark.
                Case Else
                    'Code appropriately for any new page types that may be provided by the vendor.
            End Select

            'If a watermark image was set, draw the watermark
            If Not (_WatermarkImage Is Nothing) Then
                DrawWatermark(_Draw)
            End If

            ' The bitmap is drawn into an explicit rectangle of its own size, so the copy is
            ' one-to-one in pixels whatever resolution the bitmap reports.
            DrawObj.DrawImage(_buffer, New Rectangle(0, 0, _buffer.Width, _buffer.Height))
            _buffer.Dispose()
            _Draw.Dispose()

        End Sub

        Private Sub DrawPageSeparator(ByVal DrawObj As System.Drawing.Graphics)

            Dim _SeparatorColorBlend As System.Drawing.Drawing2D.ColorBlend
            Dim _SeparatorGradientBrush As System.Drawing.Drawing2D.LinearGradientBrush
            Dim _Bounds As Rectangle

            'Separator colors and brush
            _SeparatorColorBlend = New System.Drawing.Drawing2D.ColorBlend(3)

            ' The separator starts exactly at LeftAreaWidth, just right of the left area, and
            ' spans the full page height.
            _Bounds = New Rectangle(_LeftAreaWidth, 0, _DrawSeparatorWidth, Me.Height)

            ' LinearGradientBrush rejects an empty rectangle, so the brush is at least 1 pixel
            ' wide. The fill still uses _DrawSeparatorWidth, so a width of 0 draws nothing.
            _SeparatorGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New Rectangle(_LeftAreaWidth, 0, Math.Max(1, _DrawSeparatorWidth), Me.Height), _DrawSeparatorGradientEnd, _
             _DrawSeparatorGradientBegin, System.Drawing.Drawing2D.LinearGradientMode.Vertical)

            ' Begin, End, Begin at positions 0, 0.5 and 1 along the vertical brush. On a 300-high
            ' page the end color peaks at y=150 and the begin color sits at both y=0 and y=300.
            ' These InterpolationColors replace the two colors given to the constructor.
            _SeparatorColorBlend.Colors = New Color() { _
                                        _DrawSeparatorGradientBegin, _DrawSeparatorGradientEnd, _DrawSeparatorGradientBegin}
            _SeparatorColorBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
            _SeparatorGradientBrush.InterpolationColors = _SeparatorColorBlend
            DrawObj.FillRectangle(_SeparatorGradientBrush, _Bounds)
            _SeparatorGradientBrush.Dispose()

        End Sub

        Private Sub DrawSetupPageAdornments(ByVal DrawObj As System.Drawing.Graphics)

            Dim _Bounds As Rectangle
            Dim _Path As System.Drawing.Drawing2D.GraphicsPath
            Dim _PathBrush As System.Drawing.Drawing2D.PathGradientBrush
            Dim _ColorBlend As System.Drawing.Drawing2D.ColorBlend
            Dim _BackBrush As SolidBrush

            _ColorBlend = New System.Drawing.Drawing2D.ColorBlend(3)

            ' This uses the LeftAreaWidth property, which returns the same field as _LeftAreaWidth
            ' below.
            _Bounds = New Rectangle(0, 0, LeftAreaWidth, Me.Height)

            'Fill the left area with the adornment back color
            _BackBrush = New SolidBrush(_DrawSetupPageAdornmentBackColor)
            DrawObj.FillRectangle(_BackBrush, _Bounds)

            ' ColorBlend needs as many colors as positions. The theme's
            ' WizardPageSetupPageAdornmentRadialColors has to supply exactly three, or setting
            ' InterpolationColors fails. For a path brush, position 0 is the ellipse boundary and
            ' 1 is the center point.
            _ColorBlend.Colors = _DrawSetupPageAdornmentRadialColors
            _ColorBlend.Positions = New Single() {0.0F, 0.1F, 1.0F}
            _Path = New System.Drawing.Drawing2D.GraphicsPath()
            _Path.AddEllipse(_Bounds)
            _PathBrush = New System.Drawing.Drawing2D.PathGradientBrush(_Path)

            _PathBrush.InterpolationColors = _ColorBlend
            ' The gradient center moves to the middle of the left area's right edge, for example
            ' (160,150) on a 300-high page. The third blend color therefore sits against the
            ' separator and fades toward the ellipse boundary.
            _PathBrush.CenterPoint = New PointF(_LeftAreaWidth, CSng(Me.Height / 2))

            DrawObj.FillEllipse(_PathBrush, _Bounds)
            _Path.Dispose()
            _PathBrush.Dispose()
            _BackBrush.Dispose()

            ' The separator is drawn after the left area, so the ellipse fill cannot cover it.
            DrawPageSeparator(DrawObj)

        End Sub

        Private Sub DrawWelcomePageAdornments(ByVal DrawObj As System.Drawing.Graphics)

            Dim _Left As Integer = 0
            Dim _Top As Integer = 0
            Dim _WidthPages As Integer = 1
            Dim _HeightPages As Integer = 1
            Dim _BreakPointX As Integer
            Dim _BreakPointY As Integer

            'Check to see if the image is smaller than the drawing area.  If it is, determine the number of repeats
            If (_LeftAreaWidth > _WelcomePageImage.Width) Then
                ' The division gives a Double that is rounded up. For a left area of 160 and an
                ' image 100 wide, 1.6 becomes 2 columns of tiles.
                _WidthPages = CInt(Math.Ceiling(CDec(_LeftAreaWidth / _WelcomePageImage.Width)))
            End If
            If (Me.Height > _WelcomePageImage.Height) Then
                ' Same for rows: a 300-high page with a 120-high image gives 2.5, so 3 rows are
                ' drawn.
                _HeightPages = CInt(Math.Ceiling(CDec(Me.Height / _WelcomePageImage.Height)))
            End If

            ' X counts rows and Y counts columns. In the 160x300 example with a 100x120 image, the
            ' row tops are 0, 120 and 240, and the column lefts are 0 and 100.
            For X As Integer = 1 To _HeightPages
                _Left = 0
                For Y As Integer = 1 To _WidthPages

                    'Check to see if we are on the last width page image.  If this is the case, reset the break point 
                    'to the width of the image and trim the picture to fit in the drawing space.
                    If ((_Left + _WelcomePageImage.Width) > _LeftAreaWidth) Then
                        ' The last column is cropped to what is left of the area: 160-100 = 60
                        ' pixels in the example. The source rectangle starts at (0,0), so the left
                        ' part of the image is kept.
                        _BreakPointX = (_LeftAreaWidth - _Left)
                    Else
                        _BreakPointX = _WelcomePageImage.Width
                    End If

                    If ((_Top + _WelcomePageImage.Height) > Me.Height) Then
                        ' The last row is cropped the same way: 300-240 = 60 pixels, taken from
                        ' the top of the image.
                        _BreakPointY = (Me.Height - _Top)
                    Else
                        _BreakPointY = _WelcomePageImage.Height
                    End If

                    Dim _Target As Rectangle = New Rectangle(_Left, _Top, _BreakPointX, _BreakPointY)
                    'Draw a duplicate of the base image onto the tags we calculated.
                    DrawObj.DrawImage(_WelcomePageImage, _Target, New Rectangle(0, 0, _BreakPointX, _BreakPointY), GraphicsUnit.Pixel)

                    'Reset the drawing loop points.
                    _Left += _WelcomePageImage.Width
                Next Y

                _Top += _WelcomePageImage.Height

            Next X

            ' Draw the two area separator
            DrawPageSeparator(DrawObj)

        End Sub

        Private Sub DrawBackground(ByVal DrawObj As System.Drawing.Graphics)

            Dim _BackgroundStyleToUse As WizardPageBackgroundStyle

            'Make a local copy of the background style
            _BackgroundStyleToUse = _BackgroundStyle

            'If solid background render is requested, render as a solid background
            If (_RenderAsSolidBackground = True) Then
                ' RenderAsSolidBackground wins over BackgroundStyle without changing the stored
                ' style.
                _BackgroundStyleToUse = WizardPageBackgroundStyle.Solid
            End If

            'Draw the background using the appropriate style
            Select Case _BackgroundStyleToUse
                Case WizardPageBackgroundStyle.Solid
                    DrawStandardBackground(DrawObj)
                Case WizardPageBackgroundStyle.Gradient
                    DrawGradientBackground(DrawObj)
                Case WizardPageBackgroundStyle.XPStyle
                    DrawXPStyleBackground(DrawObj)
            End Select

        End Sub

        Private Sub DrawStandardBackground(ByVal DrawObj As System.Drawing.Graphics)

            Dim _FormColor As System.Drawing.Color

            ' Only the page's own ThemeSupport and the global theme are checked here. The wizard's
            ' ThemeSupport, which SetThemeProperties also checks, is not read.
            If (Me.ThemeSupport = ApplicationThemeSupport.DoNotUseTheme) OrElse (ApplicationTheme.Theme = ApplicationThemeName.None) Then
                'Themes are not used, so use the back color of the control
                _FormColor = Me.BackColor
            Else
                'Get the color for the form background from the Theme SafeBackground setting
                _FormColor = ApplicationTheme.ThemeProperties.SolidBackground
            End If

            'Set the form background to the new backdrop color set above
            DrawObj.Clear(_FormColor)

        End Sub

        Private Sub DrawGradientBackground(ByVal DrawObj As System.Drawing.Graphics)

            Dim _GradientBounds As Rectangle
            Dim _GradientBrush As System.Drawing.Drawing2D.LinearGradientBrush

            If (_PageType = WizardPageType.DefaultValue) Then
                _GradientBounds = New Rectangle(0, 0, Me.Width, Me.Height)
            Else
                ' For Welcome and Setup pages the gradient starts after the left area and
                ' separator. With width 500, left area 160 and separator 3, the bounds are x 163,
                ' width 337.
                _GradientBounds = New Rectangle(_LeftAreaWidth + _SeparatorWidth, 0, (Me.Width - (_LeftAreaWidth + _SeparatorWidth)), Me.Height)
            End If

            _GradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(_GradientBounds, _DrawGradientBegin, _DrawGradientEnd, _DrawGradientDirection)
            ' The brush fills the whole page. Outside _GradientBounds the gradient repeats by the
            ' brush's default tiling. On Welcome and Setup pages the left area is then painted
            ' over by the adornments.
            DrawObj.FillRectangle(_GradientBrush, New Rectangle(0, 0, Me.Width, Me.Height))
            _GradientBrush.Dispose()

        End Sub

        Private Sub DrawXPStyleBackground(ByVal DrawObj As System.Drawing.Graphics)

            Dim _Path As System.Drawing.Drawing2D.GraphicsPath
            Dim _PathBrush As System.Drawing.Drawing2D.PathGradientBrush
            Dim _ColorBlend As System.Drawing.Drawing2D.ColorBlend
            Dim _EllipseWidth As Integer = Me.Width
            ' Both sizes use Me.Width, so the ellipse is a circle whatever the page height.
            Dim _EllipseHeight As Integer = Me.Width
            Dim _EllipseBounds As Rectangle

            _ColorBlend = New System.Drawing.Drawing2D.ColorBlend(3)

            ' The circle is centered on the top-left corner. For a 500-wide page the bounds are
            ' (-250,-250,500,500), and only the quarter inside the page shows.
            _EllipseBounds = New Rectangle(CInt(_EllipseWidth / 2) * -1, CInt(_EllipseHeight / 2) * -1, _EllipseWidth, _EllipseHeight)

            ' XP style paints from fixed system colors and does not read the theme-resolved _Draw
            ' fields.
            DrawObj.FillRectangle(System.Drawing.SystemBrushes.InactiveCaption, New Rectangle(0, 0, Me.Width, Me.Height))

            _ColorBlend.Colors = New Color() {System.Drawing.Color.FromArgb(0, System.Drawing.SystemColors.InactiveCaption), _
                                              System.Drawing.Color.FromArgb(100, System.Drawing.SystemColors.InactiveCaption), _
                                              System.Drawing.Color.FromArgb(200, System.Drawing.SystemColors.InactiveCaptionText)}
            ' The path brush centers on the ellipse center, here (0,0). It is InactiveCaptionText
            ' at alpha 200 there, InactiveCaption at alpha 100 at position 0.1, and transparent at
            ' the circle's edge.
            _ColorBlend.Positions = New Single() {0.0F, 0.1F, 1.0F}
            _Path = New System.Drawing.Drawing2D.GraphicsPath()
            _Path.AddEllipse(_EllipseBounds)
            _PathBrush = New System.Drawing.Drawing2D.PathGradientBrush(_Path)
            _PathBrush.InterpolationColors = _ColorBlend
            DrawObj.FillEllipse(_PathBrush, _EllipseBounds)
            _Path.Dispose()
            _PathBrush.Dispose()

        End Sub

        ''' <summary>
        ''' Called from the constructor and after system color changes. Each pair is replaced only
        ''' when both colors still equal their ProfessionalColors defaults and the visual style
        ''' display name is not "Windows XP Style", compared ignoring case. If only one color of a
        ''' pair was changed, the whole pair is left alone.
        ''' </summary>
        Private Sub VerifyGradientColors()

            'Check to see if the gradient colors were changed.
            If (Not (ShouldSerializeGradientBegin())) AndAlso (Not (ShouldSerializeGradientEnd())) AndAlso _
            Not (System.Windows.Forms.VisualStyles.VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase)) Then

                'The color scheme used is set to "homestead" or "metallic" those the Windows.Forms.Color.Professional color scheme is 
                'be default changed to the metallic color scheme
                _GradientBegin = System.Drawing.Color.FromArgb(227, 239, 255)
                ' After this, ShouldSerializeGradientBegin and ShouldSerializeGradientEnd see
                ' non-default values, so the designer writes these colors out. The IsDefault flags
                ' set in the constructor still record the original default state.
                _GradientEnd = System.Drawing.Color.FromArgb(123, 164, 224)
            End If

            'Check to see if the separator gradient colors were changed.
            If (Not (ShouldSerializeSeparatorGradientBegin())) AndAlso (Not (ShouldSerializeSeparatorGradientEnd())) AndAlso _
            Not (System.Windows.Forms.VisualStyles.VisualStyleInformation.DisplayName.Equals("Windows XP Style", StringComparison.OrdinalIgnoreCase)) Then

                'The color scheme used is set to "homestead" or "metallic" those the Windows.Forms.Color.Professional color scheme is 
                'be default changed to the metallic color scheme
                _SeparatorGradientBegin = System.Drawing.Color.FromArgb(127, 177, 250)
                _SeparatorGradientEnd = System.Drawing.Color.FromArgb(0, 53, 145)
            End If

        End Sub

        ''' <summary>
        ''' Callers in this class pass True. False drops the requirement that Load has already set
        ''' _PageLoaded.
        ''' </summary>
        Friend Sub RedrawBackground(ByVal RequirePageLoaded As Boolean)

            Dim _LoadValid As Boolean = _PageLoaded

            If Not (RequirePageLoaded) Then
                _LoadValid = True
            End If

            ' Bitmap needs positive dimensions, so a page with zero width or height skips
            ' everything here, including the invalidate.
            If (Me.Width > 0) AndAlso (Me.Height > 0) Then

                ' The designer has no buffer; invalidating lets OnPaint draw the page directly.
                If Not (Me.DesignMode) Then
                    'Redraw the buffered image if the control is loaded and not being disposed of
                    If (_LoadValid) AndAlso Not (Me.Disposing) Then
                        ' The old buffer is kept until the new one is assigned and fully drawn,
                        ' and only then disposed. OnPaint therefore does not pick up a disposed
                        ' buffer in between.
                        Dim _OldImage As System.Drawing.Image = _BufferedImage
                        _BufferedImage = New Bitmap(Me.Width, Me.Height)
                        Using _Gfx As Graphics = Graphics.FromImage(_BufferedImage)
                            DrawPage(_Gfx)
                        End Using
                        If Not (_OldImage Is Nothing) Then _OldImage.Dispose()
                    End If
                End If
                Me.Invalidate()
            End If

        End Sub

        Private Sub UpdateColorsForVista()
            If (_isVista = True) Then

                ' Only the gradient begin color follows the system, and only while GradientBegin
                ' is still the ProfessionalColors default. The end color and the separator colors
                ' are left as they are.
                If Not (ShouldSerializeGradientBegin()) Then
                    _DrawGradientBegin = System.Drawing.SystemColors.GradientActiveCaption
                End If
                ' On Vista the adornment colors are replaced whatever the theme or the page
                ' properties say.
                _DrawSetupPageAdornmentBackColor = System.Drawing.SystemColors.InactiveCaption
                _DrawSetupPageAdornmentRadialColors = New Color() { _
                        System.Drawing.Color.FromArgb(0, SystemColors.GradientActiveCaption), _
                        System.Drawing.Color.FromArgb(50, SystemColors.GradientActiveCaption), _
                        System.Drawing.Color.FromArgb(100, System.Drawing.Color.White)}
            End If

        End Sub

#End Region

#Region " Event Handlers "

        Private Sub WizardPage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' From here on, RedrawControl and RedrawBackground(True) may draw at run time.
            _PageLoaded = True
            If (Not (Me.ParentForm Is Nothing)) Then
                ' Hooks the form this page belongs to at load time, so ParentFormClosed is raised
                ' when that form closes.
                AddHandler Me.ParentForm.FormClosed, AddressOf OnParentFormClosed
            End If
        End Sub

        Private Sub WizardPage_Move(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Move

            ' Move, ParentChanged and Resize all rebuild the buffer, each only once the page has
            ' loaded.
            RedrawBackground(True)
        End Sub

        Private Sub WizardPage_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged

            RedrawBackground(True)
        End Sub

        Private Sub WizardPage_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize

            If (Me.DesignMode = True) Then
                If TypeOf Me.Parent Is WizardControl Then
                    ' In the designer a page on a wizard is kept at the size of the wizard's
                    ' pnlPageArea. Setting Size raises Resize again, where the sizes now match and
                    ' the recursion stops.
                    If Not (Me.Size.Equals(Me.Wizard.pnlPageArea.Size)) Then
                        Me.Size = Me.Wizard.pnlPageArea.Size
                    End If
                End If
            End If

            RedrawBackground(True)
        End Sub

        Private Sub WizardPage_SystemColorsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SystemColorsChanged

            'Check to see if the gradient color was changed in the WizardEngine.
            If _GradientBeginIsDefault Then
                ' Colors flagged as default at construction are reloaded from ProfessionalColors,
                ' which follow the new system colors. VerifyGradientColors then checks them again.
                _GradientBegin = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientBegin
            End If
            If _GradientEndIsDefault Then
                _GradientEnd = System.Windows.Forms.ProfessionalColors.MenuItemPressedGradientEnd
            End If
            'Check to see if the gradient color was changed in the WizardEngine.
            If (_SeparatorGradientBeginIsDefault) Then
                _SeparatorGradientBegin = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientBegin
            End If
            If (_SeparatorGradientEndIsDefault) Then
                _SeparatorGradientEnd = System.Windows.Forms.ProfessionalColors.OverflowButtonGradientEnd
            End If

            VerifyGradientColors()

            ' Rebuilds the buffer at run time once the page has loaded, disposing the old buffer
            ' only after the new one has been drawn.
            If Not (Me.DesignMode) AndAlso (_PageLoaded) AndAlso Not (Me.Disposing) Then
                Dim _OldImage As System.Drawing.Image = _BufferedImage
                _BufferedImage = New Bitmap(Me.Width, Me.Height)
                Using _Gfx As Graphics = Graphics.FromImage(_BufferedImage)
                    DrawPage(_Gfx)
                End Using
                If Not (_OldImage Is Nothing) Then _OldImage.Dispose()
            End If
            Me.Invalidate()

        End Sub

        Private Sub ParentForm_FormClosed(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

#End Region

#Region " ILocalizeable Compiance "

        <Category(WIZARD_HEADER), _
                DefaultValue(""), _
                Description("The localization key used to retrieve the localization string for the header title."), _
                Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(UITypeEditor))> _
        Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                ' The ILocalizable key is the header title's key; PropertyToLocalize names
                ' HeaderTitle as its target.
                Return _HeaderTitleLocalizationKey
            End Get
            Set(ByVal value As String)
                _HeaderTitleLocalizationKey = value

                Try
                    ' At run time a new key reapplies localization at once; in the designer only
                    ' the key is stored.
                    If Not (Me.DesignMode) Then
                        Localization.SetLocalizationOnControl(Me)
                    End If
                Catch ex As Exception
                    'Do nothing, there is no control parent at design time during an add.
                    'This will throw an error however, allowing the user to drop the current
                    'control to the form and set the key.  The localization will occur when 
                    'the control is dropped to the form and loaded.
                End Try

            End Set
        End Property

        <Category(WIZARD_HEADER), _
        DefaultValue(""), _
        Description("The localization key used to retrieve the localization string for the header detail text."), _
        Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(UITypeEditor))> _
        Public Property HeaderDetailTextLocalizationKey() As String
            Get
                Return _HeaderDetailTextLocalizationKey
            End Get
            Set(ByVal value As String)
                ' The detail text key reaches localization through AdditionalLocalizations rather
                ' than through ILocalizable.
                _HeaderDetailTextLocalizationKey = value

                Try
                    If Not (Me.DesignMode) Then
                        Localization.SetLocalizationOnControl(Me)
                    End If
                Catch ex As Exception
                    'Do nothing, there is no control parent at design time during an add.
                    'This will throw an error however, allowing the user to drop the current
                    'control to the form and set the key.  The localization will occur when 
                    'the control is dropped to the form and loaded.
                End Try

            End Set
        End Property

        Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
            Get
                ' Fixed value: the primary key always localizes HeaderTitle, and the setter
                ' discards whatever it receives.
                Return "HeaderTitle"
            End Get
            Set(ByVal value As String)
                'This control does not use this property.  Leave property blank.
            End Set
        End Property

        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements IAdditionalLocalizations.HasAdditionalLocalizations
            Get
                ' Always True, so AdditionalLocalizations is consulted for the HeaderDetailText
                ' key.
                Return True
            End Get
        End Property

        Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements IAdditionalLocalizations.SetLocalization

            Dim _Result As Boolean = True

            ' Names are matched case-sensitively, and PropertyName must not be Nothing because
            ' Equals is called on it. Setting through the properties also refreshes the wizard
            ' header when there is a wizard parent.
            If PropertyName.Equals("HeaderTitle") Then
                Me.HeaderTitle = LocalizedText
            ElseIf PropertyName.Equals("HeaderDetailText") Then
                Me.HeaderDetailText = LocalizedText
            Else
                ' Any other name returns False, so the caller knows nothing was set.
                _Result = False
            End If

            Return _Result

        End Function

        Public ReadOnly Property AdditionalLocalizations() As System.Collections.Generic.List(Of IPropertyLocalization) Implements IAdditionalLocalizations.AdditionalLocalizations
            Get
                ' A new one-item list is built on every read. Only HeaderDetailText is listed,
                ' since HeaderTitle is covered by LocalizationKey.
                Dim _Result As List(Of IPropertyLocalization) = New List(Of IPropertyLocalization)
                Dim _Item As ProperyLocalization = New ProperyLocalization

                _Item.LocalizationKey = _HeaderDetailTextLocalizationKey
                _Item.PropertyToLocalize = "HeaderDetailText"
                _Result.Add(_Item)

                Return _Result

            End Get
        End Property

#End Region

    End Class

End Namespace
