Imports VelmeNex.StrataFrame.Business.BusinessLayerBase
Imports VelmeNex.StrataFrame.Tools
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms
  <Designer("VelmeNex.StrataFrame.Extensibility.ThemedContainerDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
  <ToolboxItem(True)> <ToolboxBitmap(GetType(IconFinder), "ThemedContainer.bmp")> _
  Partial Public Class ThemedContainer
    Implements IContainer, ILocalizable, IContainerControl, IPreInitOnFormLoad, ISupportInitialize, IThemeChangedWatcher

#Region " Variable Declarations "
    ''' <summary>
    ''' Parent container for this instance.
    ''' </summary>
    Private _ParentContainer As IContainerControl


    ''' <summary>
    ''' Determines if initialization order requests will be ignored for this form.  If a 
    ''' form contains user controls with initialization orders set, they are called before
    ''' this form loads.  Sometimes this is not desired.  This setting allows form designers
    ''' the option of ignoring any initialization orders set on user controls.
    ''' </summary>
    Private _IgnoreObjectInitializationOrders As Boolean = False


    ''' <summary>
    ''' Keeps a collection of business layer objects.  These get added to the parent ThemedContainer form.
    ''' </summary>
    Private _BusinessObjects As New List(Of Business.BusinessLayerBase)

    ''' <summary>
    ''' List of objects to pre-initialize.
    ''' </summary>
    Private _PreInitObjects As New List(Of IPreInitOnFormLoad)

    ''' <summary>
    ''' List of objects that will need to be initialized when the form loads.
    ''' </summary>
    Private _ObjectsToInit As New List(Of IInitOnFormLoad)

    ''' <summary>
    ''' Determines if the object has been initialized or not.
    ''' </summary>
    Private _IsInitialized As Boolean = False

    Private _BorderWidth As Integer = 1
    Private _TitleHeight As Integer = 25
    Private _Title As String = "Title"
    Private _TitleGradientDirection As Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.Horizontal
    ''' <summary>
    ''' The size is 12 pixels, not points, because GraphicsUnit.Pixel is used.
    ''' ShouldSerializeTitleFont and ResetTitleFont must build the same font.
    ''' </summary>
    Private _TitleFont As Font = New Font(New FontFamily("Verdana"), 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Private _TitleAlignment As HorizontalAlignment = HorizontalAlignment.Left
    Private _TitleRoundCorners As Boolean = True
    Private _TitleCornerCurve As Integer = 10
    Private _TitleForeColor As Color = SystemColors.HighlightText
    Private _TitlePrimaryColor As Color = SystemColors.GradientActiveCaption
    Private _TitleSecondaryColor As Color = SystemColors.Highlight
    Private _TitleXOffset As Integer = 5
    Private _TitleYOffset As Integer = 0
    Private _TitleShadow As Boolean = True
    Private _TransparentBackground As Boolean = True
    Private _Background As Bitmap
    Private _BorderColor As Color = SystemColors.Highlight
    Private _MinimizeButtonStyle As MinimizeButtonType = MinimizeButtonType.Triangle
    Private _MinimizeButtonWidth As Integer = 18
    Private _MinimizeButtonHeight As Integer = 18
    Private _MinimizeButtonXOffset As Integer = 0
    Private _MinimizeButtonYOffset As Integer = 0
    Private _MinimizeButtonBehavior As MinimizeButtonBehaviorType = MinimizeButtonBehaviorType.Internal
    Private _MinimizeBodyBehavior As MinimizeBodyBehaviorType = MinimizeBodyBehaviorType.Scroll
    Private _LocalizationKey As String = ""
    Private _PropertyToLocalize As String = "Title"
    Private _MinimizeButtonNormalImage As Image = Nothing
    Private _MinimizeButtonHotImage As Image = Nothing
    Private _MinimizeButtonPressedImage As Image = Nothing
    Private _AutoFlipOnCustom As Boolean = True
    Private _InitialBodyVisibility As InitialBodyVisibilityOptions = InitialBodyVisibilityOptions.Visible
    Private _CloseButtonStyle As CloseButtonType = CloseButtonType.StandardCross
    Private _CloseButtonWidth As Integer = 18
    Private _CloseButtonHeight As Integer = 18
    Private _CloseButtonXOffset As Integer = 0
    Private _CloseButtonYOffset As Integer = 0
    Private _SymbolNormalColor As Color = SystemColors.HighlightText
    Private _SymbolHotColor As Color = Color.FromArgb(242, 205, 28)
    Private _SymbolPressedColor As Color = SystemColors.HighlightText
    Private _CloseButtonBehavior As CloseButtonBehaviorType = CloseButtonBehaviorType.Event
    Private _CloseButtonNormalImage As Image = Nothing
    Private _CloseButtonHotImage As Image = Nothing
    Private _CloseButtonPressedImage As Image = Nothing
    Private _SymbolBackgroundNormalColor As Color = SystemColors.Highlight
    Private _SymbolBackgroundHotColor As Color = SystemColors.HighlightText
    Private _SymbolBackgroundPressedColor As Color = SystemColors.Highlight

    Private _BodyBackgroundPrimaryColor As Color = SystemColors.ControlLightLight
    Private _BodyBackgroundSecondaryColor As Color = SystemColors.Control
    Private _BodyGradientDirection As Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.ForwardDiagonal

    Private _TitleImage As Image = Nothing
    Private _BodyWatermarkImage As Image = Nothing
    Private _BodyWatermarkOpacityPercent As Integer = 50
    Private _BodyWatermarkAlignment As ContentAlignment = ContentAlignment.BottomRight
    Private _BodyWatermarkImageOffset As Integer = 5

    ''' <summary>
    ''' Read as milliseconds and divided by 100 to give the number of animation steps. The default
    ''' of 1500 gives 15 steps.
    ''' </summary>
    Private _MinimizeScrollSpeed As Integer = 1500
    Private _Padding As Padding = New Padding(0)

    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.OverrideTheme
    Private _SpecialEffect As ApplicationThemeEffects = ApplicationThemeEffects.None
    Private _RenderSolidBodyBackground As Boolean = False

    ''' <summary>
    ''' These mouse state fields select the normal, hot or pressed look of each button. Mouse events
    ''' set them and OnMouseLeave clears them.
    ''' </summary>
    Private _MouseOverMinimizeButton As Boolean = False
    Private _MouseDownOnMinimizeButton As Boolean = False
    Private _BodyVisible As Boolean = True
    ''' <summary>
    ''' This is the full run-time height recorded in Load. Collapse and expand always return to it.
    ''' </summary>
    Private _OrgHeight As Integer = 0
    ''' <summary>
    ''' Maps each child to its visibility at the moment of collapse. The dictionary is filled by
    ''' SaveControlStates and emptied by RestoreControlStates.
    ''' </summary>
    Private _ControlState As New Dictionary(Of Control, Boolean)
    Private _MouseOverCloseButton As Boolean = False
    Private _MouseDownOnCloseButton As Boolean = False
    ''' <summary>
    ''' True while a body change is in progress, and extra minimize clicks are ignored then.
    ''' Whichever path finishes the change releases it.
    ''' </summary>
    Private _PauseButtonClicks As Boolean = False
    ''' <summary>
    ''' Doubles as a ready flag, set by Load and EndInit, and a guard against re-entry while
    ''' DrawControl runs.
    ''' </summary>
    Private _AllowDraw As Boolean = False
    Private _RedrawBody As Boolean = True
    ''' <summary>
    ''' Set by the scroll thread and read by the UI thread during paint, so that the cached body
    ''' image is drawn in place of the gradient.
    ''' </summary>
    Private _InScroll As Boolean = False
    Private _ImageAttr As New Imaging.ImageAttributes
    Private _Matrix As New Imaging.ColorMatrix
    Private _MinimizeButtonPosition As System.Drawing.Rectangle
    ''' <summary>
    ''' These two dictionaries record visual-style buttons found during a paint. They are drawn and
    ''' cleared at the end of that paint.
    ''' </summary>
    Private _MinimizeImage As New Dictionary(Of MinimizeButtonType, System.Drawing.Rectangle)
    Private _CloseButtonPosition As System.Drawing.Rectangle
    Private _CloseImage As New Dictionary(Of CloseButtonType, System.Drawing.Rectangle)
    Private _Loaded As Boolean = False
    ''' <summary>
    ''' The _Draw fields are the colors actually painted. They are resolved from the properties or
    ''' the theme at the start of every paint.
    ''' </summary>
    Private _DrawTitlePrimaryColor As Color
    Private _DrawTitleSecondaryColor As Color
    Private _DrawTitleGradientDirection As Drawing2D.LinearGradientMode
    Private _DrawTitleForeColor As Color
    Private _DrawBorderColor As Color
    Private _DrawSymbolHotColor As Color
    Private _DrawSymbolPressedColor As Color
    Private _DrawSymbolNormalColor As Color
    Private _DrawBaseBackgroundColor As Color = SystemColors.Control
    Private _DrawBodyBackgroundPrimaryColor As Color
    Private _DrawBodyBackgroundSecondaryColor As Color
    Private _DrawBodyGradientDirection As Drawing2D.LinearGradientMode
#End Region

#Region " Methods and Functions "

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    Public Sub New()

      ' This call is required by the Windows.Forms Form Designer.
      InitializeComponent()

      ' Registers for theme change notifications, which arrive through OnApplicationThemeChanged.
      ApplicationTheme.AddControlToThemeChangedCollection(Me)
    End Sub

    ''' <summary>
    ''' Represents the <see cref="IContainerControl">IContainerControl</see> that implements this interface.
    ''' </summary>
    ''' <value>An <see cref="IContainerControl"/> implementing the interface.</value>
    Public Property ParentContainer() As IContainerControl Implements IPreInitOnFormLoad.ParentContainer, IContainerControl.ParentContainer
      Get
        ' At design time, if no container is set, the root component being designed is used when
        ' it implements IContainerControl. When the root is this control, Nothing is returned.
        Try
          If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
            Dim Host As IDesignerHost
            Host = GetService(GetType(IDesignerHost))
            If Not Host Is Nothing Then
              ' Checks both conditions together so that designing this control on its own still
              ' reaches the branch that returns Nothing.
              If Array.IndexOf(Host.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) > -1 OrElse Host.RootComponent Is Me Then
                If Host.RootComponent Is Me Then
                  _ParentContainer = Nothing
                Else
                  _ParentContainer = Host.RootComponent
                End If
              Else
                _ParentContainer = Nothing
              End If
            End If
          End If
        Catch ex As Exception
          'do nothing 
        End Try
        ' Lookup errors in the designer are swallowed, and whatever was stored before is returned.
        Return _ParentContainer
      End Get
      Set(ByVal value As IContainerControl)
        _ParentContainer = value
        ' The pre-init objects are forwarded to ParentForm, not to the container that was just
        ' assigned.
        AddPreInitObjectsToParent()
        If _ParentContainer IsNot Nothing Then
          _ParentContainer.AddObjectToPreInitOnLoad(Me)
        End If
      End Set
    End Property

#Region " Properties "

    <Category("StrataFrame: Body Settings"), _
     Description("Determines if the body area of the control will render as a solid color instead of respecting the gradients.  This is more important when using application themes since the gradient colors cannot be controlled.  By setting this property to True when using Themes, the background will render as a solid color."), _
     DefaultValue(False)> _
    Public Property RenderBodyAsSolidBackground() As Boolean
      Get
        Return _RenderSolidBodyBackground
      End Get
      Set(ByVal value As Boolean)
        ' Only changes the body when an application theme applies. See SetThemeProperties.
        _RenderSolidBodyBackground = value
        Me.Invalidate()
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The type of special effect that will be applied to the title area.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
    Public Property SpecialEffect() As ApplicationThemeEffects
      Get
        Return _SpecialEffect
      End Get
      Set(ByVal value As ApplicationThemeEffects)
        ' Used only when there is no active theme or ThemeSupport is not OverrideTheme. Otherwise
        ' the theme effect is drawn.
        _SpecialEffect = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Application Theme"), _
     Description("Determines how the control will support the application theme.")> _
    Public Overridable Property ThemeSupport() As ApplicationThemeSupport
      Get
        Return _ThemeSupport
      End Get
      Set(ByVal value As ApplicationThemeSupport)
        _ThemeSupport = value
        RedrawControl(RedrawOptions.All)
      End Set
    End Property

    <Browsable(False), _
     Description("Indicates whether the body of the container is visible.  If the body has been collapsed this property will be False."), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsBodyVisible() As Boolean
      Get
        ' During a scroll animation this already reports the target state, not the state currently
        ' on screen.
        Return _BodyVisible
      End Get
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The speed, in seconds, that the container will take to redraw the body of the control when the MinimizeBodyBehavior is set to Scroll.  Must be in increments of half a second (500 milliseconds) and greater than or equal to half a second (500).  1000 milliseconds = 1 second.  Valid values are between 1000 and 5000."), _
     DefaultValue(1500)> _
    Public Property MinimizeScrollSpeed() As Integer
      Get
        Return _MinimizeScrollSpeed
      End Get
      Set(ByVal value As Integer)
        ' Values are accepted only in steps of 500 from 1000 to 5000. Others, such as 1250 or 500,
        ' are ignored silently and the old value stays.
        If value Mod 500 = 0 AndAlso value >= 500 AndAlso value >= 1000 AndAlso value <= 5000 Then
          _MinimizeScrollSpeed = value
        End If
      End Set
    End Property

    <Category("StrataFrame: Body Settings"), _
     Description("The offset of the watermark when drawn in the body of the container.  This is basically the pixel buffer from the sides of the control."), _
     DefaultValue(5)> _
    Public Property BodyWatermarkImageOffset() As Integer
      Get
        Return _BodyWatermarkImageOffset
      End Get
      Set(ByVal value As Integer)
        _BodyWatermarkImageOffset = value
        RedrawControl(RedrawOptions.Body)
      End Set
    End Property

    <Category("StrataFrame: Body Settings"), _
     Description("The transparency percentage of the watermark drawn on the body.  The only valid values for this property are 0 to 100."), _
     DefaultValue(50)> _
    Public Property BodyWatermarkOpacityPercent() As Integer
      Get
        Return _BodyWatermarkOpacityPercent
      End Get
      Set(ByVal value As Integer)
        ' Values outside 0 to 100 are ignored silently and the old value stays.
        If value >= 0 AndAlso value <= 100 Then
          _BodyWatermarkOpacityPercent = value
          RedrawControl(RedrawOptions.Body)
        End If
      End Set
    End Property

    <Category("StrataFrame: Body Settings"), _
     Description("The image to use as the watermark in the body area of the container.")> _
    Public Property BodyWatermarkImage() As Image
      Get
        Return _BodyWatermarkImage
      End Get
      Set(ByVal value As Image)
        _BodyWatermarkImage = value
        RedrawControl(RedrawOptions.Body)
      End Set
    End Property

    <Category("StrataFrame: Body Settings"), _
     Description("The position on the body where the watermark will appear."), _
     Editor(GetType(System.Drawing.Design.ContentAlignmentEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property BodyWatermarkAlignment() As ContentAlignment
      Get
        Return _BodyWatermarkAlignment
      End Get
      Set(ByVal value As ContentAlignment)
        _BodyWatermarkAlignment = value
        RedrawControl(RedrawOptions.Body)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("Image that will appear in the title area of the control next to the title text.")> _
    Public Property TitleImage() As Image
      Get
        Return _TitleImage
      End Get
      Set(ByVal value As Image)
        _TitleImage = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Body Settings"), _
     Description("The direction the gradient will flow for the body background when rendered.")> _
    Public Property BodyGradientDirection() As Drawing2D.LinearGradientMode
      Get
        Return _BodyGradientDirection
      End Get
      Set(ByVal value As Drawing2D.LinearGradientMode)
        _BodyGradientDirection = value
        RedrawControl(RedrawOptions.Body)
      End Set
    End Property

    <Category("StrataFrame: Body Settings"), _
     Description("The primary color used in the gradient of the body background.")> _
    Public Property BodyBackgroundPrimaryColor() As Color
      Get
        Return _BodyBackgroundPrimaryColor
      End Get
      Set(ByVal value As Color)
        _BodyBackgroundPrimaryColor = value
        RedrawControl(RedrawOptions.Body)
      End Set
    End Property

    <Category("StrataFrame: Body Settings"), _
     Description("The secondary color used in the gradient of the body background.")> _
    Public Property BodyBackgroundSecondaryColor() As Color
      Get
        Return _BodyBackgroundSecondaryColor
      End Get
      Set(ByVal value As Color)
        _BodyBackgroundSecondaryColor = value
        RedrawControl(RedrawOptions.Body)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The image used for the close button when the mouse button is pressed down and the button style is set to Custom.")> _
    Public Property CloseButtonPressedImage() As Image
      Get
        Return _CloseButtonPressedImage
      End Get
      Set(ByVal value As Image)
        _CloseButtonPressedImage = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The image used for the close button when the mouse is hovering and the button style is set to Custom..")> _
    Public Property CloseButtonHotImage() As Image
      Get
        Return _CloseButtonHotImage
      End Get
      Set(ByVal value As Image)
        _CloseButtonHotImage = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The normal image used for the close button when the button style is set to Custom.")> _
    Public Property CloseButtonNormalImage() As Image
      Get
        Return _CloseButtonNormalImage
      End Get
      Set(ByVal value As Image)
        _CloseButtonNormalImage = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The normal color used when drawing a symbol on the control.  A symbol would include certain minimize and close button styles.")> _
    Public Property SymbolNormalColor() As Color
      Get
        Return _SymbolNormalColor
      End Get
      Set(ByVal value As Color)
        _SymbolNormalColor = value
        RedrawControl(RedrawOptions.Symbols)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The hot color used when drawing a symbol on the control.  A symbol would include certain minimize and close button styles.")> _
    Public Property SymbolHotColor() As Color
      Get
        Return _SymbolHotColor
      End Get
      Set(ByVal value As Color)
        _SymbolHotColor = value
        RedrawControl(RedrawOptions.Symbols)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The pressed color used when drawing a symbol on the control.  A symbol would include certain minimize and close button styles.")> _
    Public Property SymbolPressedColor() As Color
      Get
        Return _SymbolPressedColor
      End Get
      Set(ByVal value As Color)
        _SymbolPressedColor = value
        RedrawControl(RedrawOptions.Symbols)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The normal background color used when drawing a symbol on the control.  A symbol would include certain minimize and close button styles (2D styles only).")> _
    Public Property SymbolBackgroundNormalColor() As Color
      Get
        Return _SymbolBackgroundNormalColor
      End Get
      Set(ByVal value As Color)
        _SymbolBackgroundNormalColor = value
        RedrawControl(RedrawOptions.Symbols)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The hot background color used when drawing a symbol on the control.  A symbol would include certain minimize and close button styles (2D styles only).")> _
    Public Property SymbolBackgroundHotColor() As Color
      Get
        Return _SymbolBackgroundHotColor
      End Get
      Set(ByVal value As Color)
        _SymbolBackgroundHotColor = value
        RedrawControl(RedrawOptions.Symbols)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The pressed background color used when drawing a symbol on the control.  A symbol would include certain minimize and close button styles (2D styles only).")> _
    Public Property SymbolBackgroundPressedColor() As Color
      Get
        Return _SymbolBackgroundPressedColor
      End Get
      Set(ByVal value As Color)
        _SymbolBackgroundPressedColor = value
        RedrawControl(RedrawOptions.Symbols)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The action that will be taken when the close button is clicked.")> _
    Public Property CloseButtonBehavior() As CloseButtonBehaviorType
      Get
        Return _CloseButtonBehavior
      End Get
      Set(ByVal value As CloseButtonBehaviorType)
        _CloseButtonBehavior = value
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The number of pixels to offset the Y position of the close button when rendered."), _
     DefaultValue(0)> _
    Public Property CloseButtonYOffset() As Integer
      Get
        Return _CloseButtonYOffset
      End Get
      Set(ByVal value As Integer)
        _CloseButtonYOffset = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The number of pixels to offset the X position of the close button when rendered."), _
     DefaultValue(0)> _
    Public Property CloseButtonXOffset() As Integer
      Get
        Return _CloseButtonXOffset
      End Get
      Set(ByVal value As Integer)
        _CloseButtonXOffset = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The height of the close button when rendering."), _
     DefaultValue(18)> _
    Public Property CloseButtonHeight() As Integer
      Get
        Return _CloseButtonHeight
      End Get
      Set(ByVal value As Integer)
        _CloseButtonHeight = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("The width of the close button when rendering."), _
     DefaultValue(18)> _
    Public Property CloseButtonWidth() As Integer
      Get
        Return _CloseButtonWidth
      End Get
      Set(ByVal value As Integer)
        _CloseButtonWidth = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Close Button"), _
     Description("Determines the style of the close button that will be rendered.")> _
    Public Property CloseButtonStyle() As CloseButtonType
      Get
        Return _CloseButtonStyle
      End Get
      Set(ByVal value As CloseButtonType)
        _CloseButtonStyle = value
        RedrawControl(RedrawOptions.CloseButton)
      End Set
    End Property

    <Category("StrataFrame: Instantiation Settings"), _
     Description("Determines the initial body visibility when the control instantiates.")> _
    Public Property InitialBodyVisibility() As InitialBodyVisibilityOptions
      Get
        Return _InitialBodyVisibility
      End Get
      Set(ByVal value As InitialBodyVisibilityOptions)
        ' Read only in Load. Changing it later has no effect on an existing control.
        _InitialBodyVisibility = value
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("Automatically flip the minimize button image when the button type is set to Custom."), _
     DefaultValue(True)> _
    Public Property AutoFlipOnCustom() As Boolean
      Get
        Return _AutoFlipOnCustom
      End Get
      Set(ByVal value As Boolean)
        ' Applies at the next repaint of a Custom minimize button.
        _AutoFlipOnCustom = value
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The image used for the minimize button when the mouse button is pressed down and the button style is set to Custom.")> _
    Public Property MinimizeButtonPressedImage() As Image
      Get
        Return _MinimizeButtonPressedImage
      End Get
      Set(ByVal value As Image)
        _MinimizeButtonPressedImage = value
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The image used for the minimize button when the mouse is hovering and the button style is set to Custom..")> _
    Public Property MinimizeButtonHotImage() As Image
      Get
        Return _MinimizeButtonHotImage
      End Get
      Set(ByVal value As Image)
        _MinimizeButtonHotImage = value
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The normal image used for the minimize button when the button style is set to Custom.")> _
    Public Property MinimizeButtonNormalImage() As Image
      Get
        Return _MinimizeButtonNormalImage
      End Get
      Set(ByVal value As Image)
        _MinimizeButtonNormalImage = value
        RedrawControl(RedrawOptions.MinimizeButton)
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("Determines the type of behavior that will be implemented when the MinimizeButtonBehavior is set to ShowAndHideBody.")> _
    Public Property MinimizeBodyBehavior() As MinimizeBodyBehaviorType
      Get
        Return _MinimizeBodyBehavior
      End Get
      Set(ByVal value As MinimizeBodyBehaviorType)
        ' Read at each click, so a change applies to the next collapse or expand.
        _MinimizeBodyBehavior = value
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("Determines how the minimize button will behave when clicked.")> _
    Public Property MinimizeButtonBehavior() As MinimizeButtonBehaviorType
      Get
        Return _MinimizeButtonBehavior
      End Get
      Set(ByVal value As MinimizeButtonBehaviorType)
        _MinimizeButtonBehavior = value
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The number of pixels to offset the Y position of the minimize button when rendered."), _
     DefaultValue(0)> _
    Public Property MinimizeButtonYOffset() As Integer
      Get
        Return _MinimizeButtonYOffset
      End Get
      Set(ByVal value As Integer)
        _MinimizeButtonYOffset = value
        RedrawControl(RedrawOptions.MinimizeButton)
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The number of pixels to offset the X position of the minimize button when rendered."), _
     DefaultValue(0)> _
    Public Property MinimizeButtonXOffset() As Integer
      Get
        Return _MinimizeButtonXOffset
      End Get
      Set(ByVal value As Integer)
        _MinimizeButtonXOffset = value
        RedrawControl(RedrawOptions.MinimizeButton)
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The height of the minimize button when rendered on the control."), _
     DefaultValue(18)> _
    Public Property MinimizeButtonHeight() As Integer
      Get
        Return _MinimizeButtonHeight
      End Get
      Set(ByVal value As Integer)
        _MinimizeButtonHeight = value
        RedrawControl(RedrawOptions.MinimizeButton)
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The width of the minimize button when rendered on the control."), _
     DefaultValue(18)> _
    Public Property MinimizeButtonWidth() As Integer
      Get
        Return _MinimizeButtonWidth
      End Get
      Set(ByVal value As Integer)
        _MinimizeButtonWidth = value
        RedrawControl(RedrawOptions.MinimizeButton)
      End Set
    End Property

    <Category("StrataFrame: Minimize Button"), _
     Description("The style of the minimize button that will be drawn within the title area.")> _
    Public Property MinimizeButtonStyle() As MinimizeButtonType
      Get
        Return _MinimizeButtonStyle
      End Get
      Set(ByVal value As MinimizeButtonType)
        _MinimizeButtonStyle = value
        RedrawControl(RedrawOptions.MinimizeButton)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The border color applied to the control.")> _
    Public Property BorderColor() As Color
      Get
        Return _BorderColor
      End Get
      Set(ByVal value As Color)
        _BorderColor = value
        RedrawControl(RedrawOptions.All)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("When True, a shadow will be added to the title text."), _
     DefaultValue(True)> _
    Public Property TitleShadow() As Boolean
      Get
        Return _TitleShadow
      End Get
      Set(ByVal value As Boolean)
        _TitleShadow = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The X offset to apply to the title text position."), _
     DefaultValue(5)> _
    Public Property TitleXOffset() As Integer
      Get
        Return _TitleXOffset
      End Get
      Set(ByVal value As Integer)
        _TitleXOffset = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The Y offset to apply to the title text position."), _
     DefaultValue(0)> _
    Public Property TitleYOffset() As Integer
      Get
        Return _TitleYOffset
      End Get
      Set(ByVal value As Integer)
        _TitleYOffset = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The secondary used when creating the title background gradient.")> _
    Public Property TitleSecondaryColor() As Color
      Get
        Return _TitleSecondaryColor
      End Get
      Set(ByVal value As Color)
        _TitleSecondaryColor = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The primary color used when creating the title background gradient.")> _
    Public Property TitlePrimaryColor() As Color
      Get
        Return _TitlePrimaryColor
      End Get
      Set(ByVal value As Color)
        _TitlePrimaryColor = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The text color used for the title.")> _
    Public Property TitleForeColor() As Color
      Get
        Return _TitleForeColor
      End Get
      Set(ByVal value As Color)
        _TitleForeColor = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The amount of curve that will be applied to the rounded corners of the title area.  This is only implemented when the TitleRoundCorners property is True."), _
     DefaultValue(10)> _
    Public Property TitleCornerCurve() As Integer
      Get
        Return _TitleCornerCurve
      End Get
      Set(ByVal value As Integer)
        _TitleCornerCurve = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("Determines if the top corners of the title will be rounded."), _
     DefaultValue(True)> _
    Public Property TitleRoundCorners() As Boolean
      Get
        Return _TitleRoundCorners
      End Get
      Set(ByVal value As Boolean)
        _TitleRoundCorners = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The text alignment of the title.")> _
    Public Property TitleAlignment() As HorizontalAlignment
      Get
        Return _TitleAlignment
      End Get
      Set(ByVal value As HorizontalAlignment)
        _TitleAlignment = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The font used when drawing the title.")> _
    Public Property TitleFont() As Font
      Get
        Return _TitleFont
      End Get
      Set(ByVal value As Font)
        _TitleFont = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The direction the gradient will be drawn within the title.")> _
    Public Property TitleGradientDirection() As Drawing2D.LinearGradientMode
      Get
        Return _TitleGradientDirection
      End Get
      Set(ByVal value As Drawing2D.LinearGradientMode)
        _TitleGradientDirection = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The title text for the container."), _
     DefaultValue("Title")> _
    Public Property Title() As String
      Get
        Return _Title
      End Get
      Set(ByVal value As String)
        _Title = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("The border width to apply to the control."), _
     DefaultValue(1)> _
    Public Property BorderWidth() As Integer
      Get
        Return _BorderWidth
      End Get
      Set(ByVal value As Integer)
        ' The padding reserved for the border is computed from this value only in Load.
        _BorderWidth = value
        RedrawControl(RedrawOptions.All)
      End Set
    End Property

    <Category("StrataFrame: Title Settings"), _
     Description("The height of the title area."), _
     DefaultValue(25)> _
    Public Property TitleHeight() As Integer
      Get
        Return _TitleHeight
      End Get
      Set(ByVal value As Integer)
        ' Also changes the collapsed height and the top padding, but the padding is applied only
        ' in Load.
        _TitleHeight = value
        RedrawControl(RedrawOptions.Title)
      End Set
    End Property

    <Category("StrataFrame: Appearance"), _
     Description("Determines if the background of the themed container is transparent showing through to the parent control on non-filled in areas."), _
     DefaultValue(True)> _
    Public Property TransparentBackground() As Boolean
      Get
        Return _TransparentBackground
      End Get
      Set(ByVal value As Boolean)
        _TransparentBackground = value
        Me.Invalidate()
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Paint event to simulate a transparent background.
    ''' </summary>
    ''' <param name="pevent">A <see cref="PaintEventArgs">PaintEventArgs</see> containing event specific information regarding the this event.</param>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
      ' When the background is transparent, the parent background is rendered into the _Background
      ' bitmap instead of onto the screen. DrawTitle later copies its top strip into the title
      ' area.
      If Me.IsHandleCreated AndAlso _TransparentBackground Then
        Try
          ' Any previous bitmap is released first, because the control size may have changed since
          ' the last paint.
          Try
            If _Background IsNot Nothing Then
              _Background.Dispose()
            End If
          Catch ex As Exception

          Finally
            _Background = Nothing
          End Try

          ' A zero width or height makes Bitmap throw, which the outer Catch absorbs. In that case
          ' no parent image is available for the title.
          _Background = New Bitmap(Me.Width, Me.Height)
          Dim Canvas As Graphics = Graphics.FromImage(_Background)

          ' Uses the original clip rectangle, so only the invalid area of the bitmap is filled.
          Dim E As PaintEventArgs = New PaintEventArgs(Canvas, pevent.ClipRectangle)

          ' The base class paints through the transparent BackColor path into the bitmap, not onto
          ' the screen.
          MyBase.OnPaintBackground(E)

          Canvas.Dispose()
          E.Dispose()
        Catch ex As Exception

        End Try
      End If
    End Sub

    ''' <summary>
    ''' This event is raised when it is time to repaint the control.
    ''' </summary>
    ''' <param name="e">An instance of <see cref="PaintEventArgs"/> describing the event raised.</param>
    Protected Overrides Sub OnStrataPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      ' All visible painting happens in DrawControl, which the base class calls through
      ' OnStrataPaint.
      DrawControl(e.Graphics)
    End Sub

    ''' <summary>
    ''' Will determine when a call needs to actually redraw the control.
    ''' </summary>
    ''' <param name="Options">A <see cref="StrataFrame.UI.RedrawOptions"/> indicating the options used for redrawing.</param>
    Private Sub RedrawControl(ByVal Options As RedrawOptions)
      ' Options is not used: every request invalidates the whole control. Nothing happens while
      ' _AllowDraw is False, which is before Load or EndInit, and during DrawControl.
      If _AllowDraw Then
        Me.Invalidate()
      End If
    End Sub

    ''' <summary>
    ''' Paints the whole control in a fixed order: background, button layout, title, buttons,
    ''' border, and then visual-style buttons on top.
    ''' </summary>
    Private Sub DrawControl(ByVal dc As Graphics)
      ' Nothing is painted until Load or EndInit sets _AllowDraw. Before then, the control shows
      ' only what OnPaintBackground and the base class paint.
      If _AllowDraw Then
        SetThemeProperties()
        ' In the designer, the body is always shown expanded, whatever collapse state is stored.
        If DesignMode Then
          _BodyVisible = True

          _RedrawBody = True
        End If
        ' Cleared for the duration of the paint so that any RedrawControl call made while drawing
        ' does not queue another Invalidate. It is set back at the end.
        _AllowDraw = False
        ' Both lists are rebuilt by DrawMinimizeButton and DrawCloseButton during this paint.
        ' Clearing them first keeps Dictionary.Add from failing on a key that is already present.
        _MinimizeImage.Clear()
        _CloseImage.Clear()

        dc.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        ' When the background is transparent, the parent's pixels stay. Otherwise the whole
        ' surface is filled with the theme or system base color.
        If Not _TransparentBackground Then
          dc.Clear(_DrawBaseBackgroundColor)
        End If

        If Not _InScroll Then
          DrawBackground(dc)
        Else
          DrawScrollingBackground(dc)
        End If

        ' Positions must be computed before DrawTitle, because the title width is limited by the
        ' button positions.
        CalculateButtonPositions()

        'render title
        DrawTitle(dc)

        ' The close button is drawn before the minimize button because the custom minimize layout
        ' reads _CloseButtonPosition.Width, which the custom close image can change.
        If _CloseButtonStyle <> CloseButtonType.None Then
          DrawCloseButton(dc)
        End If

        If _MinimizeButtonStyle <> MinimizeButtonType.None Then
          DrawMinimizeButton(dc)
        End If

        DrawBorder(dc)

        'Check for drawing windows designated buttons
        If _MinimizeImage.Count > 0 Then
          ' Visual-style buttons are drawn last, straight onto the window through CreateGraphics,
          ' so they sit on top of the border and title.
          For Each Button As MinimizeButtonType In _MinimizeImage.Keys
            Select Case Button
              Case MinimizeButtonType.WINDOWSMinimizeButton
                DrawWindowsMinimizeButton(_MinimizeImage.Item(Button))
              Case MinimizeButtonType.WINDOWSThemedDoubleArrow
                DrawWindowsThemedDoubleArrow(_MinimizeImage.Item(Button))
            End Select
          Next
        End If

        If _CloseImage.Count > 0 Then
          For Each Button As CloseButtonType In _CloseImage.Keys
            Select Case Button
              Case CloseButtonType.WindowsCloseButton
                DrawWindowsCloseButton(_CloseImage.Item(Button))
              Case CloseButtonType.WindowsExplorerCloseButton
                DrawWindowsExplorerCloseButton(_CloseImage.Item(Button))
            End Select
          Next
        End If

        ' Drawing is enabled again only if no exception escaped. An exception during painting
        ' would leave _AllowDraw False and stop all further painting.
        _AllowDraw = True
      End If
    End Sub

    ''' <summary>
    ''' Get the appropriate padding.
    ''' </summary>
    Private Function GetPadding() As Padding
      ' This is the inner area kept free of the border and title. For example, a border of 1 and a
      ' title of 25 give left 2, top 27, right 2 and bottom 2.
      Return New Padding(_BorderWidth + 1, _TitleHeight + (_BorderWidth + 1), _BorderWidth + 1, _BorderWidth + 1)
    End Function

    ''' <summary>
    ''' Draws the background of the control and any rendering.
    ''' </summary>
    Private Sub DrawScrollingBackground(ByVal DrawObj As Graphics)
      ' Draws the body during the scroll animation. It shows a slice of the screen capture made by
      ' SaveControlStates, so the body appears to slide under the title bar.
      Dim Destination, Source As Rectangle
      ' This is how far the control is currently shorter than its full height. For example, 325 -
      ' 225 = 100 skips the top 100 rows of the capture.
      Dim ScrollPixels As Integer = _OrgHeight - Me.Height

      Dim SourceYDiff As Integer
      ' A collapsing body starts one pixel lower, below the title separator line.
      If Not _BodyVisible Then
        SourceYDiff = _TitleHeight + 1
      Else
        SourceYDiff = _TitleHeight
      End If

      Destination = New Rectangle(0, SourceYDiff, _ScrollBodyCache.Width, Me.Height - _TitleHeight - 1)
      ' Continuing the example, the capture is 325 - 25 - 1 = 299 rows tall. The source starts at
      ' row 101 and is 199 rows tall, which matches the destination height of 225 - 25 - 1 = 199.
      Source = New Rectangle(0, ScrollPixels + 1, _ScrollBodyCache.Width, _ScrollBodyCache.Height - ScrollPixels)
      DrawObj.DrawImage(_ScrollBodyCache, Destination, Source, GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' Draws the background of the controls and any rendering.
    ''' </summary>
    Private Sub DrawBackground(ByVal DrawObj As Graphics)
      ' Paints the body below the title with the resolved gradient colors. The watermark is drawn
      ' on top only when an image is set and its opacity is above 0.
      Dim TitleGradient As New Drawing2D.LinearGradientBrush(New Rectangle(0, _TitleHeight, Me.Width, Me.Height - (_TitleHeight - 1)), _DrawBodyBackgroundPrimaryColor, _DrawBodyBackgroundSecondaryColor, _DrawBodyGradientDirection)
      DrawObj.FillRectangle(Brushes.Transparent, New Rectangle(0, _TitleHeight, Me.Width, Me.Height - _TitleHeight))
      DrawObj.FillRectangle(TitleGradient, New Rectangle(0, _TitleHeight, Me.Width, Me.Height - _TitleHeight))
      TitleGradient.Dispose()

      If _BodyWatermarkImage IsNot Nothing AndAlso _BodyWatermarkOpacityPercent > 0 Then
        DrawWatermark(DrawObj)
      End If
    End Sub

    ''' <summary>
    ''' Draw the watermark on the body of the control.
    ''' </summary>
    ''' <param name="DrawObj">A <see cref="Graphics">Graphics Object</see>.</param>
    Private Sub DrawWatermark(ByVal DrawObj As Graphics)
      ' Places the watermark by alignment. The image is skipped entirely when the body is shorter
      ' than the image height plus the offset.
      Dim XPos, YPos As Integer
      'ensure that we have enough room to draw the image
      If (Me.Height - _TitleHeight >= _BodyWatermarkImage.Height + _BodyWatermarkImageOffset) Then
        ' The opacity becomes the alpha scale of the color matrix. For example, 50 gives 0.5. The
        ' other entries of the ColorMatrix stay identity.
        _Matrix.Matrix33 = _BodyWatermarkOpacityPercent / 100
        _ImageAttr.SetColorMatrix(_Matrix)
        Select Case _BodyWatermarkAlignment
          Case ContentAlignment.BottomCenter
            XPos = ((Me.Width) - _BodyWatermarkImage.Width) / 2
            YPos = Me.Height - (_BodyWatermarkImage.Height + _BodyWatermarkImageOffset)
          Case ContentAlignment.BottomLeft
            XPos = _BodyWatermarkImageOffset
            YPos = Me.Height - (_BodyWatermarkImage.Height + _BodyWatermarkImageOffset)
          ' Bottom and right alignments measure from the outer control edge. For example, a
          ' 300x325 control with a 40x40 image and an offset of 5 places it at (255, 280).
          Case ContentAlignment.BottomRight
            XPos = (Me.Width) - (_BodyWatermarkImage.Width + _BodyWatermarkImageOffset)
            YPos = Me.Height - (_BodyWatermarkImage.Height + _BodyWatermarkImageOffset)
          ' Middle alignments centre within the body below the title. For example, (225 - 25 - 40)
          ' / 2 = 80, plus 25 gives y 105.
          Case ContentAlignment.MiddleCenter
            XPos = (Me.Width - _BodyWatermarkImage.Width) / 2
            YPos = (Me.Height - _TitleHeight - _BodyWatermarkImage.Height) / 2
            YPos += _TitleHeight
          Case ContentAlignment.MiddleLeft
            XPos = _BodyWatermarkImageOffset
            YPos = (Me.Height - _TitleHeight - _BodyWatermarkImage.Height) / 2
            YPos += _TitleHeight
          Case ContentAlignment.MiddleRight
            XPos = (Me.Width) - (_BodyWatermarkImage.Width + _BodyWatermarkImageOffset)
            YPos = (Me.Height - _TitleHeight - _BodyWatermarkImage.Height) / 2
            YPos += _TitleHeight
          Case ContentAlignment.TopCenter
            XPos = (Me.Width - _BodyWatermarkImage.Width) / 2
            YPos = _BodyWatermarkImageOffset + _TitleHeight
          Case ContentAlignment.TopLeft
            XPos = _BodyWatermarkImageOffset
            YPos = _BodyWatermarkImageOffset + _TitleHeight
          Case ContentAlignment.TopRight
            XPos = (Me.Width) - (_BodyWatermarkImage.Width + _BodyWatermarkImageOffset)
            YPos = _BodyWatermarkImageOffset + _TitleHeight
        End Select
        DrawObj.DrawImage(_BodyWatermarkImage, New Rectangle(XPos, YPos, _BodyWatermarkImage.Width, _BodyWatermarkImage.Height), 0, 0, _BodyWatermarkImage.Width, _BodyWatermarkImage.Height, GraphicsUnit.Pixel, _ImageAttr)
      End If
    End Sub

    ''' <summary>
    ''' Draws the border of the control.
    ''' </summary>
    Private Sub DrawBorder(ByVal DrawObj As Graphics)
      ' Uses the resolved border color, so a theme border color overrides BorderColor when themes
      ' apply.
      Dim DrawPen As New Pen(_DrawBorderColor, _BorderWidth)

      If _TitleRoundCorners Then
        DrawObj.DrawArc(DrawPen, New RectangleF(0, 0, _TitleCornerCurve, _TitleCornerCurve), 180, 90) 'top left
        ' The straight edges start where the arcs end, at half the curve. For example, a curve of
        ' 10 gives a top line from x 5 to Width - 6.
        DrawObj.DrawLine(DrawPen, New PointF(_TitleCornerCurve / 2, 0), New PointF(Me.Width - 1 - _TitleCornerCurve / 2, 0)) 'top
        DrawObj.DrawArc(DrawPen, New RectangleF(Me.Width - _TitleCornerCurve - 1, 0, _TitleCornerCurve, _TitleCornerCurve), 270, 90) 'top right
        DrawObj.DrawLine(DrawPen, New PointF(Me.Width - 1, _TitleCornerCurve / 2), New PointF(Me.Width - 1, Me.Height - 1)) 'right
        DrawObj.DrawLine(DrawPen, New PointF(0, Me.Height - 1), New PointF(Me.Width - 1, Me.Height - 1)) 'bottom
        DrawObj.DrawLine(DrawPen, New PointF(0, _TitleCornerCurve / 2), New PointF(0, Me.Height - 1)) 'left
      Else
        DrawObj.DrawRectangle(DrawPen, New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
      End If

      ' This is the separator between the title and the body. It is always drawn at y =
      ' TitleHeight.
      DrawObj.DrawLine(DrawPen, 0, _TitleHeight, Me.Width - 1, _TitleHeight)
      DrawPen.Dispose()
    End Sub

    ''' <summary>
    ''' Copies the designer property values into the _Draw fields that the painting code reads.
    ''' SetThemeProperties then overrides them when a theme applies.
    ''' </summary>
    Private Sub SetDrawingProperties()
      _DrawTitlePrimaryColor = _TitlePrimaryColor
      _DrawTitleSecondaryColor = _TitleSecondaryColor
      _DrawTitleGradientDirection = _TitleGradientDirection
      _DrawTitleForeColor = _TitleForeColor
      _DrawBorderColor = _BorderColor
      _DrawSymbolHotColor = _SymbolHotColor
      _DrawSymbolPressedColor = _SymbolPressedColor
      _DrawSymbolNormalColor = _SymbolNormalColor
      _DrawBodyBackgroundPrimaryColor = _BodyBackgroundPrimaryColor
      _DrawBodyBackgroundSecondaryColor = _BodyBackgroundSecondaryColor
      _DrawBodyGradientDirection = _BodyGradientDirection
      _DrawBaseBackgroundColor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' Will set the properties related to the application theme.
    ''' </summary>
    Private Sub SetThemeProperties()
      'Default to the normal properties
      SetDrawingProperties()
      ' Theme colors replace the user colors whenever theme support is not off and a theme is
      ' active.
      If _ThemeSupport <> ApplicationThemeSupport.DoNotSupportThemes AndAlso ApplicationTheme.Theme <> ApplicationThemeName.None Then
        ' Gradient end goes to the primary color and gradient begin to the secondary color.
        ' Because the title brush runs from secondary to primary, the theme gradient begins with
        ' its begin color.
        _DrawTitlePrimaryColor = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientEnd
        _DrawTitleSecondaryColor = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientBegin
        _DrawTitleForeColor = ApplicationTheme.ThemeProperties.GroupTitleTextColor
        _DrawBorderColor = ApplicationTheme.ThemeProperties.BorderColor
        _DrawSymbolHotColor = ApplicationTheme.ThemeProperties.ContainerSymbolHot
        _DrawSymbolPressedColor = ApplicationTheme.ThemeProperties.ContainerSymbolPressed
        _DrawSymbolNormalColor = ApplicationTheme.ThemeProperties.ContainerSymbolNormal
        _DrawBodyBackgroundPrimaryColor = ApplicationTheme.ThemeProperties.BodyGradientBegin
        _DrawBodyBackgroundSecondaryColor = ApplicationTheme.ThemeProperties.BodyGradientEnd
        _DrawBaseBackgroundColor = ApplicationTheme.ThemeProperties.SolidBackground
        ' The solid body setting only takes effect here, when a theme applies. Without a theme,
        ' the body gradient colors are used as set.
        If _RenderSolidBodyBackground Then
          _DrawBodyBackgroundPrimaryColor = ApplicationTheme.ThemeProperties.SolidBackground
          _DrawBodyBackgroundSecondaryColor = ApplicationTheme.ThemeProperties.SolidBackground
        End If
        ' Only OverrideTheme also takes the theme's gradient directions. Other supported modes
        ' keep the user's directions.
        If _ThemeSupport = ApplicationThemeSupport.OverrideTheme Then
          _DrawTitleGradientDirection = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientDirection
          _DrawBodyGradientDirection = ApplicationTheme.ThemeProperties.BodyGradientDirection
        End If
      End If
    End Sub

    ''' <summary>
    ''' Draws a standard 3D background of the button based on the colors provided.
    ''' </summary>
    Protected Sub Draw3DButtonBackground(ByVal Canvas As System.Drawing.Graphics, ByVal Bounds As System.Drawing.Rectangle)
      ' Fills a four-stop vertical gradient over a solid base, then draws an outer frame and a
      ' two-edge inner highlight.
      With Canvas
        Dim ColorArray(3) As Color
        ColorArray(0) = Color.FromArgb(200, SystemColors.ActiveCaption)
        ColorArray(1) = Color.FromArgb(128, SystemColors.ActiveCaption)
        ColorArray(2) = SystemColors.GradientActiveCaption
        ColorArray(3) = Color.FromArgb(60, SystemColors.GradientInactiveCaption)
        Dim Blend As New Drawing2D.ColorBlend(4)
        Blend.Colors = ColorArray
        ' The stops sit at 0, 20%, 80% and 100% of the height, matching the four colors above in
        ' order.
        Blend.Positions = New Single() {0.0F, 0.2F, 0.8F, 1.0F}
        Dim gp As New Drawing2D.GraphicsPath
        gp.AddRectangle(Bounds)
        Dim lgb As New Drawing2D.LinearGradientBrush(Bounds, Color.White, Color.White, Drawing2D.LinearGradientMode.Vertical)
        lgb.InterpolationColors = Blend
        ' The base fill shows through the partly transparent gradient colors.
        .FillRectangle(SystemBrushes.GradientInactiveCaption, Bounds)
        .FillRectangle(lgb, Bounds)
        .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Left, Bounds.Bottom)
        .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Right - 1, Bounds.Top)
        .DrawLine(SystemPens.ActiveCaption, Bounds.Right - 1, Bounds.Top, Bounds.Right - 1, Bounds.Bottom - 1)
        .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Bottom - 1, Bounds.Right - 1, Bounds.Bottom - 1)
        ' The inner highlight covers only the top and left edges, one pixel inside the frame.
        .DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Left + 1, Bounds.Bottom - 2)
        .DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Right - 2, Bounds.Top + 1)
        gp.Dispose()
        lgb.Dispose()
      End With
    End Sub

    ''' <summary>
    ''' Draws the border of the button based on the states.
    ''' </summary>
    Private Sub DrawButtonBorder(ByVal DrawObj As Graphics, ByVal ButtonWidth As Integer, ByVal ButtonHeight As Integer, ByVal MouseDown As Boolean, ByVal MouseOver As Boolean)
      ' Pressed takes precedence over hot, and hot over normal. The background uses the symbol
      ' background colors as set, while the frame uses the theme-resolved symbol colors.
      Dim BackBrush As Brush
      Dim BorderPen As Pen
      If MouseDown Then
        BackBrush = New SolidBrush(_SymbolBackgroundPressedColor)
        BorderPen = New Pen(_DrawSymbolPressedColor)
      ElseIf MouseOver Then
        BackBrush = New SolidBrush(_SymbolBackgroundHotColor)
        BorderPen = New Pen(_DrawSymbolHotColor)
      Else
        BackBrush = New SolidBrush(_SymbolBackgroundNormalColor)
        BorderPen = New Pen(_DrawSymbolNormalColor)
      End If


      ' The frame is one pixel smaller than the fill, so it lies on the last row and column
      ' instead of falling outside the bitmap.
      DrawObj.FillRectangle(BackBrush, New Rectangle(0, 0, ButtonWidth, ButtonHeight))
      DrawObj.DrawRectangle(BorderPen, New Rectangle(0, 0, ButtonWidth - 1, ButtonHeight - 1))
      BackBrush.Dispose()
      BorderPen.Dispose()
    End Sub

    ''' <summary>
    ''' Will draw the minimize button on the container.
    ''' </summary>
    Private Sub DrawMinimizeButton(ByVal DrawObj As Graphics)
      ' Each built-in style renders a new bitmap at _MinimizeButtonPosition. Visual-style buttons
      ' are only recorded here and are drawn at the end of DrawControl.
      Select Case _MinimizeButtonStyle
        Case MinimizeButtonType.Custom
          ' The custom image can change _MinimizeButtonPosition to the image size.
          Using ButtonImage As Image = GetCustomMinimizeButton()
            DrawObj.DrawImage(ButtonImage, _MinimizeButtonPosition)
          End Using
        Case MinimizeButtonType.Triangle
          Using ButtonImage As Image = GetDoubleChevron(False, False, False)
            DrawObj.DrawImage(ButtonImage, _MinimizeButtonPosition)
          End Using
        Case MinimizeButtonType.TriangleWithBorder
          Using ButtonImage As Image = GetDoubleChevron(True, False, False)
            DrawObj.DrawImage(ButtonImage, _MinimizeButtonPosition)
          End Using
        Case MinimizeButtonType.ThreeDTriangle
          ' The 3D style flips its background while hot and not pressed.
          Using ButtonImage As Image = GetDoubleChevron(True, True, Not _MouseDownOnMinimizeButton AndAlso _MouseOverMinimizeButton)
            DrawObj.DrawImage(ButtonImage, _MinimizeButtonPosition)
          End Using
        Case MinimizeButtonType.WINDOWSMinimizeButton
          ' When visual styles are not running, nothing is drawn for these styles, but the hit
          ' rectangle still exists.
          If Common.IsRunningThemes() Then
            _MinimizeImage.Add(MinimizeButtonType.WINDOWSMinimizeButton, _MinimizeButtonPosition)
          End If
        Case MinimizeButtonType.WINDOWSThemedDoubleArrow
          If Common.IsRunningThemes() Then
            _MinimizeImage.Add(MinimizeButtonType.WINDOWSThemedDoubleArrow, _MinimizeButtonPosition)
          End If
      End Select
    End Sub

    ''' <summary>
    ''' Builds the close button bitmap: an optional background or frame with the 8x8 cross centred
    ''' on top. For example, an 18x18 button places the cross at (5, 5).
    ''' </summary>
    Private Function GetStandardCrossButton(ByVal DrawBackground As Boolean, ByVal ThreeDBorder As Boolean, ByVal FlipBackground As Boolean) As Image
      Dim ButtonBitmap As New Bitmap(_CloseButtonWidth, _CloseButtonHeight)
      Dim DrawObj As Graphics = Graphics.FromImage(ButtonBitmap)


      Dim DrawPen As Pen
      If _MouseDownOnCloseButton Then
        DrawPen = New Pen(_DrawSymbolPressedColor)
      ElseIf _MouseOverCloseButton Then
        DrawPen = New Pen(_DrawSymbolHotColor)
      Else
        DrawPen = New Pen(_DrawSymbolNormalColor)
      End If

      Dim DrawImage As Image = GetStandardCross(DrawPen)

      Dim DrawPosLeft As Integer = (_CloseButtonWidth - DrawImage.Width) / 2
      Dim DrawPosTop As Integer = (_CloseButtonHeight - DrawImage.Height) / 2

      If DrawBackground Then
        If ThreeDBorder Then
          Draw3DButtonBackground(DrawObj, New Rectangle(0, 0, ButtonBitmap.Width, ButtonBitmap.Height))
        Else
          DrawButtonBorder(DrawObj, _CloseButtonWidth, _CloseButtonHeight, _MouseDownOnCloseButton, _MouseOverCloseButton)
        End If
      End If

      ' The flip happens before the cross is drawn, so only the background is mirrored and the
      ' cross keeps its orientation.
      If FlipBackground Then ButtonBitmap.RotateFlip(RotateFlipType.RotateNoneFlipY)

      DrawObj.DrawImage(DrawImage, New Rectangle(DrawPosLeft, DrawPosTop, DrawImage.Width, DrawImage.Height))
      DrawImage.Dispose()
      DrawObj.Dispose()
      DrawPen.Dispose()
      Return ButtonBitmap
    End Function

    ''' <summary>
    ''' Draws an 8x8 cross. Each diagonal is paired with a second line one pixel inward, which makes
    ''' the strokes 2 pixels thick.
    ''' </summary>
    Private Function GetStandardCross(ByVal DrawPen As Pen) As Image
      Dim CrossBitmap As New Bitmap(8, 8)
      Dim DrawObj As Graphics = Graphics.FromImage(CrossBitmap)

      DrawObj.DrawLine(DrawPen, New Point(0, CrossBitmap.Height - 1), New Point(CrossBitmap.Width - 1, 0))
      DrawObj.DrawLine(DrawPen, New Point(CrossBitmap.Width - 1, CrossBitmap.Height - 1), New Point(0, 0))

      DrawObj.DrawLine(DrawPen, New Point(1, CrossBitmap.Height - 1), New Point(CrossBitmap.Width - 2, 0))
      DrawObj.DrawLine(DrawPen, New Point(CrossBitmap.Width - 2, CrossBitmap.Height - 1), New Point(1, 0))

      DrawObj.Dispose()


      Return CrossBitmap
    End Function


    ''' <summary>
    ''' Builds the minimize button bitmap: two 7x4 chevrons stacked vertically over an optional
    ''' background, pointing up while the body is visible.
    ''' </summary>
    Private Function GetDoubleChevron(ByVal DrawBackground As Boolean, ByVal ThreeDBorder As Boolean, ByVal FlipBackground As Boolean) As Image
      Dim ButtonBitmap As New Bitmap(_MinimizeButtonWidth, _MinimizeButtonHeight)
      Dim DrawObj As Graphics = Graphics.FromImage(ButtonBitmap)
      Dim ButtonLeft, ButtonTop As Integer
      ButtonLeft = 0
      ButtonTop = 0
      Dim DrawPen As Pen
      If _MouseDownOnMinimizeButton Then
        DrawPen = New Pen(_DrawSymbolPressedColor)
      ElseIf _MouseOverMinimizeButton Then
        DrawPen = New Pen(_DrawSymbolHotColor)
      Else
        DrawPen = New Pen(_DrawSymbolNormalColor)
      End If

      If DrawBackground Then
        If ThreeDBorder Then
          Draw3DButtonBackground(DrawObj, New Rectangle(0, 0, ButtonBitmap.Width, ButtonBitmap.Height))
        Else
          DrawButtonBorder(DrawObj, _MinimizeButtonWidth, _MinimizeButtonHeight, _MouseDownOnMinimizeButton, _MouseOverMinimizeButton)
        End If
      End If

      ' Only the background is flipped. The chevrons are drawn afterwards, so they are not
      ' affected.
      If FlipBackground Then ButtonBitmap.RotateFlip(RotateFlipType.RotateNoneFlipY)

      Dim ChevronImage As Image = GetChevronImage(DrawPen)

      ' A collapsed body turns both chevrons to point down.
      If Not _BodyVisible Then ChevronImage.RotateFlip(RotateFlipType.RotateNoneFlipY)

      ' Centres the chevrons horizontally. For example, (18 - 7) / 2 = 5.5, which rounds to the
      ' even value 6.
      ButtonLeft = (_MinimizeButtonWidth - ChevronImage.Width) / 2
      ButtonTop = (_MinimizeButtonHeight - ChevronImage.Height) / 2

      ' The first chevron moves up by half its height and the second moves down by the same
      ' amount. For an 18 pixel button they land at y 5 and y 9.
      ButtonTop -= CInt(ChevronImage.Height / 2)

      DrawObj.DrawImage(ChevronImage, ButtonLeft, ButtonTop, ChevronImage.Width, ChevronImage.Height)

      ButtonTop = (_MinimizeButtonHeight - ChevronImage.Height) / 2
      ButtonTop += CInt(ChevronImage.Height / 2)

      DrawObj.DrawImage(ChevronImage, ButtonLeft, ButtonTop, ChevronImage.Width, ChevronImage.Height)
      ChevronImage.Dispose()

      DrawObj.Dispose()
      DrawPen.Dispose()

      Return ButtonBitmap
    End Function

    ''' <summary>
    ''' Draws a 7x4 caret pointing up, made of two nested V shapes for a 2 pixel stroke.
    ''' </summary>
    Private Function GetChevronImage(ByVal DrawPen As Pen) As Image
      Dim ChevronBitmap As New Bitmap(7, 4)
      Dim DrawObj As Graphics = Graphics.FromImage(ChevronBitmap)

      ' Default smoothing keeps the small glyph on exact pixels instead of anti-aliasing it.
      DrawObj.SmoothingMode = Drawing2D.SmoothingMode.Default

      DrawObj.DrawLine(DrawPen, New Point(0, 3), New Point(3, 0))
      DrawObj.DrawLine(DrawPen, New Point(3, 0), New Point(6, 3))

      DrawObj.DrawLine(DrawPen, New Point(1, 3), New Point(3, 1))
      DrawObj.DrawLine(DrawPen, New Point(3, 1), New Point(5, 3))
      DrawObj.Dispose()


      Return ChevronBitmap
    End Function

    ''' <summary>
    ''' Render any special effects that may have been applied to the title.
    ''' </summary>
    Private Sub RenderEffects(ByVal DrawObj As Graphics)
      ' Chooses between the theme's group effect and the control's own SpecialEffect.
      Dim RenderEffect As ApplicationThemeEffects
      Dim ThemeSupport As ApplicationThemeSupport = _ThemeSupport

      ' With no active theme, the control's own effect applies, whatever ThemeSupport is set to.
      If ApplicationTheme.Theme = ApplicationThemeName.None Then
        ThemeSupport = ApplicationThemeSupport.DoNotSupportThemes
      End If

      ' Only OverrideTheme uses the theme effect. DoNotSupportThemes, and any other value, use
      ' SpecialEffect.
      If ThemeSupport = ApplicationThemeSupport.OverrideTheme Then
        RenderEffect = ApplicationTheme.ThemeProperties.GroupSpecialEffect
      Else
        RenderEffect = _SpecialEffect
      End If

      Select Case RenderEffect
        Case ApplicationThemeEffects.Glass
          RenderGlass(DrawObj)
        Case ApplicationThemeEffects.RefractiveLight
          RenderRefractedLight(DrawObj)
      End Select
    End Sub

    ''' <summary>
    ''' Render the glass effect to this form.
    ''' </summary>
    Private Sub RenderGlass(ByVal DrawObj As Graphics)
      ' Builds the glass overlay paths. The upper path is the top half of the title with rounded
      ' corners, and the lower path is the bottom half.
      Dim UpperArea As Image
      Dim UpperPath As New Drawing2D.GraphicsPath
      Dim LowerPath As New Drawing2D.GraphicsPath

      Dim Bounds As New Rectangle(0, 0, Me.Width - 1, _TitleHeight)

      If _TitleRoundCorners Then
        UpperPath.AddArc(New RectangleF(Bounds.Left, Bounds.Top, _TitleCornerCurve, _TitleCornerCurve), 180, 90)
        UpperPath.AddArc(New RectangleF(Bounds.Width - _TitleCornerCurve, Bounds.Top, _TitleCornerCurve, _TitleCornerCurve), 270, 90)
        ' For example, a title of 25 and a curve of 10 give a rectangle from y 5 that is 12.5 - 5
        ' = 7.5 tall, so the upper path ends at the middle of the title.
        UpperPath.AddRectangle(New RectangleF(Bounds.Left, _TitleCornerCurve / 2 + Bounds.Top, Bounds.Width, (Bounds.Height / 2) - (_TitleCornerCurve / 2)))
        UpperPath.CloseAllFigures()
      Else
        UpperPath.AddRectangle(New RectangleF(Bounds.Left, Bounds.Top, Bounds.Width, _TitleHeight / 2))
      End If
      ' The lower half starts at TitleHeight / 2, which is 12.5 for a 25 pixel title, and is the
      ' same height.
      LowerPath.AddRectangle(New RectangleF(Bounds.Left, _TitleHeight / 2, Bounds.Width, _TitleHeight / 2))

      UpperArea = ApplicationTheme.RenderGlassOverlay(Bounds, UpperPath, LowerPath)
      DrawObj.DrawImage(UpperArea, Bounds)

      UpperArea.Dispose()
      UpperPath.Dispose()
      LowerPath.Dispose()
    End Sub

    ''' <summary>
    ''' Will render the refractive light effect on this control.
    ''' </summary>
    Private Sub RenderRefractedLight(ByVal DrawObj As Graphics)
      ' Builds the refraction path over the title and draws the overlay that ApplicationTheme
      ' renders for it.
      Dim TopArea As Image
      Dim RefractionPath As New Drawing2D.GraphicsPath

      Dim Bounds As New Rectangle(0, 0, Me.Width - 1, _TitleHeight)

      If _TitleRoundCorners Then
        RefractionPath.AddArc(New RectangleF(Bounds.Left, Bounds.Top, _TitleCornerCurve, _TitleCornerCurve), 180, 90)
        RefractionPath.AddArc(New RectangleF(Bounds.Width - _TitleCornerCurve, Bounds.Top, _TitleCornerCurve, _TitleCornerCurve), 270, 90)
        RefractionPath.AddRectangle(New RectangleF(Bounds.Left, _TitleCornerCurve / 2 + Bounds.Top, Bounds.Width, (Bounds.Height / 2) - (_TitleCornerCurve / 2)))
        ' With rounded corners the path also includes the lower half, so it covers the whole
        ' title. With square corners only the upper half is used.
        RefractionPath.AddRectangle(New RectangleF(Bounds.Left, _TitleHeight / 2, Bounds.Width, _TitleHeight / 2))
        RefractionPath.CloseAllFigures()
      Else
        RefractionPath.AddRectangle(New RectangleF(Bounds.Left, Bounds.Top, Bounds.Width, _TitleHeight / 2))
      End If


      TopArea = ApplicationTheme.RenderRefractedOverlay(Bounds, RefractionPath)

      DrawObj.DrawImage(TopArea, Bounds)

      TopArea.Dispose()
      RefractionPath.Dispose()
    End Sub

    ''' <summary>
    ''' Calculate the positions to draw the close and minimize buttons.
    ''' </summary>
    Private Sub CalculateButtonPositions()
      ' Computes both button rectangles from the stored sizes and offsets. A right-aligned title
      ' moves the buttons to the left edge.
      Dim XPos, YPos As Integer
      ' The close button sits nearest the outer edge. In the default layout it is at Width -
      ' (width + TitleXOffset). For example, 300 - (18 + 5) = 277.
      If _TitleAlignment = HorizontalAlignment.Right Then
        XPos = _TitleXOffset
      Else
        XPos = Me.Width - (_CloseButtonWidth + _TitleXOffset)
      End If

      XPos = XPos + _CloseButtonXOffset


      ' Centres the button vertically. For example, (25 - 18) / 2 = 3.5, which is rounded to the
      ' even value 4 on assignment.
      YPos = (_TitleHeight - _CloseButtonHeight) / 2

      YPos = YPos + _CloseButtonYOffset


      _CloseButtonPosition = New Rectangle(XPos, YPos, _CloseButtonWidth, _CloseButtonHeight)

      If _TitleAlignment = HorizontalAlignment.Right Then
        XPos = _TitleXOffset
      Else
        XPos = Me.Width - (_MinimizeButtonWidth + _TitleXOffset)
      End If

      ' The minimize button goes next to the close button with a 4 pixel gap. For example, 300 -
      ' (18 + 5) - 18 - 4 = 255.
      If _TitleAlignment = HorizontalAlignment.Right Then
        XPos = _TitleXOffset
        XPos = XPos + _MinimizeButtonXOffset
        If _CloseButtonStyle <> CloseButtonType.None Then
          XPos = XPos + _CloseButtonPosition.Width
          XPos = XPos + 4
        End If
      Else
        XPos = Me.Width - (_MinimizeButtonWidth + _TitleXOffset)
        ' In the default layout a positive MinimizeButtonXOffset moves the button left, while
        ' CloseButtonXOffset moves it right. With a right-aligned title, both offsets move right.
        XPos = XPos - _MinimizeButtonXOffset
        If _CloseButtonStyle <> CloseButtonType.None Then
          XPos = XPos - _CloseButtonPosition.Width
          XPos = XPos - 4
        End If
      End If

      _MinimizeImage.Clear()

      ' The minimize button is centred vertically the same way as the close button, using its own
      ' height and Y offset.
      YPos = (_TitleHeight - _MinimizeButtonHeight) / 2

      YPos = YPos + _MinimizeButtonYOffset

      Me._MinimizeButtonPosition = New Rectangle(XPos, YPos, _MinimizeButtonWidth, _MinimizeButtonHeight)
    End Sub

    ''' <summary>
    ''' Draws the close button.
    ''' </summary>
    Private Sub DrawCloseButton(ByVal DrawObj As Graphics)
      ' Each built-in close style renders a new bitmap at _CloseButtonPosition. Visual-style
      ' buttons are only recorded and are drawn at the end of DrawControl.
      Select Case _CloseButtonStyle
        Case CloseButtonType.CustomPicture
          Using ButtonImage As Image = GetCustomCloseButton()
            DrawObj.DrawImage(ButtonImage, _CloseButtonPosition)
          End Using
        Case CloseButtonType.StandardCross
          Using ButtonImage As Image = GetStandardCrossButton(False, False, False)
            DrawObj.DrawImage(ButtonImage, _CloseButtonPosition)
          End Using
        Case CloseButtonType.CrossWithBorder
          Using ButtonImage As Image = GetStandardCrossButton(True, False, False)
            DrawObj.DrawImage(ButtonImage, _CloseButtonPosition)
          End Using
        Case CloseButtonType.ThreeDCross
          Using ButtonImage As Image = GetStandardCrossButton(True, True, Not _MouseDownOnCloseButton AndAlso _MouseOverCloseButton)
            DrawObj.DrawImage(ButtonImage, _CloseButtonPosition)
          End Using
        ' When visual styles are not running, nothing is drawn, but clicks on the area are still
        ' handled.
        Case CloseButtonType.WindowsCloseButton
          If Common.IsRunningThemes() Then
            _CloseImage.Add(CloseButtonType.WindowsCloseButton, _CloseButtonPosition)
          End If
        Case CloseButtonType.WindowsExplorerCloseButton
          If Common.IsRunningThemes() Then
            _CloseImage.Add(CloseButtonType.WindowsExplorerCloseButton, _CloseButtonPosition)
          End If
      End Select
    End Sub

    Private Sub DrawWindowsExplorerCloseButton(ByVal Location As Rectangle)
      ' Draws straight onto the window, outside the paint Graphics, so it runs after the rest of
      ' the paint to stay on top.
      Dim DrawObj As System.Drawing.Graphics = Me.CreateGraphics
      Dim ButtonRenderer As System.Windows.Forms.VisualStyles.VisualStyleRenderer

      If _MouseDownOnCloseButton Then
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.HeaderClose.Pressed)
      ElseIf _MouseOverCloseButton Then
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.HeaderClose.Hot)
      Else
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.HeaderClose.Normal)
      End If
      ButtonRenderer.DrawBackground(DrawObj, Location)
      DrawObj.Dispose()

    End Sub


    ''' <summary>
    ''' Uses the window caption close button element in the same pressed, hot and normal order as
    ''' the other buttons.
    ''' </summary>
    Private Sub DrawWindowsCloseButton(ByVal Location As Rectangle)
      Dim DrawObj As System.Drawing.Graphics = Me.CreateGraphics
      Dim ButtonRenderer As System.Windows.Forms.VisualStyles.VisualStyleRenderer

      If _MouseDownOnCloseButton Then
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.Window.CloseButton.Pressed)
      ElseIf _MouseOverCloseButton Then
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.Window.CloseButton.Hot)
      Else
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.Window.CloseButton.Normal)
      End If
      DrawObj.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

      ButtonRenderer.DrawBackground(DrawObj, Location)
      DrawObj.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the close button to the screen.
    ''' </summary>
    Private Function GetCustomCloseButton() As Image
      ' Returns a copy of the state image and moves _CloseButtonPosition to that image's size, so
      ' hit testing matches what is drawn.
      Dim CloseButtonImage As Bitmap
      Dim XPos, YPos As Integer
      ' If the image for the current state is Nothing, Clone throws. The exception is caught and a
      ' blank bitmap of the configured size is used instead.
      Try
        If _MouseDownOnCloseButton Then
          CloseButtonImage = _CloseButtonPressedImage.Clone
        ElseIf _MouseOverCloseButton Then
          CloseButtonImage = _CloseButtonHotImage.Clone
        Else
          CloseButtonImage = _CloseButtonNormalImage.Clone
        End If
      Catch ex As Exception
        CloseButtonImage = New Bitmap(_CloseButtonWidth, _CloseButtonHeight)
      End Try
      ' In the default layout a positive CloseButtonXOffset moves a custom close button left here.
      ' In CalculateButtonPositions the same offset moves the button right.
      If _TitleAlignment = HorizontalAlignment.Right Then
        XPos = _TitleXOffset
        XPos = XPos + _CloseButtonXOffset
      Else
        XPos = (Me.Width) - (CloseButtonImage.Width + _TitleXOffset)
        XPos = XPos - _CloseButtonXOffset
      End If


      YPos = (_TitleHeight - CloseButtonImage.Height) / 2

      YPos = YPos + _CloseButtonYOffset

      _CloseButtonPosition = New Rectangle(XPos, YPos, CloseButtonImage.Width, CloseButtonImage.Height)
      Return CloseButtonImage
    End Function

    ''' <summary>
    ''' Load the custom minimize button.
    ''' </summary>
    Private Function GetCustomMinimizeButton() As Image
      ' Returns a copy of the state image, flipped when needed, and moves _MinimizeButtonPosition
      ' to its size.
      Dim MinimizeButtonImage As Bitmap
      Try
        If _MouseDownOnMinimizeButton Then
          MinimizeButtonImage = _MinimizeButtonPressedImage.Clone
        ElseIf _MouseOverMinimizeButton Then
          MinimizeButtonImage = _MinimizeButtonHotImage.Clone
        Else
          MinimizeButtonImage = _MinimizeButtonNormalImage.Clone
        End If
        ' With AutoFlip on, the image is drawn flipped while the body is visible and as supplied
        ' while the body is collapsed.
        If _AutoFlipOnCustom AndAlso _BodyVisible Then
          MinimizeButtonImage.RotateFlip(RotateFlipType.RotateNoneFlipY)
        End If
      Catch ex As Exception
        'swallow this exception.  Simply draw an empty image.
        MinimizeButtonImage = New Bitmap(_MinimizeButtonWidth, _MinimizeButtonHeight)
      End Try


      ' Reads _CloseButtonPosition.Width, so DrawCloseButton must run first in the same paint.
      Dim XPos, YPos As Integer
      If _TitleAlignment = HorizontalAlignment.Right Then
        XPos = _TitleXOffset
        XPos = XPos + _MinimizeButtonXOffset
        If _CloseButtonStyle <> CloseButtonType.None Then
          XPos = XPos + _CloseButtonPosition.Width
          XPos = XPos + 4
        End If
      Else
        XPos = Me.Width - (MinimizeButtonImage.Width + _TitleXOffset)
        XPos = XPos - _MinimizeButtonXOffset
        If _CloseButtonStyle <> CloseButtonType.None Then
          XPos = XPos - _CloseButtonPosition.Width
          XPos = XPos - 4
        End If
      End If

      YPos = (_TitleHeight - MinimizeButtonImage.Height) / 2
      YPos = YPos + _MinimizeButtonYOffset

      _MinimizeButtonPosition = New Rectangle(XPos, YPos, MinimizeButtonImage.Width, MinimizeButtonImage.Height)
      Return MinimizeButtonImage

    End Function

    ''' <summary>
    ''' Draws the minimize button to the screen.
    ''' </summary>
    Private Sub DrawWindowsMinimizeButton(ByVal Location As Rectangle)
      ' Draws the caption minimize button straight onto the window for the current mouse state.
      Dim DrawObj As System.Drawing.Graphics = Me.CreateGraphics
      Dim ButtonRenderer As System.Windows.Forms.VisualStyles.VisualStyleRenderer
      If _MouseDownOnMinimizeButton Then
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.Window.MinButton.Pressed)
      ElseIf _MouseOverMinimizeButton Then
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.Window.MinButton.Hot)
      Else
        ButtonRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.Window.MinButton.Normal)
      End If
      ButtonRenderer.DrawBackground(DrawObj, Location)
      DrawObj.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the bottom of the titles double chevron.
    ''' </summary>
    Private Sub DrawWindowsThemedDoubleArrow(ByVal Location As Rectangle)
      ' Draws the explorer bar group glyph. The glyph shows expand while the body is collapsed and
      ' collapse while it is visible.
      Dim DrawObj As System.Drawing.Graphics = Me.CreateGraphics
      Dim MinButRenderer As System.Windows.Forms.VisualStyles.VisualStyleRenderer

      DrawObj.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

      'handle themed state
      If Not _BodyVisible Then
        'down arrow
        If _MouseDownOnMinimizeButton Then
          ' The body is collapsed here, so the glyph offers expand.
          MinButRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.SpecialGroupExpand.Pressed)
        ElseIf _MouseOverMinimizeButton Then
          MinButRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.SpecialGroupExpand.Hot)
        Else
          MinButRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.SpecialGroupExpand.Normal)
        End If
      Else
        'up arrow
        If _MouseDownOnMinimizeButton Then
          MinButRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.SpecialGroupCollapse.Pressed)
        ElseIf _MouseOverMinimizeButton Then
          MinButRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.SpecialGroupCollapse.Hot)
        Else
          MinButRenderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ExplorerBar.SpecialGroupCollapse.Normal)
        End If
      End If

      MinButRenderer.DrawBackground(DrawObj, Location)
      DrawObj.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the title for the control.
    ''' </summary>
    Private Sub DrawTitle(ByVal DrawObj As Graphics)
      ' Paints the title strip, its text, the optional image and any special effect, clipped to
      ' the space left of the buttons.
      Dim TitlePath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Alternate) 'will allow me to add shapes together into one object.
      ' The brush runs from the secondary color to the primary color, so the secondary color
      ' appears at the start of the gradient.
      Dim TitleBackground As New Drawing2D.LinearGradientBrush(New RectangleF(0, 0, Me.Width, _TitleHeight), _DrawTitleSecondaryColor, _DrawTitlePrimaryColor, _DrawTitleGradientDirection)
      Dim XPos, YPos As Integer
      Dim TotalXOffset As Integer = _TitleXOffset * 2
      Dim MaxWidth As Integer = Me.Width - (TotalXOffset)
      Dim TitleInMain, TitleInShadow As Rectangle
      Dim sFormat As New StringFormat

      sFormat.Alignment = StringAlignment.Near
      sFormat.LineAlignment = StringAlignment.Center
      sFormat.FormatFlags = StringFormatFlags.NoWrap
      sFormat.Trimming = StringTrimming.EllipsisWord

      'determine space restrictions
      If _TitleAlignment = HorizontalAlignment.Left Then
        ' Only left-aligned titles stop before the buttons. For example, with the minimize button
        ' at 255 and an offset of 5, MaxWidth is 250. The centre and right alignments keep the
        ' full width less both offsets.
        If _MinimizeButtonStyle <> MinimizeButtonType.None Then
          MaxWidth = _MinimizeButtonPosition.Left - _TitleXOffset
        ElseIf _MinimizeButtonStyle = MinimizeButtonType.None AndAlso _CloseButtonStyle <> CloseButtonType.None Then
          MaxWidth = _CloseButtonPosition.Left - _TitleXOffset
        Else
          MaxWidth = (Me.Width - (_TitleXOffset * 2))
        End If

      End If

      'Draw the background image here first if there is one

      If _Background IsNot Nothing Then
        ' Copies the parent background captured in OnPaintBackground into the title strip first,
        ' so the rounded corners show the parent through.
        DrawObj.DrawImage(_Background _
      , New Rectangle(0, 0, Me.Width, _TitleHeight) _
      , New Rectangle(0, 0, Me.Width, _TitleHeight) _
      , GraphicsUnit.Pixel)
      End If

      Dim ShadowBrush As Brush
      ' The shadow is darker (alpha 100 instead of 50) under the Metallic visual-style color
      ' scheme.
      If System.Windows.Forms.VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
        ShadowBrush = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
      Else
        ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
      End If
      If _TitleRoundCorners Then
        ' The two arcs and the closing line form one strip TitleCornerCurve / 2 tall with rounded
        ' ends. For example, a curve of 10 gives a strip 5 pixels tall.
        TitlePath.AddArc(New RectangleF(0, 0, _TitleCornerCurve, _TitleCornerCurve), 180, 90)
        TitlePath.AddArc(New RectangleF(Me.Width - _TitleCornerCurve, 0, _TitleCornerCurve, _TitleCornerCurve), 270, 90)
        ' The rectangle starts right below the rounded strip. For example, it runs from y 5 with
        ' height 20 for a 25 pixel title, so the Alternate fill mode never sees an overlap.
        TitlePath.AddRectangle(New RectangleF(0, _TitleCornerCurve / 2, Me.Width, _TitleHeight - _TitleCornerCurve / 2))
        TitlePath.CloseAllFigures()
        DrawObj.FillPath(TitleBackground, TitlePath)
      Else
        DrawObj.FillRectangle(TitleBackground, New Rectangle(0, 0, Me.Width, _TitleHeight))
      End If

      'determine the width that the title will have 

      Dim TitleSpace As SizeF = DrawObj.MeasureString(_Title, _TitleFont)

      'check for image
      Dim YImagePos As Integer
      Dim XImagePos As Integer
      If _TitleImage IsNot Nothing Then
        ' The text box starts 2 pixels past the image and is narrowed by the same amount, so the
        ' text never overlaps the image.
        TitleInMain = New Rectangle(_TitleXOffset + _TitleImage.Width + 2, _TitleYOffset, MaxWidth - _TitleImage.Width - 2, _TitleHeight)
        ' With an image the shadow moves 1 pixel down only. Without one it moves 1 pixel right and
        ' 1 pixel down.
        TitleInShadow = New Rectangle(_TitleXOffset + _TitleImage.Width + 2, TitleInMain.Top + 1, MaxWidth - _TitleImage.Width - 2, _TitleHeight)
      Else
        TitleInMain = New Rectangle(_TitleXOffset, _TitleYOffset, MaxWidth, _TitleHeight)
        TitleInShadow = New Rectangle(TitleInMain.Left + 1, TitleInMain.Top + 1, MaxWidth, _TitleHeight)
      End If
      ' The text is placed by the alignment of sFormat within TitleInMain. The image position is
      ' set here.
      Select Case _TitleAlignment
        Case HorizontalAlignment.Left
          sFormat.Alignment = StringAlignment.Near
          XPos = _TitleXOffset
          If _TitleImage IsNot Nothing Then
            XImagePos = XPos
            XPos += (_TitleImage.Width + 2)
          End If
        Case HorizontalAlignment.Center
          sFormat.Alignment = StringAlignment.Center
          XPos = ((Me.Width - TitleSpace.Width) / 2)
          If _TitleImage IsNot Nothing Then
            XImagePos = _TitleXOffset
          End If
        Case HorizontalAlignment.Right
          sFormat.Alignment = StringAlignment.Far
          XPos = (Me.Width - (TitleSpace.Width + _TitleXOffset))
          If _TitleImage IsNot Nothing Then
            ' The text box starts at the left offset instead, so it ends 2 pixels before the image.
            TitleInMain.X = _TitleXOffset
            TitleInShadow.X = _TitleXOffset
            XImagePos = Me.Width - (_TitleImage.Width + _TitleXOffset)
            XPos = XImagePos - (TitleSpace.Width)
          End If
      End Select
      If _TitleImage IsNot Nothing Then
        ' Centres the image vertically but never closer than 2 pixels to the top. For example, a
        ' 16 pixel image in a 25 pixel title gives 4.5, which rounds to the even value 4.
        YImagePos = (_TitleHeight - _TitleImage.Height) / 2
        If YImagePos < 2 Then YImagePos = 2
        DrawObj.DrawImage(_TitleImage, XImagePos, YImagePos, _TitleImage.Width, _TitleImage.Height)
      End If
      YPos = (_TitleHeight - TitleSpace.Height) / 2
      If _TitleRoundCorners Then
        YPos += CInt(_TitleCornerCurve / 4)
      End If
      YPos = YPos + _TitleYOffset

      Dim DrawBrush As New SolidBrush(_DrawTitleForeColor)

      ' The shadow is drawn first so the main text covers it.
      If _TitleShadow Then
        DrawObj.DrawString(_Title, _TitleFont, ShadowBrush, TitleInShadow, sFormat)
      End If

      DrawObj.DrawString(_Title, _TitleFont, DrawBrush, TitleInMain, sFormat)

      RenderEffects(DrawObj)

      TitlePath.Dispose()
      TitleBackground.Dispose()
      DrawBrush.Dispose()
      ShadowBrush.Dispose()
      sFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Adds a component to the container.
    ''' </summary>
    Public Sub Add(ByVal component As System.ComponentModel.IComponent) Implements System.ComponentModel.IContainer.Add
      Me._components.Add(component)
    End Sub

    ''' <summary>
    ''' Adds a component to the container and assigns it a name.
    ''' </summary>
    Public Sub Add(ByVal component As System.ComponentModel.IComponent, ByVal name As String) Implements System.ComponentModel.IContainer.Add
      Me._components.Add(component, name)
    End Sub

    ''' <summary>
    ''' Gets the ComponentCollection that contains all the components in the Container.
    ''' </summary>
    Public ReadOnly Property Components() As System.ComponentModel.ComponentCollection Implements System.ComponentModel.IContainer.Components
      Get
        Return Me._components
      End Get
    End Property

    ''' <summary>
    ''' Removes a component from the container.
    ''' </summary>
    Public Sub Remove(ByVal component As System.ComponentModel.IComponent) Implements System.ComponentModel.IContainer.Remove
      Me._components.Remove(component)
    End Sub

    ''' <summary>
    ''' Hit tests against the minimize rectangle computed during the last paint. If no paint has
    ''' happened yet, the rectangle is empty at (0,0).
    ''' </summary>
    Private Sub MinimizeButtonMouseMove(ByVal e As MouseEventArgs)
      Dim MouseInBounds As Boolean = False
      ' Right and Bottom are one past the last pixel, and the test is inclusive. For example, a
      ' button at X 277, 18 pixels wide, accepts X from 277 to 295.
      If e.Location.X >= _MinimizeButtonPosition.Left Then
        If e.Location.X <= _MinimizeButtonPosition.Right Then
          If e.Location.Y >= _MinimizeButtonPosition.Top Then
            If e.Location.Y <= _MinimizeButtonPosition.Bottom Then
              MouseInBounds = True
            End If
          End If
        End If
      End If

      ' The hot state is entered only when the button is not held down, so the pressed look wins
      ' until release. The invalidate happens only on a change, which avoids a repaint on every
      ' mouse move.
      If MouseInBounds AndAlso Not _MouseOverMinimizeButton AndAlso Not _MouseDownOnMinimizeButton AndAlso _MinimizeButtonStyle <> MinimizeButtonType.None Then
        _MouseOverMinimizeButton = True
        Me.Cursor = Cursors.Hand
        Me.Invalidate()
      ElseIf Not MouseInBounds AndAlso _MouseOverMinimizeButton Then
        _MouseOverMinimizeButton = False
        Me.Cursor = Cursors.Arrow
        Me.Invalidate()
      End If
    End Sub

    Private Sub CloseButtonMouseMove(ByVal e As MouseEventArgs)
      Dim MouseInBounds As Boolean = False
      If e.Location.X >= _CloseButtonPosition.Left Then
        If e.Location.X <= _CloseButtonPosition.Right Then
          If e.Location.Y >= _CloseButtonPosition.Top Then
            If e.Location.Y <= _CloseButtonPosition.Bottom Then
              MouseInBounds = True
            End If
          End If
        End If
      End If

      If MouseInBounds AndAlso Not _MouseOverCloseButton AndAlso Not _MouseDownOnCloseButton AndAlso _CloseButtonStyle <> CloseButtonType.None Then
        _MouseOverCloseButton = True
        Me.Cursor = Cursors.Hand
        Me.Invalidate()
      ElseIf Not MouseInBounds AndAlso _MouseOverCloseButton Then
        _MouseOverCloseButton = False
        Me.Cursor = Cursors.Arrow
        Me.Invalidate()
      End If
    End Sub

    Private Sub MinimizeButtonMouseDown(ByVal e As MouseEventArgs)
      Dim MouseInBounds As Boolean = False
      If e.Location.X >= _MinimizeButtonPosition.Left Then
        If e.Location.X <= _MinimizeButtonPosition.Right Then
          If e.Location.Y >= _MinimizeButtonPosition.Top Then
            If e.Location.Y <= _MinimizeButtonPosition.Bottom Then
              MouseInBounds = True
            End If
          End If
        End If
      End If

      ' A press only starts on a visible button style. Hit testing uses the computed rectangle
      ' even when a visual-style button was not drawn because IsRunningThemes returned False.
      If MouseInBounds AndAlso Not _MouseDownOnMinimizeButton AndAlso _MinimizeButtonStyle <> MinimizeButtonType.None Then
        _MouseDownOnMinimizeButton = True
        Me.Cursor = Cursors.Hand
        Me.Invalidate()
      ElseIf Not MouseInBounds AndAlso _MouseDownOnMinimizeButton Then
        _MouseDownOnMinimizeButton = False
        Me.Cursor = Cursors.Arrow
        Me.Invalidate()
      End If
    End Sub

    Private Sub CloseButtonMouseDown(ByVal e As MouseEventArgs)
      Dim MouseInBounds As Boolean = False
      If e.Location.X >= _CloseButtonPosition.Left Then
        If e.Location.X <= _CloseButtonPosition.Right Then
          If e.Location.Y >= _CloseButtonPosition.Top Then
            If e.Location.Y <= _CloseButtonPosition.Bottom Then
              MouseInBounds = True
            End If
          End If
        End If
      End If

      If MouseInBounds AndAlso Not _MouseDownOnCloseButton AndAlso _CloseButtonStyle <> CloseButtonType.None Then
        _MouseDownOnCloseButton = True
        Me.Cursor = Cursors.Hand
        Me.Invalidate()
      ElseIf Not MouseInBounds AndAlso _MouseDownOnCloseButton Then
        _MouseDownOnCloseButton = False
        Me.Cursor = Cursors.Arrow
        Me.Invalidate()
      End If
    End Sub

    Private Sub MinimizeButtonMouseUp(ByVal e As MouseEventArgs)
      Dim MouseInBounds As Boolean = False
      If e.Location.X >= _MinimizeButtonPosition.Left Then
        If e.Location.X <= _MinimizeButtonPosition.Right Then
          If e.Location.Y >= _MinimizeButtonPosition.Top Then
            If e.Location.Y <= _MinimizeButtonPosition.Bottom Then
              MouseInBounds = True
            End If
          End If
        End If
      End If

      ' A click counts only when the press began on the button and the release is also inside it.
      ' Releasing outside cancels without a click.
      If MouseInBounds AndAlso _MouseDownOnMinimizeButton Then
        _MouseDownOnMinimizeButton = False
        ManageMinimizeButtonClick()
      ElseIf Not MouseInBounds AndAlso _MouseDownOnMinimizeButton Then
        _MouseDownOnMinimizeButton = False
        Me.Cursor = Cursors.Arrow
        Me.Invalidate()
      End If
    End Sub

    Private Sub CloseButtonMouseUp(ByVal e As MouseEventArgs)
      Dim MouseInBounds As Boolean = False
      If e.Location.X >= _CloseButtonPosition.Left Then
        If e.Location.X <= _CloseButtonPosition.Right Then
          If e.Location.Y >= _CloseButtonPosition.Top Then
            If e.Location.Y <= _CloseButtonPosition.Bottom Then
              MouseInBounds = True
            End If
          End If
        End If
      End If

      ' Same rule as the minimize button: the press and release must both fall on the button for
      ' ManageCloseButtonClick to run.
      If MouseInBounds AndAlso _MouseDownOnCloseButton Then
        _MouseDownOnCloseButton = False
        ManageCloseButtonClick()
      ElseIf Not MouseInBounds AndAlso _MouseDownOnCloseButton Then
        _MouseDownOnCloseButton = False
        Me.Cursor = Cursors.Arrow
        Me.Invalidate()
      End If
    End Sub

    ''' <summary>
    ''' Minimize is tested before close. Each handler keeps its own flags, so the order matters only
    ''' if the two rectangles overlap.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      MinimizeButtonMouseMove(e)
      CloseButtonMouseMove(e)

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      MinimizeButtonMouseDown(e)
      CloseButtonMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
      MyBase.OnMouseUp(e)
      MinimizeButtonMouseUp(e)
      CloseButtonMouseUp(e)
    End Sub


    ''' <summary>
    ''' Leaving the control drops every hot and pressed state. A press followed by leaving and
    ''' coming back therefore never produces a click.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      MyBase.OnMouseLeave(e)
      _MouseDownOnCloseButton = False
      _MouseDownOnMinimizeButton = False
      _MouseOverCloseButton = False
      _MouseOverMinimizeButton = False
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will show the body of the form if it is currently collapsed
    ''' </summary>
    Public Sub ShowBody()
      ' Sets the target state first, because ShowAndHideBody reads _BodyVisible to decide the
      ' direction. This call does not check the click guard.
      If Not _BodyVisible Then
        _BodyVisible = True
        ShowAndHideBody()
      End If
    End Sub

    ''' <summary>
    ''' Will hide the body of the form if it is currently shown
    ''' </summary>
    Public Sub HideBody()
      ' Sets the target state before ShowAndHideBody, as ShowBody does. Calling it while already
      ' hidden does nothing.
      If _BodyVisible Then
        _BodyVisible = False
        ShowAndHideBody()
      End If
    End Sub

    ''' <summary>
    ''' Handles a completed click on the close button. FormClose closes the nearest ancestor whose
    ''' type derives from Form, and stops at the first match.
    ''' </summary>
    Private Sub ManageCloseButtonClick()
      Select Case _CloseButtonBehavior
        Case CloseButtonBehaviorType.FormClose
          Dim Parent As Control = Me.Parent
          While Parent IsNot Nothing
            ' IsSubclassOf is False for the type itself, so only derived form classes are closed.
            If Parent.GetType.IsSubclassOf(GetType(Form)) Then
              CType(Parent, Form).Close()
              Exit While
            End If
            Parent = Parent.Parent
          End While
        ' Only raises CloseButtonClicked. The control itself is neither closed nor hidden.
        Case CloseButtonBehaviorType.Event
          RaiseCloseButtonClicked()
          ' Repaints so the button drops its pressed look, since the mouse-up path that led here
          ' does not invalidate.
          Me.Invalidate()
      End Select
    End Sub

    ''' <summary>
    ''' Handles a completed click on the minimize button. _PauseButtonClicks discards clicks while a
    ''' collapse or expand is still in progress.
    ''' </summary>
    Private Sub ManageMinimizeButtonClick()
      If Not _PauseButtonClicks Then
        _PauseButtonClicks = True
        ' The flag is flipped for every behavior before it runs. ShowAndHideBody and
        ' ScrollOnThread read it as the target state, and the chevron and custom image direction
        ' follow it.
        _BodyVisible = Not _BodyVisible
        Select Case _MinimizeButtonBehavior
          ' Minimizes the first ancestor whose type derives from Form. An ancestor whose type is
          ' exactly Form is not matched by IsSubclassOf.
          Case MinimizeButtonBehaviorType.MinimizeWindow
            ' The body itself is not changed here, so its state is set back.
            _BodyVisible = Not _BodyVisible
            Dim Parent As Control = Me.Parent
            While Parent IsNot Nothing
              If Parent.GetType.IsSubclassOf(GetType(Form)) Then
                CType(Parent, Form).WindowState = FormWindowState.Minimized
                Exit While
              End If
              Parent = Parent.Parent
            End While
            ' The window case finishes at once, so the guard is released here.
            _PauseButtonClicks = False
          ' The guard is released by ShowAndHideBody (Jump) or by ScrollOnThread (Scroll) once the
          ' change has finished.
          Case MinimizeButtonBehaviorType.Internal
            ShowAndHideBody()
          ' Only raises the event and repaints, so the caller's handler decides what happens. The
          ' guard is released straight away.
          Case MinimizeButtonBehaviorType.Event
            RaiseMinimizeButtonClicked()
            Me.Invalidate()
            _PauseButtonClicks = False
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Applies the body state already stored in _BodyVisible, using either an instant resize or the
    ''' scroll animation.
    ''' </summary>
    Private Sub ShowAndHideBody()
      Select Case _MinimizeBodyBehavior
        Case MinimizeBodyBehaviorType.Jump
          ' When restoring, the height is reset to the value captured in Load before the children
          ' are shown again.
          If _BodyVisible Then
            Me.Height = _OrgHeight
            RestoreControlStates()
          Else
            ' When hiding, the body is captured while still visible, and then the control shrinks
            ' to the title height only.
            SaveControlStates()
            Me.Height = _TitleHeight
          End If
          Me.Invalidate()
          ' In Jump mode, MinimizeButtonClicked is raised as well as BodyRestored or BodyHidden.
          ' Handlers of both see every toggle.
          RaiseMinimizeButtonClicked()
          If _BodyVisible Then
            RaiseBodyRestored()
          Else
            RaiseBodyHidden()
          End If

          ' The Jump path finishes synchronously, so the click guard is released here.
          _PauseButtonClicks = False
        Case MinimizeBodyBehaviorType.Scroll
          ScrollBody()
      End Select
    End Sub

    Private _OrgScrollHeight As Integer
    Private _ScrollBodyCache As Bitmap
    Private _ScrollThread As Threading.Thread
    Private Delegate Sub Deleg_SetControlheight(ByVal Height As Integer)

    ''' <summary>
    ''' Shows or hides the body by animation instead of a jump. The body image must be captured
    ''' before the children are hidden, because the animation draws that image instead of the real
    ''' controls.
    ''' </summary>
    Private Sub ScrollBody()
      ' Captures only when collapsing. When expanding, the image saved at the last collapse is
      ' reused, and the children stay hidden until BodyRestored.
      If Not _BodyVisible Then
        SaveControlStates()
      End If

      'we can get away with the code below since we aren't actually collapsing or re-expanding anything.
      _ScrollThread = New Threading.Thread(AddressOf ScrollOnThread)
      ' Returns at once. The click guard _PauseButtonClicks stays set until ScrollOnThread clears
      ' it.
      _ScrollThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on a worker thread started by ScrollBody and animates Height between the full and
    ''' collapsed sizes. By the time it starts, _BodyVisible already holds the target state, so True
    ''' means expanding and False means collapsing.
    ''' </summary>
    Private Sub ScrollOnThread()
      Dim ChangeAmount, ChangeTo As Integer
      ' The number of steps is the speed divided by 100, and each step pauses 10 ms. For example,
      ' 1500 gives 15 steps and 5000 gives 50.
      Dim StepCount As Integer = _MinimizeScrollSpeed / 100
      Dim Looper As Integer
      ' While this flag is set, DrawControl paints the cached body image instead of the gradient
      ' and watermark. The flag is cleared only at the end of this method.
      _InScroll = True
      If _BodyVisible Then
        ' This is the pixel change per step. For example, with an original height of 325, a title
        ' of 25 and 15 steps, the change is (325 - 25) / 15 = 20 pixels per step.
        ChangeAmount = (_OrgHeight - _TitleHeight) / StepCount
        ChangeTo = _OrgHeight
      Else
        ' The sign is negated so the For loop counts down toward the title height when collapsing.
        ChangeAmount = (_OrgHeight - _TitleHeight) / StepCount * -1
        ChangeTo = _TitleHeight
      End If
      ' Assigning Looper inside the loop changes the loop counter itself. Clamping it to ChangeTo
      ' makes the last step land exactly on the target, and the next increment then ends the loop.
      Try
      For Looper = Me.Height To ChangeTo Step ChangeAmount
        Threading.Thread.Sleep(10)
        If _BodyVisible Then
          If Looper > ChangeTo Then
            Looper = ChangeTo
          End If
        Else
          If Looper < ChangeTo Then
            Looper = ChangeTo
          End If
        End If

        ' Height may only be set on the UI thread, so each step is marshalled through Invoke and
        ' the SetControlheight event. The worker blocks until the resize and invalidate have run.
        Me.Invoke(New Deleg_SetControlheight(AddressOf InvokeSetControlHeight), Looper)
      Next
      ' Sets the exact target once more, because the stepped loop can stop short of it. For
      ' example, stepping 20 at a time from 325 down to 25 ends at 25, but a step that doesn't
      ' divide the range evenly ends one step early.
      Me.Invoke(New Deleg_SetControlheight(AddressOf InvokeSetControlHeight), ChangeTo)
      ' The completion events are raised only after the final height is applied. BodyRestored also
      ' re-shows the child controls through the handler in this class.
      If _BodyVisible Then
        RaiseBodyRestored()
      Else
        RaiseBodyHidden()
      End If
      Catch ex As ObjectDisposedException
        ' The control was disposed during the animation, so there is nothing left to update.
      Catch ex As InvalidOperationException When Me.IsDisposed OrElse Not Me.IsHandleCreated
        ' The window handle is gone, so there is nothing left to update.
      End Try

      ' Clearing the pause flag here, after the events, keeps further minimize clicks ignored
      ' until the whole animation and its events have finished.
      _PauseButtonClicks = False
      _InScroll = False

    End Sub

    ''' <summary>
    ''' Must run while the body is still fully visible on screen. It copies the body pixels into
    ''' _ScrollBodyCache, then records and hides every child control.
    ''' </summary>
    Private Sub SaveControlStates()
      Dim DisplayControl As Control

      ' The capture excludes the title bar and its one-pixel separator line. For example, a
      ' 300x325 control with a 25 pixel title gives a 300x299 capture.
      Dim CaptureSize As System.Drawing.Size = New Size(Me.Width, Me.Height - _TitleHeight - 1)
      If _ScrollBodyCache IsNot Nothing Then
        _ScrollBodyCache.Dispose()
      End If
      ' The old cache is released before the new capture, because its size follows the current
      ' width and body height.
      _ScrollBodyCache = New Bitmap(CaptureSize.Width, CaptureSize.Height)
      Dim g As Graphics = Graphics.FromImage(_ScrollBodyCache)
      Try
        ' CopyFromScreen reads whatever is on screen at that spot, including any window covering
        ' the control. If the copy fails, the cache stays a blank bitmap and the animation shows
        ' an empty body.
        g.CopyFromScreen(Me.PointToScreen(New Point(0, _TitleHeight + 1)), New Point(0, 0), CaptureSize)
      Catch ex As Exception
        'swallow this exceptions.  Just don't save the body
      End Try
      ' Only the children present at this moment are recorded. RestoreControlStates relies on
      ' these keys.
      _ControlState.Clear()
      For Each DisplayControl In Me.Controls
        _ControlState.Add(DisplayControl, DisplayControl.Visible)
        ' The visibility is recorded before hiding, so controls that were already hidden stay
        ' hidden after the restore.
        DisplayControl.Visible = False
      Next
      g.Dispose()

    End Sub

    ''' <summary>
    ''' Puts every child back to the visibility recorded by SaveControlStates.
    ''' </summary>
    Private Sub RestoreControlStates()
      Dim DisplayControl As Control
      For Each DisplayControl In Me.Controls
        ' A child added after the capture has no dictionary entry. The lookup throws, the
        ' exception is caught, and that child keeps its current visibility.
        Try
          DisplayControl.Visible = _ControlState(DisplayControl)
        Catch ex As Exception

        End Try
      Next

      ' Cleared so a later restore without a new save changes nothing.
      _ControlState.Clear()
    End Sub

