' Paints a header band for a form, layer by layer: a gradient background, an optional separator
' line along the bottom, an optional watermark, a theme effect overlay, an optional image, and a
' title with optional shadow or reflection above an indented detail text. Each designer property
' keeps its value in a backing field, and its setter invalidates. At paint time SetThemeProperties
' copies the fields into the _Draw* fields and then replaces some of them with application theme
' header values, depending on ThemeSupport and on high contrast. All rendering reads only the
' _Draw* copies. Localization keys can fill Title and DetailText, and a theme change forces a
' repaint.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Windows.Forms.Design
Imports System.Windows.Forms.VisualStyles

Namespace UI.Windows.Forms
    ''' <summary>
    ''' The toolbox bitmap is loaded by name from the resources of the assembly that defines
    ''' IconFinder, so the resource must live in that assembly.
    ''' </summary>
    <ToolboxItem(True), ToolboxBitmap(GetType(IconFinder), "GradientFormHeader.bmp")>
    Public Class GradientFormHeader
        Inherits StrataUserControlBase
        Implements ILocalizable
        Implements IAdditionalLocalizations
        Implements IInitOnFormLoad
        Implements IThemeChangedWatcher

        ''' <summary>
        ''' Used when the designer hosts the control. The parameterless constructor runs first, so
        ''' theme registration and the Vista flag are set up before the container receives the
        ''' instance.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Sub New(Container As IContainer)
            MyClass.New()
            'Need to add the component to the container used in design.
            Container.Add(Me)
        End Sub

        ''' <summary>
        ''' Registers the instance with the application theme's changed collection. The Vista check
        ''' runs only once here; UpdateShadowForVista reads the cached flag on every paint.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.

            'Add the object to the collection
            ApplicationTheme.AddControlToThemeChangedCollection(Me)

            'Set the vista flag
            _isVista = UIBasics.IsVista()
        End Sub

#Region "Read/Write Properties - Appearance Category"
        ''' <summary>
        ''' The same family, size and style appear in ResetDetailFont, ShouldSerializeDetailFont and
        ''' _DrawDetailFont, so changing the default means changing all four.
        ''' </summary>
        Private _DetailFont As Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
        ''' <summary>
        ''' This literal must match ResetDetailText and ShouldSerializeDetailText, or the designer
        ''' will persist or reset the wrong value.
        ''' </summary>
        Private _DetailText As String = "Detail text goes here..."
        Private _DetailTextLocalizationKey As String = ""
        ''' <summary>
        ''' The protected fields here (gradient direction, line color, gradient colors, shadow,
        ''' title color) can be read by subclasses, but painting draws only from the _Draw* copies
        ''' made in SetDrawingProperties.
        ''' </summary>
        Protected _GradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Private _Image As Image
        Private _ImageLeft As Integer = 0
        Private _ImageLocation As HeaderImagePosition = 0
        Private _ImageTop As Integer = 0
        ''' <summary>
        ''' Set by ParentForm_Resize once it has resized the control to keep the recorded right gap.
        ''' After that, the width is never adjusted again.
        ''' </summary>
        Private _Initialized As Boolean = False
        Protected _LineColor As Color = SystemColors.MenuHighlight
        Private _LineWidth As Integer = 2
        ''' <summary>
        ''' Keeps the exact form whose Resize event was subscribed, so ParentForm_Resize can
        ''' unsubscribe from that same form.
        ''' </summary>
        Private _ParentForm As Form
        Protected _PrimaryGradient As Color = SystemColors.MenuHighlight
        ''' <summary>
        ''' The gap between the control's right edge and the form's right edge, recorded in
        ''' OnParentChanged and reapplied by ParentForm_Resize.
        ''' </summary>
        Private _RightSpacing As Integer = 0
        Protected _SecondaryGradient As Color = SystemColors.GradientInactiveCaption
        Private _SeparatorLine As Boolean = True
        Protected _Shadow As Boolean = True
        Private _Title As String = "Title..."
        Protected _TitleColor As Color = SystemColors.ActiveCaptionText
        Private _TitleFont As Font = New Font("Microsoft Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point)
        Private _TitleLocalizationKey As String = ""
        Private _TitleXOffset As Integer = 0
        ''' <summary>
        ''' SetThemeProperties treats an X offset of 0 and a Y offset of exactly 5 as not
        ''' customised, and then substitutes the theme's offsets under Complete support.
        ''' </summary>
        Private _TitleYOffset As Integer = 5

        ''' <summary>
        ''' RenderEffects reads this only when the effective theme support is not Complete; under
        ''' Complete support the theme chooses the effect.
        ''' </summary>
        Private _SpecialEffect As ApplicationThemeEffects = ApplicationThemeEffects.None

        ''' <summary>
        ''' Complete is the default. SetThemeProperties reads this value, and high contrast mode
        ''' overrides it to None.
        ''' </summary>
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Complete

        Private _TitleReflection As Boolean = False

        ''' <summary>
        ''' A value from 0 to 100 that DrawTitleWithReflection divides by 100 and uses as the alpha
        ''' multiplier of the reflection image.
        ''' </summary>
        Private _TitleReflectionOpacityPercent As Integer = 30

        ''' <summary>
        ''' A value from 0 to 100 that GetReflectionTextImage turns into the middle stop of its
        ''' gradient blend, at position (100 - value) / 100.
        ''' </summary>
        Private _TitleReflectionDistancePercent As Integer = 60

        Private _TitleReflectionColor As Color = SystemColors.ActiveCaptionText

        Private _UseAlternateThemeColors As Boolean = False

        Private _WatermarkPattern As HeaderWatermarkPattern = HeaderWatermarkPattern.None

        ''' <summary>
        ''' A value from 0 to 100 that becomes the Matrix33 alpha multiplier for the whole watermark
        ''' bitmap. It stacks on top of the per-layer alpha values below.
        ''' </summary>
        Private _WatermarkOpacityPercent As Integer = 50

        Private _WatermarkBackLayerColor As Color = SystemColors.Highlight

        ''' <summary>
        ''' A value from 0 to 255 used as the alpha in Color.FromArgb for the back wave layer. The
        ''' setter rejects values outside that range.
        ''' </summary>
        Private _WatermarkBackLayerAlphaOpacity As Integer = 200

        Private _WatermarkFrontLayerColor As Color = SystemColors.GradientInactiveCaption

        Private _WatermarkFrontLayerAlphaOpacity As Integer = 200

        ''' <summary>
        ''' The share of the control's width that the watermark covers, from 10 to 100. The
        ''' watermark is always anchored to the right edge.
        ''' </summary>
        Private _WatermarkWidthPercentage As Integer = 50

        Private _WatermarkInverted As Boolean = False

        Private Const GH_THEMES As String = "StrataFrame: Application Theme"
        Private Const GH_REFLECT As String = "StrataFrame: Title Reflection"
        Private Const GH_WATERMARK As String = "StrataFrame: Watermark"

        ''' <summary>
        ''' The ShouldSerializeX/ResetX pairs follow the designer's naming convention, so X must
        ''' match the property name exactly (SpecialEffect, HeaderImage and so on), not the field
        ''' name. Each Reset also invalidates so the designer surface repaints.
        ''' </summary>
        Private Function ShouldSerializeSpecialEffect() As Boolean
            Return Not _SpecialEffect = ApplicationThemeEffects.None
        End Function

        Private Sub ResetSpecialEffect()
            _SpecialEffect = ApplicationThemeEffects.None
            Invalidate()
        End Sub

        ''' <summary>
        ''' Rebuilds the same font as the field initializer, so a reset value compares equal in
        ''' ShouldSerializeTitleFont and is not persisted.
        ''' </summary>
        Private Sub ResetTitleFont()
            _TitleFont = New Font("Microsoft Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point)
            Invalidate()
        End Sub

        Private Sub ResetDetailFont()
            _DetailFont = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
            Invalidate()
        End Sub

        Private Sub ResetTitleColor()
            _TitleColor = SystemColors.ActiveCaptionText
            Invalidate()
        End Sub

        Private Sub ResetTitle()
            _Title = "Title..."
            Invalidate()
        End Sub

        Private Sub ResetDetailText()
            _DetailText = "Detail text goes here..."
            Invalidate()
        End Sub

        ''' <summary>
        ''' Named after the HeaderImage property rather than the _Image field, so the designer can
        ''' pair this reset with that property.
        ''' </summary>
        Private Sub ResetHeaderImage()
            _Image = Nothing
            Invalidate()
        End Sub

        Private Sub ResetHeaderImageLocation()
            _ImageLocation = HeaderImagePosition.None
            Invalidate()
        End Sub

        Private Sub ResetLineColor()
            _LineColor = SystemColors.MenuHighlight
            Invalidate()
        End Sub

        Private Sub ResetPrimaryGradient()
            _PrimaryGradient = SystemColors.MenuHighlight
            Invalidate()
        End Sub

        Private Sub ResetSecondaryGradient()
            _SecondaryGradient = SystemColors.GradientInactiveCaption
            Invalidate()
        End Sub

        Private Sub ResetGradientDirection()
            _GradientDirection = LinearGradientMode.ForwardDiagonal
            Invalidate()
        End Sub

        ''' <summary>
        ''' The alpha opacity of the title shadow.  This is only used when the TitleShadow property is set to True.  Valid values are between 0 and 255.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Framework"), Description("The alpha opacity of the title shadow.  This is only used when the TitleShadow property is set to True.  Valid values are between 0 and 255."), DefaultValue(150)>
        Public Property TitleShadowAlpha As Integer
            Get
                ' Feeds _DrawTitleShadowAlpha, which DrawTitle passes to Color.FromArgb as the
                ' alpha of the shadow brush.
                Return _TitleShadowAlpha
            End Get
            Set(ByVal value As Integer)
                ' The value is not range-checked here. A value outside 0–255 makes Color.FromArgb
                ' throw during paint, and OnStrataPaint's catch then drops the rest of that paint.
                _TitleShadowAlpha = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' The default of 150 also serves as a marker: UpdateShadowForVista treats exactly 150 as
        ''' untouched and draws with alpha 80 instead.
        ''' </summary>
        Private _TitleShadowAlpha As Integer = 150

        ''' <summary>
        ''' The color of the title shadow.  This is only used when the TitleShadow property is set to True.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Framework"), Description("The color of the title shadow.  This is only used when the TitleShadow property is set to True.")>
        Public Property TitleShadowColor As Color
            Get
                Return _TitleShadowColor
            End Get
            Set(ByVal value As Color)
                _TitleShadowColor = value
                Invalidate()
            End Set
        End Property
        Private _TitleShadowColor As Color = Color.Black

        ''' <summary>
        ''' Besides serving the designer, UpdateShadowForVista uses this to decide whether the
        ''' shadow color was customised; False makes it force black.
        ''' </summary>
        Protected Function ShouldSerializeTitleShadowColor() As Boolean
            Return Not _TitleShadowColor.Equals(Color.Black)
        End Function

        Private Sub ResetTitleShadowColor()
            _TitleShadowColor = Color.Black
            Invalidate()
        End Sub

        ''' <summary>
        ''' Font.Equals compares by value (family, size, style, unit), so a temporary default font
        ''' serves as the reference. The Using block disposes it after the comparison.
        ''' </summary>
        Private Function ShouldSerializeTitleFont() As Boolean
            Using DefaultFont As New Font("Microsoft Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point)
                Return Not _TitleFont.Equals(DefaultFont)
            End Using
        End Function

        Private Function ShouldSerializeDetailFont() As Boolean
            Using DefaultFont As New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
                Return Not _DetailFont.Equals(DefaultFont)
            End Using
        End Function

        ''' <summary>
        ''' Color equality also compares the known-color identity, so a color with the same ARGB
        ''' built by Color.FromArgb still counts as changed and is persisted.
        ''' </summary>
        Protected Function ShouldSerializeTitleColor() As Boolean
            Return Not _TitleColor.Equals(SystemColors.ActiveCaptionText)
        End Function

        Private Function ShouldSerializeTitle() As Boolean
            ' The string comparison is ordinal and case-sensitive, so "title..." counts as a
            ' change from the default.
            Return Not _Title.Equals("Title...")
        End Function

        Private Function ShouldSerializeDetailText() As Boolean
            Return Not _DetailText.Equals("Detail text goes here...")
        End Function

        Private Function ShouldSerializeHeaderImage() As Boolean
            ' Any assigned image is persisted; with no image, the designer omits HeaderImage.
            Return Not _Image Is Nothing
        End Function

        Private Function ShouldSerializeHeaderImageLocation() As Boolean
            Return Not _ImageLocation.Equals(HeaderImagePosition.None)
        End Function

        Protected Function ShouldSerializeLineColor() As Boolean
            Return Not _LineColor.Equals(SystemColors.MenuHighlight)
        End Function

        Protected Function ShouldSerializePrimaryGradient() As Boolean
            Return Not _PrimaryGradient.Equals(SystemColors.MenuHighlight)
        End Function

        Protected Function ShouldSerializeSecondaryGradient() As Boolean
            Return Not _SecondaryGradient.Equals(SystemColors.GradientInactiveCaption)
        End Function

        Protected Function ShouldSerializeGradientDirection() As Boolean
            Return Not _GradientDirection.Equals(LinearGradientMode.ForwardDiagonal)
        End Function

#End Region

#Region "Read/Write Properties - Behavior Category"
        ''' <summary>
        ''' Only values other than Complete are written, matching the field default.
        ''' </summary>
        Private Function ShouldSerializeThemeSupport() As Boolean
            Return Not _ThemeSupport = ApplicationThemeSupport.Complete
        End Function

        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.Complete
            Invalidate()
        End Sub

        Private Function ShouldSerializeTitleReflectionColor() As Boolean
            ' For Color the <> operator follows the same rules as Equals, so a named system color
            ' and an equal ARGB value still differ.
            Return _TitleReflectionColor <> SystemColors.ActiveCaptionText
        End Function

        Private Sub ResetTitleReflectionColor()
            _TitleReflectionColor = SystemColors.ActiveCaptionText
            Invalidate()
        End Sub

        Private Function ShouldSerializeWatermarkPattern() As Boolean
            Return Not _WatermarkPattern = HeaderWatermarkPattern.None
        End Function

        Private Sub ResetWatermarkPattern()
            _WatermarkPattern = HeaderWatermarkPattern.None
            Invalidate()
        End Sub

        ''' <summary>
        ''' The comparison is against the field initializer, so a reset leaves nothing for the
        ''' designer to write.
        ''' </summary>
        Private Function ShouldSerializeWatermarkBackLayerColor() As Boolean
            Return _WatermarkBackLayerColor <> SystemColors.Highlight
        End Function

        Private Sub ResetWatermarkBackLayerColor()
            _WatermarkBackLayerColor = SystemColors.Highlight
            Invalidate()
        End Sub

        Private Function ShouldSerializeWatermarkFrontLayerColor() As Boolean
            Return _WatermarkFrontLayerColor <> SystemColors.GradientInactiveCaption
        End Function

        Private Sub ResetWatermarkFrontLayerColor()
            _WatermarkFrontLayerColor = SystemColors.GradientInactiveCaption
            Invalidate()
        End Sub

#End Region

#Region "Read/Write Properties - Appearance Category"
        ''' <summary>
        ''' The width of the watermark by taking a percentage of the overall width of the control.  Valid ranges are 10 to 100.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("The width of the watermark by taking a percentage of the overall width of the control.  Valid ranges are 10 to 100."), DefaultValue(50)>
        Public Overridable Property WatermarkWidthPercentage As Integer
            Get
                ' Read by RenderWatermarkCornerWaves, which floors Width × percentage / 100 to get
                ' the watermark width in pixels.
                Return _WatermarkWidthPercentage
            End Get
            Set(ByVal value As Integer)
                ' Values outside 10–100 are ignored without an error; for example, assigning 5
                ' keeps the previous width and skips the repaint.
                If value >= 10 AndAlso value <= 100 Then
                    _WatermarkWidthPercentage = value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Renders the watermark inverted from the default origin.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("Renders the watermark inverted from the default origin."), DefaultValue(False)>
        Public Overridable Property WatermarkInverted As Boolean
            Get
                ' When True, the watermark bitmap is flipped vertically before drawing, so the
                ' waves hang from the top edge instead of rising from the bottom.
                Return _WatermarkInverted
            End Get
            Set(ByVal value As Boolean)
                _WatermarkInverted = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The opacity percentage to which the overall watermark is rendered on the control.  Valid ranges are 0 to 100.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("The opacity percentage to which the overall watermark is rendered on the control.  Valid ranges are 0 to 100."), DefaultValue(50)>
        Public Overridable Property WatermarkOpacityPercent As Integer
            Get
                Return _WatermarkOpacityPercent
            End Get
            Set(ByVal value As Integer)
                ' Out-of-range values are dropped without an error, which keeps Matrix33 between 0
                ' and 1.
                If value >= 0 AndAlso value <= 100 Then
                    _WatermarkOpacityPercent = value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The color of the back layer of the watermark.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("The color of the back layer of the watermark.")>
        Public Overridable Property WatermarkBackLayerColor As Color
            Get
                Return _WatermarkBackLayerColor
            End Get
            Set(ByVal value As Color)
                _WatermarkBackLayerColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The alpha opacity of the back layer of the watermark when rendered.  Valid ranges are 0 to 255.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("The alpha opacity of the back layer of the watermark when rendered.  Valid ranges are 0 to 255."), DefaultValue(200)>
        Public Overridable Property WatermarkBackLayerAlphaOpacity As Integer
            Get
                Return _WatermarkBackLayerAlphaOpacity
            End Get
            Set(ByVal value As Integer)
                ' The range check matches Color.FromArgb, which accepts alpha values from 0 to 255
                ' only.
                If value >= 0 AndAlso value <= 255 Then
                    _WatermarkBackLayerAlphaOpacity = value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The color of the front layer of the watermark.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("The color of the front layer of the watermark.")>
        Public Overridable Property WatermarkFrontLayerColor As Color
            Get
                Return _WatermarkFrontLayerColor
            End Get
            Set(ByVal value As Color)
                _WatermarkFrontLayerColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The alpha opacity of the front layer of the watermark when rendered.  Valid ranges are 0 to 255.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("The alpha opacity of the front layer of the watermark when rendered.  Valid ranges are 0 to 255."), DefaultValue(200)>
        Public Overridable Property WatermarkFrontLayerAlphaOpacity As Integer
            Get
                Return _WatermarkFrontLayerAlphaOpacity
            End Get
            Set(ByVal value As Integer)
                ' Guarded like the back layer alpha, because the value goes straight into
                ' Color.FromArgb at paint time.
                If value >= 0 AndAlso value <= 255 Then
                    _WatermarkFrontLayerAlphaOpacity = value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines whether a watermark will be drawn and which watermark pattern will be used.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Watermark"), Description("Determines whether a watermark will be drawn and which watermark pattern will be used.")>
        Public Overridable Property WatermarkPattern As HeaderWatermarkPattern
            Get
                ' RenderWatermark has a branch only for CornerWaves; any other value except None
                ' still runs RenderWatermark, which then draws nothing.
                Return _WatermarkPattern
            End Get
            Set(ByVal value As HeaderWatermarkPattern)
                _WatermarkPattern = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Determines if the title will show a reflection.  It is recommended to remove the detail text when using this feature.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Title Reflection"), Description("Determines if the title will show a reflection.  It is recommended to remove the detail text when using this feature."), DefaultValue(False)>
        Public Overridable Property TitleReflection As Boolean
            Get
                Return _TitleReflection
            End Get
            Set(ByVal value As Boolean)
                ' Selects which of DrawTitle or DrawTitleWithReflection runs in OnStrataPaint;
                ' only the reflection path renders the title through an off-screen bitmap.
                _TitleReflection = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The opacity of the reflection.  Valid ranges are 0 to 100.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Title Reflection"), Description("The opacity of the reflection.  Valid ranges are 0 to 100."), DefaultValue(30)>
        Public Overridable Property TitleReflectionOpacityPercent As Integer
            Get
                Return _TitleReflectionOpacityPercent
            End Get
            Set(ByVal value As Integer)
                ' Rejected values leave the previous opacity in place, without an error or a
                ' repaint.
                If value >= 0 AndAlso value <= 100 Then
                    _TitleReflectionOpacityPercent = value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The strength of the light behind the text.  The higher the percentage the further the shadow will be seen.  Valid ranges are 0 to 100.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Title Reflection"), Description("The strength of the light behind the text.  The higher the percentage the further the shadow will be seen.  Valid ranges are 0 to 100."), DefaultValue(60)>
        Public Overridable Property TitleReflectionDistancePercent As Integer
            Get
                Return _TitleReflectionDistancePercent
            End Get
            Set(ByVal value As Integer)
                ' 100 starts the reflection gradient at the top of the reflection bitmap; 0 pushes
                ' it to the very bottom, which leaves the reflection almost invisible.
                If value >= 0 AndAlso value <= 100 Then
                    _TitleReflectionDistancePercent = value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The color of the title reflection.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Title Reflection"), Description("The color of the title reflection.")>
        Public Overridable Property TitleReflectionColor As Color
            Get
                Return _TitleReflectionColor
            End Get
            Set(ByVal value As Color)
                ' Used only when the effective theme support is None. Otherwise SetThemeProperties
                ' copies the theme's title color into the reflection color.
                _TitleReflectionColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Determines how the control will support the application theme.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Application Theme"), Description("Determines how the control will support the application theme.")>
        Public Overridable Property ThemeSupport As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal value As ApplicationThemeSupport)
                ' None keeps every property value. Complete takes colors, gradient direction,
                ' shadow, line width, separator, offsets and the special effect from the theme.
                ' Any other value takes only the theme's colors.
                _ThemeSupport = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Determines if the colors will be pulled from the alternate heading colors.  This property is only valid the ThemeSupport is set to a value other than None.
        ''' </summary>
        ''' <remarks></remarks>
        <Category("StrataFrame: Application Theme"), Description("Determines if the colors will be pulled from the alternate heading colors.  This property is only valid the ThemeSupport is set to a value other than None."), DefaultValue(False)>
        Public Overridable Property UseAlternateThemeColors As Boolean
            Get
                Return _UseAlternateThemeColors
            End Get
            Set(ByVal value As Boolean)
                ' Swaps every theme lookup in SetThemeProperties and RenderEffects to the
                ' HeaderAlternate* members; it has no effect when the effective support is None.
                _UseAlternateThemeColors = value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The Y offset for the title position."), DefaultValue(5)>
        Public Property TitleYOffset As Integer
            Get
                Return _TitleYOffset
            End Get
            Set(ByVal Value As Integer)
                ' With Complete theme support, leaving this at 5 means the theme's Y offset is
                ' drawn instead; any other value, even 6, is used as given.
                _TitleYOffset = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The X offset for the title position."), DefaultValue(0)>
        Public Property TitleXOffset As Integer
            Get
                Return _TitleXOffset
            End Get
            Set(ByVal Value As Integer)
                ' Like TitleYOffset, the value 0 lets a Complete theme supply its own X offset.
                _TitleXOffset = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("Determines if a shadow will be drawn behind the title."), DefaultValue(True)>
        Public Property TitleShadow As Boolean
            Get
                Return _Shadow
            End Get
            Set(ByVal Value As Boolean)
                ' Under Complete theme support the theme's title shadow flag replaces this value
                ' at paint time.
                _Shadow = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The text color of the header title.")>
        Public Property TitleColor As Color
            Get
                Return _TitleColor
            End Get
            Set(ByVal Value As Color)
                ' Replaced by the theme's title color whenever the effective theme support is not
                ' None.
                _TitleColor = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The font used for the header detail text.")>
        Public Property DetailFont() As Font
            Get
                Return _DetailFont
            End Get
            Set
                ' The font is kept by reference and copied to _DrawDetailFont on the next paint;
                ' the detail text is drawn 16 px to the right of the title.
                _DetailFont = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The font used for the header title.")>
        Public Property TitleFont() As Font
            Get
                Return _TitleFont
            End Get
            Set
                ' Both the title and the reflection bitmaps are measured with this font, so a
                ' larger font makes those bitmaps larger.
                _TitleFont = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The text that displays below the title.")>
        Public Property DetailText() As String
            Get
                Return _DetailText
            End Get
            Set
                ' Drawn with the title color, so a theme that changes the title color also changes
                ' the detail text. SetLocalization can replace it too.
                _DetailText = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The text to display as the title of the header.")>
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set
                ' SetLocalization also writes here through this setter, so localized text repaints
                ' the same way as typed text.
                _Title = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The left position of the header image.  This property is ignored when HeaderImageLocation is Automatic."), DefaultValue(0)>
        Public Property ImageLeft() As Integer
            Get
                Return _ImageLeft
            End Get
            Set
                ' GetDrawingPosition uses this only for the Automatic and Manual image locations;
                ' None and Right work out X themselves.
                _ImageLeft = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The top position of the header image.  This property is only used when HeaderImageLocation is set to Manual."), DefaultValue(0)>
        Public Property ImageTop() As Integer
            Get
                Return _ImageTop
            End Get
            Set
                ' Read only in the Manual case of GetDrawingPosition; every other location centres
                ' the image vertically.
                _ImageTop = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("Determines how the position of the header image will be drawn.")>
        Public Property HeaderImageLocation() As HeaderImagePosition
            Get
                Return _ImageLocation
            End Get
            Set
                ' Also steers the title position: when the location is Right the title starts at X
                ' 5, otherwise just after the image.
                _ImageLocation = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The type of special effect that will be applied to the title area.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")>
        Public Property SpecialEffect() As ApplicationThemeEffects
            Get
                Return _SpecialEffect
            End Get
            Set
                ' Takes effect only when the effective theme support is not Complete; under
                ' Complete support the theme picks the effect.
                _SpecialEffect = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The image drawn on the header.")>
        Public Property HeaderImage() As Image
            Get
                Return _Image
            End Get
            Set
                ' Drawn at its own pixel width and height, without scaling, at the point from
                ' GetDrawingPosition.
                _Image = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The primary color used for the gradient.")>
        Public Property PrimaryGradient() As Color
            Get
                Return _PrimaryGradient
            End Get
            Set
                ' The start color of the background gradient when the effective theme support is
                ' None; otherwise the theme's begin color replaces it.
                _PrimaryGradient = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The secondary color used for the gradient.")>
        Public Property SecondaryGradient() As Color
            Get
                Return _SecondaryGradient
            End Get
            Set
                _SecondaryGradient = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The direction the linear gradient should be drawn.")>
        Public Property GradientDirection() As LinearGradientMode
            Get
                Return _GradientDirection
            End Get
            Set
                ' Passed to the LinearGradientBrush built over the full client rectangle on each
                ' paint.
                _GradientDirection = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("Indicates whether a line will be drawn at the base of the header."), DefaultValue(True)>
        Public Property SeparatorLine() As Boolean
            Get
                Return _SeparatorLine
            End Get
            Set
                ' When True, RenderWatermarkCornerWaves also shortens the watermark by the line
                ' width so the line stays uncovered.
                _SeparatorLine = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The width of the separator line."), DefaultValue(2)>
        Public Property LineWidth() As Integer
            Get
                Return _LineWidth
            End Get
            Set
                ' The separator is centred at Height - CInt(width / 2). For example, Height 60
                ' with width 2 puts it at y 59, so half the pen lies outside the control.
                _LineWidth = Value
                Invalidate()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("The color of the separator line.")>
        Public Property LineColor() As Color
            Get
                Return _LineColor
            End Get
            Set
                _LineColor = Value
                Invalidate()
            End Set
        End Property
