#Region "Imports"

Imports System.Drawing.Text
Imports System.Windows.Forms.VisualStyles

#End Region

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Windows Forms control used to visually display progress indication.
    ''' </summary>
    <System.Drawing.ToolboxBitmapAttribute(GetType(IconFinder), "ProgressIndicator.bmp"), System.ComponentModel.ToolboxItem(True)> _
    Public Class ProgressIndicator
        Inherits System.Windows.Forms.UserControl

#Region "Private Constants"

        Private Const PI_GENERAL As String = "StrataFrame: General Settings"
        Private Const PI_APPEAR As String = "StrataFrame: Appearance"
        Private Const PI_FONT As String = "StrataFrame: Item Fonts"
        Private Const PI_IMAGES As String = "StrataFrame: Custom Item Images"
        Private Const PI_DESC As String = "StrataFrame: Description Settings"

#End Region

#Region "Private Variables"

        Private _ItemCollection As New ProgressIndicatorItemCollection
        Private _StageImageType As ProgressIndicatorImageType = ProgressIndicatorImageType.StandardImages

        ''' <summary>
        ''' These font defaults are repeated in the ShouldSerialize and Reset methods, so change
        ''' both places together. Sizes are in pixels rather than points.
        ''' </summary>
        Private _NormalFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Private _ActiveFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Private _HeaderFont As New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Private _ErrorFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Private _CompletedFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)

        ''' <summary>
        ''' These color defaults are repeated in the ShouldSerialize and Reset methods, so change
        ''' both places together.
        ''' </summary>
        Private _NormalForeColor As System.Drawing.Color = SystemColors.ControlText
        Private _ActiveForeColor As System.Drawing.Color = SystemColors.ActiveCaptionText
        Private _HeaderForeColor As System.Drawing.Color = SystemColors.ActiveCaptionText
        Private _CompletedForeColor As System.Drawing.Color = SystemColors.ControlText
        Private _ErrorForeColor As System.Drawing.Color = Drawing.Color.DarkRed

        Private _XOffset As Integer = 3
        Private _YOffset As Integer = 3
        Private _ItemImageWidth As Integer = 16
        Private _ItemImageHeight As Integer = 16
        Private _ShowItemImage As Boolean = True
        Private _ShowHeaderShadows As Boolean = True
        Private _ShadowOffset As Integer = 1

        Private _GradientBegin As System.Drawing.Color = SystemColors.Highlight
        Private _GradientEnd As System.Drawing.Color = SystemColors.GradientInactiveCaption
        Private _GradientDirection As System.Drawing.Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.ForwardDiagonal
        Private _BackgroundStyle As ProgressIndicatorBackgroundStyle = ProgressIndicatorBackgroundStyle.Gradient

        Private _WaitingImage As System.Drawing.Image = Nothing
        Private _ErrorImage As System.Drawing.Image = Nothing
        Private _CompletedImage As System.Drawing.Image = Nothing
        Private _ActiveImage As System.Drawing.Image = Nothing

        Private _BorderColor As System.Drawing.Color = SystemColors.ActiveCaptionText
        Private _BorderWidth As Integer = 1
        Private _ShowBorder As Boolean = True

        Private _DescriptionBackColor As System.Drawing.Color = SystemColors.InactiveCaptionText
        Private _DescriptionForeColor As System.Drawing.Color = SystemColors.ControlText
        Private _DescriptionHeight As Integer = 80
        Private _DescriptionBorderColor As Drawing.Color = SystemColors.Highlight
        Private _DescriptionBackOpacity As Integer = 50
        Private _ShowDescription As Boolean = True

        Private _RadioNormal As VisualStyleRenderer
        Private _RadioSelected As VisualStyleRenderer
        Private _RadioError As VisualStyleRenderer
        Private _RadioHot As VisualStyleRenderer

        ''' <summary>
        ''' -1 means there is no current item.
        ''' </summary>
        Private _CurrentItemIndex As Integer = -1
        ''' <summary>
        ''' Filled by SetRadioImage while rows are laid out, and read by DrawRadioImage after the
        ''' buffer is shown.
        ''' </summary>
        Private _ImagePositions As New Dictionary(Of Rectangle, ProgressIndicatorItemStatus)
        ''' <summary>
        ''' Snapshot of what lies behind the control, used by the ContainerColor style.
        ''' </summary>
        Private _Background As Image = Nothing
        ''' <summary>
        ''' Requests a new snapshot on the next background paint. It starts True so the first paint
        ''' takes one.
        ''' </summary>
        Private _CaptureBackground As Boolean = True

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes the control
        ''' </summary>
        Public Sub New()

            Me.InitializeComponent()

            'Load the visual style images if themes are being used
            If Tools.Common.IsRunningThemes Then
                ' Renderers are created only when themes run and stay Nothing otherwise.
                ' DrawRadioImage uses them for the RadioButtons image type: Active hot, Completed
                ' checked, Error checked and disabled, Waiting unchecked.
                _RadioNormal = New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.UncheckedNormal)
                _RadioSelected = New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.CheckedNormal)
                _RadioError = New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.CheckedDisabled)
                _RadioHot = New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.CheckedHot)
            End If

        End Sub

#End Region

#Region "Public Properties"