#Region " Localization "
    ''' <summary>
    ''' At run time, setting the key applies localization at once. Any error is swallowed, so a
    ''' missing key leaves the text unchanged.
    ''' </summary>
    Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
      Get
        Return _LocalizationKey
      End Get
      Set(ByVal value As String)
        _LocalizationKey = value
        Try
          If Not Me.DesignMode Then
            Localization.SetLocalizationOnControl(Me)
          End If
        Catch ex As Exception

        End Try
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

    Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Handles "Text" and "Title", with an ordinal, case-sensitive match. Any other name returns
    ''' False.
    ''' </summary>
    Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
      Dim Handled As Boolean = False
      If PropertyName.Equals("Text") Then
        Handled = True
        Me.Text = LocalizedText
      ElseIf PropertyName.Equals("Title") Then
        Handled = True
        Title = LocalizedText
      End If
      Return Handled
    End Function
#End Region

#Region " IContainerControl implementations "
    ''' <summary>
    ''' Forwards everything registered here to the parent form, when it implements
    ''' IContainerControl.
    ''' </summary>
    Private Sub AddObjectsToParentForm()
      Dim Parent As IContainerControl = TryCast(Me.ParentForm, IContainerControl)
      If Parent IsNot Nothing Then
        For Each CurrentInit As IInitOnFormLoad In _ObjectsToInit
          Parent.AddObjectToInitOnLoad(CurrentInit)
        Next
        ' Each business object is cast to Business.BusinessLayer during the loop. An entry of any
        ' other BusinessLayerBase type throws an InvalidCastException.
        For Each CurrentBusiness As Business.BusinessLayer In _BusinessObjects
          Parent.AddBusinessObject(CurrentBusiness)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Forwards pre-init registrations to the parent form. Nothing is forwarded when there is no
    ''' parent form or it does not implement IContainerControl.
    ''' </summary>
    Private Sub AddPreInitObjectsToParent()
      Dim Parent As IContainerControl = TryCast(Me.ParentForm, IContainerControl)
      If Parent IsNot Nothing Then
        For Each CurrentPreInit As IPreInitOnFormLoad In _PreInitObjects
          If Me.ParentForm IsNot Nothing Then
            Parent.AddObjectToPreInitOnLoad(CurrentPreInit)
          End If
        Next
      End If
    End Sub

    Public Sub AddObjectToInitOnLoad(ByVal ObjectToInit As IInitOnFormLoad) Implements IContainerControl.AddObjectToInitOnLoad
      ' While initialization orders are ignored, new registrations are dropped. Entries added
      ' before the flag was set stay in the list.
      If Not _IgnoreObjectInitializationOrders Then _ObjectsToInit.Add(ObjectToInit)
    End Sub

    Public Sub AddBusinessObject(ByVal BusinessObject As Business.BusinessLayerBase) Implements IContainerControl.AddBusinessObject
      _BusinessObjects.Add(BusinessObject)
    End Sub

    Public Sub AddObjectToPreInitOnLoad(ByVal ObjectToPreInit As IPreInitOnFormLoad) Implements IContainerControl.AddObjectToPreInitOnLoad
      _PreInitObjects.Add(ObjectToPreInit)
    End Sub

    Public Sub RemoveBusinessObject(ByVal BusinessObject As Business.BusinessLayerBase) Implements IContainerControl.RemoveBusinessObject
      _BusinessObjects.Remove(BusinessObject)
    End Sub

    Public Sub RemoveObjectFromInitOnFormLoad(ByVal ObjectToRemove As IInitOnFormLoad) Implements IContainerControl.RemoveObjectFromInitOnFormLoad
      ' Removal is skipped while the flag is set, which matches Add, which also ignores entries
      ' then.
      If Not _IgnoreObjectInitializationOrders Then _ObjectsToInit.Remove(ObjectToRemove)
    End Sub
    Public Sub SetIgnoreObjectInitOrder(ByVal ignoreInitialzationOrders As Boolean) Implements IContainerControl.SetIgnoreObjectInitOrder
      ' Affects only later Add and Remove calls. The current contents of _ObjectsToInit are left
      ' as they are.
      _IgnoreObjectInitializationOrders = ignoreInitialzationOrders
    End Sub
