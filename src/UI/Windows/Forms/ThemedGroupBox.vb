' Draws a themed group box: a user control whose body, border and title are all painted in code,
' from its own appearance properties or from values supplied by the application theme. Each
' property setter stores its value and invalidates. On paint, SetThemeProperties rebuilds the
' _Draw* fields from those values and the current theme. DrawControl then lays down the captured
' background, DrawBackgroundAndBorder fills and outlines the body, and DrawTitle or
' DrawHeadingTitle places the text. OnPaintBackground copies the parent's background into a bitmap
' so that unfilled areas can show through, and at Load the control sets its Padding from the title
' font and border width and hooks parent events to repaint.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms.VisualStyles
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms
    ''' <summary>
    ''' The designer type is named by an assembly-qualified string, so its assembly is resolved only
    ''' at design time. ToolboxBitmap takes the toolbox icon from an embedded resource found beside
    ''' IconFinder.
    ''' </summary>
    <Designer("VelmeNex.StrataFrame.Extensibility.ThemedGroupBoxDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
    <ToolboxBitmap(GetType(IconFinder), "ThemedGroupBox.bmp")> _
    <ToolboxItem(True)> _
    Public Class ThemedGroupBox
        Inherits StrataUserControlBase
        Implements ILocalizable, IInitOnFormLoad, ISupportInitialize, IThemeChangedWatcher

#Region "   Private Constants   "
        ''' <summary>
        ''' Category names that group the properties in the property grid into theme, general
        ''' appearance and title sections.
        ''' </summary>
        Private Const TG_THEMES As String = "StrataFrame: Application Theme"
        Private Const TG_APPEAR As String = "StrataFrame: Appearance"
        Private Const TG_TITLE As String = "StrataFrame: Title"
#End Region

#Region "   Private Declarations   "
        ''' <summary>
        ''' Holds the container assigned at runtime by the hosting form; at design time the getter
        ''' may fill it in from the designer host.
        ''' </summary>
        Private _ParentContainer As IContainerControl
        ''' <summary>
        ''' The setter never stores Nothing here, so the drawing code can read _Title.Length without
        ''' a null check.
        ''' </summary>
        Private _Title As String = "Group Box"
        Private _BaseBackgroundColor As Color = SystemColors.Control
        Private _TransparentBackground As Boolean = True
        Private _GradientBegin As Color = SystemColors.InactiveCaptionText
        Private _GradientEnd As Color = SystemColors.GradientInactiveCaption
        Private _GradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Private _CornerStyle As ThemedGroupBoxCornerType = ThemedGroupBoxCornerType.Rounded
        Private _TitleTextColor As Color = SystemColors.ControlText
        ''' <summary>
        ''' Diameter in pixels of every corner arc. The property exposing it is read-only, so the
        ''' half-curve inset used throughout the drawing code is always CInt(10 / 2) = 5.
        ''' </summary>
        Private _CornerCurve As Integer = 10
        Private _BorderWidth As Integer = 1
        Private _BorderColor As Color = SystemColors.Highlight
        Private _TitleXOffset As Integer = 10
        Private _TitleYOffset As Integer = 0
        Private _FillBody As Boolean = True
        Private _TitleStyle As ThemedGroupBoxTitleType = ThemedGroupBoxTitleType.Tabbed
        ''' <summary>
        ''' Alpha applied to both body gradient colours through Color.FromArgb. The setter does no
        ''' range check, so a value outside 0-255 makes FromArgb throw an ArgumentException during
        ''' paint, and DrawControl rethrows it.
        ''' </summary>
        Private _BackgroundOpacity As Integer = 255
        Private _TitleHeadingGradientBegin As Color = SystemColors.Highlight
        Private _TitleHeadingGradientEnd As Color = SystemColors.Highlight
        Private _TitleHeadingGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal
        ''' <summary>
        ''' Height of the heading band. The value 20 also acts as the marker SetThemeProperties
        ''' reads as "not customised" under full theme support.
        ''' </summary>
        Private _TitleHeight As Integer = 20
        Private _TitleShadow As Boolean = True
        Private _DrawBorder As Boolean = True
        Private _PropertyToLocalize As String = "Title"
        Private _LocalizationKey As String = ""
        ''' <summary>
        ''' ShouldSerializeTitleFont and ResetTitleFont each build this same Arial 11 px bold font,
        ''' so the three definitions must stay identical or the designer will persist or reset the
        ''' wrong value.
        ''' </summary>
        Private _TitleFont As Font = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
        ''' <summary>
        ''' Extra padding chosen in the designer. Load adds it to the automatic padding from
        ''' GetPadding before assigning the base Padding.
        ''' </summary>
        Private _Padding As Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Full
        Private _SpecialEffect As ApplicationThemeEffects = ApplicationThemeEffects.None
        ''' <summary>
        ''' Read once when the instance is created. UpdateColorsForVista consults it on every paint.
        ''' </summary>
        Private _isVista As Boolean = UIBasics.IsVista
        ''' <summary>
        ''' Bitmap copy of what lies behind the control. OnPaintBackground disposes and rebuilds it;
        ''' DrawControl and DrawTitle copy regions of it back onto the control.
        ''' </summary>
        Private _Background As Image
        ''' <summary>
        ''' BeginUpdate clears this and EndUpdate sets it. While it is False, OnStrataPaint draws
        ''' nothing.
        ''' </summary>
        Private _AllowPaint As Boolean = True
        Private _Loaded As Boolean = False

        ''' <summary>
        ''' The _Draw* fields hold the values that are actually painted. At the start of every
        ''' DrawControl, SetThemeProperties first copies the user properties into them and then
        ''' overlays theme values, so the user's own settings are never overwritten by a theme.
        ''' Drawing code must read these fields, not the property fields above.
        ''' </summary>
        Private _DrawGradientBegin As Color = SystemColors.InactiveCaptionText
        Private _DrawGradientEnd As Color = SystemColors.GradientInactiveCaption
        Private _DrawGradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Private _DrawCornerStyle As ThemedGroupBoxCornerType = ThemedGroupBoxCornerType.Rounded
        Private _DrawTitleTextColor As Color = SystemColors.ControlText
        Private _DrawBorderWidth As Integer = 1
        Private _DrawBorderColor As Color = SystemColors.Highlight
        Private _DrawTitleXOffset As Integer = 10
        Private _DrawTitleYOffset As Integer = 0
        Private _DrawFillBody As Boolean = True
        Private _DrawTitleStyle As ThemedGroupBoxTitleType = ThemedGroupBoxTitleType.Tabbed
        Private _DrawTitleHeadingGradientBegin As Color = SystemColors.Highlight
        Private _DrawTitleHeadingGradientEnd As Color = SystemColors.Highlight
        Private _DrawTitleHeadingGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal
        Private _DrawTitleHeight As Integer = 20
        Private _DrawTitleShadow As Boolean = True
        Private _DrawDrawBorder As Boolean = True
        Private _DrawTitleFont As Font = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
        Private _DrawBackgroundOpacity As Integer = 255
        Private _DrawBaseBackgroundColor As Color = SystemColors.Control

#End Region

#Region "   Constructor   "
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Allows a transparent back colour on this control, which the transparent-background
            ' painting path relies on.
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            ' Registers this instance in the application theme's change collection. The class
            ' implements IThemeChangedWatcher, and its callback at the end of the class only
            ' invalidates.
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub
#End Region

