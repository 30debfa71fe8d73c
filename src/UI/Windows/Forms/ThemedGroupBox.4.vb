' Draws a group-box style container whose body, border and title are painted entirely in code,
' using either its own appearance properties or the application theme. Painting starts in
' OnPaintBackground, which renders the background into a cached bitmap when the background is
' transparent. OnStrataPaint then hands the Graphics to DrawControl, which first calls
' SetThemeProperties. That method copies every design value into a parallel set of _Draw fields
' and overwrites them from the theme as the support mode allows. DrawBackgroundAndBorder then
' fills and outlines the body, and DrawTitle or DrawHeadingTitle places the text according to the
' title style. Property setters, move, size and visibility events and theme changes only
' invalidate, so each visual change appears on the next full repaint.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Security
Imports System.Windows.Forms.VisualStyles
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms
''' <summary>
''' Keeps two copies of each appearance setting. The fields behind the public properties are what
''' the designer serializes, and the _Draw fields are rebuilt on every paint and read by the drawing
''' methods. The Padding shown to the designer is only the user's extra space; the padding actually
''' applied to child layout is computed once in the Load handler from the border width and the title
''' height.
''' </summary>
<Designer("VelmeNex.StrataFrame.Extensibility.ThemedGroupBoxDesigner, VelmeNex StrataFrame Extensibility, Version=1.6.0.0, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), ToolboxBitmap(GetType(IconFinder), "ThemedGroupBox.bmp"), ToolboxItem(True)> Public Class ThemedGroupBox
    Inherits StrataUserControlBase
    Implements ILocalizable
    Implements IInitOnFormLoad
    Implements System.ComponentModel.ISupportInitialize

#Region " Instance Variables"

    'Flags
    Private _AllowPaint As Boolean = True
    Private _Loaded As Boolean = False
    ''' <summary>
    ''' Read once when the instance is created: true when the current visual-style color scheme name
    ''' contains "Aero". UpdateColorsForVista does nothing unless this is set.
    ''' </summary>
    Private _isVista As Boolean = VisualStyleInformation.ColorScheme.IndexOf("Aero") > -1

    'Drawing variables
    Private _Background As Bitmap
    ''' <summary>
    ''' Diameter, in pixels, of every rounded-corner arc. Half of it (5) is the corner inset used by
    ''' the border paths and the sideways shift that lines the title up with its tab.
    ''' </summary>
    Private _CornerCurve As Integer = 10
#End Region


#Region " Public Properties"
    ''' <summary>
    ''' DrawControl clears to this color when no background bitmap is drawn, and DrawTitle uses it
    ''' to blank the title patch when the bitmap is missing. Any theme support other than
    ''' FrameworkOnly replaces it with the theme's solid background.
    ''' </summary>
    Private _BaseBackgroundColor As Color = SystemColors.Control
    <Category("StrataFrame: Appearance"), Description("The background color of the control.  This is only used when TransparentBackground is set to False."), DefaultValue(GetType(Color), "Control")> _
    Public Property BaseBackgroundColor() As Color
        Get
            Return _BaseBackgroundColor
        End Get
        Set(ByVal Value As Color)
            _BaseBackgroundColor = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, OnPaintBackground captures the background into a bitmap that DrawControl paints
    ''' first. When False, OnPaintBackground paints nothing and DrawControl clears the whole control
    ''' to the base color.
    ''' </summary>
    Private _TransparentBackground As Boolean = True
    <Category("StrataFrame: Appearance"), Description("Determines if the background of the group box is transparent showing through to the parent control on non-filled in areas."), DefaultValue(True)> _
    Public Property TransparentBackground() As Boolean
        Get
            Return _TransparentBackground
        End Get
        Set(ByVal Value As Boolean)
            _TransparentBackground = Value
        End Set
    End Property

    ''' <summary>
    ''' FrameworkOnly keeps the control's own values. UseExtendedTheme, the default, takes the
    ''' colors and also the border, corner, fill, opacity, gradient direction and title layout from
    ''' the theme. Any other value takes only the theme colors. The Windows application theme is
    ''' handled like FrameworkOnly whatever this is set to.
    ''' </summary>
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.UseExtendedTheme
    <Category("StrataFrame: Application Theme"), Description("Determines how the control will support the application theme.")> _
    Public Overridable Property ThemeSupport() As ApplicationThemeSupport
        Get
            Return _ThemeSupport
        End Get
        Set(ByVal Value As ApplicationThemeSupport)
            _ThemeSupport = Value
            RedrawControl(True)
        End Set
    End Property

    Private _DrawBorder As Boolean = True
    <Category("StrataFrame: Appearance"), Description("Determines if a border will be drawn around the edge of the control."), DefaultValue(True)> _
    Public Property DrawBorder() As Boolean
        Get
            Return _DrawBorder
        End Get
        Set(ByVal Value As Boolean)
            _DrawBorder = Value
            RedrawControl(True)
        End Set
    End Property

    Private _ParentContainer As IContainerControl
    Public Property ParentContainer() As IContainerControl
        Get
            ' Only in the designer, and only while nothing is stored, the getter tries to resolve
            ' the container from the designer host. The root component is used when it implements
            ' IContainerControl and is not this control itself. In every other case, and if any
            ' step throws, the result stays Nothing and the lookup runs again on the next read.
            If _ParentContainer Is Nothing AndAlso DesignMode Then
                Try
                    Dim designerHost As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

                    If Not designerHost Is Nothing Then
                        Dim baseTypes As Type() = designerHost.RootComponent.GetType().GetInterfaces()

                        ' Both branches that produce Nothing cover the cases where the root is not
                        ' a container control, or where the root is this group box because it is
                        ' itself being designed.
                        If Array.IndexOf(baseTypes, GetType(IContainerControl)) <= -1 AndAlso designerHost.RootComponent IsNot Me Then
                            _ParentContainer = Nothing
                        Else
                            If designerHost.RootComponent Is Me Then
                                _ParentContainer = Nothing
                            Else
                                _ParentContainer = DirectCast(designerHost.RootComponent, IContainerControl)
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If

            Return _ParentContainer
        End Get
        Set(ByVal value As IContainerControl)
            _ParentContainer = value
        End Set
    End Property

    Private _SpecialEffect As ApplicationThemeEffects
    ''' <summary>
    ''' Consulted only by RenderEffects, which runs only for the HeadingInGroupBox style. It applies
    ''' only when the effective support is not UseExtendedTheme; otherwise the theme's group effect
    ''' is used.
    ''' </summary>
    <Category("StrataFrame: Title"), Description("The type of special effect that will be applied to the title area.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
    Public Property SpecialEffect() As ApplicationThemeEffects
        Get
            Return _SpecialEffect
        End Get
        Set(ByVal Value As ApplicationThemeEffects)
            _SpecialEffect = Value
            RedrawControl(True)
        End Set
    End Property

    Private _TitleHeadingGradientEnd As Color = SystemColors.Highlight
    <Category("StrataFrame: Title"), Description("The ending gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
    Public Property TitleHeadingGradientEnd() As Color
        Get
            Return _TitleHeadingGradientEnd
        End Get
        Set(ByVal Value As Color)
            _TitleHeadingGradientEnd = Value
            RedrawControl(True)
        End Set
    End Property

    Private _TitleHeadingGradientBegin As Color = SystemColors.Highlight
    <Category("StrataFrame: Title"), Description("The beginning gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
    Public Property TitleHeadingGradientBegin() As Color
        Get
            Return _TitleHeadingGradientBegin
        End Get
        Set(ByVal Value As Color)
            _TitleHeadingGradientBegin = Value
            RedrawControl(True)
        End Set
    End Property

    Private _TitleHeadingGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal
    <Category("StrataFrame: Title"), Description("The direction the gradient will flow in the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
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
    ''' The value 20 doubles as a marker. Under UseExtendedTheme, SetThemeProperties replaces the
    ''' height with the theme's title height only while it is still 20, so any other height set here
    ''' survives theming.
    ''' </summary>
    Private _TitleHeight As Integer = 20
    <Category("StrataFrame: Title"), Description("The height of the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox."), DefaultValue(20)> _
    Public Property TitleHeight() As Integer
        Get
            Return _TitleHeight
        End Get
        Set(ByVal Value As Integer)
            _TitleHeight = Value
            RedrawControl(True)
        End Set
    End Property

    Private _TitleShadow As Boolean = True
    <Category("StrataFrame: Title"), Description("Determines if a shadow will be placed behind the title."), DefaultValue(True)> _
    Public Property TitleShadow() As Boolean
        Get
            Return _TitleShadow
        End Get
        Set(ByVal Value As Boolean)
            _TitleShadow = Value
            RedrawControl(True)
        End Set
    End Property

    Private _TitleYOffset As Integer = 0
    <Category("StrataFrame: Title"), Description("The Y offset of the title text in pixels."), DefaultValue(0)> _
    Public Property TitleYOffset() As Integer
        Get
            Return _TitleYOffset
        End Get
        Set(ByVal Value As Integer)
            _TitleYOffset = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Becomes the alpha of both body gradient colors in DrawBackgroundAndBorder, so it fades only
    ''' the body fill, not the border or the title. Color.FromArgb accepts alpha values from 0
    ''' through 255.
    ''' </summary>
    Private _BackgroundOpacity As Integer = 255
    <Category("StrataFrame: Appearance"), Description("The alpha channel that will be used when rendering the background area.  The valid values are 0-255 with 0 being completely transparent."), DefaultValue(255)> _
    Public Property BackgroundOpacity() As Integer
        Get
            Return _BackgroundOpacity
        End Get
        Set(ByVal Value As Integer)
            _BackgroundOpacity = Value
            RedrawControl(True)
        End Set
    End Property

    Private _TitleStyle As ThemedGroupBoxTitleType = ThemedGroupBoxTitleType.StandardGroupBox
    <Category("StrataFrame: Title"), Description("Determines how the title will be drawn and placed within the group box.")> _
    Public Property TitleStyle() As ThemedGroupBoxTitleType
        Get
            Return _TitleStyle
        End Get
        Set(ByVal Value As ThemedGroupBoxTitleType)
            _TitleStyle = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' For StandardGroupBox this is the distance of the title tab from the rounded corner, and the
    ''' text is centered in the tab. For the other styles it is the text's own x position.
    ''' </summary>
    Private _TitleXOffset As Integer = 10
    <Category("StrataFrame: Title"), Description("The X offset of the title text in pixels."), DefaultValue(10)> _
    Public Property TitleXOffset() As Integer
        Get
            Return _TitleXOffset
        End Get
        Set(ByVal Value As Integer)
            _TitleXOffset = Value
            RedrawControl(True)
        End Set
    End Property

    Private _FillBody As Boolean = True
    <Category("StrataFrame: Appearance"), Description("Determines if the body of the control will be filled with a solid color or gradient.  When False, the body will be transparent."), DefaultValue(True)> _
    Public Property FillBody() As Boolean
        Get
            Return _FillBody
        End Get
        Set(ByVal Value As Boolean)
            _FillBody = Value
            RedrawControl(True)
        End Set
    End Property

    Private _GradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
    <Category("StrataFrame: Appearance"), Description("The direction the gradient will flow on the background.")> _
    Public Property GradientDirection() As LinearGradientMode
        Get
            Return _GradientDirection
        End Get
        Set(ByVal Value As LinearGradientMode)
            _GradientDirection = Value
        End Set
    End Property

    Private _BorderColor As Color = SystemColors.Highlight
    <Category("StrataFrame: Appearance"), Description("The color of the border drawn around the body of the control.")> _
    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal Value As Color)
            _BorderColor = Value
            RedrawControl(True)
        End Set
    End Property

    Private _BorderWidth As Integer = 1
    <Category("StrataFrame: Appearance"), Description("The width of the border drawn around the body of the control. Valid width range is 1-2."), DefaultValue(1)> _
    Public Property BorderWidth() As Integer
        Get
            Return _BorderWidth
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 1 to 2 are dropped without an error and the previous width stays; for
            ' example, setting 3 while the width is 1 leaves 1.
            If Value < 1 OrElse Value > 2 Then Exit Property

            _BorderWidth = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' ShouldSerializeTitleFont and ResetTitleFont each build an equal font to compare with or
    ''' restore, so all three must name the same family, size, style and unit.
    ''' </summary>
    Private _TitleFont As Font = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
    <Category("StrataFrame: Appearance"), Description("The font used for the title text.")> _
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
    ''' Exposes the fixed corner curve read-only and hidden from the property grid; there is no
    ''' setter.
    ''' </summary>
    <Category("StrataFrame: Appearance"), Browsable(False), Description("The amount of curve that will be applied to the rounded corners.  This is only implemented when the BorderStyle property is set to Rounded."), DefaultValue(10)> _
    Public ReadOnly Property CornerCurve() As Integer
        Get
            Return _CornerCurve
        End Get
    End Property

    Private _GradientEnd As Color = Color.FromArgb(187, 219, 251)
    <Category("StrataFrame: Appearance"), Description("The ending gradient color used when rendering the background.")> _
    Public Property GradientEnd() As Color
        Get
            Return _GradientEnd
        End Get
        Set(ByVal Value As Color)
            _GradientEnd = Value
            RedrawControl(True)
        End Set
    End Property

    Private _GradientBegin As Color = SystemColors.InactiveCaptionText
    <Category("StrataFrame: Appearance"), Description("The beginning gradient color used when rendering the background.")> _
    Public Property GradientBegin() As Color
        Get
            Return _GradientBegin
        End Get
        Set(ByVal Value As Color)
            _GradientBegin = Value
            RedrawControl(True)
        End Set
    End Property

    Private _CornerStyle As ThemedGroupBoxCornerType = ThemedGroupBoxCornerType.Soft
    <Category("StrataFrame: Appearance"), Description("The style of border that will be applied to the control.")> _
    Public Property CornerStyle() As ThemedGroupBoxCornerType
        Get
            Return _CornerStyle
        End Get
        Set(ByVal Value As ThemedGroupBoxCornerType)
            _CornerStyle = Value
            RedrawControl(True)
        End Set
    End Property

    Private _TitleTextColor As Color = SystemColors.ControlText
    <Category("StrataFrame: Title"), Description("")> _
    Public Property TitleTextColor() As Color
        Get
            Return _TitleTextColor
        End Get
        Set(ByVal Value As Color)
            _TitleTextColor = Value
            RedrawControl(True)
        End Set
    End Property

    Private _Title As String = "Group Box"
    <Category("StrataFrame: Title"), Description("The title text of the group box."), DefaultValue("Group Box")> _
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            ' Nothing is stored as an empty string, so the drawing and padding code can read
            ' _Title.Length without a null check. An empty title makes the body use the full
            ' client area with no tab.
            If String.IsNullOrEmpty(Value) Then Value = String.Empty

            _Title = Value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base Padding. The value kept here is extra space that the Load handler adds on
    ''' top of the computed border and title padding, and that handler is where MyBase.Padding is
    ''' assigned. A later change here only repaints; child layout keeps the padding computed at
    ''' Load.
    ''' </summary>
    Private _Padding As Padding
    <DesignOnly(True)> _
    Public Overloads Property Padding() As Padding
        Get
            Return _Padding
        End Get
        Set(ByVal value As Padding)
            _Padding = value
            RedrawControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Always reports Transparent, ignores assignments, and is hidden from the designer and its
    ''' serialization. Body colors therefore come only from the gradient, base background and theme
    ''' properties.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>Public Overrides Property BackColor As System.Drawing.Color
        Get
            Return Color.Transparent
        End Get
        Set(value As System.Drawing.Color)
            'do nothing
        End Set
    End Property
#End Region

#Region " Protected Methods"
    ''' <summary>
    ''' Instead of painting the background onto the screen, renders whatever the base class paints
    ''' as background into the _Background bitmap, sized to the control. DrawControl and DrawTitle
    ''' then copy from that bitmap wherever the body or the title patch is not filled.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Without a handle, or with a non-transparent background, nothing is painted here;
        ' DrawControl then clears to the base color instead.
        If Not IsHandleCreated OrElse _TransparentBackground = False Then Exit Sub

        Try
            Try
                ' The previous frame's bitmap is released first. Any failure while disposing is
                ' ignored, and the field is cleared either way.
                If _Background IsNot Nothing Then _Background.Dispose()
            Catch ex As Exception

            Finally
                _Background = Nothing
            End Try

            ' A new bitmap on every paint keeps it the current size. An exception here, such as
            ' Bitmap rejecting a zero width or height, is swallowed and leaves _Background as
            ' Nothing, which makes DrawControl fall back to clearing.
            _Background = New Bitmap(Me.Width, Me.Height)
            Dim dc As Graphics = Graphics.FromImage(_Background)
            ' The base painting is redirected into the bitmap by giving it a PaintEventArgs that
            ' wraps the bitmap's Graphics but keeps the original clip rectangle.
            Dim pArgs As New PaintEventArgs(dc, e.ClipRectangle)
            MyBase.OnPaintBackground(pArgs)

            dc.Dispose()
            pArgs.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Painting is skipped between BeginUpdate and EndUpdate and before the window handle exists.
    ''' </summary>
    Protected Overrides Sub OnStrataPaint(ByVal e As PaintEventArgs)
        If _AllowPaint = False Then Exit Sub
        If Not Me.IsHandleCreated Then Exit Sub

        DrawControl(e.Graphics)
    End Sub

    ''' <summary>
    ''' The ShouldSerialize and Reset methods below are found by name through designer reflection
    ''' and are used where no DefaultValue attribute applies. Each Reset restores exactly the value
    ''' its ShouldSerialize compares against and then invalidates. Here the effect is written only
    ''' when it differs from the enum's zero value.
    ''' </summary>
    Private Function ShouldSerializeSpecialEffect() As Boolean
        Return _SpecialEffect <> Nothing
    End Function

    Private Sub ResetSpecialEffect()
        _SpecialEffect = Nothing
        Invalidate()
    End Sub

    Private Function ShouldSerializeThemeSupport() As Boolean
        Return _ThemeSupport <> ApplicationThemeSupport.UseExtendedTheme
    End Function

    Private Sub ResetThemeSupport()
        _ThemeSupport = ApplicationThemeSupport.UseExtendedTheme
        Invalidate()
    End Sub

    ''' <summary>
    ''' Only a padding with a nonzero side is written to the designer code.
    ''' </summary>
    Private Function ShouldSerializePadding() As Boolean
        Return Not _Padding.Equals(New Padding(0))
    End Function

    ''' <summary>
    ''' Font.Equals compares family, size, style and unit, so a newly built font with the same
    ''' settings counts as the default.
    ''' </summary>
    Private Function ShouldSerializeTitleFont() As Boolean
        Return Not _TitleFont.Equals(New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel))
    End Function

    Private Sub ResetTitleFont()
        _TitleFont = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
        Invalidate()
    End Sub

    Private Function ShouldSerializeTitleHeadingGradientEnd() As Boolean
        Return _TitleHeadingGradientEnd <> SystemColors.Highlight
    End Function

    Private Sub ResetTitleHeadingGradientEnd()
        _TitleHeadingGradientEnd = SystemColors.Highlight
        Invalidate()
    End Sub

    Private Function ShouldSerializeTitleHeadingGradientBegin() As Boolean
        Return _TitleHeadingGradientBegin <> SystemColors.Highlight
    End Function

    Private Sub ResetTitleHeadingGradientBegin()
        _TitleHeadingGradientBegin = SystemColors.Highlight
        Invalidate()
    End Sub

    Private Function ShouldSerializeTitleHeadingGradientDirection() As Boolean
        Return _TitleHeadingGradientDirection <> LinearGradientMode.Horizontal
    End Function

    Private Sub ResetTitleHeadingGradientDirection()
        _TitleHeadingGradientDirection = LinearGradientMode.Horizontal
        Invalidate()
    End Sub

    Private Function ShouldSerializeTitleStyle() As Boolean
        Return _TitleStyle <> ThemedGroupBoxTitleType.StandardGroupBox
    End Function

    Private Sub ResetTitleStyle()
        _TitleStyle = ThemedGroupBoxTitleType.StandardGroupBox
        Invalidate()
    End Sub

    Private Function ShouldSerializeTitleTextColor() As Boolean
        Return _TitleTextColor <> SystemColors.ControlText
    End Function

    Private Sub ResetTitleTextColor()
        _TitleTextColor = SystemColors.ControlText
        Invalidate()
    End Sub

    Private Function ShouldSerializeGradientBegin() As Boolean
        Return _GradientBegin <> SystemColors.InactiveCaptionText
    End Function

    Private Sub ResetGradientBegin()
        _GradientBegin = SystemColors.InactiveCaptionText
        Invalidate()
    End Sub

    Private Function ShouldSerializeGradientEnd() As Boolean
        Return _GradientEnd <> SystemColors.GradientInactiveCaption
    End Function

    Private Sub ResetGradientEnd()
        _GradientEnd = SystemColors.GradientInactiveCaption
        Invalidate()
    End Sub

    Private Function ShouldSerializeBorderColor() As Boolean
        Return _BorderColor <> SystemColors.Highlight
    End Function

    Private Sub ResetBorderColor()
        _BorderColor = SystemColors.Highlight
        Invalidate()
    End Sub

    Private Function ShouldSerializeCornerStyle() As Boolean
        Return _CornerStyle <> ThemedGroupBoxCornerType.Soft
    End Function

    Private Sub ResetCornerStyle()
        _CornerStyle = ThemedGroupBoxCornerType.Soft
        Invalidate()
    End Sub

    Private Function ShouldSerializeGradientDirection() As Boolean
        Return _GradientDirection <> LinearGradientMode.ForwardDiagonal
    End Function

    Private Sub ResetGradientDirection()
        _GradientDirection = LinearGradientMode.ForwardDiagonal
        Invalidate()
    End Sub

#Region " Theme Properties"
    ''' <summary>
    ''' These are the values the drawing methods actually read. SetThemeProperties rebuilds all of
    ''' them at the start of every DrawControl call, so a value written to them elsewhere lasts only
    ''' until the next paint.
    ''' </summary>
    Private _DrawGradientBegin As Color
    Private _DrawGradientEnd As Color
    Private _DrawTitleHeadingGradientBegin As Color
    Private _DrawTitleHeadingGradientEnd As Color
    Private _DrawBaseBackgroundColor As Color
    Private _DrawTitleTextColor As Color
    Private _DrawBorderColor As Color
    Private _DrawBorderWidth As Integer
    Private _DrawCornerStyle As ThemedGroupBoxCornerType
    Private _DrawDrawBorder As Boolean
    Private _DrawFillBody As Boolean
    Private _DrawGradientDirection As LinearGradientMode
    Private _DrawTitleFont As Font
    Private _DrawTitleHeadingGradientDirection As LinearGradientMode
    Private _DrawTitleHeight As Integer
    Private _DrawTitleShadow As Boolean
    Private _DrawTitleStyle As ThemedGroupBoxTitleType
    Private _DrawTitleXOffset As Integer
    Private _DrawTitleYOffset As Integer
    Private _DrawBackgroundOpacity As Integer
#End Region

    ''' <summary>
    ''' Copies each design value into its _Draw counterpart so that SetThemeProperties only has to
    ''' overwrite what the theme controls. The design fields are never changed by theming, so the
    ''' serialized values stay independent of the active theme.
    ''' </summary>
    Private Sub SetDrawingProperties()
        _DrawGradientBegin = _GradientBegin
        _DrawGradientEnd = _GradientEnd
        _DrawTitleHeadingGradientBegin = _TitleHeadingGradientBegin
        _DrawTitleHeadingGradientEnd = _TitleHeadingGradientEnd
        _DrawBaseBackgroundColor = _BaseBackgroundColor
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
    End Sub

    ''' <summary>
    ''' Called once per paint from DrawControl. It runs in two steps: first a full copy of the
    ''' design values, then theme overrides that grow with the support level.
    ''' </summary>
    Private Sub SetThemeProperties()
        SetDrawingProperties()

        'Set the proper properties
        If _ThemeSupport = ApplicationThemeSupport.FrameworkOnly OrElse ApplicationTheme.Theme = ApplicationThemeName.Windows Then
            ' With FrameworkOnly support or the Windows application theme, the design values stand
            ' except for the Aero gradient adjustment.
            UpdateColorsForVista()
        Else
            ' Every other support level takes the theme's body, heading, border and solid
            ' background colors.
            _DrawGradientBegin = ApplicationTheme.ThemeProperties.BodyGradientBegin
            _DrawGradientEnd = ApplicationTheme.ThemeProperties.BodyGradientEnd
            _DrawTitleHeadingGradientBegin = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientBegin
            _DrawTitleHeadingGradientEnd = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientEnd
            _DrawBorderColor = ApplicationTheme.ThemeProperties.BorderColor
            _DrawBaseBackgroundColor = ApplicationTheme.ThemeProperties.SolidBackground

            ' The text color depends on the design-time TitleStyle. The three styles without a
            ' filled heading use the tabbed title color, and any other style uses the heading text
            ' color.
            If _TitleStyle = ThemedGroupBoxTitleType.StandardGroupBox OrElse _TitleStyle = ThemedGroupBoxTitleType.None OrElse _
                _TitleStyle = ThemedGroupBoxTitleType.TitleOnTopBorder Then
                _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTabbedTitleTextColor
            Else
                _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTitleTextColor
            End If

            ' Extended support also takes the layout from the theme, including the title style
            ' itself, so the drawn style can differ from TitleStyle. The text color is then set to
            ' the heading color whatever the style.
            If _ThemeSupport = ApplicationThemeSupport.UseExtendedTheme Then
                _DrawBorderWidth = ApplicationTheme.ThemeProperties.GroupBorderWidth
                _DrawCornerStyle = ApplicationTheme.ThemeProperties.GroupCornerStyle
                _DrawDrawBorder = ApplicationTheme.ThemeProperties.GroupDrawBorder
                _DrawFillBody = ApplicationTheme.ThemeProperties.GroupFillBody
                _DrawBackgroundOpacity = ApplicationTheme.ThemeProperties.GroupBackgroundOpacity
                _DrawGradientDirection = ApplicationTheme.ThemeProperties.BodyGradientDirection
                _DrawTitleHeadingGradientDirection = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientDirection

                ' Only the untouched default height of 20 is replaced, so a height chosen in the
                ' designer is kept.
                If _TitleHeight = 20 Then
                    _DrawTitleHeight = ApplicationTheme.ThemeProperties.GroupTitleHeight
                End If

                _DrawTitleShadow = ApplicationTheme.ThemeProperties.GroupTitleShadow
                _DrawTitleStyle = ApplicationTheme.ThemeProperties.GroupTitleStyle

                _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTitleTextColor
                _DrawTitleXOffset = ApplicationTheme.ThemeProperties.GroupTitleXOffset
                _DrawTitleYOffset = ApplicationTheme.ThemeProperties.GroupTitleYOffset
            End If

            ' The Royale themes also get the Aero gradient adjustment. It runs after the theme
            ' colors are set, so it can replace the theme's gradient start.
            If ApplicationTheme.Theme = ApplicationThemeName.Royale OrElse ApplicationTheme.Theme = ApplicationThemeName.RoyaleBySleek Then UpdateColorsForVista()
        End If
    End Sub

    Private Function AdjustPadding() As Padding
        Return New Padding
    End Function

    ''' <summary>
    ''' Suppresses OnStrataPaint until EndUpdate. The single flag does not count nesting, so one
    ''' EndUpdate re-enables painting after any number of BeginUpdate calls.
    ''' </summary>
    Public Sub BeginUpdate()
        _AllowPaint = False
    End Sub

    ''' <summary>
    ''' Re-enables painting and queues one repaint so that changes made while painting was suspended
    ''' appear.
    ''' </summary>
    Public Sub EndUpdate()
        _AllowPaint = True
        If IsHandleCreated Then Invalidate()
    End Sub

    ''' <summary>
    ''' Most appearance setters and theme changes come through here. Without a handle there is
    ''' nothing to invalidate yet, and the first paint reads the current values anyway.
    ''' </summary>
    Private Sub RedrawControl(ByVal ForceRedrawAtRuntme As Boolean)
        If IsHandleCreated = False Then Exit Sub

        Invalidate()
    End Sub

#End Region

#Region " Theme Drawing Methods"
    Private Sub DrawControl(ByVal dc As Graphics)
        ' A zero or negative size is skipped. A width or height of exactly 1 is still drawn, and
        ' DrawBackgroundAndBorder handles that case.
        If Height <= 0 OrElse Width <= 0 Then Exit Sub

        ' Theme values are resolved on every paint rather than cached, so a theme change needs
        ' only an Invalidate to show.
        SetThemeProperties()

        'Draw background
        dc.SmoothingMode = SmoothingMode.AntiAlias
        dc.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit

        ' The bitmap captured in OnPaintBackground shows through wherever the body is not filled;
        ' without it the control starts from the solid base color.
        If _TransparentBackground = True AndAlso _Background IsNot Nothing Then
            dc.DrawImage(_Background, 0, 0, Me.Width, Me.Height)
        Else
            dc.Clear(_DrawBaseBackgroundColor)
        End If

        DrawBackgroundAndBorder(dc)

        ' HeadingInGroupBox has already been drawn inside DrawBackgroundAndBorder. None is drawn
        ' the same way as TitleOnTopBorder, with the text laid over a patch of background.
        Select Case _DrawTitleStyle
            Case ThemedGroupBoxTitleType.None, ThemedGroupBoxTitleType.TitleOnTopBorder
                DrawTitle(dc, True, dc.MeasureString(_Title, _DrawTitleFont))
            Case ThemedGroupBoxTitleType.HeadingInGroupBox
                'nothing is done in this case
            Case ThemedGroupBoxTitleType.StandardGroupBox
                DrawTitle(dc, False, dc.MeasureString(_Title, _DrawTitleFont))
        End Select
    End Sub

    Private Sub DrawTitle(ByVal DrawObj As Graphics, ByVal DrawTitleBackdrop As Boolean, ByVal TitleSize As SizeF)

        Dim TitleTextBrush As New SolidBrush(_DrawTitleTextColor)
        Dim XOffset As Integer = _DrawTitleXOffset
        ' VB rounds these divisions to the nearest integer, with halves going to the even number:
        ' a curve of 10 gives 5, a text height of 14 gives 7, and a height of 15 gives 8.
        Dim CornerOffset As Integer = _CornerCurve / 2
        Dim TitleOffset As Integer = TitleSize.Height / 2
        Dim TitleAdditionalWidth As Integer = 0
        Dim TitleRight As Integer
        Dim TitleBackdrop As Rectangle
        Dim ShadowBrush As SolidBrush
        ' The shadow alpha is 100 under the "Metallic" visual-style color scheme and 50 otherwise.
        If VisualStyleInformation.ColorScheme.Equals("Metallic") Then
            ShadowBrush = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
        Else
            ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
        End If

        ' For the border-line styles, a rectangle behind the text is repainted from the captured
        ' background or the base color, so the border line does not run through the letters. Bold
        ' text adds 5 pixels of width, and the rectangle starts 2 pixels left of the text and is
        ' clipped to the control. For example, bold text 60 wide at x offset 10 gives x = 8 and
        ' width 65, which is cut to 42 in a control 50 wide.
        If DrawTitleBackdrop = True Then
            If _DrawTitleFont.Bold Then TitleAdditionalWidth = 5

            Dim backDrop As New RectangleF(_DrawTitleXOffset - 2, _DrawTitleYOffset, TitleSize.Width + TitleAdditionalWidth, TitleSize.Height)
            If _DrawTitleXOffset - 2 + backDrop.Width > Width Then backDrop.Width = Width - (_DrawTitleXOffset - 2)
            If _DrawTitleYOffset + backDrop.Height > Height Then backDrop.Height = Height - _DrawTitleYOffset

            If _Background IsNot Nothing Then
                DrawObj.DrawImage(_Background, _DrawTitleXOffset - 2, _DrawTitleYOffset, New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, backDrop.Width, backDrop.Height), GraphicsUnit.Pixel)
            ElseIf _Background Is Nothing Then
                ' Without a captured bitmap, the patch is blanked by clipping to it and clearing,
                ' then the clip is widened back to the client area.
                DrawObj.SetClip(New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, backDrop.Width, backDrop.Height))
                DrawObj.Clear(_DrawBaseBackgroundColor)
                DrawObj.SetClip(ClientRectangle)
            End If
        End If

        ' For StandardGroupBox the text is centered in the tab that the border paths cut at the
        ' top; TitleRight starts at 0 here. With x offset 10, curve 10 and text 60 by 14, XOffset
        ' becomes 15, TitleRight becomes 5+10+14+60 = 89, and the tab width is 74. The text then
        ' lands at (74−60)/2 + 15 − 1 = 21, inside the tab that GetTabbedBorderPath draws from 15
        ' to 89.
        If DrawTitleBackdrop = False Then
            XOffset += CornerOffset
            TitleRight += CInt(CornerOffset + _DrawTitleXOffset + (TitleOffset * 2) + TitleSize.Width)
            TitleBackdrop = New Rectangle(XOffset, 0, TitleRight - XOffset, TitleSize.Height)
            XOffset = (TitleBackdrop.Width - TitleSize.Width) / 2
            XOffset += TitleBackdrop.Left - 1
        End If

        ' The shadow is the same text one pixel right and down, drawn first so the real text
        ' covers it.
        If _DrawTitleShadow Then
            DrawObj.DrawString(_Title, _DrawTitleFont, ShadowBrush, XOffset + 1, _DrawTitleYOffset + 1)
        End If

        DrawObj.DrawString(_Title, _DrawTitleFont, TitleTextBrush, XOffset, _DrawTitleYOffset)

        TitleTextBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Fills a band TitleHeight tall across the top with the heading gradient, rounded at the top
    ''' corners for the Soft style. It then draws the text centered vertically in the band, a bottom
    ''' border line, and any special effect on top. DrawBackgroundAndBorder calls it after the body
    ''' fill and before the outer border, so the border is drawn over the band's edges.
    ''' </summary>
    Private Sub DrawHeadingTitle(ByVal DrawObj As Graphics)
        Dim TitleYOffset As Integer
        Dim TitleBackdrop As Rectangle
        Dim TitleTextBrush As SolidBrush
        Dim TitleBackgroundBrush As LinearGradientBrush
        Dim BorderPath As New GraphicsPath(Drawing2D.FillMode.Alternate)
        Dim BorderDrawPen As Pen
        Dim ShadowBrush As SolidBrush
        Dim TitleSize As SizeF

        Dim TitleBackdropBounds As New RectangleF(0, 0, Width, _DrawTitleHeight)

        TitleBackgroundBrush = New LinearGradientBrush(TitleBackdropBounds, _DrawTitleHeadingGradientBegin, _DrawTitleHeadingGradientEnd, _DrawTitleHeadingGradientDirection)

        TitleTextBrush = New SolidBrush(_DrawTitleTextColor)
        BorderDrawPen = New Pen(_DrawBorderColor, _DrawBorderWidth)

        If VisualStyleInformation.ColorScheme.Equals("Metallic") Then
            ShadowBrush = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
        Else
            ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
        End If

        'Setup border and backdrop path information
        TitleBackdrop = New Rectangle(0, 0, Width - 1, _DrawTitleHeight)

        If _DrawCornerStyle = ThemedGroupBoxCornerType.Soft Then
            BorderPath.AddArc(New RectangleF(TitleBackdrop.Left, TitleBackdrop.Top, _CornerCurve, _CornerCurve), 180, 90)
            BorderPath.AddArc(New RectangleF(TitleBackdrop.Width - _CornerCurve, TitleBackdrop.Top, _CornerCurve, _CornerCurve), 270, 90)
            ' The arcs give the two top corners and the rectangle fills from half the curve
            ' downward, so the band's top corners are round and its bottom is square.
            BorderPath.AddRectangle(New RectangleF(TitleBackdrop.Left, _CornerCurve / 2 + TitleBackdrop.Top, TitleBackdrop.Width, TitleBackdrop.Height - (_CornerCurve / 2)))
            BorderPath.CloseAllFigures()
        Else
            BorderPath.AddRectangle(New RectangleF(TitleBackdrop.Left, TitleBackdrop.Top, TitleBackdrop.Width, _DrawTitleHeight))
        End If

        DrawObj.FillPath(TitleBackgroundBrush, BorderPath)
        TitleSize = DrawObj.MeasureString(_Title, _DrawTitleFont)
        ' The text is centered vertically in the band and then shifted by the title Y offset; a
        ' 20-pixel band and 14-pixel text give 3 plus the offset.
        TitleYOffset = (_DrawTitleHeight - TitleSize.Height) / 2
        TitleYOffset += _DrawTitleYOffset

        'draw shadow
        If _DrawTitleShadow Then
            DrawObj.DrawString(_Title, _DrawTitleFont, ShadowBrush, _DrawTitleXOffset + 1, TitleYOffset + 1)
        End If

        DrawObj.DrawString(_Title, _DrawTitleFont, TitleTextBrush, _DrawTitleXOffset, TitleYOffset)

        'draw bottom line of border
        If _DrawDrawBorder Then DrawObj.DrawLine(BorderDrawPen, TitleBackdrop.Left, TitleBackdrop.Bottom, TitleBackdrop.Right, TitleBackdrop.Bottom)

        'Render effect (if any) on title background
        RenderEffects(DrawObj)

        BorderPath.Dispose()
        TitleBackgroundBrush.Dispose()
        TitleTextBrush.Dispose()
        ShadowBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Picks the effect for the heading band. The Windows application theme forces the control's
    ''' own SpecialEffect, extended support uses the theme's group effect, and any effect other than
    ''' Glass or RefractedLight draws nothing.
    ''' </summary>
    Private Sub RenderEffects(ByVal DrawObj As Graphics)
        Dim effect As ApplicationThemeEffects
        Dim support As ApplicationThemeSupport = _ThemeSupport

        If ApplicationTheme.Theme = ApplicationThemeName.Windows Then support = ApplicationThemeSupport.FrameworkOnly

        If support = ApplicationThemeSupport.UseExtendedTheme Then
            effect = ApplicationTheme.ThemeProperties.GroupSpecialEffect
        Else
            effect = _SpecialEffect
        End If

        Select Case effect
            Case ApplicationThemeEffects.Glass : RenderGlass(DrawObj)
            Case ApplicationThemeEffects.RefractedLight : RenderRefractedLight(DrawObj)
        End Select
    End Sub

    ''' <summary>
    ''' Builds two halves of the heading band, the upper half (rounded like the band for Soft
    ''' corners) and the lower half, and hands both to the theme's glass renderer. The image it
    ''' returns is drawn over the band and disposed here. With a 20-pixel band, the upper path
    ''' covers y 0 to 10 and the lower one y 10 to 20.
    ''' </summary>
    Private Sub RenderGlass(ByVal DrawObj As Graphics)
        Dim dPath As New GraphicsPath
        Dim gPath As New GraphicsPath
        Dim TitleBackdrop As New Rectangle(0, 0, Width - 1, _DrawTitleHeight)
        Dim GlassImage As Image

        If _DrawCornerStyle = ThemedGroupBoxCornerType.Soft Then
            dPath.AddArc(New RectangleF(TitleBackdrop.Left, TitleBackdrop.Top, _CornerCurve, _CornerCurve), 180, 90)
            dPath.AddArc(New RectangleF(TitleBackdrop.Width - _CornerCurve, TitleBackdrop.Top, _CornerCurve, _CornerCurve), 270, 90)
            dPath.AddRectangle(New RectangleF(TitleBackdrop.Left, (_CornerCurve / 2) + TitleBackdrop.Top, TitleBackdrop.Width, (TitleBackdrop.Height / 2) - (_CornerCurve / 2)))
            dPath.CloseAllFigures()
        Else
            dPath.AddRectangle(New RectangleF(TitleBackdrop.Left, TitleBackdrop.Top, TitleBackdrop.Width, _DrawTitleHeight / 2))
        End If

        gPath.AddRectangle(New RectangleF(TitleBackdrop.Left, _DrawTitleHeight / 2, TitleBackdrop.Width, _DrawTitleHeight / 2))

        GlassImage = ApplicationTheme.RenderGlassOverlay(TitleBackdrop, dPath, gPath)
        DrawObj.DrawImage(GlassImage, TitleBackdrop)

        GlassImage.Dispose()
        dPath.Dispose()
        gPath.Dispose()
    End Sub

    ''' <summary>
    ''' For Soft corners the single path covers the whole band: the top arcs plus both halves. For
    ''' Square corners it covers only the upper half. The theme renders the overlay from that path,
    ''' and the image is disposed after drawing.
    ''' </summary>
    Private Sub RenderRefractedLight(ByVal DrawObj As Graphics)
        Dim dPath As New GraphicsPath
        Dim TitleBackdrop As New Rectangle(0, 0, Width - 1, _DrawTitleHeight)
        Dim RefractedLightImage As Image

        If _DrawCornerStyle = ThemedGroupBoxCornerType.Soft Then
            dPath.AddArc(New RectangleF(TitleBackdrop.Left, TitleBackdrop.Top, _CornerCurve, _CornerCurve), 180, 90)
            dPath.AddArc(New RectangleF(TitleBackdrop.Width - _CornerCurve, TitleBackdrop.Top, _CornerCurve, _CornerCurve), 270, 90)
            dPath.AddRectangle(New RectangleF(TitleBackdrop.Left, (_CornerCurve / 2) + TitleBackdrop.Top, TitleBackdrop.Width, (TitleBackdrop.Height / 2) - (_CornerCurve / 2)))
            dPath.AddRectangle(New RectangleF(TitleBackdrop.Left, _DrawTitleHeight / 2, TitleBackdrop.Width, _DrawTitleHeight / 2))
            dPath.CloseAllFigures()
        Else
            dPath.AddRectangle(New RectangleF(TitleBackdrop.Left, TitleBackdrop.Top, TitleBackdrop.Width, _DrawTitleHeight / 2))
        End If

        RefractedLightImage = ApplicationTheme.RenderRefractedOverlay(TitleBackdrop, dPath)
        DrawObj.DrawImage(RefractedLightImage, TitleBackdrop)

        RefractedLightImage.Dispose()
        dPath.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the body outline with a raised tab for the title. The tab's corner arcs take their
    ''' size from the backdrop's top (half the title height), so the tab reaches from y 0 down to
    ''' the body's top edge. Continuing the example of a 14-pixel title 60 wide with x offset 10,
    ''' the tab runs from x 15 to 89 and its arcs are 7 pixels across.
    ''' </summary>
    Private Function GetTabbedBorderPath(ByVal BackArea As Rectangle, ByVal TitleSize As SizeF) As GraphicsPath
        Dim BorderPath As New System.Drawing.Drawing2D.GraphicsPath
        Dim XOffset As Integer = _CornerCurve / 2
        Dim YOffset As Integer = BackArea.Top

        BorderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)

        BorderPath.AddLine(BackArea.Left + XOffset, BackArea.Top, BackArea.Left + XOffset + _DrawTitleXOffset, BackArea.Top)
        BorderPath.AddArc(New RectangleF(BackArea.Left + XOffset + _DrawTitleXOffset, 0, YOffset, YOffset), 180, 90)
        BorderPath.AddLine(BackArea.Left + XOffset + _DrawTitleXOffset + YOffset, 0, BackArea.Left + XOffset + _DrawTitleXOffset + YOffset + TitleSize.Width, 0)
        BorderPath.AddArc(New RectangleF(BackArea.Left + XOffset + _DrawTitleXOffset + YOffset + TitleSize.Width, 0, YOffset, YOffset), 270, 90)
        BorderPath.AddLine(BackArea.Left + XOffset + _DrawTitleXOffset + (YOffset * 2) + TitleSize.Width, CInt(YOffset / 2), BackArea.Left + XOffset + _DrawTitleXOffset + (YOffset * 2) + TitleSize.Width, BackArea.Top)

        BorderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)
        ' The middle rectangle and the four corner arcs together make up the rounded body;
        ' CloseAllFigures closes each piece so that FillPath fills them.
        BorderPath.AddRectangle(New RectangleF(BackArea.Left, (_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - ((_CornerCurve / 2) * 2)))

        BorderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)
        BorderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)

        BorderPath.CloseAllFigures()

        Return BorderPath
    End Function

    ''' <summary>
    ''' Builds the same rounded outline as the tabbed path but without the tab, from four corner
    ''' arcs and a rectangle running between the top and bottom arcs. BackArea.Width serves as the
    ''' right edge, which equals Right because each caller passes a rectangle starting at x 0.
    ''' </summary>
    Private Function GetStandardBorderPath(ByVal BackArea As Rectangle) As GraphicsPath
        Dim borderpath As New GraphicsPath

        borderpath.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)
        borderpath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)
        borderpath.AddRectangle(New RectangleF(BackArea.Left, (_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - ((_CornerCurve / 2) * 2)))
        borderpath.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)
        borderpath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)
        borderpath.CloseAllFigures()

        Return borderpath
    End Function

    ''' <summary>
    ''' Fills the body and draws the outline for the current style. The fill path is chosen by
    ''' corner style and by whether a tab is needed, and the heading band, when used, is drawn
    ''' between the fill and the border.
    ''' </summary>
    Private Sub DrawBackgroundAndBorder(ByVal DrawObj As Graphics)
        Dim CornerOffset As Integer
        Dim CutOutOutside As Boolean = False
        Dim TitleBackdrop As Rectangle
        Dim TitleBackgroundBrush As LinearGradientBrush
        Dim BorderPath As New GraphicsPath
        Dim BorderDrawPen As Pen
        Dim TitleSize = DrawObj.MeasureString(_Title, _DrawTitleFont)

        BorderDrawPen = New Pen(_DrawBorderColor, _DrawBorderWidth)

        'Setup border and backdrop path information
        CornerOffset = _CornerCurve / 2

        ' Without a title, or with the heading style, the body takes the whole control less one
        ' pixel, so the right and bottom border lines stay inside the control.
        If _Title.Length = 0 OrElse _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then
            TitleBackdrop = New Rectangle(0, 0, Width - 1, Height - 1)

            ' A control 1 pixel wide or tall would give a zero-sized rectangle, which
            ' LinearGradientBrush rejects, so the zero side is forced to 1.
            If TitleBackdrop.Width = 0 OrElse TitleBackdrop.Height = 0 Then
                If Width = 1 Then
                    TitleBackdrop = New Rectangle(0, 0, 1, Height - 1)
                Else
                    TitleBackdrop = New Rectangle(0, 0, Width - 1, 1)
                End If
            End If
        Else
            ' With a title, the body starts halfway down the text, so the top border line passes
            ' through the middle of the title; a 14-pixel text gives a top of 7.
            TitleBackdrop = New Rectangle(0, CInt(TitleSize.Height / 2), Width - 1, Height - CInt(TitleSize.Height / 2) - 1)

            CutOutOutside = True
        End If

        ' For the standard tab the gradient spans the whole control rather than just the body, so
        ' the tab above the body's top shares the same gradient.
        If CutOutOutside AndAlso _DrawTitleStyle = ThemedGroupBoxTitleType.StandardGroupBox Then
            Dim headtitlebackdrop As New Rectangle(0, 0, Width - 1, Height - 1)
            TitleBackgroundBrush = New LinearGradientBrush(headtitlebackdrop, Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _DrawGradientDirection)
        Else
            TitleBackgroundBrush = New LinearGradientBrush(TitleBackdrop, Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _DrawGradientDirection)
        End If

        Select Case _DrawCornerStyle
            Case ThemedGroupBoxCornerType.Soft
                ' Any style other than StandardGroupBox, or an empty title, gets the plain
                ' outline; only a titled StandardGroupBox gets the tab.
                If Not _DrawTitleStyle = ThemedGroupBoxTitleType.StandardGroupBox OrElse _Title.Length = 0 Then
                    BorderPath = GetStandardBorderPath(TitleBackdrop)
                Else
                    BorderPath = GetTabbedBorderPath(TitleBackdrop, TitleSize)
                End If
            Case ThemedGroupBoxCornerType.Square
                If Not _DrawTitleStyle = ThemedGroupBoxTitleType.StandardGroupBox OrElse _Title.Length = 0 Then
                    BorderPath.AddRectangle(TitleBackdrop)
                Else
                    ' The square tab walks the same shape as straight lines. It goes from the
                    ' body's top-left across to the tab, up to y 0, across the text width plus
                    ' twice the body top, back down, and then around the body.
                    BorderPath.AddLine(New System.Drawing.Point(TitleBackdrop.Left, TitleBackdrop.Top), New System.Drawing.Point(TitleBackdrop.Left + _DrawTitleXOffset + CornerOffset, TitleBackdrop.Top))
                    BorderPath.AddLine(New System.Drawing.Point(TitleBackdrop.Left + _DrawTitleXOffset + CornerOffset, TitleBackdrop.Top), New System.Drawing.Point(TitleBackdrop.Left + _DrawTitleXOffset + CornerOffset, 0))
                    BorderPath.AddLine(New System.Drawing.Point(TitleBackdrop.Left + _DrawTitleXOffset + CornerOffset, 0), New System.Drawing.Point((TitleBackdrop.Left + _DrawTitleXOffset + TitleBackdrop.Top * 2 + CornerOffset + TitleSize.Width), 0))
                    BorderPath.AddLine(New System.Drawing.Point((TitleBackdrop.Left + _DrawTitleXOffset + TitleBackdrop.Top * 2 + CornerOffset + TitleSize.Width), 0), New System.Drawing.Point((TitleBackdrop.Left + _DrawTitleXOffset + TitleBackdrop.Top * 2 + CornerOffset + TitleSize.Width), TitleBackdrop.Top))
                    BorderPath.AddLine(New System.Drawing.Point((TitleBackdrop.Left + _DrawTitleXOffset + TitleBackdrop.Top * 2 + CornerOffset + TitleSize.Width), TitleBackdrop.Top), New System.Drawing.Point(TitleBackdrop.Right, TitleBackdrop.Top))
                    BorderPath.AddLine(New System.Drawing.Point(TitleBackdrop.Right, TitleBackdrop.Top), New System.Drawing.Point(TitleBackdrop.Right, TitleBackdrop.Bottom))
                    BorderPath.AddLine(New System.Drawing.Point(TitleBackdrop.Right, TitleBackdrop.Bottom), New System.Drawing.Point(TitleBackdrop.Left, TitleBackdrop.Bottom))
                    BorderPath.AddLine(New System.Drawing.Point(TitleBackdrop.Left, TitleBackdrop.Bottom), New System.Drawing.Point(TitleBackdrop.Left, TitleBackdrop.Top))
                End If
        End Select

        ' The fill comes before the heading and the border so that both are drawn over it.
        If _DrawFillBody Then DrawObj.FillPath(TitleBackgroundBrush, BorderPath)

        If _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then DrawHeadingTitle(DrawObj)

        If _DrawDrawBorder Then
            ' TitleOnTopBorder draws only the top line; DrawTitle later blanks the patch under the
            ' text.
            If _DrawTitleStyle = ThemedGroupBoxTitleType.TitleOnTopBorder Then
                DrawObj.DrawLine(BorderDrawPen, TitleBackdrop.Left, TitleBackdrop.Top, TitleBackdrop.Right, TitleBackdrop.Top)
            Else
                Select Case _DrawCornerStyle
                    Case ThemedGroupBoxCornerType.Soft
                        ' Soft corners follow the same tab choice as the fill path, but stroked by
                        ' hand through DrawRoundedTabbedBorder or DrawRoundedBorder rather than by
                        ' drawing BorderPath.
                        If _DrawTitleStyle = ThemedGroupBoxTitleType.StandardGroupBox AndAlso TitleSize.Height > 0 Then
                            DrawRoundedTabbedBorder(DrawObj, TitleBackdrop, BorderDrawPen, TitleSize)
                        Else
                            DrawRoundedBorder(DrawObj, TitleBackdrop, BorderDrawPen)
                        End If
                    Case ThemedGroupBoxCornerType.Square
                        ' A control one pixel high or wide gets a single line along its other
                        ' dimension instead of the rectangular path.
                        If Width = 1 OrElse Height = 1 Then
                            If Height = 1 Then
                                DrawObj.DrawLine(BorderDrawPen, TitleBackdrop.Left, TitleBackdrop.Top, TitleBackdrop.Right, TitleBackdrop.Top)
                            Else
                                DrawObj.DrawLine(BorderDrawPen, TitleBackdrop.Left, TitleBackdrop.Top, TitleBackdrop.Left, TitleBackdrop.Bottom)
                            End If
                        Else
                            DrawObj.DrawPath(BorderDrawPen, BorderPath)
                        End If
                End Select
            End If
        End If

        TitleBackgroundBrush.Dispose()
        BorderDrawPen.Dispose()
    End Sub