#End Region

#Region "Framework Method Overrides"

        ''' <summary>
        ''' OnStrataPaint fills the whole client rectangle with the gradient, so skipping the
        ''' background erase leaves no unpainted area unless the gradient colors are transparent.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            'Marking as do nothing so the control does not draw anything onto the host control
        End Sub

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            ' The base handler runs first, so ParentForm already reflects the new parent when read
            ' below.
            MyBase.OnParentChanged(e)

            If Not ParentForm Is Nothing Then
                ' This records the gap between the control's right edge and the form's right edge.
                ' Example: form Width 800 and control Right 780 give 20. The first resize uses it
                ' to keep that gap.
                _RightSpacing = ParentForm.Width - Right
                ' Stored separately so ParentForm_Resize can remove the handler from this form,
                ' even if ParentForm points elsewhere later.
                _ParentForm = ParentForm

                ' ParentForm_Resize removes this handler after its first run, so the form's
                ' resizes reach the control only once per subscription.
                AddHandler _ParentForm.Resize, AddressOf ParentForm_Resize
            End If
        End Sub

        ''' <summary>
        ''' Draws in back-to-front order: gradient, separator line, watermark, effect overlay,
        ''' image, then the title and detail text, so later layers cover earlier ones. An exception
        ''' at any step ends the paint quietly, and the Finally block still disposes the pen and
        ''' brush.
        ''' </summary>
        Protected Overrides Sub OnStrataPaint(e As PaintEventArgs)
            Dim y As Integer
            Dim pnLine As Pen = Nothing
            Dim r As Rectangle
            Dim brMain As LinearGradientBrush = Nothing

            Try
                ' Must run first, because every _Draw* value used below is rebuilt here from the
                ' properties and the current theme.
                SetThemeProperties()

                pnLine = New Pen(_DrawLineColor, _DrawLineWidth)
                r = New Rectangle(0, 0, Width, Height)
                ' A LinearGradientBrush over a zero-width or zero-height rectangle throws, so a
                ' collapsed control ends up in the catch and paints nothing.
                brMain = New LinearGradientBrush(r, _DrawPrimaryGradient, _DrawSecondaryGradient, _DrawGradientDirection)

                'Calculate where the separator line should be drawn
                y = Height - CInt(_DrawLineWidth / 2)

                'Draw the background using no smoothing
                e.Graphics.SmoothingMode = SmoothingMode.None
                ' Smoothing stays off for the fill so the gradient's edges line up exactly with
                ' the pixel grid.
                e.Graphics.FillRectangle(brMain, r)

                'Set the smoothing mode
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

                'Draw the separator line as required
                If _DrawSeparatorLine Then
                    ' The line runs from -2 to Width + 2 so anti-aliased ends do not fade before
                    ' the left and right edges.
                    e.Graphics.DrawLine(pnLine, -2, y, Width + 2, y)
                End If

                'Draw the watermark, if required
                If Not _WatermarkPattern = HeaderWatermarkPattern.None Then RenderWatermark(e.Graphics)

                'Draw the special effects
                RenderEffects(e.Graphics)

                'Draw the image
                If Not _Image Is Nothing Then
                    ' The image goes after the watermark and effects so it is not tinted or
                    ' covered by them.
                    Dim imageTranslation As Point = GetDrawingPosition()
                    e.Graphics.DrawImage(_Image, imageTranslation.X, imageTranslation.Y, _Image.Width, _Image.Height)
                End If

                ' Both branches position the title against the image the same way; only the
                ' reflection branch draws the title through a bitmap.
                If Not _TitleReflection Then
                    DrawTitle(e.Graphics)
                Else
                    DrawTitleWithReflection(e.Graphics)
                End If
            Catch ex As Exception
                'gulp
            Finally
                ' Both may still be Nothing if SetThemeProperties or construction threw, hence the
                ' checks.
                If Not pnLine Is Nothing Then pnLine.Dispose()
                If Not brMain Is Nothing Then brMain.Dispose()
            End Try
        End Sub

#End Region

#Region "Private Event Handlers"

        ''' <summary>
        ''' Runs on the parent form's first resize. With a Right anchor at run time it resizes the
        ''' control so the recorded right gap stays the same; for example, a form widened to 1000
        ''' with Left 0 and gap 20 gives Width 980. The handler then unsubscribes whether or not it
        ''' resized anything.
        ''' </summary>
        Private Sub ParentForm_Resize(sender As Object, e As EventArgs)
            'Perform any adjustments to self if not in design mode and the anchor setting includes AnchorStyles.Right
            If Not _Initialized AndAlso Not DesignMode AndAlso (Anchor And AnchorStyles.Right) = AnchorStyles.Right Then
                If Not ParentForm Is Nothing Then
                    ' Width changes only when the gap has drifted from the recorded value; an
                    ' unchanged gap leaves _Initialized False.
                    If ParentForm.Width - Right <> _RightSpacing Then
                        Width = ParentForm.Width - Left - _RightSpacing
                        _Initialized = True
                    End If
                End If
            End If

            'Remove the handler
            RemoveHandler _ParentForm.Resize, AddressOf ParentForm_Resize

            'Raise the event for the control to adjust with its parent
            OnResize(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Everything painted depends on Width and Height (gradient, watermark rectangle, image
        ''' position), so any size change needs a full repaint.
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)

            Invalidate()
        End Sub