#Region "   Public Properties   "
        ''' <summary>
        ''' Used by DrawControl's Clear when no background snapshot is drawn, and by DrawTitle to
        ''' blank the area behind the text. Unless SetThemeProperties takes its early return, the
        ''' theme's SolidBackground replaces it when drawing.
        ''' </summary>
        <Category(TG_APPEAR)> _
        <Description("The background color of the control.  This is only used when TransparentBackground is set to False.")> _
        <DefaultValue(GetType(System.Drawing.Color), "Control")> _
        Public Property BaseBackgroundColor() As Color
            Get
                Return _BaseBackgroundColor
            End Get
            Set(ByVal value As Color)
                ' This setter does not invalidate; the new colour appears at the next repaint from
                ' any cause.
                _BaseBackgroundColor = value
            End Set
        End Property

        ''' <summary>
        ''' When True, OnPaintBackground builds the snapshot and DrawControl paints it first. When
        ''' False, the control is cleared with the background colour instead.
        ''' </summary>
        <Category(TG_APPEAR)> _
        <Description("Determines if the background of the group box is transparent showing through to the parent control on non-filled in areas.")> _
        <DefaultValue(True)> _
        Public Property TransparentBackground() As Boolean
            Get
                Return _TransparentBackground
            End Get
            Set(ByVal value As Boolean)
                _TransparentBackground = value
            End Set
        End Property

        ''' <summary>
        ''' DoNotSupport keeps the control's own values. Full takes the theme's colours plus its
        ''' shape and layout values. Any other value takes only the theme's colours. See
        ''' SetThemeProperties.
        ''' </summary>
        <Category(TG_THEMES)> _
        <Description("Determines how the control will support the application theme.")> _
        Public Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal Value As ApplicationThemeSupport)
                _ThemeSupport = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("Determines if a border will be drawn around the edge of the control.")> _
        <DefaultValue(True)> _
        Public Property DrawBorder() As Boolean
            Get
                Return _DrawBorder
            End Get
            Set(ByVal Value As Boolean)
                _DrawBorder = Value
                RedrawControl(True)
            End Set
        End Property

        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Try
                    ' The designer is consulted only while nothing is stored, so a container set
                    ' explicitly is never replaced.
                    If (_ParentContainer Is Nothing AndAlso DesignMode) Then
                        Dim DesignerHost As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

                        If Not DesignerHost Is Nothing Then
                            ' Array.IndexOf returns -1 when the root component's type does not
                            ' implement IContainerControl. Tracing the branches: the root becomes
                            ' the container only when it implements the interface and is not this
                            ' control; otherwise the field becomes Nothing.
                            If Array.IndexOf(DesignerHost.RootComponent.GetType().GetInterfaces(), GetType(IContainerControl)) <= -1 AndAlso DesignerHost.RootComponent IsNot Me Then
                                _ParentContainer = Nothing
                            Else
                                If (DesignerHost.RootComponent Is Me) Then
                                    _ParentContainer = Nothing
                                Else
                                    _ParentContainer = CType(DesignerHost.RootComponent, IContainerControl)
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try

                Return _ParentContainer
            End Get
            Set(ByVal value As IContainerControl)
                ' At runtime with a non-null value, the control adds itself to the container's
                ' init-on-load list before the field is stored. At design time, or when the value
                ' is Nothing, only the field changes.
                If (DesignMode Or (value Is Nothing)) = False Then value.AddObjectToInitOnLoad(Me)
                _ParentContainer = value
            End Set
        End Property

        ''' <summary>
        ''' Read by RenderEffects only when the effective theme support is not Full. RenderEffects
        ''' is reached only from the heading-style title.
        ''' </summary>
        <Category(TG_TITLE)> _
        <Description("The type of special effect that will be applied to the title area.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
        Public Property SpecialEffect() As ApplicationThemeEffects
            Get
                Return _SpecialEffect
            End Get
            Set(ByVal value As ApplicationThemeEffects)
                _SpecialEffect = value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_TITLE)> _
        <Description("The ending gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
        Public Property TitleHeadingGradientEnd() As Color
            Get
                Return _TitleHeadingGradientEnd
            End Get
            Set(ByVal Value As Color)
                _TitleHeadingGradientEnd = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_TITLE)> _
        <Description("The beginning gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
        Public Property TitleHeadingGradientBegin() As Color
            Get
                Return _TitleHeadingGradientBegin
            End Get
            Set(ByVal Value As Color)
                _TitleHeadingGradientBegin = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_TITLE)> _
        <Description("The direction the gradient will flow in the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
        Public Property TitleHeadingGradientDirection() As LinearGradientMode
            Get
                Return _TitleHeadingGradientDirection
            End Get
            Set(ByVal Value As LinearGradientMode)
                _TitleHeadingGradientDirection = Value
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' When the theme is in Full mode and this is left at 20, the theme's GroupTitleHeight is
        ''' drawn instead. For example, a value of 30 is always kept.
        ''' </summary>
        <Category(TG_TITLE)> _
        <Description("The height of the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
        <DefaultValue(20)> _
        Public Property TitleHeight() As Integer
            Get
                Return _TitleHeight
            End Get
            Set(ByVal Value As Integer)
                _TitleHeight = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_TITLE)> _
        <Description("Determines if a shadow will be placed behind the title.")> _
        <DefaultValue(True)> _
        Public Property TitleShadow() As Boolean
            Get
                Return _TitleShadow
            End Get
            Set(ByVal Value As Boolean)
                _TitleShadow = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_TITLE)> _
        <Description("The Y offset of the title text in pixels.")> _
        <DefaultValue(0)> _
        Public Property TitleYOffset() As Integer
            Get
                Return _TitleYOffset
            End Get
            Set(ByVal Value As Integer)
                _TitleYOffset = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("The alpha channel that will be used when rendering the background area.  The valid values are 0-255 with 0 being completely transparent.")> _
        <DefaultValue(255)> _
        Public Property BackgroundOpacity() As Integer
            Get
                Return _BackgroundOpacity
            End Get
            Set(ByVal Value As Integer)
                _BackgroundOpacity = Value
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' The three tabbed styles draw their text through DrawTitle; HeadingInGroupBox draws a
        ''' gradient band through DrawHeadingTitle. Under Full theme support, the theme's
        ''' GroupTitleStyle replaces this value for drawing.
        ''' </summary>
        <Category(TG_TITLE)> _
        <Description("Determines how the title will be drawn and placed within the group box.")> _
        Public Property TitleStyle() As ThemedGroupBoxTitleType
            Get
                Return _TitleStyle
            End Get
            Set(ByVal Value As ThemedGroupBoxTitleType)
                _TitleStyle = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_TITLE)> _
        <Description("The X offset of the title text in pixels.")> _
        <DefaultValue(10)> _
        Public Property TitleXOffset() As Integer
            Get
                Return _TitleXOffset
            End Get
            Set(ByVal Value As Integer)
                _TitleXOffset = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("Determines if the body of the control will be filled with a solid color or gradient.  When False, the body will be transparent.")> _
        <DefaultValue(True)> _
        Public Property FillBody() As Boolean
            Get
                Return _FillBody
            End Get
            Set(ByVal Value As Boolean)
                _FillBody = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("The direction the gradient will flow on the background.")> _
        Public Property GradientDirection() As LinearGradientMode
            Get
                Return _GradientDirection
            End Get
            Set(ByVal Value As LinearGradientMode)
                ' This setter does not invalidate, unlike most setters here.
                _GradientDirection = Value
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("The color of the border drawn around the body of the control.")> _
        Public Property BorderColor() As Color
            Get
                Return _BorderColor
            End Get
            Set(ByVal Value As Color)
                _BorderColor = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("The width of the border drawn around the body of the control. Valid width range is 1-2.")> _
        <DefaultValue(1)> _
        Public Property BorderWidth() As Integer
            Get
                Return _BorderWidth
            End Get
            Set(ByVal Value As Integer)
                ' Values outside 1-2 are ignored without error and the previous width stays. For
                ' example, assigning 3 leaves the width at 1. GetPadding also reads this field.
                If Value >= 1 AndAlso Value <= 2 Then
                    _BorderWidth = Value
                    RedrawControl(True)
                End If
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("The font used for the title text.")> _
        Public Property TitleFont() As Font
            Get
                Return _TitleFont
            End Get
            Set(ByVal Value As Font)
                _TitleFont = Value
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid and read-only, so the curve is fixed at the field's initial value.
        ''' </summary>
        <Browsable(False)> _
        <Category(TG_APPEAR)> _
        <Description("The amount of curve that will be applied to the rounded corners.  This is only implemented when the BorderStyle property is set to Rounded.")> _
        <DefaultValue(10)> _
        Public ReadOnly Property CornerCurve() As Integer
            Get
                Return _CornerCurve
            End Get
        End Property

        <Category(TG_APPEAR)> _
        <Description("The ending gradient color used when rendering the background.")> _
        Public Property GradientEnd() As Color
            Get
                Return _GradientEnd
            End Get
            Set(ByVal Value As Color)
                _GradientEnd = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("The beginning gradient color used when rendering the background.")> _
        Public Property GradientBegin() As Color
            Get
                Return _GradientBegin
            End Get
            Set(ByVal Value As Color)
                _GradientBegin = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_APPEAR)> _
        <Description("The style of border that will be applied to the control.")> _
        Public Property CornerStyle() As ThemedGroupBoxCornerType
            Get
                Return _CornerStyle
            End Get
            Set(ByVal Value As ThemedGroupBoxCornerType)
                _CornerStyle = Value
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' For every title style, the theme replaces this colour when drawing unless
        ''' SetThemeProperties takes its early return.
        ''' </summary>
        <Category(TG_TITLE)> _
        <Description("")> _
        Public Property TitleTextColor() As Color
            Get
                Return _TitleTextColor
            End Get
            Set(ByVal Value As Color)
                _TitleTextColor = Value
                RedrawControl(True)
            End Set
        End Property

        <Category(TG_TITLE)> _
        <Description("The title text of the group box.")> _
        <DefaultValue("Group Box")> _
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal Value As String)
                ' Both Nothing and "" are stored as String.Empty. An empty title makes
                ' DrawBackgroundAndBorder use the full-height rectangle with no tab.
                If String.IsNullOrEmpty(Value) Then Value = String.Empty
                _Title = Value
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' Marked design-only and declared without Overrides, so it hides the base Padding. The
        ''' stored value is merged into MyBase.Padding only during Load; changing it later repaints
        ''' but does not move child controls.
        ''' </summary>
        <DesignOnly(True)> _
        Public Property Padding() As Padding
            Get
                Return _Padding
            End Get
            Set(ByVal Value As Padding)
                _Padding = Value
                RedrawControl(True)
            End Set
        End Property

        ''' <summary>
        ''' Always reports Transparent and discards assignments. It is also hidden from the grid and
        ''' from serialization, so the look of the background depends only on TransparentBackground
        ''' and BaseBackgroundColor.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property BackColor() As Color
            Get
                Return Color.Transparent
            End Get
            Set(ByVal Value As Color)

            End Set
        End Property

#End Region

#Region "   Protected Methods   "
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' Without a window handle there is nothing to paint, and the snapshot would be rebuilt
            ' later anyway.
            If Not IsHandleCreated Then Return

            ' When the background is not transparent, the base background paint is skipped
            ' entirely and DrawControl clears the surface itself.
            If _TransparentBackground = True Then
                Try
                    Try
                        ' The previous snapshot is disposed first. Finally clears the reference
                        ' even if Dispose throws, so a disposed bitmap is never drawn.
                        If Not _Background Is Nothing Then _Background.Dispose()
                    Catch ex As Exception
                    Finally
                        _Background = Nothing
                    End Try

                    ' new Bitmap throws if Width or Height is zero. The outer catch then leaves
                    ' _Background as Nothing, and DrawControl falls back to clearing with the base
                    ' colour.
                    _Background = New Bitmap(Width, Height)

                    Dim backgroundGraphics As Graphics = Graphics.FromImage(_Background)
                    ' Base painting is redirected onto the bitmap's Graphics through a new
                    ' PaintEventArgs. As a result this method paints nothing on screen;
                    ' DrawControl draws the captured image later in the same paint cycle.
                    Dim ea As New PaintEventArgs(backgroundGraphics, e.ClipRectangle)

                    MyBase.OnPaintBackground(ea)

                    backgroundGraphics.Dispose()
                    ea.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' The base class's paint hook. Painting happens only when not suspended by BeginUpdate and
        ''' only once a handle exists.
        ''' </summary>
        Protected Overrides Sub OnStrataPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If _AllowPaint AndAlso IsHandleCreated Then
                DrawControl(e.Graphics)
            End If
        End Sub
#End Region

#Region "   Defauls Serialization   "
        ''' <summary>
        ''' This follows the WinForms designer convention. ShouldSerializeX decides whether the
        ''' value is written to designer code and shown in bold, and ResetX runs from the grid's
        ''' Reset command. Here CBool returns True for any non-zero underlying enum value.
        ''' </summary>
        Private Function ShouldSerializeSpecialEffect() As Boolean
            Return CBool(_SpecialEffect)
        End Function
        Private Sub ResetSpecialEffect()
            _SpecialEffect = ApplicationThemeEffects.None
            Invalidate()
        End Sub

        ''' <summary>
        ''' These pairs stand in for DefaultValue attributes wherever the default is a system
        ''' colour, an enum set in code or an object. Each Reset restores the same value that the
        ''' field initializer uses and invalidates directly.
        ''' </summary>
        Private Function ShouldSerializeThemeSupport() As Boolean
            Return Not _ThemeSupport = ApplicationThemeSupport.Full
        End Function
        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.Full
            Invalidate()
        End Sub

        Private Function ShouldSerializePadding() As Boolean
            ' Padding(0) sets all four sides to zero, matching the field's initial value.
            Return Not _Padding.Equals(New Padding(0))
        End Function
        Private Sub ResetPadding()
            _Padding = New Padding(0)
            Invalidate()
        End Sub

        Private Function ShouldSerializeTitleFont() As Boolean
            ' Using disposes the temporary comparison font. Font.Equals compares family, size,
            ' style and unit, so a different Font instance with the default settings still counts
            ' as default.
            Using DefaultFont As New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                Return Not _TitleFont.Equals(DefaultFont)
            End Using
        End Function
        Private Sub ResetTitleFont()
            _TitleFont = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
            Invalidate()
        End Sub

        Private Function ShouldSerializeTitleHeadingGradientEnd() As Boolean
            Return Not _TitleHeadingGradientEnd = SystemColors.Highlight
        End Function
        Private Sub ResetTitleHeadingGradientEnd()
            _TitleHeadingGradientEnd = SystemColors.Highlight
            Invalidate()
        End Sub

        Private Function ShouldSerializeTitleHeadingGradientBegin() As Boolean
            Return Not _TitleHeadingGradientBegin = SystemColors.Highlight
        End Function
        Private Sub ResetTitleHeadingGradientBegin()
            _TitleHeadingGradientBegin = SystemColors.Highlight
            Invalidate()
        End Sub

        Private Function ShouldSerializeTitleHeadingGradientDirection() As Boolean
            Return Not _TitleHeadingGradientDirection = LinearGradientMode.Horizontal
        End Function
        Private Sub ResetTitleHeadingGradientDirection()
            _TitleHeadingGradientDirection = LinearGradientMode.Horizontal
            Invalidate()
        End Sub

        Private Function ShouldSerializeTitleStyle() As Boolean
            Return Not _TitleStyle = ThemedGroupBoxTitleType.Tabbed
        End Function
        Private Sub ResetTitleStyle()
            _TitleStyle = ThemedGroupBoxTitleType.Tabbed
            Invalidate()
        End Sub

        Private Function ShouldSerializeTitleTextColor() As Boolean
            Return Not _TitleTextColor = SystemColors.ControlText
        End Function
        Private Sub ResetTitleTextColor()
            _TitleTextColor = SystemColors.ControlText
            Invalidate()
        End Sub

        ''' <summary>
        ''' UpdateColorsForVista also calls this to decide whether GradientBegin is still at its
        ''' default.
        ''' </summary>
        Private Function ShouldSerializeGradientBegin() As Boolean
            Return Not _GradientBegin = SystemColors.InactiveCaptionText
        End Function
        Private Sub ResetGradientBegin()
            _GradientBegin = SystemColors.InactiveCaptionText
            Invalidate()
        End Sub

        Private Function ShouldSerializeGradientEnd() As Boolean
            Return Not _GradientEnd = SystemColors.GradientInactiveCaption
        End Function
        Private Sub ResetGradientEnd()
            _GradientEnd = SystemColors.GradientInactiveCaption
            Invalidate()
        End Sub

        Private Function ShouldSerializeBorderColor() As Boolean
            Return Not _BorderColor = SystemColors.Highlight
        End Function
        Private Sub ResetBorderColor()
            _BorderColor = SystemColors.Highlight
            Invalidate()
        End Sub

        Private Function ShouldSerializeCornerStyle() As Boolean
            Return Not _CornerStyle = ThemedGroupBoxCornerType.Rounded
        End Function
        Private Sub ResetCornerStyle()
            _CornerStyle = ThemedGroupBoxCornerType.Rounded
            Invalidate()
        End Sub

        Private Function ShouldSerializeGradientDirection() As Boolean
            Return Not _GradientDirection = LinearGradientMode.ForwardDiagonal
        End Function
        Private Sub ResetGradientDirection()
            _GradientDirection = LinearGradientMode.ForwardDiagonal
            Invalidate()
        End Sub
#End Region

#Region "   Init Theme Parameters   "
        ''' <summary>
        ''' This copies the user-set properties into the paint fields.
        ''' </summary>
        Private Sub SetDrawingProperties()
            ' Every paint starts by restoring all _Draw* fields from the user properties, so
            ' values that an earlier theme pass overrode do not linger after the theme or support
            ' mode changes.
            _DrawGradientBegin = _GradientBegin
            _DrawGradientEnd = _GradientEnd
            _DrawTitleHeadingGradientBegin = _TitleHeadingGradientBegin
            _DrawTitleHeadingGradientEnd = _TitleHeadingGradientEnd
            _DrawTitleTextColor = _TitleTextColor
            _DrawBorderColor = _BorderColor

            _DrawBorderWidth = _BorderWidth
            _DrawCornerStyle = _CornerStyle
            _DrawDrawBorder = _DrawBorder
            _DrawFillBody = _FillBody
            _DrawGradientDirection = _GradientDirection
            _DrawTitleFont = _TitleFont
            _DrawTitleHeadingGradientDirection = _TitleHeadingGradientDirection
            _DrawTitleHeight = _TitleHeight
            _DrawTitleShadow = _TitleShadow
            _DrawTitleStyle = _TitleStyle
            _DrawTitleTextColor = _TitleTextColor
            _DrawTitleXOffset = _TitleXOffset
            _DrawTitleYOffset = _TitleYOffset
            _DrawBackgroundOpacity = _BackgroundOpacity
            _DrawBaseBackgroundColor = _BaseBackgroundColor
        End Sub

        Private Sub SetThemeProperties()
            ' The copy must come first, because each theme branch below only overlays the fields
            ' it manages.
            SetDrawingProperties()

            ' In this case the user values stand, apart from the gradient tweak for the _isVista
            ' flag, and no theme values are read.
            If _ThemeSupport = ApplicationThemeSupport.DoNotSupport OrElse ApplicationTheme.Theme = ApplicationThemeName.Office2007 Then
                UpdateColorsForVista()
                Return
            End If

            ' These colours come from the theme for every support mode that gets this far.
            _DrawGradientBegin = ApplicationTheme.ThemeProperties.BodyGradientBegin
            _DrawGradientEnd = ApplicationTheme.ThemeProperties.BodyGradientEnd
            _DrawTitleHeadingGradientBegin = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientBegin
            _DrawTitleHeadingGradientEnd = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientEnd
            _DrawBorderColor = ApplicationTheme.ThemeProperties.BorderColor
            _DrawBaseBackgroundColor = ApplicationTheme.ThemeProperties.SolidBackground

            ' The tabbed styles take the tabbed title colour and the others take the regular title
            ' colour. Under Full support, the assignment further down replaces either one with
            ' GroupTitleTextColor.
            If _TitleStyle = ThemedGroupBoxTitleType.Tabbed OrElse _TitleStyle = ThemedGroupBoxTitleType.TabbedWithoutFilling OrElse _TitleStyle = ThemedGroupBoxTitleType.TabbedWithoutLine Then
                _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTabbedTitleTextColor
            Else
                _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTitleTextColor
            End If

            ' Full support also lets the theme decide shape and layout: border width, corners,
            ' fill, opacity, gradient directions and title placement.
            If _ThemeSupport = ApplicationThemeSupport.Full Then
                _DrawBorderWidth = ApplicationTheme.ThemeProperties.GroupBorderWidth
                _DrawCornerStyle = ApplicationTheme.ThemeProperties.GroupCornerStyle
                _DrawDrawBorder = ApplicationTheme.ThemeProperties.GroupDrawBorder
                _DrawFillBody = ApplicationTheme.ThemeProperties.GroupFillBody
                _DrawBackgroundOpacity = ApplicationTheme.ThemeProperties.GroupBackgroundOpacity

                _DrawGradientDirection = ApplicationTheme.ThemeProperties.BodyGradientDirection
                _DrawTitleHeadingGradientDirection = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientDirection

                ' The user's title height is replaced only while it is still the default 20.
                If _TitleHeight = 20 Then _DrawTitleHeight = ApplicationTheme.ThemeProperties.GroupTitleHeight
                _DrawTitleShadow = ApplicationTheme.ThemeProperties.GroupTitleShadow
                _DrawTitleStyle = ApplicationTheme.ThemeProperties.GroupTitleStyle
                _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTitleTextColor
                _DrawTitleXOffset = ApplicationTheme.ThemeProperties.GroupTitleXOffset
                _DrawTitleYOffset = ApplicationTheme.ThemeProperties.GroupTitleYOffset
            End If

            ' For these two themes, the gradient tweak runs after the themed colours, so it can
            ' replace the theme's BodyGradientBegin.
            If ApplicationTheme.Theme = ApplicationThemeName.Windows OrElse ApplicationTheme.Theme = ApplicationThemeName.VelmeNexWhite Then
                UpdateColorsForVista()
            End If
        End Sub

        Private Function AdjustPadding() As Padding

        End Function

        ''' <summary>
        ''' There is no nesting counter. A single EndUpdate turns painting back on however many
        ''' times BeginUpdate was called.
        ''' </summary>
        Public Sub BeginUpdate()
            _AllowPaint = False
        End Sub

        Public Sub EndUpdate()
            _AllowPaint = True

            ' A repaint is queued only when a handle exists. Before that, the first normal paint
            ' shows the current state.
            If IsHandleCreated Then
                Invalidate()
            End If
        End Sub