#End Region

#Region " Theme Drawing Helper Methods"
    ''' <summary>
    ''' Computes the padding applied to child controls: border width plus one on every side, with
    ''' the measured title height added to the top when there is a title. With BorderWidth 1 and a
    ''' 14-pixel title, the result is 2 on the left, right and bottom and 16 on top. It reads the
    ''' design width and font, not the themed ones.
    ''' </summary>
    Private Function GetPadding() As Padding
        Dim defaultPadding As New Padding(_BorderWidth + 1)

        If _Title.Length > 0 Then
            Dim heightAdjust As Integer
            Dim titleSize As System.Drawing.SizeF = CreateGraphics.MeasureString(_Title, _TitleFont)

            heightAdjust = CInt(titleSize.Height)
            defaultPadding.Top += heightAdjust
        Else

        End If

        Return defaultPadding
    End Function

    ''' <summary>
    ''' Draws the rounded outline piece by piece instead of stroking a path. Each straight segment
    ''' stops CornerInset pixels from its corner (curve/2 − 1 = 4), one pixel into the arc, so the
    ''' segments and arcs join without gaps.
    ''' </summary>
    Private Sub DrawRoundedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As System.Drawing.Pen)
        Dim CornerInset As Integer = CInt(_CornerCurve / 2) - 1
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)
        DrawObj.DrawLine(BorderPen, CornerInset, BackArea.Top, BackArea.Width - CornerInset, BackArea.Top)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + CornerInset, BackArea.Width, BackArea.Bottom - CornerInset)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Width - CornerInset, BackArea.Bottom, BackArea.Left + CornerInset, BackArea.Bottom)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - CornerInset, BackArea.Left, BackArea.Top + CornerInset)
    End Sub

    ''' <summary>
    ''' Draws the stroked counterpart of GetTabbedBorderPath from the same offsets. The tab's
    ''' vertical sides run from the body top up to half the tab height, where the tab arcs begin.
    ''' </summary>
    Private Sub DrawRoundedTabbedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As System.Drawing.Pen, ByVal TitleSize As SizeF)
        Dim CornerInset As Integer = CInt(_CornerCurve / 2) - 1
        Dim XOffset As Integer = _CornerCurve / 2
        Dim YOffset As Integer = BackArea.Top

        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Left + XOffset, BackArea.Top, BackArea.Left + XOffset + _DrawTitleXOffset, BackArea.Top)
        DrawObj.DrawLine(BorderPen, BackArea.Left + XOffset + _DrawTitleXOffset, BackArea.Top, BackArea.Left + XOffset + _DrawTitleXOffset, CInt(YOffset / 2) - 1)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + XOffset + _DrawTitleXOffset, 0, YOffset, YOffset), 180, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Left + (XOffset - 1) + _DrawTitleXOffset + CInt(YOffset / 2), 0, BackArea.Left + _DrawTitleXOffset + (YOffset * 2) + 2 + TitleSize.Width, 0)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + XOffset + _DrawTitleXOffset + YOffset + TitleSize.Width, 0, YOffset, YOffset), 270, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Left + XOffset + _DrawTitleXOffset + (YOffset * 2) + TitleSize.Width, CInt(YOffset / 2) - 1, BackArea.Left + XOffset + _DrawTitleXOffset + (YOffset * 2) + TitleSize.Width, BackArea.Top)
        DrawObj.DrawLine(BorderPen, BackArea.Left + XOffset + _DrawTitleXOffset + (YOffset * 2) + TitleSize.Width, BackArea.Top, BackArea.Width - CornerInset, BackArea.Top)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + CornerInset, BackArea.Width, BackArea.Bottom - CornerInset)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Width - CornerInset, BackArea.Bottom, BackArea.Left + CornerInset, BackArea.Bottom)
        DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)
        DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - CornerInset, BackArea.Left, BackArea.Top + CornerInset)
    End Sub

#End Region

#Region " Private Methods"
    ''' <summary>
    ''' Acts only on an Aero color scheme and only while GradientBegin is still at its default. In
    ''' that case the drawn gradient start becomes the system's active-caption gradient color, and a
    ''' user-set GradientBegin is left alone.
    ''' </summary>
    Private Sub UpdateColorsForVista()
        If Not _isVista Then Exit Sub


        If Not ShouldSerializeGradientBegin() Then
            _DrawGradientBegin = SystemColors.GradientActiveCaption
        End If
    End Sub