#Region "Description Area Properties"

        ''' <summary>
        ''' Gets or set the foreground color to use for the text in the description area.
        ''' </summary>
        <System.ComponentModel.Description("The color to use while rendering the description area text."), _
         System.ComponentModel.Category(PI_DESC)> _
        Public Property DescriptionForeColor() As System.Drawing.Color
            Get
                Return _DescriptionForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _DescriptionForeColor = Value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the background color used int he description area.
        ''' </summary>
        <System.ComponentModel.Description("The color to use while rendering the description area background."), _
         System.ComponentModel.Category(PI_DESC)> _
        Public Property DescriptionBackColor() As System.Drawing.Color
            Get
                Return _DescriptionBackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _DescriptionBackColor = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the height of the description area.
        ''' </summary>
        <System.ComponentModel.Description("The height of the description area."), _
          System.ComponentModel.Category(PI_DESC), System.ComponentModel.DefaultValue(80)> _
        Public Property DescriptionHeight() As Integer
            Get
                Return _DescriptionHeight
            End Get
            Set(ByVal Value As Integer)
                ' Negative heights are ignored without an error.
                If Value >= 0 Then
                    _DescriptionHeight = Value
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the color to use for the Description area border.
        ''' </summary>
        <System.ComponentModel.Description("The color to use while rendering the description area border."), _
         System.ComponentModel.Category(PI_DESC)> _
        Public Property DescriptionBorderColor() As System.Drawing.Color
            Get
                Return _DescriptionBorderColor
            End Get
            Set(ByVal Value As Drawing.Color)
                _DescriptionBorderColor = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value to be used to change the Alpha transparency of the description
        ''' background color.
        ''' </summary>
        <System.ComponentModel.Description("The alpha value to which will be applied to the background color.  The valid values range from 0-255."), _
         System.ComponentModel.Category(PI_DESC), System.ComponentModel.DefaultValue(50)> _
        Public Property DescriptionBackOpacity() As Integer
            Get
                Return _DescriptionBackOpacity
            End Get
            Set(ByVal Value As Integer)
                ' Values outside 0 to 255 are ignored, since Color.FromArgb in DrawDescription
                ' rejects them.
                If Value >= 0 AndAlso Value <= 255 Then
                    _DescriptionBackOpacity = Value
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value inidicating whether or not the Description area will be displayed.
        ''' </summary>
        <System.ComponentModel.Description("Determines if the description area will be shown."), _
          System.ComponentModel.Category(PI_DESC), System.ComponentModel.DefaultValue(True)> _
        Public Property ShowDescription() As Boolean
            Get
                Return _ShowDescription
            End Get
            Set(ByVal Value As Boolean)
                _ShowDescription = Value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "Appearance Properties"

        ''' <summary>
        ''' Gets or sets a value indicating whether or not the default border
        ''' will be drawn for the control.
        ''' </summary>
        <System.ComponentModel.Description("Determines if a border will be drawn on the control."), _
          System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(True)> _
        Public Property ShowBorder() As Boolean
            Get
                Return _ShowBorder
            End Get
            Set(ByVal Value As Boolean)
                _ShowBorder = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the width of the default border to be drawn.
        ''' </summary>
        <System.ComponentModel.Description("The width of the border."), _
         System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(1)> _
        Public Property BorderWidth() As Integer
            Get
                Return _BorderWidth
            End Get
            Set(ByVal Value As Integer)
                _BorderWidth = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the Border Color to use to draw a default border.
        ''' </summary>
        <System.ComponentModel.Description("The color that will be used to draw the border."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property BorderColor() As System.Drawing.Color
            Get
                Return _BorderColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _BorderColor = Value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "Custom Image Properties"

        ''' <summary>
        ''' Gets or sets a user defined image to be used for the Active status.
        ''' </summary>
        <System.ComponentModel.Description("The image displayed for an item that has an activestatus."), _
         System.ComponentModel.Category(PI_IMAGES)> _
        Public Property ActiveImage() As System.Drawing.Image
            Get
                Return _ActiveImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                _ActiveImage = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a user defined image to be used for the Error status.
        ''' </summary>
        <System.ComponentModel.Description("The image displayed for an item that has an error status."), _
         System.ComponentModel.Category(PI_IMAGES)> _
        Public Property ErrorImage() As System.Drawing.Image
            Get
                Return _ErrorImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                _ErrorImage = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a user defined image to be used for the Completed status.
        ''' </summary>
        <System.ComponentModel.Description("The image displayed for an item that has a completed status."), _
         System.ComponentModel.Category(PI_IMAGES)> _
        Public Property CompletedImage() As System.Drawing.Image
            Get
                Return _CompletedImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                _CompletedImage = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a user defined image to be used for the Waiting status.
        ''' </summary>
        <System.ComponentModel.Description("The image displayed for an item that has a waiting status."), _
         System.ComponentModel.Category(PI_IMAGES)> _
        Public Property WaitingImage() As System.Drawing.Image
            Get
                Return _WaitingImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                _WaitingImage = Value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "Item Font Properties"

        ''' <summary>
        ''' Gets or sets the font to use for a completed item in the list.
        ''' </summary>
        <System.ComponentModel.Description("The font used for a successfully completed item."), _
         System.ComponentModel.Category(PI_FONT)> _
        Public Property CompletedFont() As System.Drawing.Font
            Get
                Return _CompletedFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                _CompletedFont = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the font to use for an item in error.
        ''' </summary>
        <System.ComponentModel.Description("The font used when an item is in error."), _
         System.ComponentModel.Category(PI_FONT)> _
        Public Property ErrorFont() As System.Drawing.Font
            Get
                Return _ErrorFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                _ErrorFont = Value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "Foreground and Background Color Properties"

        ''' <summary>
        ''' Gets or sets the forecolor to use for a completed item.
        ''' </summary>
        <System.ComponentModel.Description("The fore color used for a successful completed item."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property CompletedForeColor() As System.Drawing.Color
            Get
                Return _CompletedForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _CompletedForeColor = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the forecolor to use when an item is in error.
        ''' </summary>
        <System.ComponentModel.Description("The fore color used for an item in error."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property ErrorForeColor() As System.Drawing.Color
            Get
                Return _ErrorForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _ErrorForeColor = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the default font to use for rendering unselected items in the list.
        ''' </summary>
        <System.ComponentModel.Description("The standard font used when rendering items."), _
         System.ComponentModel.Category(PI_FONT)> _
        Public Property NormalFont() As System.Drawing.Font
            Get
                Return _NormalFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                _NormalFont = Value
                Me.Invalidate()
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the font to use for an active item in the list.
        ''' </summary>
        <System.ComponentModel.Description("The font used when rendering an active item."), _
         System.ComponentModel.Category(PI_FONT)> _
        Public Property ActiveFont() As System.Drawing.Font
            Get
                Return _ActiveFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                _ActiveFont = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the font to use for Header items that are displayed
        ''' in the list.
        ''' </summary>
        <System.ComponentModel.Description("The font used when rendering a header item."), _
         System.ComponentModel.Category(PI_FONT)> _
        Public Property HeaderFont() As System.Drawing.Font
            Get
                Return _HeaderFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                _HeaderFont = Value
                Me.Invalidate()
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the default forecolor to use for rendering items with a ItemStatus
        ''' of Unselected.
        ''' </summary>
        <System.ComponentModel.Description("The standard fore color used for items."), _
          System.ComponentModel.Category(PI_APPEAR)> _
        Public Property NormalForeColor() As System.Drawing.Color
            Get
                Return _NormalForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _NormalForeColor = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the forecolor to use when rendering the currently selected
        ''' item
        ''' </summary>
        <System.ComponentModel.Description("The fore color used when rendering an active item."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property ActiveForeColor() As System.Drawing.Color
            Get
                Return _ActiveForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _ActiveForeColor = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the forecolor to use when rendering a header
        ''' item.
        ''' </summary>
        <System.ComponentModel.Description("The fore color used when rendering the header items."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property HeaderForeColor() As System.Drawing.Color
            Get
                Return _HeaderForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _HeaderForeColor = Value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "Item Layout and Positioning Properties"

        ''' <summary>
        ''' Gets or sets the X offset to use while rendering the list
        ''' </summary>
        <System.ComponentModel.Description("The X offset in pixels applied to each item."), _
         System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(3)> _
        Public Property XOffset() As Integer
            Get
                Return _XOffset
            End Get
            Set(ByVal Value As Integer)
                _XOffset = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Y offset to use between items in the list while
        ''' rendering.
        ''' </summary>
        <System.ComponentModel.Description("The Y offset in pixels applied between each item."), _
         System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(3)> _
        Public Property YOffset() As Integer
            Get
                Return _YOffset
            End Get
            Set(ByVal Value As Integer)
                _YOffset = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the width of the image that will be drawn next to each item in
        ''' the list.
        ''' </summary>
        <System.ComponentModel.Description("The width of the item image."), _
         System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(16)> _
        Public Property ItemImageWidth() As Integer
            Get
                Return _ItemImageWidth
            End Get
            Set(ByVal Value As Integer)
                _ItemImageWidth = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the height of the image that will be drawn next to each item in
        ''' the list.
        ''' </summary>
        <System.ComponentModel.Description("The height of the item image."), _
          System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(16)> _
        Public Property ItemImageHeight() As Integer
            Get
                Return _ItemImageHeight
            End Get
            Set(ByVal Value As Integer)
                _ItemImageHeight = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value which determines if indicator images will be shown
        ''' next to each item in the list based on the ItemStatus
        ''' </summary>
        <System.ComponentModel.Description("Determines whether indicator images will be drawn next to the items."), _
         System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(True)> _
        Public Property ShowItemImage() As Boolean
            Get
                Return _ShowItemImage
            End Get
            Set(ByVal Value As Boolean)
                _ShowItemImage = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value which determines whether or not Header items
        ''' will have a Drop shadow behind them.
        ''' </summary>
        <System.ComponentModel.Description("When True, draws a shadow behind all header items."), _
         System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(True)> _
        Public Property ShowHeaderShadows() As Boolean
            Get
                Return _ShowHeaderShadows
            End Get
            Set(ByVal Value As Boolean)
                _ShowHeaderShadows = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the values which determines the displacement of the 
        ''' drop shadow drawn behind a Header item.
        ''' </summary>
        <System.ComponentModel.Description("The offset of the shadow.  This property is only used when the ShowHeaderShadows is set to True"), _
         System.ComponentModel.Category(PI_APPEAR), System.ComponentModel.DefaultValue(1)> _
        Public Property ShadowOffset() As Integer
            Get
                Return _ShadowOffset
            End Get
            Set(ByVal Value As Integer)
                _ShadowOffset = Value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "Background and Gradient Properties"

        ''' <summary>
        ''' Gets or sets the ending color used when BackgroundStyle is
        ''' Gradient and drawing the layout.
        ''' </summary>
        <System.ComponentModel.Description("The ending gradient used when rendering the background.  This property is only used when the background style is set to Gradient."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property GradientEnd() As System.Drawing.Color
            Get
                Return _GradientEnd
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _GradientEnd = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the starting color used when BackgroundStyle is
        ''' Gradient and drawing the layout.
        ''' </summary>
        <System.ComponentModel.Description("The beginning gradient used when rendering the background.  This property is only used when the background style is set to Gradient."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property GradientBegin() As System.Drawing.Color
            Get
                Return _GradientBegin
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _GradientBegin = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the direction the gradient background will
        ''' be drawn when BackgroundStyle is Gradient.
        ''' </summary>
        <System.ComponentModel.Description("The direction the gradient will be rendered for the background.  This property is only used when the background style is set to Gradient."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property GradientDirection() As System.Drawing.Drawing2D.LinearGradientMode
            Get
                Return _GradientDirection
            End Get
            Set(ByVal Value As System.Drawing.Drawing2D.LinearGradientMode)
                _GradientDirection = Value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets a value which indicates the background style used
        ''' for the control.
        ''' </summary>
        <System.ComponentModel.Description("Determines how the background of the control will be drawn."), _
         System.ComponentModel.Category(PI_APPEAR)> _
        Public Property BackgroundStyle() As ProgressIndicatorBackgroundStyle
            Get
                Return _BackgroundStyle
            End Get
            Set(ByVal Value As ProgressIndicatorBackgroundStyle)
                _BackgroundStyle = Value
                ' Switching to ContainerColor requests a new snapshot so OnPaint does not draw a
                ' stale or missing one.
                If Value = ProgressIndicatorBackgroundStyle.ContainerColor Then _CaptureBackground = True

                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "StageImageType Property"

        ''' <summary>
        ''' Gets or sets a value indicating what type of image will be drawn for each step.
        ''' </summary>
        <System.ComponentModel.Description("The type of image that will be drawn on for a stage indicator."), _
          System.ComponentModel.Category(PI_APPEAR)> _
        Public Property StageImageType() As ProgressIndicatorImageType
            Get
                Return _StageImageType
            End Get
            Set(ByVal Value As ProgressIndicatorImageType)
                _StageImageType = Value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "General Settings Properties"

        ''' <summary>
        ''' Gets or sets the collection of items used to populated the list
        ''' </summary>
        <System.ComponentModel.Description("The collection of items that will be displayed in the control."), _
          System.ComponentModel.Category(PI_GENERAL), _
          System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public Property ItemCollection() As ProgressIndicatorItemCollection
            Get
                ' Content serialization makes the designer add items to this collection in the
                ' form code instead of assigning a new collection.
                Return _ItemCollection
            End Get
            Set(ByVal value As ProgressIndicatorItemCollection)
                _ItemCollection = value
            End Set
        End Property

#End Region

#Region "Readonly Properties"

        ''' <summary>
        ''' Gets the current ProgressIndicatorItem
        ''' </summary>
        <System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(True), _
          System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CurrentItem() As ProgressIndicatorItem
            Get
                ' The index is -1 before the first step and can move past either end after
                ' stepping, so any out-of-range value gives Nothing.
                If _CurrentItemIndex >= 0 AndAlso _CurrentItemIndex <= _ItemCollection.Count - 1 Then
                    Return _ItemCollection(_CurrentItemIndex)
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#End Region

#Region "Overridden Properties"

        ''' <summary>
        ''' Gets or sets the background color.  Always returns a transparent color.
        ''' </summary>
        <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property BackColor() As System.Drawing.Color
            Get
                ' This always returns Transparent and the setter discards values.
                ' OnPaintBackground relies on this to have the base class paint what lies behind
                ' the control.
                Return Drawing.Color.Transparent
            End Get
            Set(ByVal Value As System.Drawing.Color)
            End Set
        End Property

#End Region

#Region "Property Serialization Overrides"

        ''' <summary>
        ''' The designer finds the ShouldSerialize and Reset methods by name. Each default here must
        ''' match the field initializer, or the designer writes or resets to the wrong value. Color
        ''' comparison includes the name and known-color state as well as ARGB, so a custom color
        ''' with the same ARGB as the system color still counts as changed.
        ''' </summary>
        Private Function ShouldSerializeDescriptionForeColor() As Boolean
            Return (_DescriptionForeColor <> SystemColors.ControlText)
        End Function

        Private Sub ResetDescriptionForeColor()
            _DescriptionForeColor = SystemColors.ControlText
            Invalidate()
        End Sub

        Private Function ShouldSerializeDescriptionBackColor() As Boolean
            Return (_DescriptionBackColor <> SystemColors.InactiveCaptionText)
        End Function

        Private Sub ResetDescriptionBackColor()
            _DescriptionBackColor = SystemColors.InactiveCaptionText
            Invalidate()
        End Sub

        Private Function ShouldSerializeDescriptionBorderColor() As Boolean
            Return (_DescriptionBorderColor <> SystemColors.Highlight)
        End Function

        Private Sub ResetDescriptionBorderColor()
            _DescriptionBorderColor = SystemColors.Highlight
            Invalidate()
        End Sub

        Private Function ShouldSerializeActiveImage() As Boolean
            Return (Not _ActiveImage Is Nothing)
        End Function

        Private Sub ResetActiveImage()
            _ActiveImage = Nothing
            Invalidate()
        End Sub

        Private Function ShouldSerializeWaitingImage() As Boolean
            Return (Not _WaitingImage Is Nothing)
        End Function

        Private Sub ResetWaitingImage()
            _WaitingImage = Nothing
            Invalidate()
        End Sub

        Private Function ShouldSerializeCompletedImage() As Boolean
            Return (Not _CompletedImage Is Nothing)
        End Function

        Private Sub ResetCompletedImage()
            _CompletedImage = Nothing
            Invalidate()
        End Sub


        Private Function ShouldSerializeErrorImage() As Boolean
            Return (Not _ErrorImage Is Nothing)
        End Function

        Private Sub ResetErrorImage()
            _ErrorImage = Nothing
            Invalidate()
        End Sub


        Private Function ShouldSerializeCompletedForeColor() As Boolean
            Return _CompletedForeColor <> SystemColors.ControlText
        End Function

        Private Sub ResetCompletedForeColor()
            _CompletedForeColor = SystemColors.ControlText
            Invalidate()
        End Sub

        Private Function ShouldSerializeErrorForeColor() As Boolean
            Return _ErrorForeColor <> Drawing.Color.DarkRed
        End Function

        Private Sub ResetErrorForeColor()
            _ErrorForeColor = Drawing.Color.DarkRed
            Invalidate()
        End Sub

        Private Function ShouldSerializeCompletedFont() As Boolean
            ' Font.Equals compares the font's attributes rather than the instance, so a new Font
            ' with the default values matches an unchanged font.
            Using defaultFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
                Return Not _CompletedFont.Equals(defaultFont)
            End Using
        End Function

        Private Sub ResetCompletedFont()
            _CompletedFont = (New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel))
            Invalidate()
        End Sub

        Private Function ShouldSerializeErrorFont() As Boolean
            Using defaultFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
                Return Not _ErrorFont.Equals(defaultFont)
            End Using
        End Function

        Private Sub ResetErrorFont()
            _ErrorFont = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Invalidate()
        End Sub

        Private Function ShouldSerializeNormalFont() As Boolean
            Using defaultFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
                Return Not _NormalFont.Equals(defaultFont)
            End Using
        End Function

        Private Sub ResetNormalFont()
            _NormalFont = (New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel))
            Invalidate()
        End Sub

        Private Function ShouldSerializeActiveFont() As Boolean
            Using defaultFont As New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
                Return Not _ActiveFont.Equals(defaultFont)
            End Using
        End Function

        Private Sub ResetActiveFont()
            _ActiveFont = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Invalidate()
        End Sub

        Private Function ShouldSerializeHeaderFont() As Boolean
            Using defaultFont As New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
                Return Not _HeaderFont.Equals(defaultFont)
            End Using
        End Function

        Private Sub ResetHeaderFont()
            _HeaderFont = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Invalidate()
        End Sub

        Private Function ShouldSerializeNormalForeColor() As Boolean
            Return _NormalForeColor <> SystemColors.ControlText
        End Function

        Private Sub ResetNormalForeColor()
            _NormalForeColor = SystemColors.ControlText
            Invalidate()
        End Sub


        Private Function ShouldSerializeBorderColor() As Boolean
            Return _BorderColor <> SystemColors.ActiveCaptionText
        End Function

        Private Sub ResetBorderColor()
            _BorderColor = SystemColors.ActiveCaptionText
            Invalidate()
        End Sub

        Private Function ShouldSerializeActiveForeColor() As Boolean
            Return _ActiveForeColor <> SystemColors.ActiveCaptionText
        End Function

        Private Sub ResetActiveForeColor()
            _ActiveForeColor = SystemColors.ActiveCaptionText
            Invalidate()
        End Sub


        Private Function ShouldSerializeHeaderForeColor() As Boolean
            Return _HeaderForeColor <> SystemColors.ActiveCaptionText
        End Function

        Private Sub ResetHeaderForeColor()
            _HeaderForeColor = SystemColors.ActiveCaptionText
            Invalidate()
        End Sub


        Private Function ShouldSerializeGradientEnd() As Boolean
            Return _GradientEnd <> SystemColors.GradientInactiveCaption
        End Function

        Private Sub ResetGradientEnd()
            _GradientEnd = SystemColors.GradientInactiveCaption
            Invalidate()
        End Sub

        Private Function ShouldSerializeGradientBegin() As Boolean
            Return _GradientBegin <> SystemColors.Highlight
        End Function

        Private Sub ResetGradientBegin()
            _GradientBegin = SystemColors.Highlight
            Invalidate()
        End Sub

        Private Function ShouldSerializeGradientDirection() As Boolean
            Return Not _GradientDirection = Drawing2D.LinearGradientMode.ForwardDiagonal
        End Function

        Private Sub ResetGradientDirection()
            _GradientDirection = Drawing2D.LinearGradientMode.ForwardDiagonal
            Invalidate()
        End Sub

        Private Function ShouldSerializeBackgroundStyle() As Boolean
            Return Not _BackgroundStyle = ProgressIndicatorBackgroundStyle.Gradient
        End Function

        Private Sub ResetBackgroundStyle()
            _BackgroundStyle = ProgressIndicatorBackgroundStyle.Gradient
            Invalidate()
        End Sub

        Private Function ShouldSerializeStageImageType() As Boolean
            Return Not _StageImageType = ProgressIndicatorImageType.StandardImages
        End Function

        Private Sub ResetStageImageType()
            _StageImageType = ProgressIndicatorImageType.StandardImages
            Invalidate()
        End Sub

#End Region

#Region "Drawing Methods"

        ''' <summary>
        ''' Draws the description area.
        ''' </summary>
        ''' <param name="DrawObj">The graphic reference to use for drawing.</param>
        Private Sub DrawDescription(ByVal DrawObj As System.Drawing.Graphics)

            ' Opacity becomes the alpha of the back color so the background shows through. The
            ' default of 50 out of 255 is roughly 20 percent opaque.
            Dim BackBrush As New System.Drawing.SolidBrush(Drawing.Color.FromArgb(_DescriptionBackOpacity, _DescriptionBackColor))
            Dim TextBrush As New System.Drawing.SolidBrush(_DescriptionForeColor)
            ' The box sits YOffset above the bottom edge and spans the width less both offsets.
            ' Example: a 300-pixel-high control with height 80 and offset 3 gives Y = 300 - 83 =
            ' 217.
            Dim DescFieldRect As New System.Drawing.Rectangle(_XOffset, Me.Height - (_DescriptionHeight + _YOffset), _
                                                              Me.Width - (_XOffset * 2), _DescriptionHeight)
            Dim BorderPen As New System.Drawing.Pen(_DescriptionBorderColor, 1)

            DrawObj.FillRectangle(BackBrush, DescFieldRect)
            DrawObj.DrawRectangle(BorderPen, DescFieldRect)

            If _CurrentItemIndex >= 0 AndAlso _CurrentItemIndex <= _ItemCollection.Count - 1 Then
                ' The text is inset 2 pixels on each side inside the border.
                DrawObj.DrawString(CurrentItem.Description, _NormalFont, TextBrush, _
                                   New System.Drawing.Rectangle(DescFieldRect.X + 2, DescFieldRect.Y + 2, _
                                                                DescFieldRect.Width - 4, DescFieldRect.Height - 4))
            End If

            If DesignMode Then
                ' In the designer this sample text is drawn, over any current description.
                DrawObj.DrawString("Sample description area text.  This text is for designer purposes only.", _NormalFont, TextBrush, _
                                    New System.Drawing.Rectangle(DescFieldRect.X + 2, DescFieldRect.Y + 2, _
                                                                 DescFieldRect.Width - 4, DescFieldRect.Height - 4))
            End If

            BackBrush.Dispose()
            TextBrush.Dispose()
            BorderPen.Dispose()

        End Sub

        ''' <summary>
        ''' Draws the default border of the control.
        ''' </summary>
        ''' <param name="DrawObj">The graphic reference to use for drawing.</param>
        Private Sub DrawBorder(ByVal DrawObj As System.Drawing.Graphics)

            Dim BorderPen As System.Drawing.Pen = New System.Drawing.Pen(_BorderColor, _BorderWidth)

            ' The right and bottom edges sit at Width - 1 and Height - 1, the last pixels inside
            ' the control. Pens wider than 1 straddle the line, so part of them falls outside and
            ' is clipped.
            DrawObj.DrawRectangle(BorderPen, New System.Drawing.Rectangle(0, 0, Me.Width - 1, Me.Height - 1))

            BorderPen.Dispose()

        End Sub

        ''' <summary>
        ''' Iterates through the items and draws each item title.
        ''' </summary>
        ''' <param name="DrawObj">The graphic reference to use for drawing.</param>
        ''' <param name="DrawRoot">The base graphic reference.</param>
        Private Sub DrawItems(ByVal DrawObj As System.Drawing.Graphics, ByVal DrawRoot As System.Drawing.Graphics)

            Dim CurrentItem As ProgressIndicatorItem
            Dim CurrentDimensions As System.Drawing.SizeF
            Dim Offset As System.Drawing.Point = New System.Drawing.Point(_XOffset, 0)
            Dim CurrentTop As Integer = _YOffset
            Dim CurrentFont As System.Drawing.Font
            Dim CurBrush As System.Drawing.SolidBrush
            Dim ActiveTextBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(_ActiveForeColor)
            Dim NormalTextBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(_NormalForeColor)
            Dim HeaderTextBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(_HeaderForeColor)
            Dim ErrorTextBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(_ErrorForeColor)
            Dim CompletedTextBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(_CompletedForeColor)
            Dim CurrentImageRect As Rectangle
            Dim ShadowBrush As System.Drawing.SolidBrush
            Dim ItemDrawn As Boolean = False

            ' The Metallic color scheme gets a darker shadow, alpha 100 instead of 50.
            If System.Windows.Forms.VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                ShadowBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(100, 0, 0, 0))
            Else
                ShadowBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(50, 0, 0, 0))
            End If

            For Each CurrentItem In _ItemCollection

                If CurrentItem.ItemType = ProgressIndicatorItemType.Header Then

                    CurrentDimensions = DrawObj.MeasureString(CurrentItem.Title, _HeaderFont)

                    ' The shadow is the title drawn ShadowOffset down and right, before the title
                    ' itself so the title covers it.
                    If _ShowHeaderShadows Then DrawObj.DrawString(CurrentItem.Title, _HeaderFont, ShadowBrush, _XOffset + _ShadowOffset, CurrentTop + _ShadowOffset)

                    DrawObj.DrawString(CurrentItem.Title, _HeaderFont, HeaderTextBrush, _XOffset, CurrentTop)

                    ' Headers advance by their measured height only, since they are drawn at a
                    ' point with no image and no wrapping.
                    CurrentTop = CurrentTop + (CInt(Math.Ceiling(CurrentDimensions.Height)) + _YOffset)

                Else

                    Select Case CurrentItem.Status
                        Case ProgressIndicatorItemStatus.Active
                            CurrentDimensions = DrawObj.MeasureString(CurrentItem.Title, _ActiveFont)
                            CurrentFont = _ActiveFont
                            CurBrush = ActiveTextBrush
                        Case ProgressIndicatorItemStatus.Completed
                            CurrentDimensions = DrawObj.MeasureString(CurrentItem.Title, _CompletedFont)
                            CurrentFont = _CompletedFont
                            CurBrush = CompletedTextBrush
                        Case ProgressIndicatorItemStatus.Error
                            CurrentDimensions = DrawObj.MeasureString(CurrentItem.Title, _ErrorFont)
                            CurrentFont = _ErrorFont
                            CurBrush = ErrorTextBrush
                        ' Case Else covers Waiting and any other status.
                        Case Else
                            CurrentDimensions = DrawObj.MeasureString(CurrentItem.Title, _NormalFont)
                            CurrentFont = _NormalFont
                            CurBrush = NormalTextBrush
                    End Select

                    CurrentImageRect = DrawItemTitle(DrawObj, CurrentTop, CurrentItem, CurrentDimensions, CurrentFont, CurBrush)

                    Select Case _StageImageType
                        Case ProgressIndicatorImageType.RadioButtons

                            SetRadioImage(CurrentTop, CInt(Math.Ceiling(CurrentDimensions.Height)), CurrentItem.Status)

                        Case ProgressIndicatorImageType.StandardImages

                            DrawStandardImage(DrawObj, CurrentTop, CInt(Math.Ceiling(CurrentDimensions.Height)), CurrentItem.Status)

                        Case ProgressIndicatorImageType.CustomImages

                            DrawCustomImage(DrawObj, CurrentTop, CInt(Math.Ceiling(CurrentDimensions.Height)), CurrentItem.Status)

                    End Select

                    ' Item rows advance by the returned rectangle's height, which includes the
                    ' extra lines of a wrapped title.
                    CurrentTop = CurrentTop + (CurrentImageRect.Height + _YOffset)
                    ItemDrawn = True

                End If

            Next

            ' The description box is drawn once, after all rows, and only if an item row was drawn.
            If _ShowDescription AndAlso ItemDrawn Then
                DrawDescription(DrawObj)
            End If

            ActiveTextBrush.Dispose()
            NormalTextBrush.Dispose()
            HeaderTextBrush.Dispose()
            ShadowBrush.Dispose()
            ErrorTextBrush.Dispose()
            CompletedTextBrush.Dispose()

        End Sub

        ''' <summary>
        ''' Draws the Item title.
        ''' </summary>
        Private Function DrawItemTitle(ByVal DrawObj As System.Drawing.Graphics, ByVal StartingTop As Integer, _
                             ByVal Item As ProgressIndicatorItem, ByVal TextSize As Drawing.SizeF, ByVal TextFont As Font, _
                             ByVal TextBrush As Drawing.SolidBrush) As Rectangle

            Dim RectWidth As Integer = _XOffset
            Dim RectHeight As Integer = TextSize.Height
            ' Measured sizes are rounded up so fractional measurements are not cut off.
            Dim FullTextHeight As Integer = Math.Ceiling(TextSize.Height)
            Dim FullTextWidth As Integer = Math.Ceiling(TextSize.Width)
            Dim RectStartX As Integer = _XOffset
            Dim RectStartY As Integer = StartingTop
            ' Text space is the control width less both offsets, and less the image width when
            ' images show. Example: width 200, offset 3 and image 16 give 200 - 6 - 16 = 178.
            Dim TextWidth As Integer = Me.Width - (_XOffset * 2)
            Dim ImageBufferHeight As Integer = FullTextHeight

            Dim ImagePositionX As Integer = _XOffset

            If _ShowItemImage Then
                ' Text starts after the image and a second offset: 3 + 16 + 3 = 22 with the
                ' defaults.
                ImagePositionX = ImagePositionX + (_ItemImageWidth + _XOffset)
                TextWidth = TextWidth - _ItemImageWidth
            End If

            ' A row is never shorter than the item image, so 13-pixel text next to a 16-pixel
            ' image gives a 16-pixel row.
            If _ItemImageHeight > FullTextHeight Then ImageBufferHeight = _ItemImageHeight

            ' An overflowing title is given an estimated number of lines, each one row high.
            ' Example: a 400-pixel title in 178 pixels of space gets Ceiling(400 / 178) = 3 lines,
            ' so 3 * 16 = 48 pixels.
            If (FullTextWidth + _XOffset) > TextWidth Then

                RectWidth = TextWidth
                RectHeight = Math.Ceiling(FullTextWidth / TextWidth) * ImageBufferHeight

            Else

                RectWidth = FullTextWidth
                RectHeight = ImageBufferHeight

            End If

            ' Single-line titles are drawn at a point without clipping. Wrapped titles are drawn
            ' into the rectangle so DrawString wraps them.
            If RectHeight = ImageBufferHeight Then
                DrawObj.DrawString(Item.Title, TextFont, TextBrush, ImagePositionX, StartingTop)
            Else
                DrawObj.DrawString(Item.Title, TextFont, TextBrush, New System.Drawing.Rectangle(ImagePositionX, StartingTop, RectWidth, RectHeight))
            End If

            ' The returned height decides how far DrawItems moves down for the next row.
            Return New System.Drawing.Rectangle(ImagePositionX, StartingTop, RectWidth, RectHeight)

        End Function

        ''' <summary>
        ''' Draws a standard custom image next to the item title.
        ''' </summary>
        ''' <param name="DrawObj">The graphic reference to use for drawing.</param>
        ''' <param name="CurrentTop">The current top reference</param>
        ''' <param name="TextHeight">The height of the font being used</param>
        ''' <param name="Status">The ItemStatus of the Item</param>
        Private Sub DrawStandardImage(ByVal DrawObj As System.Drawing.Graphics, ByVal CurrentTop As Integer, ByVal TextHeight As Integer, ByVal Status As ProgressIndicatorItemStatus)

            Dim CurrentPosition As System.Drawing.Rectangle = New System.Drawing.Rectangle(_XOffset, CurrentTop, _ItemImageWidth, _ItemImageHeight)
            ' VB division yields a Double, and the Integer assignment rounds halves to even.
            ' 13-pixel text with a 16-pixel image gives (13 - 16) / 2 = -1.5, stored as -2, which
            ' moves the image up 2 pixels. Centering uses a single text line, so on a wrapped
            ' title the image lines up with the first line.
            Dim YCorrection As Integer = (TextHeight - _ItemImageHeight) / 2
            Dim CurrentImage As Drawing.Image = Nothing

            'Adjust the positioning to place the image inline with the text.
            CurrentPosition.Y = CurrentPosition.Y + YCorrection

            Select Case Status

                Case ProgressIndicatorItemStatus.Active
                    ' Waiting items get no image in this mode.
                    CurrentImage = My.Resources.nav_right_blue

                Case ProgressIndicatorItemStatus.Completed
                    CurrentImage = My.Resources.check

                Case ProgressIndicatorItemStatus.Error
                    CurrentImage = My.Resources.in_error

            End Select

            If Not CurrentImage Is Nothing Then
                DrawObj.DrawImage(CurrentImage, CurrentPosition)
                ' Each My.Resources access returns a new Bitmap, so disposing it after drawing
                ' leaves the resource usable on the next paint.
                CurrentImage.Dispose()
            End If

        End Sub

        ''' <summary>
        ''' Draws a custom image next to the item title.
        ''' </summary>
        ''' <param name="DrawObj">The graphic reference to use for drawing.</param>
        ''' <param name="CurrentTop">The current top reference</param>
        ''' <param name="TextHeight">The height of the font being used</param>
        ''' <param name="Status">The ItemStatus of the Item</param>
        Private Sub DrawCustomImage(ByVal DrawObj As System.Drawing.Graphics, ByVal CurrentTop As Integer, ByVal TextHeight As Integer, ByVal Status As ProgressIndicatorItemStatus)

            Dim CurrentPosition As System.Drawing.Rectangle = New System.Drawing.Rectangle(_XOffset, CurrentTop, _ItemImageWidth, _ItemImageHeight)
            ' Same centering and rounding as in DrawStandardImage.
            Dim YCorrection As Integer = (TextHeight - _ItemImageHeight) / 2
            Dim CurrentImage As Drawing.Image = Nothing

            ' The Catch discards drawing errors so the remaining rows still paint.
            Try

                'Adjust the positioning to place the image inline with the text.
                CurrentPosition.Y = CurrentPosition.Y + YCorrection

                Select Case Status

                    Case ProgressIndicatorItemStatus.Active
                        CurrentImage = _ActiveImage

                    Case ProgressIndicatorItemStatus.Completed
                        CurrentImage = _CompletedImage

                    Case ProgressIndicatorItemStatus.Error
                        CurrentImage = _ErrorImage

                    Case ProgressIndicatorItemStatus.Waiting
                        CurrentImage = _WaitingImage

                End Select

                ' Custom images belong to their properties and are not disposed here. A status
                ' with no image set leaves the space empty.
                If Not CurrentImage Is Nothing Then
                    DrawObj.DrawImage(CurrentImage, CurrentPosition)
                End If

            Catch Ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Sets the Radio button image position.
        ''' </summary>
        ''' <param name="CurrentTop">The current top reference</param>
        ''' <param name="TextHeight">The height of the font being used</param>
        ''' <param name="Status">The ItemStatus of the Item</param>
        Private Sub SetRadioImage(ByVal CurrentTop As Integer, ByVal TextHeight As Integer, ByVal Status As ProgressIndicatorItemStatus)

            Dim CurrentPosition As Rectangle = New Rectangle(_XOffset, CurrentTop, _ItemImageWidth, _ItemImageHeight)
            ' Same centering and rounding as in DrawStandardImage.
            Dim YCorrection As Integer = (TextHeight - _ItemImageHeight) / 2

            'Adjust the positioning to align the image in the center of a line of text.
            CurrentPosition.Y = CurrentPosition.Y + YCorrection

            ' Positions are keyed by rectangle, so each row must land on a distinct rectangle;
            ' Dictionary.Add throws on a repeated key.
            _ImagePositions.Add(CurrentPosition, Status)

        End Sub

        ''' <summary>
        ''' Iterates through the collection of radio button image positions. Draws the 
        ''' appropriate background for the radio button based on its status.
        ''' </summary>
        ''' <param name="DrawObj">The graphic reference to use for drawing.</param>
        Private Sub DrawRadioImage(ByVal DrawObj As Graphics)

            Dim CurrentPosition As Rectangle

            For Each CurrentPosition In _ImagePositions.Keys

                Select Case _ImagePositions(CurrentPosition)

                    Case ProgressIndicatorItemStatus.Active

                        If _RadioHot IsNot Nothing Then _RadioHot.DrawBackground(DrawObj, CurrentPosition) Else ControlPaint.DrawRadioButton(DrawObj, CurrentPosition, ButtonState.Checked)

                    Case ProgressIndicatorItemStatus.Completed

                        If _RadioSelected IsNot Nothing Then _RadioSelected.DrawBackground(DrawObj, CurrentPosition) Else ControlPaint.DrawRadioButton(DrawObj, CurrentPosition, ButtonState.Checked)

                    Case ProgressIndicatorItemStatus.Error

                        If _RadioError IsNot Nothing Then _RadioError.DrawBackground(DrawObj, CurrentPosition) Else ControlPaint.DrawRadioButton(DrawObj, CurrentPosition, ButtonState.Checked Or ButtonState.Inactive)

                    Case ProgressIndicatorItemStatus.Waiting

                        If _RadioNormal IsNot Nothing Then _RadioNormal.DrawBackground(DrawObj, CurrentPosition) Else ControlPaint.DrawRadioButton(DrawObj, CurrentPosition, ButtonState.Normal)

                End Select

            Next

        End Sub

#End Region

#Region "Overridden Methods"

        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

            Dim BackGraphics As Graphics
            Dim BackArgs As PaintEventArgs

            Try

                ' The background is captured only when the flag is set: at start, after Move or
                ' ParentChanged, or when BackgroundStyle becomes ContainerColor. Other paints do
                ' nothing here and nothing is drawn onto pevent, because OnPaint covers the whole
                ' client area.
                If Not _CaptureBackground Then Exit Sub
                ' The flag is cleared before the capture, so a failure inside the Try is not
                ' retried on every paint.
                _CaptureBackground = False

                Try
                    If _Background IsNot Nothing Then _Background.Dispose()
                Catch ex As Exception

                End Try

                ' The snapshot is sized to the control at capture time. OnPaint stretches it to
                ' the current size if the two differ.
                _Background = New Bitmap(Me.Width, Me.Height)
                BackGraphics = Graphics.FromImage(_Background)
                BackArgs = New PaintEventArgs(BackGraphics, New Drawing.Rectangle(0, 0, Me.Width, Me.Height))

                'Paint the background for the control if it is transparent.
                If _BackgroundStyle = ProgressIndicatorBackgroundStyle.ContainerColor Then

                    Me.BackColor = System.Drawing.Color.Transparent

                    ' With BackColor reporting Transparent, the base class paints what lies behind
                    ' the control. The target here is the snapshot bitmap, not the screen. For the
                    ' Gradient style the snapshot stays blank, and OnPaint does not use it.
                    MyBase.OnPaintBackground(BackArgs)

                End If

                BackGraphics.Dispose()
                BackArgs.Dispose()

            Catch ex As Exception
            End Try

        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

            Dim paintBuffer As System.Drawing.Bitmap = Nothing
            Dim tempGraphics As System.Drawing.Graphics = Nothing

            Try

                ' All drawing goes to an off-screen bitmap first, so the screen receives one
                ' finished image per paint.
                paintBuffer = New System.Drawing.Bitmap(Me.Width, Me.Height)
                tempGraphics = System.Drawing.Graphics.FromImage(paintBuffer)
                Dim GradBrush As System.Drawing.Drawing2D.LinearGradientBrush

                ' Radio positions are rebuilt on every paint. Clearing must come before DrawItems
                ' refills them.
                _ImagePositions.Clear()

                tempGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

                If _BackgroundStyle = ProgressIndicatorBackgroundStyle.ContainerColor Then

                    ' Draws the snapshot taken by OnPaintBackground, stretched to the current
                    ' size.
                    tempGraphics.DrawImage(_Background, 0, 0, Me.Width, Me.Height)

                Else

                    GradBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height), _GradientBegin, _GradientEnd, _GradientDirection)
                    tempGraphics.FillRectangle(GradBrush, New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height))

                    GradBrush.Dispose()

                End If

                DrawItems(tempGraphics, tempGraphics)

                If _ShowBorder Then DrawBorder(tempGraphics)

                e.Graphics.DrawImage(paintBuffer, 0, 0, Me.Width, Me.Height)

                ' Radio images are drawn on the screen graphics after the buffer copy, because
                ' drawn before it they would be covered. They use the positions collected by
                ' DrawItems during this same paint.
                If _StageImageType = ProgressIndicatorImageType.RadioButtons Then DrawRadioImage(e.Graphics)

            Catch ex As Exception

            Finally
                If tempGraphics IsNot Nothing Then tempGraphics.Dispose()
                If paintBuffer IsNot Nothing Then paintBuffer.Dispose()
            End Try

        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Moves the CurrentItem property to the next available Item if available.
        ''' </summary>
        ''' <param name="Forward">True to step forward; False to step backward.</param>
        Public Sub PerformStep(ByVal Forward As Boolean)
            ' The one-argument form marks the item being left Completed when moving forward and
            ' Waiting when moving back, so a step back undoes the completion.
            If Forward Then
                PerformStep(Forward, ProgressIndicatorItemStatus.Completed)
            Else
                PerformStep(Forward, ProgressIndicatorItemStatus.Waiting)
            End If
        End Sub

        ''' <summary>
        ''' Moves the CurrentItem property to the next available Item if available.
        ''' </summary>
        ''' <param name="Forward">True to step forward; False to step backward.</param>
        ''' <param name="CurrentItemStatus">Sets the last current items status with this property.</param>
        Public Sub PerformStep(ByVal Forward As Boolean, ByVal CurrentItemStatus As ProgressIndicatorItemStatus)

            Dim Increment As Integer = 1
            Dim EndIndex As Integer
            Dim CurrentIndex As Integer

            ' The item being left gets the caller's status before the index moves, so a forward
            ' step from A marks A first and then activates the next Item.
            If _CurrentItemIndex >= 0 AndAlso _CurrentItemIndex <= ItemCollection.Count - 1 Then
                _ItemCollection(_CurrentItemIndex).Status = CurrentItemStatus
            End If

            'Determine if the method is stepping forward or backward.
            If Forward Then
                _CurrentItemIndex += 1
                Increment = 1
                EndIndex = _ItemCollection.Count - 1
            Else
                _CurrentItemIndex -= 1
                Increment = -1
                EndIndex = 0
            End If

            ' Scans from the stepped position in the step direction and stops at the first Item
            ' row (an item left to AutoDetermine counts as one), skipping headers. Example with Header, A, B and index -1: a forward step goes
            ' to 0, skips the header and activates A at 1. Two more forward steps complete A and
            ' activate B, then complete B and leave the index at 3. If no Item lies in that
            ' direction, the index stays where the single step left it, which may be a header or a
            ' position outside the collection.
            For CurrentIndex = _CurrentItemIndex To EndIndex Step Increment

                If CurrentIndex < 0 OrElse CurrentIndex > _ItemCollection.Count - 1 Then Exit For

                If _ItemCollection(CurrentIndex).ItemType <> ProgressIndicatorItemType.Header Then
                    _CurrentItemIndex = CurrentIndex
                    Exit For
                End If

            Next

            ' Only an in-range index is marked Active. Past either end no item is active and
            ' CurrentItem returns Nothing.
            If _CurrentItemIndex >= 0 AndAlso _CurrentItemIndex <= ItemCollection.Count - 1 Then
                _ItemCollection(_CurrentItemIndex).Status = ProgressIndicatorItemStatus.Active
            End If

            Me.Invalidate()

        End Sub

        ''' <summary>
        ''' Sets the status of an item to the desired value.
        ''' </summary>
        ''' <param name="ItemKey">The key of the item to update.</param>
        ''' <param name="Status">The new status of the item.</param>
        Public Sub SetItemStatus(ByVal ItemKey As String, ByVal Status As ProgressIndicatorItemStatus)

            Dim CurrentItem As ProgressIndicatorItem
            Dim InProgress As Boolean = False

            ' Unknown keys are ignored and no repaint happens.
            If _ItemCollection.Contains(ItemKey) Then

                ' Only Active moves the current index. Any other item already Active keeps that
                ' status.
                If Status = ProgressIndicatorItemStatus.Active Then
                    _CurrentItemIndex = _ItemCollection.IndexOf(_ItemCollection(ItemKey))
                End If

                _ItemCollection(ItemKey).Status = Status

                ' When no Item is Waiting or Active, every step has completed or failed. The index
                ' then drops to -1, so CurrentItem returns Nothing and the description box shows
                ' no text.
                For Each CurrentItem In _ItemCollection

                    If CurrentItem.ItemType = ProgressIndicatorItemType.Item AndAlso _
                       (CurrentItem.Status = ProgressIndicatorItemStatus.Waiting OrElse _
                       CurrentItem.Status = ProgressIndicatorItemStatus.Active) Then
                        InProgress = True
                        Exit For
                    End If

                Next

                If Not InProgress Then _CurrentItemIndex = -1

                Me.Invalidate()

            End If

        End Sub

        ''' <summary>
        ''' Resets the progress indicator. Sets the status of all items to waiting.
        ''' </summary>
        Public Sub ResetProgress()

            Dim CurrentItem As ProgressIndicatorItem

            ' Headers are reset too. An index of -1 makes the next forward step start from the
            ' first row.
            For Each CurrentItem In _ItemCollection
                CurrentItem.Status = ProgressIndicatorItemStatus.Waiting
            Next

            _CurrentItemIndex = -1

            Me.Invalidate()

        End Sub

#End Region

#Region "Private Event Handlers"

        ''' <summary>
        ''' Moving changes what lies behind the control. The flag is read on the next background
        ''' paint, and no repaint is forced here.
        ''' </summary>
        Private Sub ProgressIndicator_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move

            _CaptureBackground = True

        End Sub

        ''' <summary>
        ''' A new parent changes what lies behind the control, so a repaint is forced to take a new
        ''' snapshot.
        ''' </summary>
        Private Sub ProgressIndicator_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
            _CaptureBackground = True
            Me.Invalidate()
        End Sub

#End Region

    End Class

End Namespace