#End Region

#Region "   Draw Control   "
        ''' <summary>
        ''' Invalidates only once a handle exists, so property sets made during InitializeComponent
        ''' before the window exists cost nothing. The next paint reads the current values.
        ''' </summary>
        Private Sub RedrawControl(ByVal ForceRedrawAtRuntme As Boolean)
            If IsHandleCreated Then
                Invalidate()
            End If
        End Sub

        Private Sub DrawControl(ByVal dc As Graphics)
            Dim gs As GraphicsState

            ' A zero-size control is skipped before any theme work or Graphics state changes.
            If Height <= 0 OrElse Width <= 0 Then Return
            ' The theme values are recomputed on every paint, so theme changes and property edits
            ' never need their own refresh step.
            SetThemeProperties()

            Try
                ' Saving the state keeps the anti-alias and ClearType settings below from leaking
                ' to other code that draws on the same Graphics. Restore puts them back.
                gs = dc.Save()

                dc.SmoothingMode = SmoothingMode.AntiAlias
                dc.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

                ' The snapshot is drawn only when transparency is on and the bitmap was built
                ' successfully; in every other case the surface is cleared with the effective base
                ' colour.
                If _TransparentBackground = True AndAlso Not _Background Is Nothing Then
                    dc.DrawImage(_Background, 0, 0, Width, Height)
                Else
                    dc.Clear(_DrawBaseBackgroundColor)
                End If

                DrawBackgroundAndBorder(dc)

                ' The heading-style title was already drawn inside DrawBackgroundAndBorder, so
                ' only the tabbed styles are handled here. The two "Without" variants pass True so
                ' that DrawTitle blanks the area behind the text first.
                Select Case _DrawTitleStyle
                    Case ThemedGroupBoxTitleType.TabbedWithoutFilling, ThemedGroupBoxTitleType.TabbedWithoutLine
                        DrawTitle(dc, True, dc.MeasureString(_Title, _DrawTitleFont))
                    Case ThemedGroupBoxTitleType.Tabbed
                        DrawTitle(dc, False, dc.MeasureString(_Title, _DrawTitleFont))
                End Select

                dc.Restore(gs)
            Catch ex As InvalidOperationException
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Draws tabbed-style title text with an optional drop shadow and optional backdrop. The
        ''' caller passes TitleSize from MeasureString so the text and the border geometry use the
        ''' same measurement.
        ''' </summary>
        Private Sub DrawTitle(ByVal DrawObj As Graphics, ByVal DrawTitleBackdrop As Boolean, ByVal TitleSize As SizeF)
            Dim TextBrush As New SolidBrush(_DrawTitleTextColor)
            Dim TitleXPos As Integer = _DrawTitleXOffset
            Dim CornerWidth As Integer = CInt(_CornerCurve / 2)
            Dim TextMidPoint As Integer = CInt(TitleSize.Height / 2)
            Dim TitleEndX As Integer
            Dim TitleSpace As Rectangle
            Dim ShadowBrush As SolidBrush
            Dim rect As RectangleF
            Dim SpecialPad As Integer = 0

            ' The shadow is black at alpha 100 under the "Metallic" visual style colour scheme and
            ' at alpha 50 otherwise.
            If VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                ShadowBrush = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
            Else
                ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
            End If

            ' The backdrop rectangle starts 2 px left of the text and is 5 px wider for bold
            ' fonts, then trimmed to the control. For example, XOffset 10 with bold text 60 by 14
            ' gives (8, y, 65, 14); on a 50 px wide control the width drops to 50 - 8 = 42.
            If DrawTitleBackdrop = True Then
                If _DrawTitleFont.Bold = True Then SpecialPad = 5

                rect = New RectangleF(_DrawTitleXOffset - 2, _DrawTitleYOffset, TitleSize.Width + SpecialPad, TitleSize.Height)

                If _DrawTitleXOffset - 2 + rect.Width > Width Then rect.Width = Width - (_DrawTitleXOffset - 2)
                If _DrawTitleYOffset + rect.Height > Height Then rect.Height = Height - _DrawTitleYOffset

                If Not _Background Is Nothing Then
                    ' Copies the same region of the snapshot back in place, pixel for pixel. This
                    ' erases the border line that DrawBackgroundAndBorder drew under the title.
                    DrawObj.DrawImage(_Background, _DrawTitleXOffset - 2, _DrawTitleYOffset, New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, CInt(rect.Width), CInt(rect.Height)), GraphicsUnit.Pixel)
                ElseIf _Background Is Nothing Then
                    ' Without a snapshot, the clip limits Clear to the backdrop rectangle, and the
                    ' clip is then reset to the client area before the text is drawn.
                    DrawObj.SetClip(New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, CInt(rect.Width), CInt(rect.Height)))
                    DrawObj.Clear(_DrawBaseBackgroundColor)
                    DrawObj.SetClip(ClientRectangle)
                End If
            End If

            ' For Tabbed, the text is centred within the tab. With curve 10, XOffset 10 and text
            ' 60 by 14, TitleXPos starts at 15 and TitleEndX (starting from zero) becomes 5 + 10 +
            ' 14 + 60 = 89. The space is then 15..89, 74 wide, and the text lands at 7 + 14 = 21.
            ' This matches the tab span that DrawRoundedTabbedBorder draws when the body top is 7.
            If DrawTitleBackdrop = False Then
                TitleXPos += CornerWidth
                TitleEndX += CInt(CornerWidth + _DrawTitleXOffset + TextMidPoint * 2 + TitleSize.Width)
                TitleSpace = New Rectangle(TitleXPos, 0, TitleEndX - TitleXPos, CInt(TitleSize.Height))

                TitleXPos = CInt((TitleSpace.Width - TitleSize.Width) / 2)
                TitleXPos += (TitleSpace.Left - 1)
            End If

            ' The shadow is drawn first, 1 px down and right, so the real text covers all of it
            ' except the offset edge.
            If _DrawTitleShadow = True Then
                DrawObj.DrawString(_Title, _DrawTitleFont, ShadowBrush, TitleXPos + 1, _DrawTitleYOffset + 1)
            End If

            DrawObj.DrawString(_Title, _DrawTitleFont, TextBrush, TitleXPos, _DrawTitleYOffset)
            TextBrush.Dispose()
            ShadowBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Paints the HeadingInGroupBox band: a gradient strip of the effective title height across
        ''' the full width, with rounded top corners when Rounded. It then draws vertically centred
        ''' text, a separator line when the border is on, and finally any special effect over the
        ''' band.
        ''' </summary>
        Private Sub DrawHeadingTitle(ByVal DrawObj As Graphics)
            Dim BorderPath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath(FillMode.Alternate)
            Dim HeadingGradBrush As LinearGradientBrush = New LinearGradientBrush(New RectangleF(0, 0, Width, _DrawTitleHeight), _DrawTitleHeadingGradientBegin, _DrawTitleHeadingGradientEnd, _DrawTitleHeadingGradientDirection)
            Dim TitleY As Integer
            Dim TitleSize As SizeF
            Dim TextBrush As SolidBrush = New SolidBrush(_DrawTitleTextColor)
            Dim ShadowBrush As SolidBrush
            Dim rect As Rectangle
            Dim BorderPen As Pen = New Pen(_DrawBorderColor, _DrawBorderWidth)

            If VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                ShadowBrush = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
            Else
                ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
            End If

            ' The band is Width - 1 wide so the right edge lines up with the body border drawn at
            ' x = Width - 1.
            rect = New Rectangle(0, 0, Width - 1, _DrawTitleHeight)

            If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then
                BorderPath.AddArc(New RectangleF(rect.Left, rect.Top, _CornerCurve, _CornerCurve), 180, 90)
                BorderPath.AddArc(New RectangleF(rect.Width - _CornerCurve, rect.Top, _CornerCurve, _CornerCurve), 270, 90)
                ' The two top arcs close into one figure covering the top half-curve (5 px). The
                ' rectangle fills from there to the band bottom, so only the top corners are
                ' rounded.
                BorderPath.AddRectangle(New RectangleF(rect.Left, CSng(_CornerCurve / 2) + rect.Top, rect.Width, rect.Height - CSng(_CornerCurve / 2)))
                BorderPath.CloseAllFigures()
            Else
                BorderPath.AddRectangle(New RectangleF(rect.Left, rect.Top, rect.Width, _DrawTitleHeight))
            End If

            DrawObj.FillPath(HeadingGradBrush, BorderPath)
            TitleSize = DrawObj.MeasureString(_Title, _DrawTitleFont)

            ' Centres the text in the band. For example, a band of 20 and text 14 high give CInt(6
            ' / 2) = 3, and the title Y offset is then added.
            TitleY = CInt((_DrawTitleHeight - TitleSize.Height) / 2)
            TitleY += _DrawTitleYOffset

            If _DrawTitleShadow = True Then
                DrawObj.DrawString(_Title, _DrawTitleFont, ShadowBrush, _DrawTitleXOffset + 1, TitleY + 1)
            End If

            DrawObj.DrawString(_Title, _DrawTitleFont, TextBrush, _DrawTitleXOffset, TitleY)

            ' rect.Bottom equals the band height, so this line separates the heading from the
            ' body.
            If _DrawDrawBorder = True Then DrawObj.DrawLine(BorderPen, rect.Left, rect.Bottom, rect.Right, rect.Bottom)

            ' Effects are drawn last, so they overlay the gradient, the text and the separator
            ' line.
            RenderEffects(DrawObj)

            BorderPath.Dispose()
            HeadingGradBrush.Dispose()
            TextBrush.Dispose()
            ShadowBrush.Dispose()
            BorderPen.Dispose()
        End Sub

        ''' <summary>
        ''' Chooses the band overlay. Under the theme tested here, support is treated as
        ''' DoNotSupport, so the control's own SpecialEffect applies. Under Full, the theme's
        ''' GroupSpecialEffect applies. Values other than Glass and RefractedLight draw nothing.
        ''' </summary>
        Private Sub RenderEffects(ByVal DrawObj As Graphics)
            Dim SuppType As ApplicationThemeSupport = _ThemeSupport
            Dim SpecialEffect As ApplicationThemeEffects

            If ApplicationTheme.Theme = ApplicationThemeName.Office2007 Then SuppType = ApplicationThemeSupport.DoNotSupport

            If SuppType = ApplicationThemeSupport.Full Then
                SpecialEffect = ApplicationTheme.ThemeProperties.GroupSpecialEffect
            Else
                SpecialEffect = _SpecialEffect
            End If

            Select Case SpecialEffect
                Case ApplicationThemeEffects.Glass
                    RenderGlass(DrawObj)
                Case ApplicationThemeEffects.RefractedLight
                    RenderRefractedLight(DrawObj)
            End Select
        End Sub

        ''' <summary>
        ''' Builds two paths over the band: a top-half overlay, rounded when Rounded, and a
        ''' bottom-half markup rectangle. ApplicationTheme.RenderGlassOverlay turns them into an
        ''' image, which is stretched over the band and disposed. With a band of 20, the overlay
        ''' covers y 0-10 and the markup covers y 10-20.
        ''' </summary>
        Private Sub RenderGlass(ByVal DrawObj As Graphics)
            Dim TitleOverlay As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
            Dim MarkUp As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
            Dim rect As Rectangle = New Rectangle(0, 0, Width - 1, _DrawTitleHeight)
            Dim GlassImage As Image

            If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then
                TitleOverlay.AddArc(New RectangleF(rect.Left, rect.Top, _CornerCurve, _CornerCurve), 180, 90)
                TitleOverlay.AddArc(New RectangleF(rect.Width - _CornerCurve, rect.Top, _CornerCurve, _CornerCurve), 270, 90)
                ' The rectangle spans from the half-curve down to the band middle; for a band of
                ' 20 it is 10 - 5 = 5 px tall, under the two arcs.
                TitleOverlay.AddRectangle(New RectangleF(rect.Left, CSng(_CornerCurve / 2) + rect.Top, rect.Width, CSng(rect.Height / 2) - CSng(_CornerCurve / 2)))
                TitleOverlay.CloseAllFigures()
            Else
                TitleOverlay.AddRectangle(New RectangleF(rect.Left, rect.Top, rect.Width, CSng(_DrawTitleHeight / 2)))
            End If

            MarkUp.AddRectangle(New RectangleF(rect.Left, CSng(_DrawTitleHeight / 2), rect.Width, CSng(_DrawTitleHeight / 2)))
            GlassImage = ApplicationTheme.RenderGlassOverlay(rect, TitleOverlay, MarkUp)

            DrawObj.DrawImage(GlassImage, rect)

            GlassImage.Dispose()
            TitleOverlay.Dispose()
            MarkUp.Dispose()
        End Sub

        ''' <summary>
        ''' Builds a path for ApplicationTheme.RenderRefractedOverlay and draws the returned image
        ''' over the band. In the Rounded case the path covers the rounded top half plus the lower
        ''' half rectangle; in the Squared case it covers only the top half.
        ''' </summary>
        Private Sub RenderRefractedLight(ByVal DrawObj As Graphics)
            Dim RefractedPath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
            Dim rect As Rectangle = New Rectangle(0, 0, Width - 1, _DrawTitleHeight)
            Dim ReverseImage As Image

            If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then
                RefractedPath.AddArc(New RectangleF(rect.Left, rect.Top, _CornerCurve, _CornerCurve), 180, 90)
                RefractedPath.AddArc(New RectangleF(rect.Width - _CornerCurve, rect.Top, _CornerCurve, _CornerCurve), 270, 90)
                RefractedPath.AddRectangle(New RectangleF(rect.Left, CSng(_CornerCurve / 2) + rect.Top, rect.Width, CSng(rect.Height / 2) - CSng(_CornerCurve / 2)))
                RefractedPath.AddRectangle(New RectangleF(rect.Left, CSng(_DrawTitleHeight / 2), rect.Width, CSng(_DrawTitleHeight / 2)))
                RefractedPath.CloseAllFigures()
            Else
                RefractedPath.AddRectangle(New RectangleF(rect.Left, rect.Top, rect.Width, CSng(_DrawTitleHeight / 2)))
            End If

            ReverseImage = ApplicationTheme.RenderRefractedOverlay(rect, RefractedPath)
            DrawObj.DrawImage(ReverseImage, rect)

            ReverseImage.Dispose()
            RefractedPath.Dispose()
        End Sub

        ''' <summary>
        ''' Builds the fill outline for a Rounded body with a Tabbed title. TitleHeight here is
        ''' BackArea.Top, which is half the measured text height, and it serves as the diameter of
        ''' the tab's corner arcs. With Top 7, XOffset 10 and text 60, the tab runs from x = 15 to
        ''' 15 + 14 + 60 = 89 and rises to y = 0, so the fill covers the tab as well as the body.
        ''' </summary>
        Private Function GetTabbedBorderPath(ByVal BackArea As Rectangle, ByVal TitleSize As SizeF) As Drawing2D.GraphicsPath
            Dim BorderPath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
            Dim CornerHalf As Integer = CInt(_CornerCurve / 2)
            Dim TitleHeight As Integer = BackArea.Top

            BorderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)
            BorderPath.AddLine(BackArea.Left + CornerHalf, BackArea.Top, BackArea.Left + CornerHalf + _DrawTitleXOffset, BackArea.Top) '//middle of top line
            ' The tab arcs sit at y = 0, above the body top, so the tab reaches the top edge of
            ' the control.
            BorderPath.AddArc(New RectangleF(BackArea.Left + CornerHalf + _DrawTitleXOffset, 0, TitleHeight, TitleHeight), 180, 90)
            BorderPath.AddLine(BackArea.Left + CornerHalf + _DrawTitleXOffset + TitleHeight, 0, BackArea.Left + CornerHalf + _DrawTitleXOffset + TitleHeight + TitleSize.Width, 0) '//middle of top line
            BorderPath.AddArc(New RectangleF(BackArea.Left + CornerHalf + _DrawTitleXOffset + TitleHeight + TitleSize.Width, 0, TitleHeight, TitleHeight), 270, 90) '//right
            BorderPath.AddLine(BackArea.Left + CornerHalf + _DrawTitleXOffset + (TitleHeight * 2) + TitleSize.Width, CInt(TitleHeight / 2), BackArea.Left + CornerHalf + _DrawTitleXOffset + (TitleHeight * 2) + TitleSize.Width, BackArea.Top)
            BorderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90) '//right
            BorderPath.AddRectangle(New RectangleF(BackArea.Left, CSng(_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - CSng(_CornerCurve / 2) * 2)) '//Middle
            BorderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90) '//left 
            BorderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90) '//right 
            BorderPath.CloseAllFigures()

            Return BorderPath
        End Function

        ''' <summary>
        ''' Builds a rounded rectangle from two top arcs, a middle rectangle and two bottom arcs.
        ''' The right arcs are placed from BackArea.Width rather than Right, which gives the same x
        ''' only because every caller passes a rectangle whose Left is 0.
        ''' </summary>
        Private Function GetStandardBorderPath(ByVal BackArea As Rectangle) As Drawing2D.GraphicsPath
            Dim BorderPath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath

            BorderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90) '//left 
            BorderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90) '//right 
            BorderPath.AddRectangle(New RectangleF(BackArea.Left, CSng(_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - CSng(_CornerCurve / 2) * 2)) '//Middle
            BorderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90) '//left 
            BorderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90) '//right 
            BorderPath.CloseAllFigures()

            Return BorderPath
        End Function

        ''' <summary>
        ''' Fills and outlines the body. It chooses the body rectangle, builds a gradient brush and
        ''' a fill path for the effective corner and title styles, fills, draws the heading band if
        ''' that style is active, then draws the border. The brush, pen and path are disposed in
        ''' Finally on every exit, including the early returns.
        ''' </summary>
        Private Sub DrawBackgroundAndBorder(ByVal DrawObj As Graphics)
            Dim Path As Drawing2D.GraphicsPath = Nothing
            Dim GradBrush As LinearGradientBrush = Nothing
            Dim TitleSize As SizeF = DrawObj.MeasureString(_Title, _DrawTitleFont)
            Dim rect As Rectangle
            Dim Pad As Integer = CInt(_CornerCurve / 2)
            Dim TitleOnBorder As Boolean = False
            Dim BorderPen As Pen = Nothing

            Try
                Path = New Drawing2D.GraphicsPath
                BorderPen = New Pen(_DrawBorderColor, _DrawBorderWidth)

                ' With no title, or with the heading style, the body covers the whole control.
                ' Otherwise it starts at half the text height so the border runs through the
                ' middle of the title. For example, a 200 by 100 control with 14 px text gives (0,
                ' 7, 199, 92).
                If _Title.Length = 0 OrElse _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then
                    rect = New Rectangle(0, 0, Width - 1, Height - 1)

                    ' A control 1 px wide or tall would give a zero-size rectangle, which
                    ' LinearGradientBrush rejects, so that dimension is forced to 1.
                    If rect.Width = 0 OrElse rect.Height = 0 Then
                        If Width = 1 Then
                            rect = New Rectangle(0, 0, 1, Height - 1)
                        Else
                            rect = New Rectangle(0, 0, Width - 1, 1)
                        End If
                    End If
                Else
                    rect = New Rectangle(0, CInt(TitleSize.Height / 2), Width - 1, Height - CInt(TitleSize.Height / 2) - 1)
                    TitleOnBorder = True
                End If

                ' For a tabbed title, the gradient spans the whole control so the tab above
                ' rect.Top is filled from the same gradient.
                If TitleOnBorder = True AndAlso _DrawTitleStyle = ThemedGroupBoxTitleType.Tabbed Then
                    GradBrush = New LinearGradientBrush(New Rectangle(0, 0, Width - 1, Height - 1), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _DrawGradientDirection)
                Else
                    GradBrush = New LinearGradientBrush(rect, Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _DrawGradientDirection)
                End If

                Select Case _DrawCornerStyle
                    Case ThemedGroupBoxCornerType.Rounded
                        ' The empty path created above is disposed before it is replaced by the
                        ' helper's new path; Finally then disposes whichever path is current.
                        Path.Dispose()
                        If _DrawTitleStyle <> ThemedGroupBoxTitleType.Tabbed OrElse _Title.Length = 0 Then
                            Path = GetStandardBorderPath(rect)
                        Else
                            Path = GetTabbedBorderPath(rect, TitleSize)
                        End If
                    Case ThemedGroupBoxCornerType.Squared
                        If _DrawTitleStyle <> ThemedGroupBoxTitleType.Tabbed OrElse _Title.Length = 0 Then
                            Path.AddRectangle(rect)
                        Else
                            ' Traces the squared tabbed outline clockwise: along the top to the
                            ' tab start, up to y = 0, across 2 * Top + text width, down, on to the
                            ' right edge, then down, along the bottom and back up. With Top 7,
                            ' XOffset 10, Pad 5 and text 60, the tab edges are at x = 15 and x =
                            ' 89.
                            Path.AddLine(New Point(rect.Left, rect.Top), New Point(rect.Left + _DrawTitleXOffset + Pad, rect.Top))
                            Path.AddLine(New Point(rect.Left + _DrawTitleXOffset + Pad, rect.Top), New Point(rect.Left + _DrawTitleXOffset + Pad, 0))
                            Path.AddLine(New Point(rect.Left + _DrawTitleXOffset + Pad, 0), New Point(CInt(rect.Left + _DrawTitleXOffset + rect.Top * 2 + Pad + TitleSize.Width), 0))
                            Path.AddLine(New Point(CInt(rect.Left + _DrawTitleXOffset + rect.Top * 2 + Pad + TitleSize.Width), 0), New Point(CInt(rect.Left + _DrawTitleXOffset + rect.Top * 2 + Pad + TitleSize.Width), rect.Top))
                            Path.AddLine(New Point(CInt(rect.Left + _DrawTitleXOffset + rect.Top * 2 + Pad + TitleSize.Width), rect.Top), New Point(rect.Right, rect.Top))
                            Path.AddLine(New Point(rect.Right, rect.Top), New Point(rect.Right, rect.Bottom))
                            Path.AddLine(New Point(rect.Right, rect.Bottom), New Point(rect.Left, rect.Bottom))
                            Path.AddLine(New Point(rect.Left, rect.Bottom), New Point(rect.Left, rect.Top))
                        End If
                End Select

                ' Turning the fill off leaves the snapshot or cleared colour visible while the
                ' title and border are still drawn.
                If _DrawFillBody = True Then DrawObj.FillPath(GradBrush, Path)

                ' The heading band is painted after the fill and before the border, so the border
                ' lines sit on top of it.
                If _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then DrawHeadingTitle(DrawObj)

                If _DrawDrawBorder = False Then Return

                ' This style draws only one line across the body top, with no sides or bottom.
                ' DrawTitle later blanks the part of the line behind the text.
                If _DrawTitleStyle = ThemedGroupBoxTitleType.TabbedWithoutLine Then
                    DrawObj.DrawLine(BorderPen, rect.Left, rect.Top, rect.Right, rect.Top)
                    Return
                End If

                Select Case _DrawCornerStyle
                    Case ThemedGroupBoxCornerType.Rounded
                        ' The rounded tabbed border needs a non-zero text height to size its tab
                        ' arcs; otherwise the plain rounded border is drawn.
                        If _DrawTitleStyle = ThemedGroupBoxTitleType.Tabbed AndAlso TitleSize.Height > 0 Then
                            DrawRoundedTabbedBorder(DrawObj, rect, BorderPen, TitleSize)
                        Else
                            DrawRoundedBorder(DrawObj, rect, BorderPen)
                        End If
                    Case ThemedGroupBoxCornerType.Squared
                        ' A path on a 1 px control collapses, so a single line is drawn along the
                        ' only visible edge instead.
                        If Width = 1 OrElse Height = 1 Then
                            If Height = 1 Then
                                DrawObj.DrawLine(BorderPen, rect.Left, rect.Top, rect.Right, rect.Top)
                            Else
                                DrawObj.DrawLine(BorderPen, rect.Left, rect.Top, rect.Left, rect.Bottom)
                            End If
                        Else
                            DrawObj.DrawPath(BorderPen, Path)
                        End If
                End Select
            Finally
                If Not GradBrush Is Nothing Then GradBrush.Dispose()
                If Not BorderPen Is Nothing Then BorderPen.Dispose()
                If Not Path Is Nothing Then Path.Dispose()
            End Try
        End Sub