#Region " Parent Drawing Methods"

    ''' <summary>
    ''' Called from the Load handler to subscribe to the current parent's Move, Resize and
    ''' ParentChanged, so the control repaints when its surroundings change. Both this and
    ''' RemoveParentHandlers act on whatever Parent is at call time, so removal detaches the
    ''' handlers only while the same parent is attached.
    ''' </summary>
    Private Sub AddParentHandlers()
        If Parent Is Nothing Then Exit Sub

        AddHandler Parent.Move, AddressOf ForcedRedraw
        AddHandler Parent.Resize, AddressOf ForcedRedraw
        AddHandler Parent.ParentChanged, AddressOf ForcedRedraw
    End Sub

    Private Sub RemoveParentHandlers()
        If Parent Is Nothing Then Exit Sub

        RemoveHandler Parent.Move, AddressOf ForcedRedraw
        RemoveHandler Parent.Resize, AddressOf ForcedRedraw
        RemoveHandler Parent.ParentChanged, AddressOf ForcedRedraw
    End Sub

    ''' <summary>
    ''' Shares the guard used by RedrawControl: without a handle there is nothing to invalidate.
    ''' </summary>
    Private Sub ForcedRedraw(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsHandleCreated = False Then Exit Sub

        Invalidate()
    End Sub

#End Region

#End Region

#Region " Event Handlers"
    Private Sub ThemedGroupBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim paddingObj As Padding

        ' The computed padding uses the design title font and border width as they stand when the
        ' control loads.
        paddingObj = GetPadding()

        If DesignMode = False Then
            _Loaded = True
        End If

        ' The user's Padding is added on top, side by side; a user top of 4 with the computed 16
        ' gives 20.
        paddingObj.Top += _Padding.Top
        paddingObj.Left += _Padding.Left
        paddingObj.Right += _Padding.Right
        paddingObj.Bottom += _Padding.Bottom

        ' Layout is suspended around the assignment and resumed without forcing an immediate
        ' layout pass.
        SuspendLayout()
        MyBase.Padding = paddingObj
        ResumeLayout(False)

        AddParentHandlers()
    End Sub

    ''' <summary>
    ''' Move, parent, size, system-color and visibility changes all invalidate, so the captured
    ''' background and themed colors are refreshed on the next paint. Before a handle exists there
    ''' is nothing to repaint.
    ''' </summary>
    Private Sub ThemedGroupBox_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        If IsHandleCreated = False Then Exit Sub

        Invalidate()
    End Sub

    Private Sub ThemedGroupBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        If IsHandleCreated = False Then Exit Sub

        Invalidate()
    End Sub

    Private Sub ThemedGroupBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If IsHandleCreated = False Then Exit Sub

        Invalidate()
    End Sub

    Private Sub ThemedGroupBox_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        If IsHandleCreated = False Then Exit Sub

        Invalidate()
    End Sub

    Private Sub ThemedGroupBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If IsHandleCreated = False Then Exit Sub

        Invalidate()
    End Sub