#End Region

#Region " ISupportInitialize and Theme implementations "
    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
      ' Drawing stays off until EndInit, so each property the designer sets during initialization
      ' does not cause a repaint.
      _AllowDraw = False
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
      ' Also enables drawing in the designer, where Load may not have run yet.
      _AllowDraw = True
      Me.Invalidate()
    End Sub

    Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
      ' Theme colors are read again on every paint in SetThemeProperties, so an invalidate is
      ' enough to pick up a new theme.
      RedrawControl(RedrawOptions.All)
    End Sub
#End Region

#Region " Obsolete Objects "

#Region " IInitOnFormLoad Interface "
    ''' <summary>
    ''' Initialization order
    ''' </summary>
    <Obsolete("This method will no longer be enforced - set it at the form/user control level", True)> _
    Protected Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
      Get
        ' Always 0. The setter ignores the value.
        Return 0
      End Get
      Set(ByVal Value As Integer)

      End Set
    End Property
    ''' <summary>
    ''' Implementation of IInitOnLoad.InitializeObject().  All initializations will be done on the form load event.
    ''' </summary>
    ''' <remarks>STOP - DO NOT REMOVE THIS NOTE BLOCK.
    '''  Do not call this procedure in your code.  All initializing of the form is done through this procedure.  
    ''' Any tasks that need to be performed during the form_load operation can be placed here</remarks>
    Protected Overridable Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
      ' Runs localization and forwards the objects registered here to the form only on the first
      ' call. Later calls do nothing.
      If Not _IsInitialized Then

        _IsInitialized = True
        Localization.SetLocalizationOnControl(Me)
        AddObjectsToParentForm()
      End If

    End Sub

    ''' <summary>
    ''' Called when the ParentForm has loaded - use this to handle any code that needs to react to the
    ''' controls parent form loading.
    ''' </summary>
    <Obsolete("This method will no longer be enforced - bind the event in the user control instead")> _
    Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

    ''' <summary>
    ''' Raises the <see cref="IInitOnFormLoad.ParentFormLoading">ParentFormLoading</see> Event.
    ''' </summary>
    ''' <remarks>An User Control inheriting from this class should call this method to when the container
    '''   form has finished loading.  It is convenient to call this during the parent form's OnLoad method.</remarks>
    Protected Overridable Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
      RaiseEvent ParentFormLoading()
    End Sub