#End Region

#Region "   Automatic Padding   "
        ''' <summary>
        ''' Computes the automatic padding from the user's own border width and title font, not from
        ''' the themed draw values: BorderWidth + 1 on every side, plus the text height on top when
        ''' there is a title. For example, width 1 and a 14.2 px high title give 2 on the left,
        ''' right and bottom and 2 + 14 = 16 on top.
        ''' </summary>
        Private Function GetPadding() As Padding
            Dim TextSize As SizeF
            Dim Pad As Padding

            Pad = New Padding(_BorderWidth + 1)

            If _Title.Length > 0 Then
                ' CreateGraphics needs a window handle; the only caller here is Load, which runs
                ' after the handle exists.
                Using MeasureGraphics As Graphics = CreateGraphics()
                    TextSize = MeasureGraphics.MeasureString(_Title, _TitleFont)
                End Using
                Pad.Top += CInt(TextSize.Height)
            End If

            Return Pad
        End Function
#End Region

#Region "   Draw Borders   "
        ''' <summary>
        ''' Draws a rounded outline as separate arcs and lines. Pad is one less than the half-curve
        ''' (4 for a curve of 10), so each straight line reaches 1 px into the neighbouring arc and
        ''' leaves no gap. The right side is drawn at x = BackArea.Width, which is Width - 1 because
        ''' Left is 0.
        ''' </summary>
        Private Sub DrawRoundedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As Pen)
            Dim Pad As Integer = CInt(_CornerCurve / 2) - 1

            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90) '//left
            DrawObj.DrawLine(BorderPen, Pad, BackArea.Top, BackArea.Width - Pad, BackArea.Top) '//Top
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)
            DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + Pad, BackArea.Width, BackArea.Bottom - Pad) '//right
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90) '//right
            DrawObj.DrawLine(BorderPen, BackArea.Width - Pad, BackArea.Bottom, BackArea.Left + Pad, BackArea.Bottom)
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90) '//left
            DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - Pad, BackArea.Left, BackArea.Top + Pad)
        End Sub

        ''' <summary>
        ''' Like DrawRoundedBorder, but with a tab raised above the body top. With curve 10, XOffset
        ''' 10, Top 7 and text 60, a vertical line rises at x = 15 from y = 7 to CInt(3.5) - 1 = 3.
        ''' The tab arc sits at (15, 0, 7, 7), the top line runs from x = 18 to 86, and the right
        ''' arc spans 82..89. The line then drops at x = 89 back to the body top and continues to
        ''' Width - 4.
        ''' </summary>
        Private Sub DrawRoundedTabbedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As Pen, ByVal TitleSize As SizeF)
            Dim Pad As Integer = CInt(_CornerCurve / 2) - 1
            Dim CornerHalf As Integer = CInt(_CornerCurve / 2)
            Dim TitleHeight As Integer = BackArea.Top

            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)
            DrawObj.DrawLine(BorderPen, BackArea.Left + CornerHalf, BackArea.Top, BackArea.Left + CornerHalf + _DrawTitleXOffset, BackArea.Top) '//middle of top line
            DrawObj.DrawLine(BorderPen, BackArea.Left + CornerHalf + _DrawTitleXOffset, BackArea.Top, BackArea.Left + CornerHalf + _DrawTitleXOffset, CInt(TitleHeight / 2) - 1)
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + CornerHalf + _DrawTitleXOffset, 0, TitleHeight, TitleHeight), 180, 90)
            DrawObj.DrawLine(BorderPen, BackArea.Left + (CornerHalf - 1) + _DrawTitleXOffset + CInt(TitleHeight / 2), 0, BackArea.Left + _DrawTitleXOffset + TitleHeight * 2 + 2 + TitleSize.Width, 0) '//middle of top line
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + CornerHalf + _DrawTitleXOffset + TitleHeight + TitleSize.Width, 0, TitleHeight, TitleHeight), 270, 90) '//right
            DrawObj.DrawLine(BorderPen, BackArea.Left + CornerHalf + _DrawTitleXOffset + (TitleHeight * 2) + TitleSize.Width, CInt(TitleHeight / 2) - 1, BackArea.Left + CornerHalf + _DrawTitleXOffset + (TitleHeight * 2) + TitleSize.Width, BackArea.Top)
            DrawObj.DrawLine(BorderPen, BackArea.Left + CornerHalf + _DrawTitleXOffset + (TitleHeight * 2) + TitleSize.Width, BackArea.Top, BackArea.Width - Pad, BackArea.Top)
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90) '//right
            DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + Pad, BackArea.Width, BackArea.Bottom - Pad) '//right
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90) '//right
            DrawObj.DrawLine(BorderPen, BackArea.Width - Pad, BackArea.Bottom, BackArea.Left + Pad, BackArea.Bottom)
            DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90) '//left 
            DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - Pad, BackArea.Left, BackArea.Top + Pad) '//left
        End Sub
#End Region

#Region "   Fix colors for XP when Fixed3D   "
        ''' <summary>
        ''' When the _isVista flag is set and GradientBegin is still at its default, the drawn begin
        ''' colour becomes SystemColors.GradientActiveCaption. A GradientBegin chosen by the user is
        ''' left alone.
        ''' </summary>
        Private Sub UpdateColorsForVista()
            If _isVista = True Then
                If Not ShouldSerializeGradientBegin() Then _DrawGradientBegin = SystemColors.GradientActiveCaption
            End If
        End Sub
