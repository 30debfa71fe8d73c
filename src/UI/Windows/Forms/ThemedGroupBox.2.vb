' A Windows Forms container control that paints a gradient-filled body, a border with rounded or
' squared corners, and a title. The title can sit in a tab on the top edge, appear as a label or
' borderline caption, or fill a heading band with an optional glass or refracted-light overlay.
' Public properties only store designer-facing values and request a repaint. Each paint runs
' DrawControl, which calls SetThemeProperties to copy those values into the parallel _Draw fields
' and then replace some of them from the application theme according to ThemeSupport; the drawing
' helpers read only the _Draw fields plus _Title and _CornerCurve. When TransparentBackground is
' on, OnPaintBackground first renders the base background into the cached _Background bitmap,
' which DrawControl and DrawTitle copy from, and the Load handler sets the base Padding so child
' controls sit inside the border and below the title.
#Region "Namespaces"
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Windows.Forms.VisualStyles
#End Region

Namespace UI.Windows.Forms
	''' <summary>
	''' Represents a container with a rounded border and title.
	''' </summary>
	<Designer("VelmeNex.StrataFrame.Extensibility.ThemedGroupBoxDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), ToolboxItem(True), ToolboxBitmapAttribute(GetType(VelmeNex.StrataFrame.IconFinder), "ThemedGroupBox.bmp")> Public Class ThemedGroupBox
		Inherits VelmeNex.StrataFrame.UI.StrataUserControlBase
		Implements IThemeChangedWatcher, VelmeNex.StrataFrame.UI.ILocalizable, System.ComponentModel.ISupportInitialize, VelmeNex.StrataFrame.UI.IInitOnFormLoad

		#Region "Member Variables"

		''' <summary>
		''' Painted only when TransparentBackground is False or no cached background bitmap exists
		''' yet; DrawControl then clears the whole surface with its themed copy, and DrawTitle uses
		''' it behind caption text.
		''' </summary>
		Private _BaseBackgroundColor As Color = SystemColors.Control
		''' <summary>
		''' When True, OnPaintBackground builds _Background and DrawControl paints that bitmap under
		''' the body instead of clearing with BaseBackgroundColor.
		''' </summary>
		Private _TransparentBackground As Boolean = True
		Private _GradientBegin As Color = SystemColors.InactiveCaptionText
		Private _GradientEnd As Color = SystemColors.GradientInactiveCaption
		Private _GradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
		Private _CornerStyle As ThemedGroupBoxCornerType = ThemedGroupBoxCornerType.Rounded
		Private _TitleTextColor As Color = SystemColors.ControlText
		''' <summary>
		''' Diameter of every corner arc in pixels, so straight edges meet the arcs at half this
		''' value (5). Nothing in the class assigns it and the theme never changes it, so the
		''' drawing code reads it directly rather than through a _Draw field.
		''' </summary>
		Private _CornerCurve As Integer = 10
		''' <summary>
		''' Kept within 1 to 2 by the BorderWidth setter; GetPadding also adds it to every side of
		''' the inner padding.
		''' </summary>
		Private _BorderWidth As Integer = 1
		Private _BorderColor As Color = SystemColors.Highlight
		Private _TitleXOffset As Integer = 10
		Private _TitleYOffset As Integer = 0
		Private _FillBody As Boolean = True
		''' <summary>
		''' Chooses tab, borderline, label or heading layout; under Complete theme support the
		''' theme's title style replaces it when painting.
		''' </summary>
		Private _TitleStyle As ThemedGroupBoxTitleType = ThemedGroupBoxTitleType.TitleBarInGroupBox
		''' <summary>
		''' Alpha applied to both body gradient colors when the fill brush is built.
		''' </summary>
		Private _BackgroundOpacity As Integer = 255
		Private _TitleHeadingGradientBegin As Color = SystemColors.Highlight
		Private _TitleHeadingGradientEnd As Color = SystemColors.Highlight
		Private _TitleHeadingGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal
		''' <summary>
		''' Height of the heading band for the heading style; under Complete theme support the
		''' theme's height replaces it only while this is still 20.
		''' </summary>
		Private _TitleHeight As Integer = 20
		Private _TitleShadow As Boolean = True
		Private _DrawBorder As Boolean = True
		''' <summary>
		''' Name of the property that localization targets; SetLocalization itself only acts on
		''' Title.
		''' </summary>
		Private _PropertyToLocalize As String = "Title"
		Private _LocalizationKey As String = ""
		''' <summary>
		''' Never Nothing, because the Title setter turns Nothing into an empty string, so drawing
		''' code reads _Title.Length without a null check.
		''' </summary>
		Private _Title As String = "Group Box"
		''' <summary>
		''' Default title font; ShouldSerializeTitleFont and ResetTitleFont rebuild the same Arial
		''' 11-pixel bold definition, so the three places must stay in step.
		''' </summary>
		Private _TitleFont As Font = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
		''' <summary>
		''' Extra padding chosen by the user; the Load handler adds it to the border and title
		''' padding from GetPadding before setting the base Padding.
		''' </summary>
		Private _Padding As Padding = New Padding(0)
		''' <summary>
		''' Complete lets the theme replace colors, geometry and title style; None keeps the user's
		''' values. Any other level takes only colors from the theme (see SetThemeProperties).
		''' </summary>
		Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.Complete
		''' <summary>
		''' Used only when effective theme support is not Complete; RenderEffects otherwise takes
		''' the theme's group effect.
		''' </summary>
		Private _SpecialEffect As ApplicationThemeEffects = ApplicationThemeEffects.None

		''' <summary>
		''' Offscreen copy of the base background at control size, rebuilt on every
		''' OnPaintBackground while TransparentBackground is set; Nothing until the first such paint
		''' or after a failed rebuild.
		''' </summary>
		Private _Background As Bitmap
		''' <summary>
		''' Evaluated once per instance at construction; only UpdateColorsForVista reads it.
		''' </summary>
		Private _isVista As Boolean = UIBasics.IsVista()
		''' <summary>
		''' Cleared by BeginUpdate and set by EndUpdate; OnStrataPaint skips all drawing while it is
		''' False.
		''' </summary>
		Private _AllowPaint As Boolean = True
		''' <summary>
		''' Set to True by the Load handler, outside design mode only.
		''' </summary>
		Private _Loaded As Boolean = False

		'Variables to mimic drawing, stores correct values for themes etc.
		Private _DrawGradientBegin As Color = SystemColors.InactiveCaptionText
		''' <summary>
		''' Each _Draw field mirrors a public property. SetDrawingProperties overwrites them all at
		''' the start of every paint, so the initial values here only matter before the first paint.
		''' </summary>
		Private _DrawGradientEnd As Color = SystemColors.GradientInactiveCaption
		Private _DrawGradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
		Private _DrawCornerStyle As ThemedGroupBoxCornerType = ThemedGroupBoxCornerType.Rounded
		Private _DrawTitleTextColor As Color = SystemColors.ControlText
		Private _DrawBorderWidth As Integer = 1
		Private _DrawBorderColor As Color = SystemColors.Highlight
		Private _DrawTitleXOffset As Integer = 10
		Private _DrawTitleYOffset As Integer = 0
		Private _DrawFillBody As Boolean = True
		Private _DrawTitleStyle As ThemedGroupBoxTitleType = ThemedGroupBoxTitleType.TitleBarInGroupBox
		Private _DrawTitleHeadingGradientBegin As Color = SystemColors.Highlight
		Private _DrawTitleHeadingGradientEnd As Color = SystemColors.Highlight
		Private _DrawTitleHeadingGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal
		Private _DrawTitleHeight As Integer = 20
		Private _DrawTitleShadow As Boolean = True
		Private _DrawDrawBorder As Boolean = True
		''' <summary>
		''' After SetDrawingProperties this refers to the same Font object as _TitleFont; only this
		''' initial instance is separate.
		''' </summary>
		Private _DrawTitleFont As Font = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
		Private _DrawBackgroundOpacity As Integer = 255
		Private _DrawBaseBackgroundColor As Color = SystemColors.Control
		#End Region

		#Region "Constructor"
		''' <summary>
		''' Creates a new instance of the ThemedGroupBox object
		''' </summary>
		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			' Lets the control accept transparent colors, which the BackColor override below
			' always reports.
			SetStyle(ControlStyles.SupportsTransparentBackColor, True)
			' Registers this instance for theme-change notification. The IThemeChangedWatcher
			' member OnApplicationThemeChanged only requests a repaint, and SetThemeProperties
			' reads the new theme values on the next paint.
			VelmeNex.StrataFrame.UI.ApplicationTheme.AddControlToThemeChangedCollection(Me)
		End Sub
		#End Region

		#Region "Public Properties"
		''' <summary>
		''' The background color of the control.  This is only used when TransparentBackground is set to False.
		''' </summary>
		<Description("The background color of the control.  This is only used when TransparentBackground is set to False."), Category("StrataFrame: Appearance"), DefaultValue(GetType(Color), "Control")> _
		    Public Property BaseBackgroundColor() As Color
			Get
				Return _BaseBackgroundColor
			End Get
			Set(ByVal Value As Color)
				' Stores the color without invalidating, so the change appears at the next
				' repaint.
				_BaseBackgroundColor = Value
			End Set
		End Property

		''' <summary>
		''' Determines if the background of the group box is transparent showing through to the parent
		''' control on non-filled in areas.
		''' </summary>
		<Description("Determines if the background of the group box is transparent showing through to the parent control on non-filled in areas."), Category("StrataFrame: Appearance"), DefaultValue(True)> _
		    Public Property TransparentBackground() As Boolean
			Get
				Return _TransparentBackground
			End Get
			Set(ByVal value As Boolean)
				' Stores the flag without invalidating. OnPaintBackground and DrawControl read it
				' on the next paint, which decides whether the cached bitmap is built and used.
				_TransparentBackground = value
			End Set
		End Property

		''' <summary>
		''' Determines how the control will support the application theme.
		''' </summary>
		<Description("Determines how the control will support the application theme."), Category("StrataFrame: Application Theme")> _
		    Public Overridable Property ThemeSupport() As ApplicationThemeSupport
			Get
				Return _ThemeSupport
			End Get
			Set(ByVal Value As ApplicationThemeSupport)
				_ThemeSupport = Value
				' The level decides which _Draw fields SetThemeProperties takes from the theme, so
				' a repaint is requested.
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' Determines if a border will be drawn around the edge of the control.
		''' </summary>
		<Description("Determines if a border will be drawn around the edge of the control."), Category("StrataFrame: Appearance"), DefaultValue(True)> _
		    Public Property DrawBorder() As Boolean
			Get
				Return _DrawBorder
			End Get
			Set(ByVal Value As Boolean)
				_DrawBorder = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' Backing field for ParentContainer, filled either by the setter or, in design mode,
		''' lazily from the designer host's root component.
		''' </summary>
		Private _ParentContainer As IContainerControl
		''' <exclude />
		Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
			Get
				Try
					' The designer lookup runs only when nothing has been stored yet and the
					' control is in design mode; at runtime the getter returns the stored value as
					' is.
					If _ParentContainer Is Nothing AndAlso DesignMode = True Then
						' GetService yields Nothing when the control has no site, and in that case
						' the field stays as it was.
						Dim mDesignHost = CType(GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
						If mDesignHost IsNot Nothing Then
							' The root component becomes the container only if its type implements
							' IContainerControl and it is not this control. In both other cases
							' the field stays Nothing, so the lookup is repeated on the next get.
							If System.Array.IndexOf(Of Type)(mDesignHost.RootComponent.GetType().GetInterfaces(), GetType(IContainerControl)) <= -1 AndAlso mDesignHost.RootComponent IsNot Me Then
								_ParentContainer = Nothing
							ElseIf mDesignHost.RootComponent Is Me Then
								_ParentContainer = Nothing
							Else
								_ParentContainer = CType(mDesignHost.RootComponent, IContainerControl)
							End If
						End If
					End If
				Catch ex As Exception

				End Try

				' Any exception from the designer lookup has been swallowed above, so whatever was
				' stored so far is returned.
				Return _ParentContainer

			End Get
			Set(ByVal Value As IContainerControl)
				' Parses as (DesignMode = True) = False, so the control is handed to the
				' container's AddObjectToInitOnLoad only outside design mode. In the designer the
				' value is just stored; a Nothing value is stored without registering anything.
				If Me.DesignMode = True = False Then
					If Not Value Is Nothing Then
						Value.AddObjectToInitOnLoad(Me)
					End If
				End If
				_ParentContainer = Value

			End Set
		End Property

		''' <summary>
		''' The type of special effect that will be applied to the title area.  This property is only
		''' used when the TitleStyle property is set to HeadingInGroupBox.
		''' </summary>
		<Description("The type of special effect that will be applied to the title area.  This property is only used when the TitleStyle property is set to HeadingInGroupBox."), Category("StrataFrame: Title")> _
		    Public Property SpecialEffect() As ApplicationThemeEffects
			Get
				Return _SpecialEffect
			End Get
			Set(ByVal Value As ApplicationThemeEffects)

				' RenderEffects reads this only when the effective theme support is not Complete,
				' which includes every case under a Custom theme.
				_SpecialEffect = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The ending gradient for the title header.  This property is only used when the 
		''' TitleStyle property is set to HeadingInGroupBox.
		''' </summary>
		<Description("The ending gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox."), Category("StrataFrame: Title")> _
		    Public Property TitleHeadingGradientEnd() As Color
			Get
				Return _TitleHeadingGradientEnd
			End Get
			Set(ByVal Value As Color)
				_TitleHeadingGradientEnd = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The beginning gradient for the title header.  This property is only used when the 
		''' TitleStyle property is set to HeadingInGroupBox.
		''' </summary>
		<Description("The beginning gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox."), Category("StrataFrame: Title")> _
		    Public Property TitleHeadingGradientBegin() As Color
			Get
				Return _TitleHeadingGradientBegin
			End Get
			Set(ByVal Value As Color)
				_TitleHeadingGradientBegin = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The direction the gradient will flow in the title header.  This property is only used when the
		''' TitleStyle property is set to HeadingInGroupBox.
		''' </summary>
		<Description("The direction the gradient will flow in the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox."), Category("StrataFrame: Title")> _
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
		''' The height of the title header.  This property is only used when the TitleStyle property is
		''' set to HeadingInGroupBox.
		''' </summary>
		<Description("The height of the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox."), Category("StrataFrame: Title"), DefaultValue(20)> _
		    Public Property TitleHeight() As Integer
			Get
				Return _TitleHeight
			End Get
			Set(ByVal Value As Integer)
				' Under Complete theme support a value of exactly 20 is replaced by the theme's
				' heading height when painting; for example 30 is kept as 30, but 20 may be drawn
				' at a different height.
				_TitleHeight = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' Determines if a shadow will be placed behind the title.
		''' </summary>
		<Description("Determines if a shadow will be placed behind the title."), Category("StrataFrame: Title"), DefaultValue(True)> _
		    Public Property TitleShadow() As Boolean
			Get
				Return _TitleShadow
			End Get
			Set(ByVal Value As Boolean)
				_TitleShadow = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The Y offset of the title text in pixels.
		''' </summary>
		<Description("The Y offset of the title text in pixels."), Category("StrataFrame: Title"), DefaultValue(0)> _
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
		''' The alpha channel that will be used when rendering the background area.  The valid values are 0-255 
		''' with 0 being completely transparent.
		''' </summary>
		<Description("The alpha channel that will be used when rendering the background area.  The valid values are 0-255 with 0 being completely transparent."), Category("StrataFrame: Appearance"), DefaultValue(255)> _
		    Public Property BackgroundOpacity() As Integer
			Get
				Return _BackgroundOpacity
			End Get
			Set(ByVal Value As Integer)
				' No range check is made here; DrawBackgroundAndBorder passes the value to
				' Color.FromArgb as alpha, which throws for values outside 0 to 255.
				_BackgroundOpacity = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' Determines how the title will be drawn and placed within the group box.
		''' </summary>
		<Description("Determines how the title will be drawn and placed within the group box."), Category("StrataFrame: Title")> _
		    Public Property TitleStyle() As ThemedGroupBoxTitleType
			Get
				Return _TitleStyle
			End Get
			Set(ByVal Value As ThemedGroupBoxTitleType)
				' Besides choosing the layout, this base style decides which theme text color
				' SetThemeProperties picks whenever theme colors apply.
				_TitleStyle = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The X offset of the title text in pixels.
		''' </summary>
		<Description("The X offset of the title text in pixels."), Category("StrataFrame: Title"), DefaultValue(10)> _
		    Public Property TitleXOffset() As Integer
			Get
				Return _TitleXOffset
			End Get
			Set(ByVal Value As Integer)
				_TitleXOffset = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' Determines if the body of the control will be filled with a solid color or gradient.  When False, the
		''' body will be transparent.
		''' </summary>
		<Description("Determines if the body of the control will be filled with a solid color or gradient.  When False, the body will be transparent."), Category("StrataFrame: Appearance"), DefaultValue(True)> _
		    Public Property FillBody() As Boolean
			Get
				Return _FillBody
			End Get
			Set(ByVal Value As Boolean)
				_FillBody = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The direction the gradient will flow on the background.
		''' </summary>
		<Description("The direction the gradient will flow on the background."), Category("StrataFrame: Appearance")> _
		    Public Property GradientDirection() As LinearGradientMode
			Get
				Return _GradientDirection
			End Get
			Set(ByVal Value As LinearGradientMode)
				' Stores the direction without invalidating; the fill brush picks it up on the
				' next paint.
				_GradientDirection = Value
			End Set
		End Property

		''' <summary>
		''' The color of the border drawn around the body of the control.
		''' </summary>
		<Description("The color of the border drawn around the body of the control."), Category("StrataFrame: Appearance")> _
		    Public Property BorderColor() As Color
			Get
				Return _BorderColor
			End Get
			Set(ByVal Value As Color)
				_BorderColor = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The width of the border drawn around the body of the control. Valid width range is 1-2.
		''' </summary>
		<Description("The width of the border drawn around the body of the control. Valid width range is 1-2."), Category("StrataFrame: Appearance"), DefaultValue(1)> _
		    Public Property BorderWidth() As Integer
			Get
				Return _BorderWidth
			End Get
			Set(ByVal Value As Integer)
				' Values outside 1 to 2 are silently ignored; for example, setting 3 keeps the
				' previous width and requests no repaint.
				If ((Value >= 1) And (Value <= 2)) Then
					_BorderWidth = Value
					RedrawControl(True)
				End If
			End Set
		End Property

		''' <summary>
		''' The font used for the title text.
		''' </summary>
		<Description("The font used for the title text."), Category("StrataFrame: Appearance")> _
		    Public Property TitleFont() As Font
			Get
				Return _TitleFont
			End Get
			Set(ByVal Value As Font)
				' The caller's Font object is stored by reference; GetPadding measures with it,
				' and painting uses it through _DrawTitleFont.
				_TitleFont = Value
				RedrawControl(True)
			End Set
		End Property
		''' <summary>
		''' The amount of curve that will be applied to the rounded corners.  This is only
		''' implemented when the BorderStyle property is set to Rounded.
		''' </summary>
		<Browsable(False), Description("The amount of curve that will be applied to the rounded corners.  This is only implemented when the BorderStyle property is set to Rounded."), Category("StrataFrame: Appearance"), DefaultValue(10)> _
		    Public ReadOnly Property CornerCurve() As Integer
			Get
				' Read-only and hidden from the property grid, so the corner diameter stays at the
				' field's initial 10.
				Return _CornerCurve
			End Get
		End Property

		''' <summary>
		''' The ending gradient color used when rendering the background.
		''' </summary>
		<Description("The ending gradient color used when rendering the background."), Category("StrataFrame: Appearance")> _
		    Public Property GradientEnd() As Color
			Get
				Return _GradientEnd
			End Get
			Set(ByVal Value As Color)
				_GradientEnd = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The beginning gradient color used when rendering the background.
		''' </summary>
		<Description("The beginning gradient color used when rendering the background."), Category("StrataFrame: Appearance")> _
		    Public Property GradientBegin() As Color
			Get
				Return _GradientBegin
			End Get
			Set(ByVal Value As Color)
				_GradientBegin = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The style of border that will be applied to the control.
		''' </summary>
		<Description("The style of border that will be applied to the control."), Category("StrataFrame: Appearance")> _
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
		''' The color used to draw the title text.
		''' </summary>
		<Description(""), Category("StrataFrame: Title")> _
		    Public Property TitleTextColor() As Color
			Get
				Return _TitleTextColor
			End Get
			Set(ByVal Value As Color)
				_TitleTextColor = Value
				RedrawControl(True)
			End Set
		End Property

		''' <summary>
		''' The title text of the group box.
		''' </summary>
		<Description("The title text of the group box."), Category("StrataFrame: Title"), DefaultValue("Group Box")> _
		    Public Property Title() As String
			Get
				Return _Title
			End Get
			Set(ByVal Value As String)
				' Nothing and an empty string both become String.Empty. An empty title makes
				' DrawBackgroundAndBorder use the full-height body and the plain, untabbed
				' outline.
				If (String.IsNullOrEmpty(Value)) Then Value = String.Empty
				_Title = Value
				RedrawControl(True)
			End Set
		End Property


		''' <summary>
		''' The additional padding applied inside the group box.
		''' </summary>
		<DesignOnly(True)> _
		Public Property Padding() As Padding
			Get
				Return _Padding
			End Get
			Set(ByVal Value As Padding)
				' Stores only the user's extra padding and invalidates. MyBase.Padding, which lays
				' out child controls, is computed from this only in the Load handler, and this
				' setter does not touch it.
				_Padding = Value
				RedrawControl(True)
			End Set
		End Property


		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		    Public Overrides Property BackColor() As Color
			Get
				' Always reports Transparent and ignores assignments. The visible background comes
				' from BaseBackgroundColor or the cached _Background, and the attributes hide this
				' property from the grid and from designer serialization.
				Return Color.Transparent
			End Get
			Set(ByVal Value As Color)

			End Set
		End Property


#End Region

		#Region "Overrides"
		''' <summary>
		''' Responsible for drawning the background of the group box.  This is 
		''' used to support the TransparentBackground property.  It gets called whenever the bounds
		''' or location of the control changes.
		''' </summary>
		Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
			' Nothing is drawn in this phase without a handle or when TransparentBackground is
			' False; DrawControl then clears the surface with the base background color itself.
			If (MyBase.IsHandleCreated AndAlso _TransparentBackground) Then
				Try
					Dim DrawObj As Graphics
					Dim NewEvent As PaintEventArgs
					Try
						' The previous bitmap is disposed before a new one is made. Disposal
						' errors are ignored, and Finally clears the field either way.
						If (Not (_Background Is Nothing)) Then
							_Background.Dispose()
						End If
					Catch ex As System.Exception
						'Disregard exceptions
					Finally
						_Background = Nothing
					End Try

					' The bitmap matches the current control size, so a resize is reflected on the
					' next paint. A zero width or height makes the Bitmap constructor throw; the
					' outer Catch absorbs that and leaves _Background Nothing.
					_Background = New Drawing.Bitmap(Me.Width, Me.Height)
					DrawObj = Drawing.Graphics.FromImage(_Background)
					' The base background goes into the bitmap instead of onto the screen, because
					' the base class gets a PaintEventArgs built around the bitmap's Graphics with
					' the original clip rectangle. DrawControl later draws this image as the first
					' layer.
					NewEvent = New PaintEventArgs(DrawObj, e.ClipRectangle)
					MyBase.OnPaintBackground(NewEvent)
					' The Graphics and the event args are released at once, while the bitmap stays
					' in _Background for DrawControl and DrawTitle.
					DrawObj.Dispose()
					NewEvent.Dispose()
				Catch ex As System.Exception
					'Disregard exceptions
				End Try

			End If
		End Sub

		''' <summary>
		''' Overridden paint hook from the base class. Drawing is skipped between BeginUpdate and
		''' EndUpdate and before a handle exists.
		''' </summary>
		Protected Overrides Sub OnStrataPaint(ByVal e As PaintEventArgs)
			If (_AllowPaint AndAlso MyBase.IsHandleCreated) Then
				DrawControl(e.Graphics)
			End If
		End Sub
		#End Region

		#Region "Serialization Communication"
		''' <summary>
		''' These methods follow the Windows Forms designer convention: private ShouldSerializeX and
		''' ResetX methods, found by name, decide whether property X is written to designer code and
		''' what Reset in the property grid restores. Each pair compares against and restores the
		''' same default as the field initializer, so changing a default means changing all three
		''' places.
		''' </summary>
		Private Function ShouldSerializeSpecialEffect() As Boolean
			Return (_SpecialEffect <> ApplicationThemeEffects.None)
		End Function

		Private Sub ResetSpecialEffect()
			_SpecialEffect = ApplicationThemeEffects.None
			Invalidate()
		End Sub

		Private Function ShouldSerializeThemeSupport() As Boolean
			Return (_ThemeSupport <> ApplicationThemeSupport.Complete)
		End Function

		Private Sub ResetThemeSupport()
			_ThemeSupport = ApplicationThemeSupport.Complete
			Invalidate()
		End Sub

		Private Function ShouldSerializePadding() As Boolean
			' Padding is a value type, so Equals compares all four sides, and any non-zero side
			' gets serialized.
			Return If(_Padding.Equals(New Padding(0)), False, True)
		End Function

		Private Sub ResetPadding()
			_Padding = New Padding(0)
			Invalidate()
		End Sub

		Private Function ShouldSerializeTitleFont() As Boolean
			' A temporary default font is built only for the comparison and disposed by Using.
			' Font.Equals compares the font's attributes, not object identity, so a separately
			' created identical font counts as the default.
			Using DefaultFont As New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
				Return If(_TitleFont.Equals(DefaultFont), False, True)
			End Using
		End Function

		Private Sub ResetTitleFont()
			_TitleFont = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
			Invalidate()
		End Sub

		Private Function ShouldSerializeTitleHeadingGradientEnd() As Boolean
			' Color equality compares the known-color identity as well as the ARGB value, so only
			' the system color itself counts as the default; an ARGB color that merely looks the
			' same is serialized.
			Dim DefaultColor As Color = SystemColors.Highlight
			Return If(_TitleHeadingGradientEnd = DefaultColor, False, True)
		End Function

		Private Sub ResetTitleHeadingGradientEnd()
			_TitleHeadingGradientEnd = SystemColors.Highlight
			Invalidate()
		End Sub

		Private Function ShouldSerializeTitleHeadingGradientBegin() As Boolean
			Dim DefaultColor As Color = SystemColors.Highlight
			Return If(_TitleHeadingGradientBegin = DefaultColor, False, True)
		End Function

		Private Sub ResetTitleHeadingGradientBegin()
			_TitleHeadingGradientBegin = SystemColors.Highlight
			Invalidate()
		End Sub

		Private Function ShouldSerializeTitleHeadingGradientDirection() As Boolean
			Dim DefaultDirection As LinearGradientMode = LinearGradientMode.Horizontal
			Return If(_TitleHeadingGradientDirection = DefaultDirection, False, True)
		End Function

		Private Sub ResetTitleHeadingGradientDirection()
			_TitleHeadingGradientDirection = LinearGradientMode.Horizontal
			Invalidate()
		End Sub

		Private Function ShouldSerializeTitleStyle() As Boolean
			Return If(_TitleStyle = ThemedGroupBoxTitleType.TitleBarInGroupBox, False, True)
		End Function

		Private Sub ResetTitleStyle()
			_TitleStyle = ThemedGroupBoxTitleType.TitleBarInGroupBox
			Invalidate()
		End Sub

		Private Function ShouldSerializeTitleTextColor() As Boolean
			Return If(_TitleTextColor = SystemColors.ControlText, False, True)
		End Function

		Private Sub ResetTitleTextColor()
			_TitleTextColor = SystemColors.ControlText
			Invalidate()
		End Sub

		Private Function ShouldSerializeGradientBegin() As Boolean
			' UpdateColorsForVista uses this same test to decide whether its gradient substitution
			' applies.
			Return If(_GradientBegin = SystemColors.InactiveCaptionText, False, True)
		End Function

		Private Sub ResetGradientBegin()
			_GradientBegin = SystemColors.InactiveCaptionText
			Invalidate()
		End Sub

		Private Function ShouldSerializeGradientEnd() As Boolean
			Return If(_GradientEnd = SystemColors.GradientInactiveCaption, False, True)
		End Function

		Private Sub ResetGradientEnd()
			_GradientEnd = SystemColors.GradientInactiveCaption
			Invalidate()
		End Sub

		Private Function ShouldSerializeBorderColor() As Boolean
			Return If(_BorderColor = SystemColors.Highlight, False, True)
		End Function

		Private Sub ResetBorderColor()
			_BorderColor = SystemColors.Highlight
			Invalidate()
		End Sub

		Private Function ShouldSerializeCornerStyle() As Boolean
			Return If(_CornerStyle = ThemedGroupBoxCornerType.Rounded, False, True)
		End Function

		Private Sub ResetCornerStyle()
			_CornerStyle = ThemedGroupBoxCornerType.Rounded
			Invalidate()
		End Sub

		Private Function ShouldSerializeGradientDirection() As Boolean
			Return If(_GradientDirection = LinearGradientMode.ForwardDiagonal, False, True)
		End Function

		Private Sub ResetGradientDirection()
			_GradientDirection = LinearGradientMode.ForwardDiagonal
			Invalidate()
		End Sub

		#End Region

		#Region "Drawing Support Methods"

		'Sets the drawing variables to the values of the public properties.
		Private Sub SetDrawingProperties()
			' Copies every themable public value into its _Draw twin, so each paint starts from
			' the user's settings; SetThemeProperties calls this first and then replaces selected
			' fields.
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

		'Sets all the drawing variables based on the theme and theming level of the control.
		Private Sub SetThemeProperties()

			' Resetting from the public properties on every paint keeps theme values from a
			' previous paint from lingering after ThemeSupport or the theme changes.
			SetDrawingProperties()

			' With no theme support, or a Custom application theme, the user's values stand; only
			' the Vista gradient substitution may still apply.
			If _ThemeSupport = ApplicationThemeSupport.None OrElse ApplicationTheme.Theme = ApplicationThemeName.Custom Then
				UpdateColorsForVista()
				Exit Sub
			End If

			' Any other support level takes at least the colors from the theme: body gradient,
			' heading gradient, border and solid background.
			_DrawGradientBegin = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.BodyGradientBegin
			_DrawGradientEnd = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.BodyGradientEnd
			_DrawTitleHeadingGradientBegin = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientBegin
			_DrawTitleHeadingGradientEnd = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientEnd
			_DrawBorderColor = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.BorderColor
			_DrawBaseBackgroundColor = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.SolidBackground

			' Parses as (a OrElse b) OrElse ((_TitleStyle = Label) = True), so the tabbed title
			' color is used for the tab, borderline and label styles. Under Complete support the
			' text color chosen here is overwritten below with GroupTitleTextColor whatever the
			' style.
			If _TitleStyle = ThemedGroupBoxTitleType.TitleBarInGroupBox OrElse _TitleStyle = ThemedGroupBoxTitleType.Borderline OrElse _TitleStyle = ThemedGroupBoxTitleType.Label = True Then
				_DrawTitleTextColor = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTabbedTitleTextColor
			Else
				_DrawTitleTextColor = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleTextColor
			End If

			'Continue only if Application Theme is being completely applied
			If _ThemeSupport = ApplicationThemeSupport.Complete Then

				' Complete support also takes geometry and the title style itself from the theme,
				' so the drawn layout can differ from the TitleStyle property.
				_DrawBorderWidth = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupBorderWidth
				_DrawCornerStyle = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupCornerStyle
				_DrawDrawBorder = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupDrawBorder
				_DrawFillBody = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupFillBody
				_DrawBackgroundOpacity = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupBackgroundOpacity
				_DrawGradientDirection = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.BodyGradientDirection
				_DrawTitleHeadingGradientDirection = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientDirection

				' For example, a TitleHeight left at 20 takes the theme's heading height, while a
				' TitleHeight of 30 keeps 30.
				If _TitleHeight = 20 Then _DrawTitleHeight = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleHeight

				_DrawTitleShadow = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleShadow
				_DrawTitleStyle = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleStyle
				_DrawTitleTextColor = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleTextColor
				_DrawTitleXOffset = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleXOffset
				_DrawTitleYOffset = VelmeNex.StrataFrame.UI.ApplicationTheme.ThemeProperties.GroupTitleYOffset
			End If

			' For these two themes the Vista gradient substitution is applied on top of the theme
			' colors just set.
			If ApplicationTheme.Theme = ApplicationThemeName.Aqua OrElse ApplicationTheme.Theme = ApplicationThemeName.XPLuna Then
				UpdateColorsForVista()
			End If
		End Sub

		Private Function AdjustPadding() As Padding
			Return New Padding()
		End Function

#End Region

		#Region "Public Methods"
		''' <summary>
		''' Causes the control to prevent redrawing until the EndUpdate method is called.
		''' </summary>
		Public Sub BeginUpdate()
			' A plain flag, not a counter, so two BeginUpdate calls are undone by a single
			' EndUpdate.
			_AllowPaint = False
		End Sub

		''' <summary>
		''' Enables the control to be redrawn when changes occur.
		''' </summary>
		Public Sub EndUpdate()
			_AllowPaint = True
			' One invalidation makes every change made while painting was suppressed visible
			' together.
			If MyBase.IsHandleCreated Then Invalidate()
		End Sub

		Private Sub RedrawControl(ByVal ForceRedrawAtRuntme As Boolean)
			' Invalidation waits until a handle exists, so property assignments made before the
			' control is shown only store their values.
			If MyBase.IsHandleCreated Then
				Invalidate()
			End If
		End Sub

		Private Sub DrawControl(ByVal dc As Graphics)
			' A zero-sized control draws nothing. The layers go in order: background (cached
			' bitmap or solid clear), then body fill, heading band and border, then the tab or
			' caption title, each covering the ones before.
			If Me.Height > 0 And Me.Width > 0 Then

				'Check our properties to prepare for drawing.
				SetThemeProperties()

				Try

					' Saving the graphics state lets the smoothing and text hints set here be
					' rolled back for the caller on the normal path.
					Dim Orig As GraphicsState = dc.Save
					dc.SmoothingMode = SmoothingMode.AntiAlias
					dc.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
					' A solid clear is used both when TransparentBackground is False and when no
					' bitmap has been built yet.
					If (_TransparentBackground AndAlso Not _Background Is Nothing) Then
						dc.DrawImage(_Background, 0, 0, Me.Width, Me.Height)
					Else
						dc.Clear(_DrawBaseBackgroundColor)
					End If

					DrawBackgroundAndBorder(dc)

					' HeadingInGroupBox has no case because DrawBackgroundAndBorder already drew
					' its band and text; any unlisted style draws no title here. Titles are
					' measured with the themed font.
					Select Case _DrawTitleStyle
						Case ThemedGroupBoxTitleType.Borderline, ThemedGroupBoxTitleType.Label
							' Borderline and Label paint a backdrop behind the text so the border
							' line does not run through it; the tab style is centered in its tab
							' instead.
							DrawTitle(dc, True, dc.MeasureString(_Title, _DrawTitleFont))
						Case ThemedGroupBoxTitleType.TitleBarInGroupBox
							DrawTitle(dc, False, dc.MeasureString(_Title, _DrawTitleFont))
					End Select

					dc.Restore(Orig)

				Catch ex As InvalidOperationException
					'This exception is thrown when a disposed image is drawn to objects such as the background image
				Catch ex As System.Exception
					' InvalidOperationException is dropped by the handler above; any other
					' exception propagates to the paint caller unchanged.
					Throw
				End Try
			End If
		End Sub

		''' <summary>
		''' Draws the title text for the tab, borderline and label styles, with an optional
		''' one-pixel shadow, after covering the area behind it when a backdrop is requested.
		''' </summary>
		Private Sub DrawTitle(ByVal DrawObj As Graphics, ByVal DrawTitleBackdrop As Boolean, ByVal TitleSize As SizeF)

			Dim TextBrush As New System.Drawing.SolidBrush(_DrawTitleTextColor)
			Dim TitleX As Integer = _DrawTitleXOffset
			Dim TextEndX As Integer
			' CType to Integer rounds to the nearest value with ties to even, so a curve of 10
			' gives 5 and a 13-pixel title height gives 6.
			Dim HalfCorner As Integer = CType(_CornerCurve / 2, Integer)
			Dim HalfTitleHeight As Integer = CType(TitleSize.Height / 2, Integer)
			Dim TitleBackdropBounds As Rectangle
			Dim ShadowBrush As System.Drawing.SolidBrush
			Dim BackdropRect As RectangleF
			Dim Padding As Integer = 0
			Dim ColorScheme As String = VisualStyleInformation.ColorScheme
			' Shadow alpha is 100 under the visual-style color scheme named Metallic and 50
			' otherwise; DrawHeadingTitle uses the same rule.
			If ColorScheme.Equals("Metallic") = True Then
				ShadowBrush = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
			Else
				ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
			End If

			'Draw Title Backdrop
			If (DrawTitleBackdrop = True) Then

				' Bold fonts get 5 extra pixels of backdrop width.
				If (_DrawTitleFont.Bold = True) Then Padding = 5

				' The backdrop starts 2 pixels left of the text and is clipped to the control.
				' Example: XOffset 10 and a bold 60x13 title give x 8 and width 65; on a
				' 50-pixel-wide control 8 + 65 exceeds 50, so the width is cut to 42.
				BackdropRect = New RectangleF(_DrawTitleXOffset - 2, _DrawTitleYOffset, TitleSize.Width + Padding, TitleSize.Height)
				If ((_DrawTitleXOffset - 2) + BackdropRect.Width) > Me.Width Then BackdropRect.Width = Me.Width - (_DrawTitleXOffset - 2)
				If (_DrawTitleYOffset + BackdropRect.Height) > Me.Height Then BackdropRect.Height = Me.Height - _DrawTitleYOffset
				' With a cached background, the same region of that bitmap is copied back, so the
				' parent shows through behind the text. Without one, the region is cleared to the
				' base color by clipping the clear to it, and the clip is then reset to the client
				' area.
				If (Not _Background Is Nothing) Then
					DrawObj.DrawImage(_Background, _DrawTitleXOffset - 2, _DrawTitleYOffset, New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, CType(BackdropRect.Width, Integer), CType(BackdropRect.Height, Integer)), GraphicsUnit.Pixel)
				ElseIf _Background Is Nothing Then
					DrawObj.SetClip(New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, CType(BackdropRect.Width, Integer), CType(BackdropRect.Height, Integer)))
					DrawObj.Clear(_DrawBaseBackgroundColor)
					DrawObj.SetClip(Me.ClientRectangle)
				End If
			End If

			'Find center
			If (DrawTitleBackdrop = False) Then

				' Centers text in the tab. Example: CornerCurve 10, XOffset 10, title 60x13 gives
				' HalfCorner 5, HalfTitleHeight 6, TitleX 15 and TextEndX 0 + 5 + 10 + 12 + 60 =
				' 87. The width is 72, the centered offset is (72 - 60) / 2 = 6, and the final
				' TitleX is 6 + 14 = 20. The values 15 and 87 are the tab edges that
				' GetTabbedBorderPath builds.
				TitleX = TitleX + HalfCorner
				TextEndX = TextEndX + (HalfCorner + _DrawTitleXOffset + (HalfTitleHeight * 2) + TitleSize.Width)
				TitleBackdropBounds = New Rectangle(TitleX, 0, TextEndX - TitleX, CType(TitleSize.Height, Integer))
				TitleX = CType((TitleBackdropBounds.Width - TitleSize.Width) / 2, Integer)
				TitleX = TitleX + (TitleBackdropBounds.Left - 1)
			End If


			' The shadow goes first, one pixel right and down, so the text covers all but its
			' edge; both use the themed Y offset unchanged.
			If (_DrawTitleShadow = True) Then
				DrawObj.DrawString(_Title, _DrawTitleFont, ShadowBrush, TitleX + 1, _DrawTitleYOffset + 1)
			End If
			DrawObj.DrawString(_Title, _DrawTitleFont, TextBrush, TitleX, _DrawTitleYOffset)
			TextBrush.Dispose()
			ShadowBrush.Dispose()

		End Sub

		''' <summary>
		''' Draws the heading band across the top: a gradient fill, vertically centered text with a
		''' shadow, a divider under the band when borders are on, and then the special-effect
		''' overlay.
		''' </summary>
		Private Sub DrawHeadingTitle(ByVal DrawObj As Graphics)
			Dim HeadingPath As New GraphicsPath(FillMode.Alternate)
			' The gradient spans the full control width and the themed heading height.
			Dim HeadingBrush As New LinearGradientBrush(New RectangleF(0, 0, Me.Width, _DrawTitleHeight), _DrawTitleHeadingGradientBegin, _DrawTitleHeadingGradientEnd, _DrawTitleHeadingGradientDirection)
			Dim TextY As Integer
			Dim TitleSize As SizeF
			Dim TextBrush As New System.Drawing.SolidBrush(_DrawTitleTextColor)

			Dim ShadowBrush As System.Drawing.SolidBrush
			Dim BorderPen As System.Drawing.Pen = New System.Drawing.Pen(_DrawBorderColor, _DrawBorderWidth)
			Dim ColorScheme As String = VisualStyleInformation.ColorScheme
			If ColorScheme.Equals("Metallic") = True Then
				ShadowBrush = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
			Else
				ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
			End If
			' One pixel narrower than the control, so the right edge stays inside the client area.
			Dim HeadingArea As New Rectangle(0, 0, Me.Width - 1, _DrawTitleHeight)

			'Draw border path
			If (_DrawCornerStyle = ThemedGroupBoxCornerType.Rounded) Then
				' Rounded band: one figure from the two top arcs covers the top CornerCurve/2
				' pixels, and a rectangle covers the rest down to the band's bottom.
				HeadingPath.AddArc(New RectangleF(HeadingArea.Left, HeadingArea.Top, _CornerCurve, _CornerCurve), 180, 90)             'Top Left Corner 
				HeadingPath.AddArc(New RectangleF(HeadingArea.Width - _CornerCurve, HeadingArea.Top, _CornerCurve, _CornerCurve), 270, 90)		'Top Right Corner
				HeadingPath.AddRectangle(New RectangleF(HeadingArea.Left, (_CornerCurve / 2) + HeadingArea.Top, HeadingArea.Width, HeadingArea.Height - (_CornerCurve / 2)))
				HeadingPath.CloseAllFigures()
			Else
				HeadingPath.AddRectangle(New RectangleF(HeadingArea.Left, HeadingArea.Top, HeadingArea.Width, _DrawTitleHeight))
			End If

			DrawObj.FillPath(HeadingBrush, HeadingPath)

			'Measure text with font
			TitleSize = DrawObj.MeasureString(_Title, _DrawTitleFont)
			' Example: a heading of 20 and a text height of 13 give (20 - 13) / 2 = 3.5, which
			' rounds to the even 4, and then TitleYOffset is added. X is TitleXOffset with no
			' centering.
			TextY = CType((_DrawTitleHeight - TitleSize.Height) / 2, Integer)
			TextY = TextY + _DrawTitleYOffset

			If (_DrawTitleShadow = True) Then
				DrawObj.DrawString(_Title, _DrawTitleFont, ShadowBrush, _DrawTitleXOffset + 1, TextY + 1)
			End If
			DrawObj.DrawString(_Title, _DrawTitleFont, TextBrush, _DrawTitleXOffset, TextY)

			If _DrawDrawBorder = True Then
				' The divider runs along y equal to the heading height, the band's bottom edge.
				DrawObj.DrawLine(BorderPen, HeadingArea.Left, HeadingArea.Bottom, HeadingArea.Right, HeadingArea.Bottom)
			End If


			' The overlay is drawn last, over both the band and its text.
			RenderEffects(DrawObj)
			HeadingPath.Dispose()
			HeadingBrush.Dispose()
			TextBrush.Dispose()
			ShadowBrush.Dispose()
			BorderPen.Dispose()
		End Sub

		Private Sub RenderEffects(ByVal DrawObj As Graphics)
			' A Custom theme counts as no support, so the theme's group effect is used only under
			' Complete support with a non-Custom theme; otherwise the SpecialEffect property is
			' used. Effects other than Glass and RefractedLight draw nothing, and DrawHeadingTitle
			' is the only caller, so only the heading style shows effects.
			Dim ThemeSupport As ApplicationThemeSupport = _ThemeSupport
			Dim SpecialEffect As ApplicationThemeEffects
			If ApplicationTheme.Theme = ApplicationThemeName.Custom Then
				ThemeSupport = ApplicationThemeSupport.None
			End If

			If ThemeSupport = ApplicationThemeSupport.Complete Then
				'Grab theme setting
				SpecialEffect = ApplicationTheme.ThemeProperties.GroupSpecialEffect
			Else
				'Grab set setting
				SpecialEffect = _SpecialEffect
			End If

			Select Case SpecialEffect
				Case ApplicationThemeEffects.Glass
					Me.RenderGlass(DrawObj)
				Case ApplicationThemeEffects.RefractedLight
					Me.RenderRefractedLight(DrawObj)
			End Select
		End Sub

		''' <summary>
		''' Builds shapes over the heading band and draws the image that
		''' ApplicationTheme.RenderGlassOverlay returns for them.
		''' </summary>
		Private Sub RenderGlass(ByVal DrawObj As Graphics)
			Dim Path As New GraphicsPath
			Dim PartPath As New GraphicsPath
			' Same bounds as the heading band in DrawHeadingTitle.
			Dim Bounds As New Rectangle(0, 0, Me.Width - 1, _DrawTitleHeight)
			Dim Temp As Image

			If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then

				'Create Plane For Glass
				Path.AddArc(New RectangleF(Bounds.Left, Bounds.Top, _CornerCurve, _CornerCurve), 180, 90)             'Top Left Corner 
				Path.AddArc(New RectangleF(Bounds.Width - _CornerCurve, Bounds.Top, _CornerCurve, _CornerCurve), 270, 90)		'Top Right Corner
				' The upper shape covers the top half of the band; with a heading of 20 and a
				' curve of 10, the arc figure reaches y 5 and this rectangle runs from y 5 to 10.
				Path.AddRectangle(New RectangleF(Bounds.Left, (_CornerCurve / 2) + Bounds.Top, Bounds.Width, (Bounds.Height / 2) - (_CornerCurve / 2)))
				Path.CloseAllFigures()
			Else
				Path.AddRectangle(New RectangleF(Bounds.Left, Bounds.Top, Bounds.Width, _DrawTitleHeight / 2))
			End If


			' The lower shape is the bottom half of the band, y 10 to 20 for a 20-pixel heading.
			PartPath.AddRectangle(New RectangleF(Bounds.Left, _DrawTitleHeight / 2, Bounds.Width, _DrawTitleHeight / 2))

			Temp = VelmeNex.StrataFrame.UI.ApplicationTheme.RenderGlassOverlay(Bounds, Path, PartPath)

			' The returned image is drawn into the band bounds and disposed here after use.
			DrawObj.DrawImage(Temp, Bounds)

			Temp.Dispose()
			Path.Dispose()
			PartPath.Dispose()
		End Sub

		Private Sub RenderRefractedLight(ByVal DrawObj As Graphics)
			Dim Path As New GraphicsPath
			Dim Bounds As New Rectangle(0, 0, Me.Width - 1, _DrawTitleHeight)

			Dim Temp As Image
			' In the rounded case both halves go into one path covering the whole band; in the
			' squared case only the top half is passed.
			If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then

				'Create Plane For Light
				'Build Area for region.
				Path.AddArc(New RectangleF(Bounds.Left, Bounds.Top, _CornerCurve, _CornerCurve), 180, 90)             'Top Left Corner 
				Path.AddArc(New RectangleF(Bounds.Width - _CornerCurve, Bounds.Top, _CornerCurve, _CornerCurve), 270, 90)		'Top Right Corner
				Path.AddRectangle(New RectangleF(Bounds.Left, (_CornerCurve / 2) + Bounds.Top, Bounds.Width, (Bounds.Height / 2) - (_CornerCurve / 2)))
				Path.AddRectangle(New RectangleF(Bounds.Left, _DrawTitleHeight / 2, Bounds.Width, _DrawTitleHeight / 2))
				Path.CloseAllFigures()
			Else
				Path.AddRectangle(New RectangleF(Bounds.Left, Bounds.Top, Bounds.Width, _DrawTitleHeight / 2))
			End If


			' The overlay image comes from ApplicationTheme.RenderRefractedOverlay and is disposed
			' here after being drawn.
			Temp = VelmeNex.StrataFrame.UI.ApplicationTheme.RenderRefractedOverlay(Bounds, Path)

			DrawObj.DrawImage(Temp, Bounds)
			Temp.Dispose()
			Path.Dispose()
		End Sub

		''' <summary>
		''' Builds the fill shape for a rounded body with a tab rising above its top edge for the
		''' title; DrawBackgroundAndBorder fills the shape and disposes it.
		''' </summary>
		Private Function GetTabbedBorderPath(ByVal BackArea As Rectangle, ByVal TitleSize As SizeF) As GraphicsPath
			Dim Temp As New GraphicsPath
			Dim HalfCorner As Integer = CType(_CornerCurve / 2, Integer)
			' BackArea.Top is half the title height, so the tab rises from y 0 to the body's top
			' edge, and its arcs have that diameter.
			Dim HeadingHeight As Integer = BackArea.Top

			Temp.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)             'Top Left Corner 
			Temp.AddLine(BackArea.Left + HalfCorner, BackArea.Top, BackArea.Left + HalfCorner + _DrawTitleXOffset, BackArea.Top)

			' Example: CornerCurve 10, XOffset 10, Top 6 and title width 60 give a left tab arc
			' from 15 to 21, a top line from 21 to 81, a right arc from 81 to 87, and then a drop
			' at x 87 to the body top. DrawTitle centers the text between 15 and 87.
			Temp.AddArc(New RectangleF(BackArea.Left + HalfCorner + _DrawTitleXOffset, 0, HeadingHeight, HeadingHeight), 180, 90)      'Left Tab
			Temp.AddLine(BackArea.Left + HalfCorner + _DrawTitleXOffset + HeadingHeight, 0, BackArea.Left + HalfCorner + _DrawTitleXOffset + HeadingHeight + TitleSize.Width, 0)
			Temp.AddArc(New RectangleF(BackArea.Left + HalfCorner + _DrawTitleXOffset + HeadingHeight + TitleSize.Width, 0, HeadingHeight, HeadingHeight), 270, 90) 'Right Tab
			Temp.AddLine(BackArea.Left + HalfCorner + _DrawTitleXOffset + (HeadingHeight * 2) + TitleSize.Width, CType(HeadingHeight / 2, Integer), BackArea.Left + HalfCorner + _DrawTitleXOffset + (HeadingHeight * 2) + TitleSize.Width, BackArea.Top)
			' The caller always passes a BackArea with Left 0, so Width serves as the right edge.
			Temp.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)		'Top Right Corner
			' The middle rectangle runs from Top + CornerCurve/2 to Bottom - CornerCurve/2. The
			' top outline, this rectangle and the bottom arcs form separate figures that meet edge
			' to edge, which matters because under the path's default alternate fill mode any
			' overlap would be left unfilled.
			Temp.AddRectangle(New RectangleF(BackArea.Left, (_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - ((_CornerCurve / 2) * 2)))
			Temp.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)                'Bottom Left Corner
			Temp.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)  'Bottom Right Corner
			Temp.CloseAllFigures()

			Return Temp

		End Function

		''' <summary>
		''' Same figure layout as GetTabbedBorderPath without the tab: a rounded top edge, a middle
		''' rectangle and a rounded bottom edge.
		''' </summary>
		Private Function GetStandardBorderPath(ByVal BackArea As Rectangle) As GraphicsPath
			Dim Temp As New GraphicsPath

			Temp.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)             'Top Left Corner   
			Temp.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)		'Top Right Corner
			Temp.AddRectangle(New RectangleF(BackArea.Left, (_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - ((_CornerCurve / 2) * 2)))
			Temp.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)                'Bottom Left Corner
			Temp.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)  'Bottom Right Corner
			Temp.CloseAllFigures()

			Return Temp

		End Function

		''' <summary>
		''' Fills the body and strokes its border by the themed corner and title styles, and draws
		''' the heading band when that style is active. Every GDI object created here is disposed in
		''' Finally, including on the early exit for the label style.
		''' </summary>
		Private Sub DrawBackgroundAndBorder(ByVal DrawObj As Graphics)
			Dim BackArea As Rectangle
			Dim BorderPath As GraphicsPath = Nothing
			Dim FillBrush As LinearGradientBrush = Nothing
			' Measured once with the themed font, this size drives the body top, the tab outline
			' and the tab fill.
			Dim TitleSize As SizeF = DrawObj.MeasureString(_Title, _DrawTitleFont)
			Dim HalfCorner As Integer = CType(_CornerCurve / 2, Integer)
			Dim TitlePresent As Boolean = False
			Dim BorderPen As Pen = Nothing

			Try

				BorderPath = New GraphicsPath
				BorderPen = New Pen(_DrawBorderColor, _DrawBorderWidth)

				' Without a title, or with the heading style, the body uses the whole client area
				' minus one pixel so the border fits inside. Otherwise the body starts halfway
				' down the title, so a title on the top edge straddles the border.
				If _Title.Length = 0 OrElse _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then
					BackArea = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
					' A one-pixel-wide or one-pixel-high control gives a zero width or height,
					' which is raised to 1 because LinearGradientBrush rejects an empty rectangle.
					' Example: width 1 and height 50 give (0, 0, 0, 49), changed to (0, 0, 1, 49).
					If BackArea.Width = 0 OrElse BackArea.Height = 0 Then
						If Me.Width = 1 Then
							BackArea = New Rectangle(0, 0, 1, Me.Height - 1)
						Else
							BackArea = New Rectangle(0, 0, Me.Width - 1, 1)
						End If
					End If

				Else
					' Example: a title height of 13 on a 200x100 control gives a body of (0, 6,
					' 199, 93).
					BackArea = New Rectangle(0, CType(TitleSize.Height / 2, Integer), Me.Width - 1, Me.Height - CType(TitleSize.Height / 2, Integer) - 1)
					TitlePresent = True
				End If

				' For the tab style the gradient spans the whole control, so the tab above the
				' body shares one gradient run; in other cases it spans only BackArea. Opacity
				' becomes the alpha of both ends through Color.FromArgb.
				If TitlePresent = True AndAlso _DrawTitleStyle = ThemedGroupBoxTitleType.TitleBarInGroupBox Then
					FillBrush = New LinearGradientBrush(New Rectangle(0, 0, Me.Width - 1, Me.Height - 1), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _DrawGradientDirection)
				Else
					FillBrush = New LinearGradientBrush(BackArea, Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _DrawGradientDirection)
				End If


				Select Case _DrawCornerStyle
					Case ThemedGroupBoxCornerType.Rounded
						' The initial empty path is disposed because both helpers return a new
						' path.
						BorderPath.Dispose()
						' Only the tab style with a non-empty title gets the tab outline.
						If _DrawTitleStyle <> ThemedGroupBoxTitleType.TitleBarInGroupBox OrElse _Title.Length = 0 Then
							'Create Plane For Glass
							BorderPath = GetStandardBorderPath(BackArea)
						Else
							'Create Plane For Tabbed
							BorderPath = GetTabbedBorderPath(BackArea, TitleSize)
						End If

					Case ThemedGroupBoxCornerType.Squared

						'Create Plane For Glass
						If _DrawTitleStyle <> ThemedGroupBoxTitleType.TitleBarInGroupBox OrElse _Title.Length = 0 Then
							BorderPath.AddRectangle(BackArea)
						Else   'Tabbed Version
							' Squared tab as one polyline: along the body top to x = XOffset +
							' HalfCorner, up to y 0, across 2 x Top + title width, down to the
							' body top, then around the body. With the earlier numbers the tab
							' spans x 15 to 87.
							BorderPath.AddLine(New Point(BackArea.Left, BackArea.Top), New Point(BackArea.Left + _DrawTitleXOffset + HalfCorner, BackArea.Top))
							BorderPath.AddLine(New Point(BackArea.Left + _DrawTitleXOffset + HalfCorner, BackArea.Top), New Point(BackArea.Left + _DrawTitleXOffset + HalfCorner, 0))
							BorderPath.AddLine(New Point(BackArea.Left + _DrawTitleXOffset + HalfCorner, 0), New Point(CType(BackArea.Left + _DrawTitleXOffset + BackArea.Top * 2 + HalfCorner + TitleSize.Width, Integer), 0))
							BorderPath.AddLine(New Point(CType(BackArea.Left + _DrawTitleXOffset + BackArea.Top * 2 + HalfCorner + TitleSize.Width, Integer), 0), New Point(CType(BackArea.Left + _DrawTitleXOffset + BackArea.Top * 2 + HalfCorner + TitleSize.Width, Integer), BackArea.Top))
							BorderPath.AddLine(New Point(CType(BackArea.Left + _DrawTitleXOffset + BackArea.Top * 2 + HalfCorner + TitleSize.Width, Integer), BackArea.Top), New Point(BackArea.Right, BackArea.Top))
							BorderPath.AddLine(New Point(BackArea.Right, BackArea.Top), New Point(BackArea.Right, BackArea.Bottom))
							BorderPath.AddLine(New Point(BackArea.Right, BackArea.Bottom), New Point(BackArea.Left, BackArea.Bottom))
							BorderPath.AddLine(New Point(BackArea.Left, BackArea.Bottom), New Point(BackArea.Left, BackArea.Top))
						End If


				End Select


				' The heading band is drawn after the fill so it covers the top of the body, and
				' before the border so the outline stays on top.
				If _DrawFillBody = True Then DrawObj.FillPath(FillBrush, BorderPath)
				If _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then DrawHeadingTitle(DrawObj)


				If _DrawDrawBorder = True Then
					' The label style draws only a line along the body's top edge; Exit Sub still
					' runs the Finally block.
					If _DrawTitleStyle = ThemedGroupBoxTitleType.Label Then
						DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Top, BackArea.Right, BackArea.Top)
						Exit Sub
					End If

					Select Case _DrawCornerStyle
						Case ThemedGroupBoxCornerType.Rounded
							' Stroking BorderPath itself would also trace the inner edges of its
							' middle rectangle, so the rounded outlines are drawn segment by
							' segment instead.
							If (_DrawTitleStyle = ThemedGroupBoxTitleType.TitleBarInGroupBox) AndAlso TitleSize.Height > 0 Then
								DrawRoundedTabbedBorder(DrawObj, BackArea, BorderPen, TitleSize)
							Else
								DrawRoundedBorder(DrawObj, BackArea, BorderPen)
							End If

						Case ThemedGroupBoxCornerType.Squared

							'If the control is squared then draw a normal rectangle for all styles but tabbed when a title exists
							If (Me.Width = 1 OrElse Me.Height = 1) Then
								If (Me.Height = 1) Then
									DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Top, BackArea.Right, BackArea.Top)
								Else
									DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Top, BackArea.Left, BackArea.Bottom)
								End If
							Else
								DrawObj.DrawPath(BorderPen, BorderPath)
							End If

					End Select
				End If
			Finally

				If (Not FillBrush Is Nothing) Then FillBrush.Dispose()
				If (Not BorderPen Is Nothing) Then BorderPen.Dispose()
				If (Not BorderPath Is Nothing) Then BorderPath.Dispose()


			End Try

		End Sub

		''' <summary>
		''' Computes the inner padding as the border width plus one on every side, plus the title's
		''' measured height on top. Example: a border of 1 and a title height of 13 give left 2, top
		''' 15, right 2 and bottom 2.
		''' </summary>
		Private Function GetPadding() As Padding
			Dim Result As New Padding(_BorderWidth + 1)
			Dim Size As SizeF
			If (_Title.Length > 0) Then
				Using MeasureGraphics As Graphics = Me.CreateGraphics
					' Measures with the user's _TitleFont rather than the themed _DrawTitleFont,
					' using a temporary Graphics that Using disposes.
					Size = MeasureGraphics.MeasureString(_Title, _TitleFont)
				End Using
				Result.Top = Result.Top + CType(Size.Height, Integer)
			End If
			Return Result
		End Function

		''' <summary>
		''' Strokes a rounded rectangle as four arcs and four lines rather than one path.
		''' </summary>
		Private Sub DrawRoundedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As Pen)
			' Straight segments start one pixel inside where the arcs end: a curve of 10 puts the
			' arc ends at 5 and the line ends at 4.
			Dim Offset As Integer = CType(_CornerCurve / 2, Integer) - 1

			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90) 'Top Left Corner
			' Left is always 0, so BackArea.Width is the right edge here and in the lines below.
			DrawObj.DrawLine(BorderPen, Offset, BackArea.Top, BackArea.Width - Offset, BackArea.Top)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90) 'Top Right Corner
			DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + Offset, BackArea.Width, BackArea.Bottom - Offset)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90) 'Bottom Right Corner
			DrawObj.DrawLine(BorderPen, BackArea.Width - Offset, BackArea.Bottom, BackArea.Left + Offset, BackArea.Bottom)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90) 'Bottom Left Corner
			DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - Offset, BackArea.Left, BackArea.Top + Offset)
		End Sub

		''' <summary>
		''' Strokes the outline that matches GetTabbedBorderPath: the body corners and edges plus
		''' the tab's vertical sides, arcs and top line.
		''' </summary>
		Private Sub DrawRoundedTabbedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As Pen, ByVal TitleSize As SizeF)
			Dim Offset As Integer = CType(_CornerCurve / 2, Integer) - 1
			Dim HalfCorner As Integer = CType(_CornerCurve / 2, Integer)
			Dim HeadingHeight As Integer = BackArea.Top

			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90) 'Top Left Corner
			DrawObj.DrawLine(BorderPen, BackArea.Left + HalfCorner, BackArea.Top, BackArea.Left + HalfCorner + _DrawTitleXOffset, BackArea.Top)
			' The tab's left side rises from the body top to one pixel below half the tab height,
			' where the tab arc begins.
			DrawObj.DrawLine(BorderPen, BackArea.Left + HalfCorner + _DrawTitleXOffset, BackArea.Top, BackArea.Left + HalfCorner + _DrawTitleXOffset, CType(HeadingHeight / 2, Integer) - 1)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + HalfCorner + _DrawTitleXOffset, 0, HeadingHeight, HeadingHeight), 180, 90)
			DrawObj.DrawLine(BorderPen, BackArea.Left + (HalfCorner - 1) + _DrawTitleXOffset + CType(HeadingHeight / 2, Integer), 0, BackArea.Left + _DrawTitleXOffset + (HeadingHeight * 2) + 2 + TitleSize.Width, 0)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + HalfCorner + _DrawTitleXOffset + HeadingHeight + TitleSize.Width, 0, HeadingHeight, HeadingHeight), 270, 90)
			DrawObj.DrawLine(BorderPen, BackArea.Left + HalfCorner + _DrawTitleXOffset + (HeadingHeight * 2) + TitleSize.Width, CType(HeadingHeight / 2, Integer) - 1, BackArea.Left + HalfCorner + _DrawTitleXOffset + (HeadingHeight * 2) + TitleSize.Width, BackArea.Top)
			DrawObj.DrawLine(BorderPen, BackArea.Left + HalfCorner + _DrawTitleXOffset + (HeadingHeight * 2) + TitleSize.Width, BackArea.Top, BackArea.Width - Offset, BackArea.Top)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90) 'Top Right Corner
			DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + Offset, BackArea.Width, BackArea.Bottom - Offset)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90) 'Bottom Right Corner
			DrawObj.DrawLine(BorderPen, BackArea.Width - Offset, BackArea.Bottom, BackArea.Left + Offset, BackArea.Bottom)
			DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90) 'Bottom Left Corner
			DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - Offset, BackArea.Left, BackArea.Top + Offset)
		End Sub


		Private Sub UpdateColorsForVista()
			' Applies only on Vista and only while GradientBegin is still at its default; the
			' drawn gradient start then becomes the GradientActiveCaption system color. Callers
			' run it after the _Draw fields are set, so it replaces whatever start color was
			' chosen there.
			If _isVista = False OrElse ShouldSerializeGradientBegin = True Then Exit Sub

			_DrawGradientBegin = SystemColors.GradientActiveCaption


		End Sub

		''' <summary>
		''' Hooks the parent's Move, Resize and ParentChanged events to repaint this control. It is
		''' called from the Load handler, so only the parent present at load is hooked, and nothing
		''' is hooked without one.
		''' </summary>
		Private Sub AddParentHandlers()
			If Not Me.Parent Is Nothing Then
				AddHandler Me.Parent.Move, AddressOf ForcedRedraw
				AddHandler Me.Parent.Resize, AddressOf ForcedRedraw
				AddHandler Me.Parent.ParentChanged, AddressOf ForcedRedraw
			End If
		End Sub

		''' <summary>
		''' Must run while Parent is still the control that was hooked; run against a different
		''' parent, it leaves the handlers on the old one attached.
		''' </summary>
		Private Sub RemoveParentHandlers()
			If Not Me.Parent Is Nothing Then
				RemoveHandler Me.Parent.Move, AddressOf ForcedRedraw
				RemoveHandler Me.Parent.Resize, AddressOf ForcedRedraw
				RemoveHandler Me.Parent.ParentChanged, AddressOf ForcedRedraw
			End If
		End Sub

		Private Sub ForcedRedraw(ByVal sender As Object, ByVal e As System.EventArgs)
			If (MyBase.IsHandleCreated) Then
				Invalidate()
			End If
		End Sub
		#End Region

		#Region "Event Handlers"
		''' <summary>
		''' Sets the base Padding, which lays out child controls, to the border and title padding
		''' plus the user's extra Padding, then starts tracking the parent. Example: GetPadding (2,
		''' 15, 2, 2) plus a Padding of 3 on every side gives (5, 18, 5, 5).
		''' </summary>
		Private Sub ThemedGroupBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
			Dim Padding As Padding = Me.GetPadding
			If Not Me.DesignMode Then _Loaded = True
			Padding.Top = Padding.Top + _Padding.Top
			Padding.Left = Padding.Left + _Padding.Left
			Padding.Right = Padding.Right + _Padding.Right
			Padding.Bottom = Padding.Bottom + _Padding.Bottom

			' Layout is suspended around the change and resumed with False, so no layout pass is
			' forced immediately.
			SuspendLayout()
			MyBase.Padding = Padding
			ResumeLayout(False)

			Me.AddParentHandlers()
		End Sub

		''' <summary>
		''' These handlers all invalidate once a handle exists, so after any move, reparenting,
		''' resize, system color change or visibility change the background bitmap and title layout
		''' are rebuilt on the next paint.
		''' </summary>
		Private Sub ThemedGroupBox_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
			If (MyBase.IsHandleCreated) Then
				Invalidate()
			End If
		End Sub

		Private Sub ThemedGroupBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
			If (MyBase.IsHandleCreated) Then

				Invalidate()
			End If
		End Sub

		Private Sub ThemedGroupBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
			If (MyBase.IsHandleCreated) Then

				Invalidate()
			End If
		End Sub

		Private Sub ThemedGroupBox_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
			If (MyBase.IsHandleCreated) Then

				Invalidate()
			End If
		End Sub

		Private Sub ThemedGroupBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

			If (MyBase.IsHandleCreated) Then
				Invalidate()
			End If
		End Sub