#End Region

#End Region

#End Region

#Region " Code Added To Prevent Designer Serialization "

    ''' <summary>
    ''' Will set whether the special effects property should be serialized by the Designer.  The
    ''' only time it should be serialized is if the special effects property has been set to something
    ''' other than none.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeSpecialEffect() As Boolean
      Return _SpecialEffect <> ApplicationThemeEffects.None
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the special effects
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetSpecialEffect()
      _SpecialEffect = ApplicationThemeEffects.None
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the body watermark image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeBodyWatermarkImage() As Boolean
      Return _BodyWatermarkImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the body watermark image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetBodyWatermarkImage()
      _BodyWatermarkImage = Nothing
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the body watermark alignment should be serialized by the Designer.  The
    ''' only time it should be serialized is if the alignment property has been set to something
    ''' other than bottom right.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeBodyWatermarkAlignment() As Boolean
      Return _BodyWatermarkAlignment <> ContentAlignment.BottomRight
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the body watermark alignment
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetBodyWatermarkAlignment()
      _BodyWatermarkAlignment = ContentAlignment.BottomRight
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the title image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the title image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeTitleImage() As Boolean
      Return _TitleImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the title image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetTitleImage()
      _TitleImage = Nothing
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the body background gradient mode should be serialized by the Designer.  The
    ''' only time it should be serialized is if the body background gradient mode property has been set to something
    ''' other than forward diagonal.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeBodyGradientDirection() As Boolean
      Return _BodyGradientDirection <> Drawing2D.LinearGradientMode.ForwardDiagonal
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the body background
    ''' gradient mode property back to its default value.
    ''' </summary>
    Private Sub ResetBodyGradientDirection()
      _BodyGradientDirection = Drawing2D.LinearGradientMode.ForwardDiagonal
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the body primary background color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the body primary background color property has been set to something
    ''' other than control light light.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeBodyBackgroundPrimaryColor() As Boolean
      Return _BodyBackgroundPrimaryColor <> SystemColors.ControlLightLight
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the body primary background color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetBodyBackgroundPrimaryColor()
      _BodyBackgroundPrimaryColor = SystemColors.ControlLightLight
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the body secondary background color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the body secondary background color property has been set to something
    ''' other than control.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeBodyBackgroundSecondaryColor() As Boolean
      Return _BodyBackgroundSecondaryColor <> SystemColors.Control
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the body secondary background color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetBodyBackgroundSecondaryColor()
      _BodyBackgroundSecondaryColor = SystemColors.Control
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the close button normal background image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the close button normal backgroud image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeCloseButtonNormalImage() As Boolean
      Return _CloseButtonNormalImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button normal back image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetCloseButtonNormalImage()
      _CloseButtonNormalImage = Nothing
      Me.Invalidate()
    End Sub


    ''' <summary>
    ''' Will set whether the close button hot background image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the close button hot backgroud image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeCloseButtonHotImage() As Boolean
      Return _CloseButtonHotImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button hot back image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetCloseButtonHotImage()
      _CloseButtonHotImage = Nothing
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the close button pressed background image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the close button pressed backgroud image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeCloseButtonPressedImage() As Boolean
      Return _CloseButtonPressedImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button pressed back image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetCloseButtonPressedImage()
      _CloseButtonPressedImage = Nothing
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the close button pressed background color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the pressed background color property has been set to something
    ''' other than highlight normal.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeSymbolBackgroundPressedColor() As Boolean
      Return _SymbolBackgroundPressedColor <> SystemColors.Highlight
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button pressed background color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetSymbolBackgroundPressedColor()
      _SymbolBackgroundPressedColor = SystemColors.Highlight
    End Sub

    ''' <summary>
    ''' Will set whether the close button hot background color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the hot background color property has been set to something
    ''' other than highlight text.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeSymbolBackgroundHotColor() As Boolean
      Return _SymbolBackgroundHotColor <> SystemColors.HighlightText
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button hot background color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetSymbolBackgroundHotColor()
      _SymbolBackgroundHotColor = SystemColors.HighlightText
    End Sub

    ''' <summary>
    ''' Will set whether the close button normal background color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the normal background color property has been set to something
    ''' other than highlight.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeSymbolBackgroundNormalColor() As Boolean
      Return _SymbolBackgroundNormalColor <> SystemColors.Highlight
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button normal background color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetSymbolBackgroundNormalColor()
      _SymbolBackgroundNormalColor = SystemColors.Highlight
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the close button pressed symbol color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the pressed symbol color property has been set to something
    ''' other than highlight text.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeSymbolPressedColor() As Boolean
      Return _SymbolPressedColor <> SystemColors.HighlightText
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button pressed symbol color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetSymbolPressedColor()
      _SymbolPressedColor = SystemColors.HighlightText
    End Sub

    ''' <summary>
    ''' Will set whether the close button hot symbol color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the hot symbol color property has been set to something
    ''' other than 242,205,28.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeSymbolHotColor() As Boolean
      Return _SymbolHotColor <> Color.FromArgb(242, 205, 28)
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button hot symbol color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetSymbolHotColor()
      _SymbolHotColor = Color.FromArgb(242, 205, 28)
    End Sub

    ''' <summary>
    ''' Will set whether the close button normal symbol color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the close button normal symbol color property 
    ''' other than highlight text.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeSymbolNormalColor() As Boolean
      Return _SymbolNormalColor <> SystemColors.HighlightText
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button normal symbol color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetSymbolNormalColor()
      _SymbolNormalColor = SystemColors.HighlightText
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the close button bheavior should be serialized by the Designer.  The
    ''' only time it should be serialized is if the close button behavior property has been set to something
    ''' other than event.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeCloseButtonBehavior() As Boolean
      Return _CloseButtonBehavior <> CloseButtonBehaviorType.Event
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button behavior
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetCloseButtonBehavior()
      _CloseButtonBehavior = CloseButtonBehaviorType.Event
    End Sub

    ''' <summary>
    ''' Will set whether the close button style should be serialized by the Designer.  The
    ''' only time it should be serialized is if the close button style property has been set to something
    ''' other than standard cross.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeCloseButtonStyle() As Boolean
      Return _CloseButtonStyle <> CloseButtonType.StandardCross
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the close button style
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetCloseButtonStyle()
      _CloseButtonStyle = CloseButtonType.StandardCross
      Me.Invalidate()

    End Sub

    ''' <summary>
    ''' Will set whether the initial body visibility should be serialized by the Designer.  The
    ''' only time it should be serialized is if the initial body visibility property has been set to something
    ''' other than visible.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeInitialBodyVisibility() As Boolean
      Return _InitialBodyVisibility <> InitialBodyVisibilityOptions.Visible
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the initial body visibility
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetInitialBodyVisibility()
      _InitialBodyVisibility = InitialBodyVisibilityOptions.Visible

    End Sub

    ''' <summary>
    ''' Will set whether the minimize button behavior should be serialized by the Designer.  The
    ''' only time it should be serialized is if the minimize button behavior property has been set to something
    ''' other than minimize button behavior type internal.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeMinimizeButtonBehavior() As Boolean
      Return _MinimizeButtonBehavior <> MinimizeButtonBehaviorType.Internal
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the minimize button behavior
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetMinimizeButtonBehavior()
      _MinimizeButtonBehavior = MinimizeButtonBehaviorType.Internal

    End Sub

    ''' <summary>
    ''' Will set whether the minimize body behavior should be serialized by the Designer.  The
    ''' only time it should be serialized is if the minimize body behavior property has been set to something
    ''' other than minimize body behavior type scroll.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeMinimizeBodyBehavior() As Boolean
      Return _MinimizeBodyBehavior <> MinimizeBodyBehaviorType.Scroll
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the minimize body behavior
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetMinimizeBodyBehavior()
      _MinimizeBodyBehavior = MinimizeBodyBehaviorType.Scroll
    End Sub

    ''' <summary>
    ''' Will set whether the minimize button normal image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the minimize normal image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeMinimizeButtonNormalImage() As Boolean
      Return _MinimizeButtonNormalImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the minimize button normal image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetMinimizeButtonNormalImage()
      _MinimizeButtonNormalImage = Nothing
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the minimize button hot image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the minimize hot image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeMinimizeButtonHotImage() As Boolean
      Return _MinimizeButtonHotImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the minimize button hot image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetMinimizeButtonHotImage()
      _MinimizeButtonHotImage = Nothing
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the minimize button pressed image should be serialized by the Designer.  The
    ''' only time it should be serialized is if the minimize pressed image property has been set to something
    ''' other than nothing.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeMinimizeButtonPressedImage() As Boolean
      Return _MinimizeButtonPressedImage IsNot Nothing
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the minimize button pressed image
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetMinimizeButtonPressedImage()
      _MinimizeButtonPressedImage = Nothing
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the minimize button style should be serialized by the Designer.  The
    ''' only time it should be serialized is if the minimize button style property has been set to something
    ''' other than double chevrons.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeMinimizeButtonStyle() As Boolean
      Return _MinimizeButtonStyle <> MinimizeButtonType.Triangle
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the minimize button style
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetMinimizeButtonStyle()
      _MinimizeButtonStyle = MinimizeButtonType.Triangle
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the border color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the border color property has been set to something
    ''' other than system highlight color.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeBorderColor() As Boolean
      Return _BorderColor <> SystemColors.Highlight
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the border color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetBorderColor()
      _BorderColor = SystemColors.Highlight
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the title secondary color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the title secondary color property has been set to something
    ''' other than system highlight color.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeTitleSecondaryColor() As Boolean
      Return _TitleSecondaryColor <> SystemColors.Highlight
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the title secondary color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetTitleSecondaryColor()
      _TitleSecondaryColor = SystemColors.Highlight
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the title primary color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the title primary color property has been set to something
    ''' other than system gradient active caption color.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeTitlePrimaryColor() As Boolean
      Return _TitlePrimaryColor <> SystemColors.GradientActiveCaption
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the title primary color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetTitlePrimaryColor()
      _TitlePrimaryColor = SystemColors.GradientActiveCaption
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the title fore color should be serialized by the Designer.  The
    ''' only time it should be serialized is if the title fore color property has been set to something
    ''' other than system Highlight Text color.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeTitleForeColor() As Boolean
      Return _TitleForeColor <> SystemColors.HighlightText
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the title fore color
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetTitleForeColor()
      _TitleForeColor = SystemColors.HighlightText
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the title alignment should be serialized by the Designer.  The
    ''' only time it should be serialized is if the title alignment property has been set to something
    ''' other than left.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeTitleAlignment() As Boolean
      Return _TitleAlignment <> HorizontalAlignment.Left
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the title alignment
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetTitleAlignment()
      _TitleAlignment = HorizontalAlignment.Left
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the title gradient direction should be serialized by the Designer.  The
    ''' only time it should be serialized is if the title gradient direction property has been set to something
    ''' other than horizontal.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeTitleGradientDirection() As Boolean
      Return _TitleGradientDirection <> Drawing2D.LinearGradientMode.Horizontal
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the title gradient direction
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetTitleGradientDirection()
      _TitleGradientDirection = Drawing2D.LinearGradientMode.Horizontal
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the title font should be serialized by the Designer.  The
    ''' only time it should be serialized is if the title font property has been set to something
    ''' other than verdana, 12 point, bold.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeTitleFont() As Boolean
      ' A new default font is built for comparison and disposed afterwards. The size is 12 pixels
      ' because GraphicsUnit.Pixel is used.
      Dim Temp As New Font(New FontFamily("Verdana"), 12, FontStyle.Bold, GraphicsUnit.Pixel)

      ShouldSerializeTitleFont = Not Temp.Equals(_TitleFont)
      Temp.Dispose()
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the title font
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetTitleFont()
      _TitleFont = New Font(New FontFamily("Verdana"), 12, FontStyle.Bold, GraphicsUnit.Pixel)
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the Padding property should be serialized by the Designer.  This is
    ''' overriding the padding object to apply a property of its own.
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializePadding() As Boolean
      ' Compares the extra padding only, not the combined value stored in the base Padding.
      Return Not _Padding.Equals(New Padding(0))
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the padding
    ''' property back to its default value.
    ''' </summary>
    Private Sub ResetPadding()
      _Padding = New Padding(0)
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Will set whether the ThemeSupport property should be serialized by the Designer.  This is
    ''' only going to be serialized if the ThemeSupport property is not set to OverrideTheme (default).
    ''' </summary>
    ''' <returns>True if it should be serialized, False if it should not.</returns>
    Private Function ShouldSerializeThemeSupport() As Boolean
      Return _ThemeSupport <> ApplicationThemeSupport.OverrideTheme
    End Function

    ''' <summary>
    ''' If reset is chosen from the design time environment, this function will reset the ThemeSupport property
    ''' back to its default value.
    ''' </summary>
    Private Sub ResetThemeSupport()
      _ThemeSupport = ApplicationThemeSupport.OverrideTheme
      RedrawControl(RedrawOptions.All)
    End Sub


    <DesignOnly(True)> _
    Public Shadows Property Padding() As Padding
      Get
        Return _Padding
      End Get
      Set(ByVal value As Padding)
        ' Stores only the extra padding. Load adds it to the border and title space before passing
        ' it to the base Padding.
        _Padding = value
        Me.Invalidate()
      End Set
    End Property


    ''' <summary>
    ''' The BackColor is transparent by default so there is no reason to set it manually.
    ''' </summary>
    ''' <value>A <see cref="Color"/> that represents the background color of the control.</value>
    <Browsable(False)> _
    Public Overrides Property BackColor() As System.Drawing.Color
      Get
        ' Reading always yields Transparent, so the base background painting takes the transparent
        ' path whatever value was set.
        Return Color.Transparent
      End Get
      Set(ByVal value As System.Drawing.Color)
        MyBase.BackColor = value
      End Set
    End Property

#End Region

#Region " Events And Delegates "
    Public Delegate Sub MinimizeButtonClickedEventHandler()
    <Category("StrataFrame: Events"), _
     Description("Raised when the minimize button on the ThemedContainer is clicked by the end-user.")> _
    Public Shadows Event MinimizeButtonClicked As MinimizeButtonClickedEventHandler

    Public Delegate Sub BodyRestoredEventHandler()
    <Category("StrataFrame: Events"), _
     Description("Raised when the body of the collapsed ThemedContainer has been fully restored or become visible after being hidden.")> _
    Public Event BodyRestored As BodyRestoredEventHandler
    Public Delegate Sub SetControlheightEventHandler(ByVal Height As Integer)
    ''' <summary>
    ''' Used only to bring height changes from the scroll thread back to the UI thread.
    ''' </summary>
    Protected Event SetControlheight As SetControlheightEventHandler
    Public Delegate Sub CloseButtonClickedEventHandler()
    <Category("StrataFrame: Events"), _
     Description("Raised when the close button on the ThemedContainer is clicked by the end-user.")> _
    Public Shadows Event CloseButtonClicked As CloseButtonClickedEventHandler
    Public Delegate Sub BodyHiddenEventHandler()
    <Category("StrataFrame: Events"), _
     Description("Raised when the body of the collapsed ThemedContainer has been fully hidden.")> _
    Public Event BodyHidden As BodyHiddenEventHandler
    Private Delegate Sub Deleg_BodyHidden()
    Private Delegate Sub Deleg_CloseButtonClicked()
    Private Delegate Sub Deleg_MinimizeButtonClicked()
    Private Delegate Sub Deleg_BodyRestored()