#End Region

#Region "   Parent Redraw Handlers   "
        ''' <summary>
        ''' When the parent moves or resizes, what lies behind this control changes, so it must
        ''' repaint and rebuild the snapshot. The handlers are attached to the parent current at
        ''' Load and are not moved if Parent changes later.
        ''' </summary>
        Private Sub AddParentHandlers()
            If Not Parent Is Nothing Then
                AddHandler Parent.Move, AddressOf ForcedRedraw
                AddHandler Parent.Resize, AddressOf ForcedRedraw
                AddHandler Parent.ParentChanged, AddressOf ForcedRedraw
            End If
        End Sub

        ''' <summary>
        ''' RemoveHandler matches by delegate, so this detaches only while Parent is still the
        ''' control the handlers were attached to.
        ''' </summary>
        Private Sub RemoveParentHandlers()
            If Not Parent Is Nothing Then
                RemoveHandler Parent.Move, AddressOf ForcedRedraw
                RemoveHandler Parent.Resize, AddressOf ForcedRedraw
                RemoveHandler Parent.ParentChanged, AddressOf ForcedRedraw
            End If
        End Sub

        Private Sub ForcedRedraw(ByVal sender As Object, ByVal e As EventArgs)
            If IsHandleCreated Then Invalidate()
        End Sub
#End Region

#Region "   Control Handlers   "
        ''' <summary>
        ''' Merges the automatic and designer padding into the base Padding. For example, automatic
        ''' padding of 2/16/2/2 plus a designer Padding of 5 on each side gives left 7, top 21,
        ''' right 7 and bottom 7.
        ''' </summary>
        Private Sub ThemedGroupBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Dim Pad As Padding = GetPadding()

            ' The flag is set only at runtime; in the designer it stays False.
            If Not DesignMode Then _Loaded = True
            Pad.Top += _Padding.Top
            Pad.Left += _Padding.Left
            Pad.Right += _Padding.Right
            Pad.Bottom += _Padding.Bottom

            ' ResumeLayout(False) resumes layout without forcing an immediate layout pass for the
            ' new padding.
            SuspendLayout()
            MyBase.Padding = Pad
            ResumeLayout(False)

            AddParentHandlers()
        End Sub

        ''' <summary>
        ''' These handlers repaint whenever the control's position, parent, size, system colours or
        ''' visibility change, since each can change the snapshot or the effective colours.
        ''' </summary>
        Private Sub ThemedGroupBox_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
            If IsHandleCreated Then Invalidate()
        End Sub

        Private Sub ThemedGroupBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ParentChanged
            If IsHandleCreated Then Invalidate()
        End Sub

        Private Sub ThemedGroupBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
            If IsHandleCreated Then Invalidate()
        End Sub

        Private Sub ThemedGroupBox_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
            If IsHandleCreated Then Invalidate()
        End Sub

        Private Sub ThemedGroupBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
            If IsHandleCreated Then Invalidate()
        End Sub