#End Region

		#Region "ILocalizable Implementation"

		''' <summary>
		''' Specifies the unique language key used to identify the localized string for this control in the Language class.
		''' </summary>
		<System.ComponentModel.Category("StrataFrame: Application"), _
		    System.ComponentModel.Description("Specifies the unique language key used to identify the localized string for this control in the Language class.")> _
		    Public Property LocalizationKey() As String Implements VelmeNex.StrataFrame.UI.ILocalizable.LocalizationKey
			Get
				Return _LocalizationKey
			End Get
			Set(ByVal value As String)
				_LocalizationKey = value

				Try
					' Outside design mode, localization is applied as soon as the key is set, and
					' any failure is ignored.
					If Not (DesignMode) Then VelmeNex.StrataFrame.UI.Localization.SetLocalizationOnControl(Me)
				Catch ex As System.Exception
					'Ignore at design time.
				End Try
			End Set
		End Property


		''' <summary>
		''' Specifies the name of the property to localize in this control.
		''' </summary>
		<System.ComponentModel.Category("StrataFrame: Application"), _
		    System.ComponentModel.Description("Specifies the name of the property to localize in this control.")> _
		    Public Property PropertyToLocalize() As String Implements VelmeNex.StrataFrame.UI.ILocalizable.PropertyToLocalize
			Get
				Return _PropertyToLocalize
			End Get
			Set(ByVal value As String)
				_PropertyToLocalize = value
			End Set
		End Property


		''' <summary>
		''' Specifies that this control has other localizable object that need to be set simultaniously when the localization key is set.
		''' </summary>
		<System.ComponentModel.Browsable(False)> Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements VelmeNex.StrataFrame.UI.ILocalizable.HasAdditionalLocalizations
			Get
				' No further localizable parts exist, so only PropertyToLocalize is set.
				Return False
			End Get
		End Property

		''' <summary>
		''' Allows specialized localization when using more complex localization patters.
		''' </summary>
		Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements VelmeNex.StrataFrame.UI.ILocalizable.SetLocalization
			Dim Success As Boolean = False

			' Only the exact, case-sensitive name Title is handled, through the Title setter, so
			' Nothing becomes empty and a repaint is requested. Any other name returns False, and
			' a Nothing PropertyName throws here.
			If PropertyName.Equals("Title") Then
				Success = True
				Me.Title = LocalizedText
			End If

			Return Success
		End Function
		#End Region

		#Region "Public Methods"
		Public Sub ForceRedraw()
			' Unlike the internal redraw paths, this invalidates without first checking for a
			' handle.
			Invalidate()
		End Sub
		#End Region

		#Region "IInitOnFormLoad Implementation"

		Protected Property InitializationPriority() As Integer Implements VelmeNex.StrataFrame.UI.IInitOnFormLoad.InitializationPriority
			Get
				' Always 0; assignments are ignored.
				Return 0
			End Get
			Set(ByVal value As Integer)
			End Set
		End Property

		Protected Overridable Sub InitializeObject() Implements VelmeNex.StrataFrame.UI.IInitOnFormLoad.InitializeObject
			' Reached through the IInitOnFormLoad interface, which the ParentContainer setter
			' registers with the container at runtime; it applies this control's localization.
			VelmeNex.StrataFrame.UI.Localization.SetLocalizationOnControl(Me)
		End Sub

		Public Event ParentFormLoading As VelmeNex.StrataFrame.UI.IInitOnFormLoad.ParentFormLoadingEventHandler Implements VelmeNex.StrataFrame.UI.IInitOnFormLoad.ParentFormLoading

		Protected Overridable Sub RaiseParentFormLoadingEvent() Implements VelmeNex.StrataFrame.UI.IInitOnFormLoad.RaiseParentFormLoadingEvent
			' Raises ParentFormLoading with no arguments to whatever handlers are attached.
			RaiseEvent ParentFormLoading()
		End Sub
		#End Region

		#Region "ISupportInitialize Implementation"

		Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
		End Sub

		Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
		End Sub
		#End Region

		#Region "IThemeChangedWatcher Implementation"

		Public Sub OnApplicationThemeChanged(ByVal properties As UI.ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
			' The properties argument is not read; SetThemeProperties picks up the new theme from
			' the application theme on the next paint.
			RedrawControl(True)
		End Sub
#End Region
	End Class

End Namespace