#End Region

#Region " Event Wrappers "
    Private Sub InvokeBodyHidden()
      RaiseEvent BodyHidden()
    End Sub
    Private Sub InvokeCloseButtonClicked()
      RaiseEvent CloseButtonClicked()
    End Sub
    Private Sub InvokeMinimizeButtonClicked()
      RaiseEvent MinimizeButtonClicked()
    End Sub
    Private Sub InvokeBodyRestored()
      RaiseEvent BodyRestored()
    End Sub
    Private Sub InvokeSetControlHeight(ByVal Height As Integer)
      RaiseEvent SetControlheight(Height)
    End Sub
    ''' <summary>
    ''' Each Raise method raises its event on the UI thread. Invoke blocks the scroll thread until
    ''' all handlers return.
    ''' </summary>
    Private Sub RaiseBodyHidden()
      If Me.InvokeRequired Then
        Me.Invoke(New Deleg_BodyHidden(AddressOf InvokeBodyHidden))
      Else
        InvokeBodyHidden()
      End If
    End Sub

    Private Sub RaiseCloseButtonClicked()
      If Me.InvokeRequired Then
        Me.Invoke(New Deleg_CloseButtonClicked(AddressOf InvokeCloseButtonClicked))
      Else
        InvokeCloseButtonClicked()
      End If
    End Sub

    Private Sub RaiseMinimizeButtonClicked()
      If Me.InvokeRequired Then
        Me.Invoke(New Deleg_MinimizeButtonClicked(AddressOf InvokeMinimizeButtonClicked))
      Else
        InvokeMinimizeButtonClicked()
      End If
    End Sub


    Private Sub RaiseBodyRestored()
      If Me.InvokeRequired Then
        Me.Invoke(New Deleg_BodyRestored(AddressOf InvokeBodyRestored))
      Else
        InvokeBodyRestored()
      End If
    End Sub