#End Region

#Region "   Interfaces   "
        <Browsable(True)> _
        Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
            Get
                Return _LocalizationKey
            End Get
            Set(ByVal Value As String)
                ' At runtime a new key is applied at once through the localization service. Any
                ' failure is ignored and the key stays stored.
                _LocalizationKey = Value

                Try
                    If DesignMode = False Then
                        Localization.SetLocalizationOnControl(Me)
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property

        <Browsable(True)> _
        Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
            Get
                Return _PropertyToLocalize
            End Get
            Set(ByVal Value As String)
                _PropertyToLocalize = Value
            End Set
        End Property

        ''' <summary>
        ''' Always False; the only localizable value is the one SetLocalization accepts.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Accepts only the exact, case-sensitive name "Title" and returns False for any other
        ''' name. Assigning through the Title property rather than the field keeps the rule that
        ''' stores Nothing as an empty string and triggers a repaint.
        ''' </summary>
        Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
            Dim WasLocalized As Boolean = False

            If PropertyName.Equals("Title") Then
                WasLocalized = True
                Title = LocalizedText
            End If

            Return WasLocalized
        End Function

        Public Sub ForceRedraw()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Always reports 0, and assignments are discarded.
        ''' </summary>
        Protected Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return 0
            End Get
            Set( _
             ByVal value As Integer)

            End Set
        End Property

        ''' <summary>
        ''' Applies localization to this control through the same service the LocalizationKey setter
        ''' uses.
        ''' </summary>
        Protected Overridable Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            VelmeNex.StrataFrame.UI.Localization.SetLocalizationOnControl(Me)
        End Sub

        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

        Protected Overridable Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
#End Region

#Region "   Theme Changed Admin"
        ''' <summary>
        ''' The passed properties are not read. The next paint rereads
        ''' ApplicationTheme.ThemeProperties through SetThemeProperties.
        ''' </summary>
        Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            RedrawControl(True)
        End Sub
#End Region
    End Class

End Namespace