#End Region

#Region "Hidden Properties"

        ''' <summary>
        ''' Hidden from the designer and not serialized. Assignments are discarded, because the
        ''' header shows Title instead of Text.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Overrides Property Text As String
            Get
                Return ""
            End Get
            Set
            End Set
        End Property

        ''' <summary>
        ''' Assignments are discarded; the gradient colors take the place of a background color.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set
            End Set
        End Property

        ''' <summary>
        ''' Hidden and fixed, because the gradient fill in OnStrataPaint takes the place of a
        ''' background image.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
        Public Overrides Property BackgroundImage As Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
        Public Overrides Property BackgroundImageLayout As ImageLayout
            Get
                Return MyBase.BackgroundImageLayout
            End Get
            Set
            End Set
        End Property

        ''' <summary>
        ''' Assignments are discarded, so the layout is always computed from the left edge.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
        Public Overrides Property RightToLeft() As RightToLeft
            Get
                Return MyBase.RightToLeft
            End Get
            Set
            End Set
        End Property

#End Region

#Region "Theme Change Methods"

        ''' <summary>
        ''' Cached in the constructor and read only by UpdateShadowForVista.
        ''' </summary>
        Private _isVista As Boolean

        ''' <summary>
        ''' The _Draw* fields hold the effective values for the current paint. Their initializers
        ''' mirror the property defaults, but SetDrawingProperties overwrites them all at the start
        ''' of every paint.
        ''' </summary>
        Private _DrawGradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Private _DrawLineColor As Color = SystemColors.MenuHighlight
        Private _DrawPrimaryGradient As Color = SystemColors.MenuHighlight
        Private _DrawSecondaryGradient As Color = SystemColors.GradientInactiveCaption
        Private _DrawShadow As Boolean = True
        Private _DrawTitleColor As Color = SystemColors.ActiveCaptionText
        Private _DrawDetailFont As Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
        Private _DrawLineWidth As Integer = 2
        Private _DrawSeparatorLine As Boolean = True
        Private _DrawTitleFont As Font = New Font("Microsoft Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point)
        Private _DrawTitleXOffset As Integer = 0
        Private _DrawTitleYOffset As Integer = 5
        ''' <summary>
        ''' These have no initializers because SetDrawingProperties assigns them before any drawing
        ''' reads them.
        ''' </summary>
        Private _DrawWatermarkBackLayerColor As Color
        Private _DrawWatermarkFrontLayerColor As Color
        Private _DrawTitleReflectionColor As Color
        Private _DrawTitleShadowColor As Color
        Private _DrawTitleShadowAlpha As Integer

        ''' <summary>
        ''' Adjusts the shadow for vista if required based on what aspects of the
        ''' control or the current theme.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UpdateShadowForVista()
            'Adjust for Vista
            If _isVista Then
                ' On Vista, an unchanged shadow color is forced back to black, even when
                ' SetThemeProperties has already applied the theme's shadow color.
                If Not ShouldSerializeTitleShadowColor() Then _DrawTitleShadowColor = Color.Black
                ' An alpha left at its default of 150 is drawn lighter, at 80; any other alpha the
                ' user picked is kept.
                If _TitleShadowAlpha = 150 Then _DrawTitleShadowAlpha = 80
            End If
        End Sub

        ''' <summary>
        ''' Lays down the property values as the baseline; SetThemeProperties then overrides
        ''' selected entries by theme.
        ''' </summary>
        Private Sub SetDrawingProperties()
            _DrawGradientDirection = _GradientDirection
            _DrawLineColor = _LineColor
            _DrawPrimaryGradient = _PrimaryGradient
            _DrawSecondaryGradient = _SecondaryGradient
            _DrawShadow = _Shadow
            _DrawTitleColor = _TitleColor
            _DrawDetailFont = _DetailFont
            _DrawLineWidth = _LineWidth
            _DrawSeparatorLine = _SeparatorLine
            _DrawTitleFont = _TitleFont
            _DrawTitleXOffset = _TitleXOffset
            _DrawTitleYOffset = _TitleYOffset
            _DrawWatermarkBackLayerColor = _WatermarkBackLayerColor
            _DrawWatermarkFrontLayerColor = _WatermarkFrontLayerColor
            _DrawTitleReflectionColor = _TitleReflectionColor
            _DrawTitleShadowColor = _TitleShadowColor
            _DrawTitleShadowAlpha = _TitleShadowAlpha
        End Sub

        ''' <summary>
        ''' Works out the colors and metrics for this paint. High contrast forces None, which keeps
        ''' the property values except for the Vista shadow tweak. Any other support level pulls
        ''' colors from the theme, and Complete also pulls the direction, shadow, alpha, line width,
        ''' separator and default-valued offsets.
        ''' </summary>
        Private Sub SetThemeProperties()
            Dim effectiveSupport As ApplicationThemeSupport

            SetDrawingProperties()

            'First check if we need to override the control's properties
            effectiveSupport = _ThemeSupport
            ' High contrast overrides even a Complete setting, so the control's own properties are
            ' used there.
            If ApplicationTheme.Theme = ApplicationThemeName.HighContrast Then effectiveSupport = ApplicationThemeSupport.None

            If effectiveSupport = ApplicationThemeSupport.None Then
                UpdateShadowForVista()
                Return
            End If

            'Setup the draw properties
            If _UseAlternateThemeColors Then
                _DrawLineColor = ApplicationTheme.ThemeProperties.HeaderAlternateLineColor
                _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientBegin
                _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.HeaderAlternateGradientEnd
                _DrawTitleColor = ApplicationTheme.ThemeProperties.HeaderAlternateTitleColor
                ' The reflection color follows the theme's title color, so TitleReflectionColor
                ' has no effect under theme support.
                _DrawTitleReflectionColor = _DrawTitleColor
            Else
                _DrawLineColor = ApplicationTheme.ThemeProperties.HeaderLineColor
                _DrawPrimaryGradient = ApplicationTheme.ThemeProperties.HeaderGradientBegin
                _DrawSecondaryGradient = ApplicationTheme.ThemeProperties.HeaderGradientEnd
                _DrawTitleColor = ApplicationTheme.ThemeProperties.HeaderTitleColor
                _DrawTitleReflectionColor = _DrawTitleColor
            End If

            ' These three colors come from the theme under any support level other than None,
            ' whichever color set is selected.
            _DrawTitleShadowColor = ApplicationTheme.ThemeProperties.HeaderTitleShadowColor
            _DrawWatermarkBackLayerColor = ApplicationTheme.ThemeProperties.HeaderWatermarkBackLayerColor
            _DrawWatermarkFrontLayerColor = ApplicationTheme.ThemeProperties.HeaderWatermarkFrontLayerColor

            'If we are fully supporting the application theme
            If _ThemeSupport = ApplicationThemeSupport.Complete Then
                ' This tests the property, not effectiveSupport; the two differ only in high
                ' contrast, which has already returned above.
                If _UseAlternateThemeColors Then
                    _DrawGradientDirection = ApplicationTheme.ThemeProperties.HeaderAlternateGradientDirection
                    _DrawShadow = ApplicationTheme.ThemeProperties.HeaderAlternateTitleShadow
                Else
                    _DrawGradientDirection = ApplicationTheme.ThemeProperties.HeaderGradientDirection
                    _DrawShadow = ApplicationTheme.ThemeProperties.HeaderTitleShadow
                End If

                _DrawTitleShadowAlpha = ApplicationTheme.ThemeProperties.HeaderTitleShadowAlpha
                _DrawLineWidth = ApplicationTheme.ThemeProperties.HeaderLineWidth
                _DrawSeparatorLine = ApplicationTheme.ThemeProperties.HeaderSeparatorLine

                ' The offsets are replaced only when still at their defaults (0 and 5); a
                ' TitleYOffset of 7 stays 7 even under Complete support.
                If _TitleXOffset = 0 Then _DrawTitleXOffset = ApplicationTheme.ThemeProperties.HeaderTitleXOffset
                If _TitleYOffset = 5 Then _DrawTitleYOffset = ApplicationTheme.ThemeProperties.HeaderTitleYOffset
            End If

            'Adjust the shadow for the basic and metallic themes
            If ApplicationTheme.Theme = ApplicationThemeName.Basic OrElse ApplicationTheme.Theme = ApplicationThemeName.Metallic Then UpdateShadowForVista()
        End Sub

        Private Sub RenderWatermark(ByVal DrawObj As Graphics)
            ' Only CornerWaves has a renderer; other patterns fall through and draw nothing.
            Select Case _WatermarkPattern
                Case HeaderWatermarkPattern.CornerWaves
                    RenderWatermarkCornerWaves(DrawObj)

            End Select
        End Sub

        ''' <summary>
        ''' Renders the corner waves watermark.
        ''' </summary>
        ''' <param name="DrawObj"></param>
        ''' <remarks></remarks>
        Private Sub RenderWatermarkCornerWaves(ByVal DrawObj As Graphics)
            'Draw the watermark
            Dim bm = New Bitmap(300, 60)
            ' The waves are drawn on a fixed 300×60 canvas in its own coordinates, then stretched
            ' to the target rectangle, so the shape scales with the control.
            Dim g = Graphics.FromImage(bm)
            Dim imAttrs = New ImageAttributes()
            Dim clrMatrix = New ColorMatrix()
            ' For example, Width 400 at 50% gives Floor(200.0) = 200 px, anchored to the right
            ' edge.
            Dim watermarkWidth As Integer = CInt(Math.Floor(Width * (_WatermarkWidthPercentage / 100)))
            Dim watermarkHeight As Integer = Height

            ' Matrix33 scales each pixel's alpha, so 50% combined with a layer alpha of 200 gives
            ' about 200/255 × 0.5 ≈ 0.39 final opacity.
            clrMatrix.Matrix33 = _WatermarkOpacityPercent / 100
            imAttrs.SetColorMatrix(clrMatrix)

            ' For example, Height 60 with a 2 px line leaves a 58 px tall watermark that stops
            ' above the separator.
            If _DrawSeparatorLine Then
                'Prevent the separator line if drawn.
                watermarkHeight = watermarkHeight - _DrawLineWidth
            End If

            g.SmoothingMode = SmoothingMode.AntiAlias

            ' The X is Width minus the watermark width, so a 400 px control with a 200 px
            ' watermark starts the rectangle at X 200.
            Dim r = New Rectangle(Width - watermarkWidth, 0, watermarkWidth, watermarkHeight)

            'Draw the watermark: Back layer
            Dim path = New Drawing2D.GraphicsPath()
            ' The back wave starts 30 px in and climbs to near the top right; two lines then close
            ' it along the right and bottom edges into a fillable shape.
            path.AddCurve(New Point() {New Point(30, 60), New Point(120, 35), New Point(210, 45), New Point(290, 10), New Point(300, 15)})
            path.AddLine(300, 10, 300, 60)
            path.AddLine(300, 60, 30, 60)
            path.CloseAllFigures()

            Using backBrush As New SolidBrush(Color.FromArgb(_WatermarkBackLayerAlphaOpacity, _DrawWatermarkBackLayerColor))
                g.FillPath(backBrush, path)
            End Using

            'Front layer
            path.Dispose()
            path = New Drawing2D.GraphicsPath()
            ' The front wave spans the full canvas width and sits lower; it is filled after the
            ' back layer so it overlaps it.
            path.AddCurve(New Point() {New Point(0, 60), New Point(60, 45), New Point(140, 50), New Point(215, 30), New Point(300, 45)})
            path.AddLine(300, 45, 300, 60)
            path.AddLine(300, 60, 0, 60)
            path.CloseAllFigures()

            Using frontBrush As New SolidBrush(Color.FromArgb(_WatermarkFrontLayerAlphaOpacity, _DrawWatermarkFrontLayerColor))
                g.FillPath(frontBrush, path)
            End Using

            ' Rotate180FlipX amounts to a vertical flip, so the waves still hug the right edge but
            ' grow down from the top.
            If _WatermarkInverted Then bm.RotateFlip(RotateFlipType.Rotate180FlipX)

            ' Scales the 300×60 canvas into r and applies the overall opacity matrix in the same
            ' call.
            DrawObj.DrawImage(bm, r, 0, 0, bm.Width, bm.Height, GraphicsUnit.Pixel, imAttrs)

            ' The bitmap, its Graphics, the path and the attributes are disposed by hand because
            ' no Using blocks cover them.
            path.Dispose()

            bm.Dispose()
            g.Dispose()
            imAttrs.Dispose()
        End Sub

        ''' <summary>
        ''' Picks the overlay effect: under Complete support the theme's (alternate) header effect,
        ''' otherwise the SpecialEffect property, which high contrast also falls back to.
        ''' </summary>
        Private Sub RenderEffects(ByVal DrawObj As Graphics)
            Dim drawSpecialEffect As ApplicationThemeEffects
            Dim effectiveSupport As ApplicationThemeSupport = _ThemeSupport

            'Check for high contrast mode
            If ApplicationTheme.Theme = ApplicationThemeName.HighContrast Then effectiveSupport = ApplicationThemeSupport.None

            'Check for theme support
            If effectiveSupport = ApplicationThemeSupport.Complete Then
                'Complete theme support
                If _UseAlternateThemeColors Then
                    drawSpecialEffect = ApplicationTheme.ThemeProperties.HeaderAlternateSpecialEffect
                Else
                    drawSpecialEffect = ApplicationTheme.ThemeProperties.HeaderSpecialEffect
                End If
            Else
                'Use the property value
                drawSpecialEffect = _SpecialEffect
            End If

            ' None and any value without a branch leave the header untouched.
            Select Case drawSpecialEffect
                Case ApplicationThemeEffects.None

                Case ApplicationThemeEffects.Glass
                    RenderGlass(DrawObj)

                Case ApplicationThemeEffects.RefractedLight
                    RenderRefractedLight(DrawObj)
            End Select
        End Sub

        Private Sub RenderGlass(ByVal DrawObj As Graphics)
            ' For example, Height 61 gives a top half of Floor(30.5) = 30 px; the second rectangle
            ' starts at Y 31 and is 31 px tall.
            Dim r1 As Rectangle = New Rectangle(0, 0, Width, Math.Floor(Height * 0.5))
            Dim r2 As Rectangle = New Rectangle(0, r1.Height + 1, Width, Height - r1.Height)

            ' The overlay is built to the control's full size, drawn at 0,0, and disposed when the
            ' Using block ends.
            Using image As Image = ApplicationTheme.RenderGlassOverlay(New Rectangle(0, 0, Width, Height), r1, r2)
                DrawObj.DrawImage(image, 0, 0, Width, Height)
            End Using
        End Sub

        Private Sub RenderRefractedLight(ByVal DrawObj As Graphics)
            ' The overlay image is disposed right after drawing, so nothing holds it between
            ' paints.
            Dim image As Image = ApplicationTheme.RenderRefractedOverlay(New Rectangle(0, 0, Width, Height))

            DrawObj.DrawImage(image, 0, 0, Width, Height)

            image.Dispose()
        End Sub

        ''' <summary>
        ''' When an image is present, the title is placed 5 px right of it and aligned with its top,
        ''' except for Right placement, where it starts at X 5. For example, a 32 px image at X 14
        ''' puts the title at X 51 before offsets. The detail text then goes below, indented 16 px.
        ''' </summary>
        Private Sub DrawTitle(ByRef DrawObj As Graphics)
            Dim ip As Point
            Dim drawX, drawY As Integer
            Dim brushMessage As New SolidBrush(_DrawTitleColor)
            ' The shadow brush combines the effective alpha and color; an alpha outside 0–255
            ' throws here and ends the paint.
            Dim brushShadow As New SolidBrush(Color.FromArgb(_DrawTitleShadowAlpha, _DrawTitleShadowColor))
            Dim message As SizeF

            'Check the image to see if we need to worry about the x,y coordinate adjustments
            If Not _Image Is Nothing Then
                ip = GetDrawingPosition()
                If _ImageLocation <> HeaderImagePosition.Right Then
                    drawX = ip.X + _Image.Width + 5
                    drawY = ip.Y
                Else
                    drawX = 5
                    drawY = ip.Y
                End If
            Else
                drawX = 5
                drawY = 5
            End If

            'Offset if required
            drawX += _DrawTitleXOffset
            ' The shadow is drawn 1 px right and down first, so the main text drawn next covers
            ' all of it except that offset edge.
            drawY += _DrawTitleYOffset

            'Draw the heading title
            If _DrawShadow Then DrawObj.DrawString(_Title, _DrawTitleFont, brushShadow, drawX + 1, drawY + 1)

            'Draw the main heading text
            DrawObj.DrawString(_Title, _DrawTitleFont, brushMessage, drawX, drawY)

            'Increment the y coordinate for the details text
            message = DrawObj.MeasureString(_Title, _DrawTitleFont)
            ' Convert.ToInt32 rounds to the nearest whole number, with halves going to even: a
            ' title 16.6 px tall moves the detail text down 21 px (16.6 + 4 rounded).
            drawY += Convert.ToInt32(message.Height + 4)
            drawX += 16

            'Draw the main heading text
            DrawObj.DrawString(_DetailText, _DrawDetailFont, brushMessage, drawX, drawY)

            ' Both brushes are created on every call and released here.
            brushShadow.Dispose()
            brushMessage.Dispose()
        End Sub

        ''' <summary>
        ''' Uses the same title positioning as DrawTitle. The title comes from GetTextImage as a
        ''' bitmap, and a vertically flipped, gradient-faded copy is drawn over it with reduced
        ''' opacity.
        ''' </summary>
        Private Sub DrawTitleWithReflection(ByRef DrawObj As Graphics)
            Dim ip As Point, drawX, drawY As Integer
            Dim brushMessage As New SolidBrush(_DrawTitleColor)
            Dim message As SizeF
            Dim titleImage, titleReflectionImage As Image
            Dim imageAttributes As ImageAttributes
            Dim clrMatrix As ColorMatrix

            'Check the image to see if we need to worry about the x,y coordinate adjustments
            If Not _Image Is Nothing Then
                ip = GetDrawingPosition()
                If _ImageLocation <> HeaderImagePosition.Right Then
                    drawX = ip.X + _Image.Width + 5
                    drawY = ip.Y
                Else
                    drawX = 5
                    drawY = ip.Y
                End If
            Else
                drawX = 5
                drawY = 5
            End If

            'Offset if required
            drawX += _DrawTitleXOffset
            drawY += _DrawTitleYOffset

            'Draw the heading title
            titleImage = GetTextImage(DrawObj, _Title, _DrawTitleFont)
            ' The bitmap is drawn at its own size; its extra width from GetTextImage leaves room
            ' for the shadow and anti-aliased edges.
            DrawObj.DrawImage(titleImage, drawX, drawY, titleImage.Width, titleImage.Height)

            'Draw the reflection
            If _TitleReflection Then
                ' OnStrataPaint calls this method only when _TitleReflection is True, so this
                ' block runs on every call from there.
                titleReflectionImage = GetReflectionTextImage(DrawObj, _Title, _DrawTitleFont)

                imageAttributes = New ImageAttributes()
                clrMatrix = New ColorMatrix()

                ' For example, 30% becomes an alpha multiplier of 0.3 for the whole reflection.
                clrMatrix.Matrix33 = _TitleReflectionOpacityPercent / 100
                imageAttributes.SetColorMatrix(clrMatrix)

                ' The reflection starts 30% of the font height below the title top and is
                ' stretched taller by one font height; with a 16 px font it starts 5 px down
                ' (Ceiling(4.8)), and a 19 px image is drawn 35 px tall.
                DrawObj.DrawImage(titleReflectionImage, New Rectangle(drawX, drawY + CInt(Math.Ceiling(_DrawTitleFont.Height * 0.3)), titleReflectionImage.Width, titleReflectionImage.Height + _DrawTitleFont.Height), 0, 0, titleReflectionImage.Width, titleReflectionImage.Height, GraphicsUnit.Pixel, imageAttributes)

                titleReflectionImage.Dispose()
                imageAttributes.Dispose()
            End If

            'Increment the y coordinate for the details text
            message = DrawObj.MeasureString(_Title, _DrawTitleFont)
            ' The detail text goes below the measured title height, so the stretched reflection
            ' can run into it.
            drawY += Convert.ToInt32(message.Height + 4)
            drawX += 16

            'Draw the main heading text
            DrawObj.DrawString(_DetailText, _DrawDetailFont, brushMessage, drawX, drawY)

            ' Only the message brush and the title bitmap remain to release; the reflection
            ' objects were disposed inside the If block.
            brushMessage.Dispose()

            'Dispose of the image
            titleImage.Dispose()
        End Sub

        ''' <summary>
        ''' Renders text into a new bitmap that is wider than the measured text by twice the font
        ''' size rounded up. For example, 120.4 px text at size 10 gives a width of 140. The caller
        ''' owns and disposes the returned bitmap.
        ''' </summary>
        Private Function GetTextImage(ByVal DC As Graphics, ByVal DrawText As String, ByVal TextFont As Font) As Image
            Dim titleMessage As SizeF
            Dim brushMessage As New SolidBrush(_DrawTitleColor)
            Dim brushShadow As SolidBrush
            Dim textImage As Bitmap
            Dim textGraphic As Graphics

            ' The shadow here is always black, with alpha 80 under the Metallic color scheme and
            ' 150 otherwise, rather than coming from the TitleShadow color and alpha properties.
            If String.Equals(VisualStyleInformation.ColorScheme, "Metallic", StringComparison.OrdinalIgnoreCase) Then
                brushShadow = New SolidBrush(Color.FromArgb(80, 0, 0, 0))
            Else
                brushShadow = New SolidBrush(Color.FromArgb(150, 0, 0, 0))
            End If

            'Begin drawing the title to an image
            titleMessage = DC.MeasureString(DrawText, TextFont)

            'Draw the title to an image
            textImage = New Bitmap(CInt(titleMessage.Width) + CInt(Math.Ceiling(TextFont.Size)) * 2, CInt(titleMessage.Height))
            ' Every drawing call below goes into the off-screen bitmap, not onto the control.
            textGraphic = Graphics.FromImage(textImage)

            'Set up the smoothing mode for the reflection
            textGraphic.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            ' Anti-aliased text keeps smooth edges when DrawTitleWithReflection later draws and
            ' stretches the bitmap.
            textGraphic.SmoothingMode = SmoothingMode.AntiAlias

            'Draw the heading text
            If _DrawShadow Then textGraphic.DrawString(_Title, _DrawTitleFont, brushShadow, 1, 1)
            ' Drawing into the full bitmap rectangle means longer text wraps or is clipped instead
            ' of spilling past the bitmap.
            textGraphic.DrawString(DrawText, TextFont, brushMessage, New Rectangle(0, 0, textImage.Width, textImage.Height))

            'Dispose of objects
            textGraphic.Dispose()
            brushMessage.Dispose()
            brushShadow.Dispose()

            ' The Graphics and brushes are already disposed; only the bitmap survives, for the
            ' caller.
            Return textImage
        End Function

        ''' <summary>
        ''' Draws the text with a vertical gradient from transparent to the reflection color and
        ''' then flips it vertically, so the colored part ends up nearest the title. The bitmap is
        ''' padded by the font size only once, and the caller disposes it.
        ''' </summary>
        Private Function GetReflectionTextImage(ByVal DC As Graphics, ByVal DrawText As String, ByVal TextFont As Font) As Image
            Dim titleMessage As SizeF
            Dim textImage As Bitmap
            Dim textGraphic As Graphics

            Dim brGradBrush As LinearGradientBrush
            Dim clBlend As New ColorBlend(3)

            titleMessage = DC.MeasureString(DrawText, TextFont)
            textImage = New Bitmap(CInt(titleMessage.Width) + CInt(Math.Ceiling(TextFont.Size)), CInt(titleMessage.Height))
            textGraphic = Graphics.FromImage(textImage)

            'Set up the smoothing mode for the reflection
            textGraphic.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            textGraphic.SmoothingMode = SmoothingMode.AntiAlias

            'Gradient brush
            brGradBrush = New LinearGradientBrush(New Rectangle(0, 0, textImage.Width, textImage.Height), Color.Transparent, _DrawTitleReflectionColor, LinearGradientMode.Vertical)
            ' With distance 60 the middle stop sits at 0.4: transparent down to 40% of the height,
            ' then ramping to full color at the bottom. After the flip, that colored part sits at
            ' the top.
            clBlend.Positions = New Single() {0.0F, (((100 - _TitleReflectionDistancePercent) / 100.0)), 1.0F}
            clBlend.Colors = New Color() {Color.Transparent, Color.Transparent, _DrawTitleReflectionColor}
            brGradBrush.InterpolationColors = clBlend

            'Draw the text
            textGraphic.DrawString(DrawText, TextFont, brGradBrush, New Rectangle(0, 0, textImage.Width, textImage.Height))
            ' Rotate180FlipX equals a vertical flip, which turns the text upside down like a
            ' mirror image below the title.
            textImage.RotateFlip(RotateFlipType.Rotate180FlipX)

            'Dispose of objects
            textGraphic.Dispose()
            brGradBrush.Dispose()

            Return textImage
        End Function

        ''' <summary>
        ''' Works out the image's top-left corner. Three of the four cases read _Image, so callers
        ''' must check that an image is set first. The Double results of / are rounded when stored
        ''' in Integer, and a location outside the four cases returns 0,0.
        ''' </summary>
        Private Function GetDrawingPosition() As Point
            Dim iX, iY As Integer

            Select Case _ImageLocation
                Case HeaderImagePosition.None
                    'Middle left
                    iY = Height / 2 - _Image.Height / 2

                    ' The left margin equals the vertical gap: Height 60 with a 32 px image gives
                    ' Y 14 and X 14. If the image is taller than the control, Y goes negative and
                    ' X falls back to 4.
                    iX = IIf(iY >= 0, iY, 4)

                Case HeaderImagePosition.Automatic
                    'Middle bottom
                    iY = Height / 2 - _Image.Height / 2
                    ' The image is centred vertically like the None case, but its left edge comes
                    ' from ImageLeft.
                    iX = _ImageLeft

                Case HeaderImagePosition.Manual
                    ' Only Manual places the image exactly where ImageLeft and ImageTop say, with
                    ' no centring.
                    iY = _ImageTop
                    iX = _ImageLeft

                Case HeaderImagePosition.Right
                    'Middle right
                    iY = Height / 2 - _Image.Height / 2

                    ' Mirrors the None case against the right edge: Width 400, a 32 px image and a
                    ' 14 px gap give X 354.
                    iX = Width - _Image.Width - CInt(IIf(iY >= 0, iY, 4))

            End Select

            Return New Point(iX, iY)
        End Function

#End Region

#Region "Localization"
        ''' <summary>
        ''' Property used to hold the localized key used to obtain the localized text from the database.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("StrataFrame: Localization"), Description("The localization key used to retrieve the localization string for the title."), DefaultValue(""), Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))>
        Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                ' This is the key for the Title property, the one PropertyToLocalize reports.
                Return _TitleLocalizationKey
            End Get
            Set(ByVal value As String)
                _TitleLocalizationKey = value
                Try
                    ' At run time every assignment applies localization to the control at once,
                    ' and any failure is swallowed so a missing key does not stop the form.
                    If Not DesignMode Then Localization.SetLocalizationOnControl(Me)
                Catch ex As Exception
                    'Ignore.  This error is the result of the localization returning an error message saying that the matching text couldn't be found.
                End Try
            End Set
        End Property

        <Category("StrataFrame: Localization"), Description("The localization key used to retrieve the localization string for the detail text."), DefaultValue(""), Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))>
        Public Property DetailTextLocalizationKey() As String
            Get
                Return _DetailTextLocalizationKey
            End Get
            Set(ByVal value As String)
                ' Stored first so that AdditionalLocalizations already includes the new key when
                ' localization runs below.
                _DetailTextLocalizationKey = value
                Try
                    If Not DesignMode Then Localization.SetLocalizationOnControl(Me)
                Catch ex As Exception
                    'Ignore.  This error is the result of the localization returning an error message saying that the matching text couldn't be found.
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The name of the property that hosts the localized text.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PropertyToLocalize As String Implements ILocalizable.PropertyToLocalize
            Get
                ' Always reports Title; the detail text reaches localization through
                ' AdditionalLocalizations instead.
                Return "Title"
            End Get
            Set(ByVal value As String)
                'Do nothing.  This property is fixed
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the control has additional properties that require localization.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasAdditionalLocalizations As Boolean Implements IAdditionalLocalizations.HasAdditionalLocalizations
            Get
                ' Builds the list each time it is read, so the result follows the current detail
                ' key.
                Return AdditionalLocalizations.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Sets the localization text on the specified property.
        ''' </summary>
        ''' <param name="PropertyName"></param>
        ''' <param name="LocalizedText"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SetLocalization(PropertyName As String, LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
            ' Names are matched exactly, with ordinal and case-sensitive comparison. Assigning
            ' through the properties triggers the repaint, and an unknown name changes nothing and
            ' returns False.
            Dim result As Boolean = True

            If PropertyName.Equals("Title") Then
                Title = LocalizedText
            ElseIf PropertyName.Equals("DetailText") Then
                DetailText = LocalizedText
            Else
                'Property name not recognised, return false
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Returns the additional localizations that have been set on this control.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property AdditionalLocalizations As List(Of IPropertyLocalization) Implements IAdditionalLocalizations.AdditionalLocalizations
            Get
                ' A new list is built on every read, holding one DetailText entry when a detail
                ' key is set and none otherwise, so changes to it are not kept.
                Dim localizations As New List(Of IPropertyLocalization)
                Dim detailLocalization As New ProperyLocalization

                If Not String.IsNullOrEmpty(_DetailTextLocalizationKey) Then
                    detailLocalization.LocalizationKey = _DetailTextLocalizationKey
                    detailLocalization.PropertyToLocalize = "DetailText"

                    localizations.Add(detailLocalization)
                End If

                Return localizations
            End Get
        End Property

#End Region

#Region "Initialize on Form Load"

        ''' <summary>
        ''' At design time, with nothing stored yet, this resolves the container from the designer
        ''' host's root component. It stays Nothing when the root is this control or does not
        ''' implement IContainerControl, and any lookup error is swallowed.
        ''' </summary>
        Public Property ParentContainer As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Try
                    If _ParentContainer Is Nothing AndAlso DesignMode Then
                        'Grab a reference to the designer host
                        Dim dh = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

                        If Not dh Is Nothing Then
                            ' Array.IndexOf returns -1 when IContainerControl is not among the
                            ' root's interfaces, which marks a root that cannot act as the
                            ' container.
                            If Array.IndexOf(dh.RootComponent.GetType().GetInterfaces(), GetType(IContainerControl)) <= -1 AndAlso dh.RootComponent IsNot Me Then
                                _ParentContainer = Nothing
                            ElseIf dh.RootComponent Is Me Then
                                'The root component is the control itself.  This means that the control is the parent container
                                _ParentContainer = Nothing
                            Else
                                'The root component is the parent.  We can use it
                                _ParentContainer = CType(dh.RootComponent, IContainerControl)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'Swallowing exception.
                End Try

                ' At run time this returns whatever the setter stored, with no lookup.
                Return _ParentContainer
            End Get
            Set(value As IContainerControl)
                ' At run time a non-null container registers this control for form-load
                ' initialization before the reference is stored; at design time the value is only
                ' stored.
                If Not DesignMode AndAlso Not value Is Nothing Then value.AddObjectToInitOnLoad(Me)

                _ParentContainer = value
            End Set
        End Property
        Private _ParentContainer As IContainerControl
        ''' <summary>
        ''' Raised through RaiseParentFormLoadingEvent when the interface's caller invokes it.
        ''' </summary>
        Public Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading

        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        ''' <summary>
        ''' Gets or sets a value that determines the priority used during the
        ''' initializing objects process.  The smallest valued objects are initialized
        ''' before those with a higher value.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property InitializationPriority As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(value As Integer)
                _InitializationPriority = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 150; this control does not read the value itself.
        ''' </summary>
        Private _InitializationPriority As Integer = 150

        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            ' Applies the title and detail localization keys at form load. Unlike the key setters,
            ' any exception here propagates.
            Localization.SetLocalizationOnControl(Me)
        End Sub

#End Region

#Region "IThemeChangedWatcher Methods"

        ''' <summary>
        ''' The passed properties are not used, because SetThemeProperties reads
        ''' ApplicationTheme.ThemeProperties on every paint.
        ''' </summary>
        Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            'The control simply invalidates and redraws with the current theme.
            Invalidate()
        End Sub

#End Region

    End Class
End Namespace