#End Region

#Region " Control Handlers "
    Private Sub ThemedContainer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      ' The designer-set Padding is added on top of the border and title space. For example,
      ' Padding 5 becomes left 7, top 32, right 7 and bottom 7.
      Dim Pad As Padding = GetPadding()
      Pad.Left += _Padding.Left
      Pad.Top += _Padding.Top
      Pad.Right += _Padding.Right
      Pad.Bottom += _Padding.Bottom
      Me.SuspendLayout()
      ' The combined value goes to the base Padding, which the layout of child controls uses.
      ' Changes made to Padding after Load only repaint.
      MyBase.Padding = Pad
      Me.ResumeLayout(False)
      If Not Me.DesignMode Then
        Localization.SetLocalizationOnControl(Me)
        ' The full height is recorded only at run time. Both the Jump restore and the scroll
        ' animation return to this value, so in the designer it stays 0.
        _OrgHeight = Me.Height
        ' Starting collapsed follows the same order as a collapse: capture and hide the children,
        ' then shrink to the title.
        If _InitialBodyVisibility = InitialBodyVisibilityOptions.Collapsed Then
          SaveControlStates()
          Me.Height = _TitleHeight
          _BodyVisible = False
        End If
      End If
      ' Drawing is enabled only after the padding and collapse state are settled, so the first
      ' paint shows the final layout.
      _AllowDraw = True
      ' _Loaded becomes True once the parent form has been shown. Without a parent form it is set
      ' at once.
      If Me.ParentForm IsNot Nothing Then
        AddHandler Me.ParentForm.Shown, AddressOf HandleFormShown
      Else
        _Loaded = True
      End If
    End Sub
    Protected Overrides Sub OnMove(ByVal e As System.EventArgs)
      MyBase.OnMove(e)
      Me.Invalidate()
    End Sub
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
      MyBase.OnResize(e)
      Me.Invalidate()
    End Sub
    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
      MyBase.OnParentChanged(e)
      Me.Invalidate()
    End Sub
    Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
      MyBase.OnSystemColorsChanged(e)
      Me.Invalidate()
    End Sub
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
      MyBase.OnVisibleChanged(e)
      Me.Invalidate()
    End Sub
    Protected Overrides Sub OnCreateControl()
      MyBase.OnCreateControl()
      Me.Invalidate()
    End Sub
    Private Sub HandleFormShown(ByVal sender As Object, ByVal e As System.EventArgs)
      ' Unsubscribes first, so the handler runs only once per Load.
      RemoveHandler Me.ParentForm.Shown, AddressOf HandleFormShown
      _Loaded = True
    End Sub
    ''' <summary>
    ''' Runs on the UI thread because ScrollOnThread raises this event through Invoke.
    ''' </summary>
    Private Sub ThemedContainer_SetControlheight(ByVal Height As Integer) Handles Me.SetControlheight
      Me.Height = Height
      Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, either directly or through Invoke from ScrollOnThread.
    ''' </summary>
    Private Sub ThemedContainer_BodyRestored() Handles Me.BodyRestored
      Dim IsInScroll As Boolean = _InScroll

      ' _InScroll is dropped around the invalidate and restore so the body is treated as a normal
      ' body again.
      _RedrawBody = True
      _InScroll = False
      Me.Invalidate()
      RestoreControlStates()
      ' The flag is put back because ScrollOnThread clears it itself after this event returns.
      ' This handler never takes ownership of the flag.
      _InScroll = IsInScroll
    End Sub

#End Region

  End Class
End Namespace