#End Region

#Region " Theme Handling"
    ''' <summary>
    ''' Hooks the theme-change event only at run time, never in the designer; RemoveHandlers unhooks
    ''' the same handler.
    ''' </summary>
    Private Sub AddHandlers()
        If DesignMode = True Then Exit Sub
        AddHandler ApplicationTheme.ApplicationThemeChanged, AddressOf HandleApplicationThemeChanged
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler ApplicationTheme.ApplicationThemeChanged, AddressOf HandleApplicationThemeChanged
    End Sub

    ''' <summary>
    ''' A theme change only invalidates; SetThemeProperties reads the new theme during the next
    ''' paint.
    ''' </summary>
    Private Sub HandleApplicationThemeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        RedrawControl(True)
    End Sub
#End Region

#Region " ILocalizable"
    Private _LocalizationKey As String
    Public Property LocalizationKey() As String Implements ILocalizable.LocalizationKey
        Get
            Return _LocalizationKey
        End Get
        Set(ByVal Value As String)
            _LocalizationKey = Value

            ' Setting the key at run time applies localization immediately, and any exception from
            ' that call is swallowed.
            Try
                If DesignMode = False Then Localization.SetLocalizationOnControl(Me)
            Catch ex As Exception

            End Try
        End Set
    End Property

    Private _PropertyToLocalize As String
    Public Property PropertyToLocalize() As String Implements ILocalizable.PropertyToLocalize
        Get
            Return _PropertyToLocalize
        End Get
        Set(ByVal Value As String)
            _PropertyToLocalize = Value
        End Set
    End Property

    ''' <summary>
    ''' Always False: the title is the only text this control offers for localization.
    ''' </summary>
    Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements ILocalizable.HasAdditionalLocalizations
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only "Title" is localizable, matched exactly and case-sensitively. The text goes through the
    ''' Title setter, so Nothing becomes an empty string and the control repaints. The return value
    ''' tells the caller whether the property name was handled.
    ''' </summary>
    Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements ILocalizable.SetLocalization
        Dim bSupported As Boolean = False

        If PropertyName.Equals("Title") Then
            bSupported = True
            Title = LocalizedText
        End If

        Return bSupported
    End Function
#End Region

#Region " IThemeable"
    ''' <summary>
    ''' Invalidates without the handle check that RedrawControl makes.
    ''' </summary>
    Public Sub ForceRedraw()
        Invalidate()
    End Sub
#End Region

#Region " IInitOnFormLoad"
    ''' <summary>
    ''' Always 0; assignments are ignored.
    ''' </summary>
    Protected Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Applies localization regardless of design mode, unlike the LocalizationKey setter.
    ''' </summary>
    Protected Overridable Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
        Localization.SetLocalizationOnControl(Me)
    End Sub

    Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

    Protected Overridable Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
        RaiseEvent ParentFormLoading()
    End Sub
#End Region

    ''' <summary>
    ''' No batching is done during initialization; each property setter invalidates on its own once
    ''' a handle exists.
    ''' </summary>
    Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub
End Class
End Namespace
