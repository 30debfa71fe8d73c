' Draws a group-box container with a gradient body, a square or rounded border, and a title drawn
' as a tab, as plain text, as a filled heading strip inside the box, or above a single rule.
' Public properties hold the developer's settings. On every paint, DrawControl calls
' SetThemeProperties, which copies those settings into the _Draw fields and, depending on
' ThemeSupport and the current application theme, overwrites some of them with theme values; all
' rendering then reads only the _Draw fields. When the background is transparent,
' OnPaintBackground first captures what the base class paints into a bitmap, and DrawControl lays
' that bitmap down before the body, border and title. Property setters and parent or size events
' request repaints through Invalidate, and the Load handler turns border width and title height
' into the base Padding so child controls sit inside the frame.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel.Design
Imports System.ComponentModel

Namespace UI.Windows.Forms
   ''' <summary>
   ''' The control takes part in localization of its Title, in the parent container's form-load
   ''' initialization, in designer initialization batching, and in application theme change
   ''' notifications. The Designer attribute binds a separate design-time designer by its
   ''' assembly-qualified name.
   ''' </summary>
   <System.Drawing.ToolboxBitmap(GetType(IconFinder), "ThemedGroupBox.bmp"), _
   ToolboxItem(True), _
   Designer("VelmeNex.StrataFrame.Extensibility.ThemedGroupBoxDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.0.0, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
   Public Class ThemedGroupBox
      Implements UI.ILocalizable, UI.IInitOnFormLoad, System.ComponentModel.ISupportInitialize, IThemeChangedWatcher

      ' Primary drawing properties
      Private _DrawGradientBegin As Color
      ''' <summary>
      ''' The _Draw fields hold the values actually used for rendering. They are rebuilt from the
      ''' property backers and the application theme at the start of every DrawControl call, so
      ''' writing to them anywhere else lasts only until the next paint.
      ''' </summary>
      Private _DrawGradientEnd As Color
      Private _DrawTitleHeadingGradientBegin As Color
      Private _DrawTitleHeadingGradientEnd As Color
      Private _DrawTitleTextColor As Color
      Private _DrawBorderColor As Color
      Private _DrawBaseBackgroundColor As Color
      Private _DrawBorderWidth As Integer
      Private _DrawCornerStyle As ThemedGroupBoxCornerType
      Private _DrawDrawBorder As Boolean
      Private _DrawFillBody As Boolean
      Private _DrawGradientDirection As LinearGradientMode
      Private _DrawTitleFont As Font
      Private _DrawTitleHeight As Integer
      Private _DrawTitleHeadingGradientDirection As LinearGradientMode
      Private _DrawTitleShadow As Boolean
      Private _DrawTitleStyle As ThemedGroupBoxTitleType
      Private _DrawTitleXOffset As Integer
      Private _DrawTitleYOffset As Integer
      Private _DrawBackgroundOpacity As Integer

      ' System Property Backers
      Private _BaseBackgroundColor As Color = SystemColors.Control
      ''' <summary>
      ''' When True, OnPaintBackground captures the parent's look into _Background and DrawControl
      ''' draws that bitmap. When False, DrawControl clears the control with the base background
      ''' color instead.
      ''' </summary>
      Private _TransparentBackground As Boolean = True
      Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.FullSupport
      Private _DrawBorder As Boolean = True
      Private _SpecialEffect As ApplicationThemeEffects
      ''' <summary>
      ''' This default must stay identical to the font built in ShouldSerializeTitleFont and
      ''' ResetTitleFont; otherwise the designer would always write the font out, or a reset would
      ''' restore a different font.
      ''' </summary>
      Private _TitleFont As Font = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
      Private _TitleHeadingGradientEnd As Color = SystemColors.Highlight
      Private _TitleHeadingGradientBegin As Color = SystemColors.Highlight
      Private _TitleHeadingGradientDirection As LinearGradientMode = LinearGradientMode.Horizontal
      ''' <summary>
      ''' Besides being the default, 20 acts as a marker in SetThemeProperties: under full theme
      ''' support, the theme's heading height replaces this value only while it is still exactly 20.
      ''' </summary>
      Private _TitleHeight As Integer = 20
      Private _TitleShadow As Boolean = True
      Private _TitleYOffset As Integer
      Private _BackgroundOpacity As Integer = 255
      Private _TitleStyle As ThemedGroupBoxTitleType = ThemedGroupBoxTitleType.Tabbed
      Private _TitleXOffset As Integer = 10
      Private _FillBody As Boolean = True
      Private _GradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
      Private _BorderColor As Color = SystemColors.Highlight
      Private _BorderWidth As Integer = 1
      ''' <summary>
      ''' Used as the diameter of every corner arc. Half of it (5 by default) is where straight
      ''' edges meet the arcs and how far the tabbed title is pushed in from the left corner.
      ''' </summary>
      Private _CornerCurve As Integer = 10
      Private _GradientEnd As Color = SystemColors.GradientInactiveCaption
      Private _GradientBegin As Color = SystemColors.InactiveCaptionText
      Private _CornerStyle As ThemedGroupBoxCornerType = ThemedGroupBoxCornerType.Rounded
      Private _TitleTextColor As Color = SystemColors.ControlText
      ''' <summary>
      ''' Rendering and GetPadding read _Title.Length directly, so this field is kept non-null by
      ''' the Title setter.
      ''' </summary>
      Private _Title As String = "Group Box"
      ''' <summary>
      ''' Holds only the developer's extra padding. The Load handler adds it to the computed border
      ''' and title padding before assigning the base Padding.
      ''' </summary>
      Private _Padding As Padding
      ''' <summary>
      ''' Cleared by BeginUpdate so that OnStrataPaint skips drawing until EndUpdate runs.
      ''' </summary>
      Private _AllowPaint As Boolean = True
      ''' <summary>
      ''' Set only at runtime, when the Load event fires outside design mode.
      ''' </summary>
      Private _Loaded As Boolean
      Private _ParentContainer As IContainerControl
      ''' <summary>
      ''' Snapshot of the background painted by the base class, sized to the control. It is replaced
      ''' on each background paint and drawn under the body, and under the title backdrop for the
      ''' Standard and HeadingBelowGroupBox styles.
      ''' </summary>
      Private _Background As Bitmap
      ''' <summary>
      ''' Gates UpdateColorsForVista; while False, that method changes nothing.
      ''' </summary>
      Private _isVista As Boolean

#Region " System Properties "
      ''' <summary>
      ''' Reaches rendering through _DrawBaseBackgroundColor. That value clears the control when the
      ''' background is not transparent, and clears the title backdrop when no captured background
      ''' exists. When a non-Windows theme is in use with any theme support, the theme's solid
      ''' background replaces it.
      ''' </summary>
      <Category("StrataFrame: Appearance"), _
       Description("The background color of the control.  This is only used when TransparentBackground is set to False."), _
       DefaultValue(GetType(System.Drawing.Color), "Control")> _
      Public Property BaseBackgroundColor() As Color
         Get
            Return Me._BaseBackgroundColor
         End Get
         Set(ByVal Value As Color)
            Me._BaseBackgroundColor = Value
         End Set
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("Determines if the background of the group box is transparent showing through to the parent control on non-filled in areas."), _
       DefaultValue(True)> _
      Public Property TransparentBackground() As Boolean
         Get
            Return Me._TransparentBackground
         End Get
         Set(ByVal Value As Boolean)
            Me._TransparentBackground = Value
         End Set
      End Property
      ''' <summary>
      ''' None keeps every developer setting. Any value other than None or FullSupport takes only
      ''' colors from the theme. FullSupport also takes border, fill, opacity, layout and title
      ''' style from the theme. The Windows theme is treated like None.
      ''' </summary>
      <Category("StrataFrame: Application Theme"), _
       Description("Determines how the control will support the application theme.")> _
      Public Overridable Property ThemeSupport() As ApplicationThemeSupport
         Get
            Return Me._ThemeSupport
         End Get
         Set(ByVal Value As ApplicationThemeSupport)
            Me._ThemeSupport = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("Determines if a border will be drawn around the edge of the control."), _
       DefaultValue(True)> _
      Public Property DrawBorder() As Boolean
         Get
            Return Me._DrawBorder
         End Get
         Set(ByVal Value As Boolean)
            Me._DrawBorder = Value
            RedrawControl(True)
         End Set
      End Property

      ''' <summary>
      ''' At runtime this holds whatever container was assigned. In design mode, an empty value is
      ''' resolved lazily from the designer host's root component, provided that root implements
      ''' IContainerControl and is not this control itself. Any failure while querying the designer
      ''' is swallowed, and the current value is returned.
      ''' </summary>
      Public Property ParentContainer() As IContainerControl Implements UI.IInitOnFormLoad.ParentContainer
         Get
            Try
               If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
                  Dim host As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
                  If host IsNot Nothing Then
                     ' Array.IndexOf returns -1 when IContainerControl is not among the root
                     ' component's interfaces, so such a root yields no container rather than a
                     ' failed cast.
                     If Array.IndexOf(Of Type)(host.RootComponent.GetType().GetInterfaces(), GetType(IContainerControl)) <= -1 AndAlso _
                        host.RootComponent IsNot Me Then
                        _ParentContainer = Nothing
                     ElseIf host.RootComponent Is Me Then
                        _ParentContainer = Nothing
                     Else
                        _ParentContainer = CType(host.RootComponent, IContainerControl)
                     End If
                  End If
               End If
            Catch ex As Exception
            End Try
            Return _ParentContainer
         End Get
         Set(ByVal value As IContainerControl)
            ' Registration happens only at runtime, so that the container calls InitializeObject
            ' when the form loads; the designer never registers the control.
            If Not Me.DesignMode AndAlso value IsNot Nothing Then
               value.AddObjectToInitOnLoad(Me)
            End If
            _ParentContainer = value
         End Set
      End Property

      ''' <summary>
      ''' Used only by RenderEffects, which runs only while drawing a HeadingInGroupBox title. Under
      ''' full theme support the theme's group effect is used instead, and serialization keeps this
      ''' value only when it is not zero.
      ''' </summary>
      <Category("StrataFrame: Title"), _
       Description("The type of special effect that will be applied to the title area.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
      Public Property SpecialEffect() As ApplicationThemeEffects
         Get
            Return Me._SpecialEffect
         End Get
         Set(ByVal Value As ApplicationThemeEffects)
            Me._SpecialEffect = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Title"), _
       Description("The ending gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
      Public Property TitleHeadingGradientEnd() As Color
         Get
            Return Me._TitleHeadingGradientEnd
         End Get
         Set(ByVal Value As Color)
            Me._TitleHeadingGradientEnd = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Title"), _
       Description("The beginning gradient for the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
      Public Property TitleHeadingGradientBegin() As Color
         Get
            Return Me._TitleHeadingGradientBegin
         End Get
         Set(ByVal Value As Color)
            Me._TitleHeadingGradientBegin = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Title"), _
       Description("The direction the gradient will flow in the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox.")> _
      Public Property TitleHeadingGradientDirection() As LinearGradientMode
         Get
            Return Me._TitleHeadingGradientDirection
         End Get
         Set(ByVal Value As LinearGradientMode)
            Me._TitleHeadingGradientDirection = Value
            RedrawControl(True)
         End Set
      End Property
      ''' <summary>
      ''' Sets the height of the gradient heading strip and of the glass or refracted overlays drawn
      ''' over it. Under full theme support, the theme's height is used while this value remains 20.
      ''' </summary>
      <Category("StrataFrame: Title"), _
       Description("The height of the title header.  This property is only used when the TitleStyle property is set to HeadingInGroupBox."), _
       DefaultValue(20)> _
      Public Property TitleHeight() As Integer
         Get
            Return Me._TitleHeight
         End Get
         Set(ByVal Value As Integer)
            Me._TitleHeight = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Title"), _
       Description("Determines if a shadow will be placed behind the title."), _
       DefaultValue(True)> _
      Public Property TitleShadow() As Boolean
         Get
            Return Me._TitleShadow
         End Get
         Set(ByVal Value As Boolean)
            Me._TitleShadow = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Title"), _
       Description("The Y offset of the title text in pixels."), _
       DefaultValue(0)> _
      Public Property TitleYOffset() As Integer
         Get
            Return Me._TitleYOffset
         End Get
         Set(ByVal Value As Integer)
            Me._TitleYOffset = Value
            RedrawControl(True)
         End Set
      End Property
      ''' <summary>
      ''' Used as the alpha channel of both body gradient colors through Color.FromArgb, which
      ''' accepts only 0-255. Any other value makes the brush creation in DrawBackgroundAndBorder
      ''' throw during paint.
      ''' </summary>
      <Category("StrataFrame: Appearance"), _
       Description("The alpha channel that will be used when rendering the background area.  The valid values are 0-255 with 0 being completely transparent."), _
       DefaultValue(255)> _
      Public Property BackgroundOpacity() As Integer
         Get
            Return Me._BackgroundOpacity
         End Get
         Set(ByVal Value As Integer)
            Me._BackgroundOpacity = Value
            RedrawControl(True)
         End Set
      End Property
      ''' <summary>
      ''' Under full theme support, the theme's group title style decides the drawing instead of
      ''' this value. This value still chooses which theme text color applies before full support
      ''' overrides it.
      ''' </summary>
      <Category("StrataFrame: Title"), _
       Description("Determines how the title will be drawn and placed within the group box.")> _
      Public Property TitleStyle() As ThemedGroupBoxTitleType
         Get
            Return Me._TitleStyle
         End Get
         Set(ByVal Value As ThemedGroupBoxTitleType)
            Me._TitleStyle = Value
            RedrawControl(True)
         End Set
      End Property
      ''' <summary>
      ''' Serves both as the text's left position for Standard and heading titles and as the
      ''' distance from the rounded corner to where the tab starts for the Tabbed style. For
      ''' example, with the default 10 and a corner curve of 10, the tab begins at x = 15.
      ''' </summary>
      <Category("StrataFrame: Title"), _
       Description("The X offset of the title text in pixels."), _
       DefaultValue(10)> _
      Public Property TitleXOffset() As Integer
         Get
            Return Me._TitleXOffset
         End Get
         Set(ByVal Value As Integer)
            Me._TitleXOffset = Value
            RedrawControl(True)
         End Set
      End Property
      ''' <summary>
      ''' When False, the body path is built but not filled, so only the background (captured or
      ''' cleared), the title and the border are visible.
      ''' </summary>
      <Category("StrataFrame: Appearance"), _
       Description("Determines if the body of the control will be filled with a solid color or gradient.  When False, the body will be transparent."), _
       DefaultValue(True)> _
      Public Property FillBody() As Boolean
         Get
            Return Me._FillBody
         End Get
         Set(ByVal value As Boolean)
            Me._FillBody = value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("The direction the gradient will flow on the background.")> _
      Public Property GradientDirection() As LinearGradientMode
         Get
            Return Me._GradientDirection
         End Get
         Set(ByVal Value As LinearGradientMode)
            Me._GradientDirection = Value
         End Set
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("The color of the border drawn around the body of the control.")> _
      Public Property BorderColor() As Color
         Get
            Return Me._BorderColor
         End Get
         Set(ByVal Value As Color)
            Me._BorderColor = Value
            RedrawControl(True)
         End Set
      End Property
      ''' <summary>
      ''' An out-of-range value leaves the previous width in place and triggers no redraw. The width
      ''' also feeds GetPadding, which adds one more pixel on every side.
      ''' </summary>
      <Category("StrataFrame: Appearance"), _
       Description("The width of the border drawn around the body of the control. Valid width range is 1-2."), _
       DefaultValue(1)> _
      Public Property BorderWidth() As Integer
         Get
            Return Me._BorderWidth
         End Get
         Set(ByVal Value As Integer)
            'We only allow the border width to be 1-2 pixels.
            If Value < 1 OrElse Value > 2 Then Exit Property
            Me._BorderWidth = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("The font used for the title text.")> _
      Public Property TitleFont() As Font
         Get
            Return Me._TitleFont
         End Get
         Set(ByVal Value As Font)
            Me._TitleFont = Value
            RedrawControl(True)
         End Set
      End Property

      ''' <summary>
      ''' Not settable, so every arc in the render methods uses the default diameter of 10.
      ''' </summary>
      <Category("StrataFrame: Appearance"), _
       Description("The amount of curve that will be applied to the rounded corners.  This is only implemented when the BorderStyle property is set to Rounded."), _
       DefaultValue(10), _
       Browsable(False)> _
      Public ReadOnly Property CornerCurve() As Integer
         Get
            Return Me._CornerCurve
         End Get
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("The ending gradient color used when rendering the background.")> _
      Public Property GradientEnd() As Color
         Get
            Return Me._GradientEnd
         End Get
         Set(ByVal Value As Color)
            Me._GradientEnd = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("The beginning gradient color used when rendering the background.")> _
      Public Property GradientBegin() As Color
         Get
            Return Me._GradientBegin
         End Get
         Set(ByVal Value As Color)
            Me._GradientBegin = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Appearance"), _
       Description("The style of border that will be applied to the control.")> _
      Public Property CornerStyle() As ThemedGroupBoxCornerType
         Get
            Return Me._CornerStyle
         End Get
         Set(ByVal Value As ThemedGroupBoxCornerType)
            Me._CornerStyle = Value
            RedrawControl(True)
         End Set
      End Property
      <Category("StrataFrame: Title"), _
       Description("")> _
      Public Property TitleTextColor() As Color
         Get
            Return Me._TitleTextColor
         End Get
         Set(ByVal Value As Color)
            Me._TitleTextColor = Value
            RedrawControl(True)
         End Set
      End Property
      ''' <summary>
      ''' A null value is stored as an empty string. An empty title makes DrawBackgroundAndBorder
      ''' use the whole control as the body with no tab cutout, and keeps GetPadding from adding
      ''' title height.
      ''' </summary>
      <Category("StrataFrame: Title"), _
       Description("The title text of the group box."), _
       DefaultValue("Group Box")> _
      Public Property Title() As String
         Get
            Return Me._Title
         End Get
         Set(ByVal Value As String)
            If String.IsNullOrEmpty(Value) Then Value = String.Empty
            Me._Title = Value
            RedrawControl(True)
         End Set
      End Property

      ''' <summary>
      ''' Shadows the base Padding so that the designer edits only the extra padding. The effective
      ''' base Padding is computed on Load from border, title and this value.
      ''' </summary>
      <DesignOnly(True)> _
      Public Shadows Property Padding() As Padding
         Get
            Return _Padding
         End Get
         Set(ByVal value As System.Windows.Forms.Padding)
            _Padding = value
            RedrawControl(True)
         End Set
      End Property

      ''' <summary>
      ''' Reads always return Transparent, and writes are discarded, so the base background painting
      ''' captured in OnPaintBackground never uses a solid back color. Hiding the property keeps
      ''' designers from serializing it.
      ''' </summary>
      <Browsable(False), _
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Public Overrides Property BackColor() As Color
         Get
            'We always return transparent for the back color
            Return Color.Transparent
         End Get
         Set(ByVal Value As Color)
            'Do nothing, we always return transparent for the back Color
         End Set
      End Property

      ''' <summary>
      ''' Instead of painting to the screen, this sends the base background painting into an
      ''' off-screen bitmap the size of the control. DrawControl later draws that bitmap as the
      ''' transparent backdrop. Nothing is captured before the window handle exists or when
      ''' TransparentBackground is False, and any drawing failure is swallowed, which leaves
      ''' _Background empty for that paint.
      ''' </summary>
      Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
         If Not Me.IsHandleCreated Then Return
         If Not _TransparentBackground Then Return
         Try
            Try
               If _Background IsNot Nothing Then
                  _Background.Dispose()
               End If
            Catch ex As Exception
            Finally
               _Background = Nothing
            End Try

            ' A new bitmap is made on every call, so it always matches the current Width and
            ' Height. A control with zero width or height makes the constructor throw, and the
            ' outer Catch absorbs that.
            _Background = New Bitmap(Me.Width, Me.Height)
            Dim g As Graphics = Graphics.FromImage(_Background)
            Dim newEvent As New PaintEventArgs(g, e.ClipRectangle)
            ' A fresh PaintEventArgs wraps the bitmap's Graphics with the original clip rectangle,
            ' so the base implementation draws into the bitmap instead of onto the window.
            MyBase.OnPaintBackground(newEvent)
            g.Dispose()
            newEvent.Dispose()
         Catch ex As Exception
         End Try
      End Sub

      ''' <summary>
      ''' The paint hook supplied by the base class. Drawing is skipped while BeginUpdate is in
      ''' effect or before a window handle exists.
      ''' </summary>
      Protected Overrides Sub OnStrataPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
         If Not _AllowPaint Then Exit Sub
         If Not Me.IsHandleCreated Then Exit Sub
         DrawControl(e.Graphics)
      End Sub

      ''' <summary>
      ''' The ShouldSerialize and Reset pairs below follow the designer naming convention. Each
      ''' ShouldSerialize method reports whether the backer differs from the default given in its
      ''' field initializer, and each Reset method restores that default and invalidates. The
      ''' defaults in the field initializers, the Reset methods and the ShouldSerialize methods must
      ''' all agree.
      ''' </summary>
      Private Function ShouldSerializeSpecialEffect() As Boolean
         Return Not Me._SpecialEffect = Nothing
      End Function

      Private Sub ResetSpecialEffect()
         Me._SpecialEffect = Nothing
         Me.Invalidate()
      End Sub

      Private Function ShouldSerializeThemeSupport() As Boolean
         Return Not Me._ThemeSupport = ApplicationThemeSupport.FullSupport
      End Function

      Private Sub ResetThemeSupport()
         Me._ThemeSupport = ApplicationThemeSupport.FullSupport
         Me.Invalidate()
      End Sub
      ''' <summary>
      ''' With no matching Reset method, the designer can still decide whether to write Padding: it
      ''' is kept only when any side is non-zero.
      ''' </summary>
      Private Function ShouldSerializePadding() As Boolean
         Return Not Me._Padding.Equals(New System.Windows.Forms.Padding(0))
      End Function

      Private Function ShouldSerializeTitleFont() As Boolean
         Return Not Me._TitleFont.Equals(New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel))
      End Function

      Private Sub ResetTitleFont()
         Me._TitleFont = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
         Me.Invalidate()
      End Sub

      Private Function ShouldSerializeTitleHeadingGradientEnd() As Boolean
         Return Me._TitleHeadingGradientEnd <> SystemColors.Highlight
      End Function
      Private Sub ResetTitleHeadingGradientEnd()
         Me._TitleHeadingGradientEnd = SystemColors.Highlight
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeTitleHeadingGradientBegin() As Boolean
         Return Me._TitleHeadingGradientBegin <> SystemColors.Highlight
      End Function
      Private Sub ResetTitleHeadingGradientBegin()
         Me._TitleHeadingGradientBegin = SystemColors.Highlight
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeTitleHeadingGradientDirection() As Boolean
         Return Me._TitleHeadingGradientDirection <> LinearGradientMode.Horizontal
      End Function
      Private Sub ResetTitleHeadingGradientDirection()
         Me._TitleHeadingGradientDirection = LinearGradientMode.Horizontal
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeTitleStyle() As Boolean
         Return Me._TitleStyle <> ThemedGroupBoxTitleType.Tabbed
      End Function
      Private Sub ResetTitleStyle()
         Me._TitleStyle = ThemedGroupBoxTitleType.Tabbed
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeTitleTextColor() As Boolean
         Return Me._TitleTextColor <> SystemColors.ControlText
      End Function
      Private Sub ResetTitleTextColor()
         Me._TitleTextColor = SystemColors.ControlText
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeGradientBegin() As Boolean
         Return Me._GradientBegin <> SystemColors.InactiveCaptionText
      End Function
      Private Sub ResetGradientBegin()
         Me._GradientBegin = SystemColors.InactiveCaptionText
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeGradientEnd() As Boolean
         Return Me._GradientEnd <> SystemColors.GradientInactiveCaption
      End Function
      Private Sub ResetGradientEnd()
         Me._GradientEnd = SystemColors.GradientInactiveCaption
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeBorderColor() As Boolean
         Return Me._BorderColor <> SystemColors.Highlight
      End Function
      Private Sub ResetBorderColor()
         Me._BorderColor = SystemColors.Highlight
         Me.Invalidate()
      End Sub

      Private Function ShouldSerializeCornerStyle() As Boolean
         Return Me._CornerStyle <> ThemedGroupBoxCornerType.Rounded
      End Function
      Private Sub ResetCornerStyle()
         Me._CornerStyle = ThemedGroupBoxCornerType.Rounded
         Me.Invalidate()
      End Sub
      Private Function ShouldSerializeGradientDirection() As Boolean
         Return Me._GradientDirection <> LinearGradientMode.ForwardDiagonal
      End Function
      Private Sub ResetGradientDirection()
         Me._GradientDirection = LinearGradientMode.ForwardDiagonal
         Me.Invalidate()
      End Sub
#End Region

#Region " Private Methods "
      ''' <summary>
      ''' Copies every developer setting into its _Draw counterpart. This gives SetThemeProperties a
      ''' full baseline to overwrite selectively, so any field the theme does not touch renders with
      ''' the developer's value.
      ''' </summary>
      Private Sub SetDrawingProperties()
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

      ''' <summary>
      ''' Builds the effective drawing values for one paint. It starts from the developer's values,
      ''' returns early when theme support is None or the Windows theme is active, otherwise pulls
      ''' colors from the theme, then layout values under full support, and finally applies the
      ''' Vista color adjustment for the Aero and Vista themes. The order matters, because each
      ''' stage overwrites the previous one.
      ''' </summary>
      Private Sub SetThemeProperties()
         SetDrawingProperties()

         'Do we even bother with the theme?
         If _ThemeSupport = ApplicationThemeSupport.None OrElse _
                  ApplicationTheme.Theme = ApplicationThemeName.Windows Then

            'Just use the system properties
            UpdateColorsForVista()
            Return
         End If

         'Setup the normal drawing properties
         _DrawGradientBegin = ApplicationTheme.ThemeProperties.BodyGradientBegin
         _DrawGradientEnd = ApplicationTheme.ThemeProperties.BodyGradientEnd
         _DrawTitleHeadingGradientBegin = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientBegin
         _DrawTitleHeadingGradientEnd = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientEnd
         _DrawBorderColor = ApplicationTheme.ThemeProperties.BorderColor
         _DrawBaseBackgroundColor = ApplicationTheme.ThemeProperties.SolidBackground


         'Now do we do the title text color?
         If _TitleStyle = ThemedGroupBoxTitleType.Tabbed OrElse _
            _TitleStyle = ThemedGroupBoxTitleType.Standard OrElse _
            _TitleStyle = ThemedGroupBoxTitleType.HeadingBelowGroupBox Then

            'We use a different color for these types
            _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTabbedTitleTextColor
         Else
            ' Only the HeadingInGroupBox style, whose text sits on the heading gradient, reaches
            ' this branch and uses the theme's heading text color.
            _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTitleTextColor
         End If


         'Now if we are doing full support, override everything else
         If _ThemeSupport = ApplicationThemeSupport.FullSupport Then
            ' Full support replaces border, fill, opacity, gradient directions, title placement
            ' and title style. The title style can therefore differ from TitleStyle, and
            ' DrawControl and the render methods branch on this theme value, not on the property.
            _DrawBorderWidth = ApplicationTheme.ThemeProperties.GroupBorderWidth
            _DrawCornerStyle = ApplicationTheme.ThemeProperties.GroupCornerStyle
            _DrawDrawBorder = ApplicationTheme.ThemeProperties.GroupDrawBorder
            _DrawFillBody = ApplicationTheme.ThemeProperties.GroupFillBody
            _DrawBackgroundOpacity = ApplicationTheme.ThemeProperties.GroupBackgroundOpacity
            _DrawGradientDirection = ApplicationTheme.ThemeProperties.BodyGradientDirection
            _DrawTitleHeadingGradientDirection = ApplicationTheme.ThemeProperties.GroupTitleHeadingGradientDirection
            ' A TitleHeight changed from 20 is kept even under full support; only the untouched
            ' default gives way to the theme's height.
            If _TitleHeight = 20 Then _DrawTitleHeight = ApplicationTheme.ThemeProperties.GroupTitleHeight
            _DrawTitleShadow = ApplicationTheme.ThemeProperties.GroupTitleShadow
            _DrawTitleStyle = ApplicationTheme.ThemeProperties.GroupTitleStyle
            ' Under full support this replaces the tabbed-or-heading text color chosen a few lines
            ' earlier, so that earlier choice only matters for partial support.
            _DrawTitleTextColor = ApplicationTheme.ThemeProperties.GroupTitleTextColor
            _DrawTitleXOffset = ApplicationTheme.ThemeProperties.GroupTitleXOffset
            _DrawTitleYOffset = ApplicationTheme.ThemeProperties.GroupTitleYOffset
         End If


         ' This runs after all theme overrides, so the Vista adjustment has the last word on the
         ' body gradient's start color.
         If ApplicationTheme.Theme = ApplicationThemeName.Aero OrElse _
            ApplicationTheme.Theme = ApplicationThemeName.Vista Then
            UpdateColorsForVista()
         End If
      End Sub

      Private Function AdjustPadding() As System.Windows.Forms.Padding


      End Function

      ''' <summary>
      ''' Pairs with EndUpdate. Between them, paint requests still queue up, but OnStrataPaint draws
      ''' nothing.
      ''' </summary>
      Public Sub BeginUpdate()
         _AllowPaint = False
      End Sub
      Public Sub EndUpdate()
         _AllowPaint = True
         If Me.IsHandleCreated Then Me.Invalidate()
      End Sub
      ''' <summary>
      ''' Every property setter routes through here. Invalidating before the handle exists is
      ''' skipped, so the first paint after handle creation picks up all pending changes.
      ''' </summary>
      Private Sub RedrawControl(ByVal ForceRedrawAtRuntme As Boolean)
         If Me.IsHandleCreated Then Me.Invalidate()
      End Sub
#End Region

#Region " Render Methods "
      ''' <summary>
      ''' Paint order is backdrop (the captured bitmap or a solid clear), then body fill, heading
      ''' strip and border from DrawBackgroundAndBorder, then the Standard, HeadingBelowGroupBox or
      ''' Tabbed title. The title goes last so that it sits on top of the border line that passes
      ''' behind it. A zero or negative size draws nothing.
      ''' </summary>
      Private Sub DrawControl(ByVal dc As Graphics)
         'Make sure the height of the control is good
         If Me.Height <= 0 Then Exit Sub
         ' Make sure the width of the control is good
         If Me.Width <= 0 Then Exit Sub

         'Set our theme properties
         SetThemeProperties()

         'Ensure the SmoothingMode and TextRenderingHint are correct so the controls get drawn properly
         dc.SmoothingMode = SmoothingMode.AntiAlias
         dc.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

         ' The captured bitmap is used only while TransparentBackground is True. A bitmap left
         ' over from a capture that failed or was skipped gives way to a solid clear with the
         ' effective base color.
         If _TransparentBackground AndAlso _Background IsNot Nothing Then
            dc.DrawImage(_Background, 0, 0, Me.Width, Me.Height)
         Else
            dc.Clear(_DrawBaseBackgroundColor)
         End If

         DrawBackgroundAndBorder(dc)

         ' HeadingInGroupBox has no case here, because DrawBackgroundAndBorder already draws that
         ' title inside the heading strip.
         Select Case _DrawTitleStyle
            Case ThemedGroupBoxTitleType.Standard, ThemedGroupBoxTitleType.HeadingBelowGroupBox
               Dim titleSize As SizeF = dc.MeasureString(_Title, _DrawTitleFont)
               DrawTitle(dc, True, titleSize)

            Case ThemedGroupBoxTitleType.Tabbed

               Dim titleSize As SizeF = dc.MeasureString(_Title, _DrawTitleFont)
               DrawTitle(dc, False, titleSize)
         End Select
      End Sub

      ''' <summary>
      ''' Draws the title text for the Standard, HeadingBelowGroupBox and Tabbed styles. With
      ''' DrawTitleBackdrop True, the text's rectangle is first repainted from the captured
      ''' background, or cleared to the base color, so that the border line through the title is
      ''' hidden. With it False, the text is centered inside the tab that the border path raises
      ''' above the body.
      ''' </summary>
      Private Sub DrawTitle(ByVal DrawObj As Graphics, ByVal DrawTitleBackdrop As Boolean, ByVal TitleSize As SizeF)
         Dim textBrush As New SolidBrush(_DrawTitleTextColor)
         Dim xPos As Integer = _DrawTitleXOffset
         Dim widtho As Integer
         Dim boundedWidth As Integer = 0
         ' Half the corner curve, 5 by default. This matches the offset GetTabbedBorderPath and
         ' DrawRoundedTabbedBorder use, so the text lands inside the tab they draw.
         Dim roundedOff As Integer = CInt(_CornerCurve / 2)

         ' Half the text height. The body's top edge sits at this y, and the tab adds this much
         ' space on each side of the text.
         Dim totalBounds As Integer = CInt(TitleSize.Height / 2)
         Dim sizeDiffer As Integer = 0
         Dim titleBounds As RectangleF
         Dim textBounds As Rectangle
         Dim shadow As SolidBrush
         ' A darker translucent black is used for the shadow under the Metallic visual-style
         ' scheme: alpha 100 instead of 50.
         If System.Windows.Forms.VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
            shadow = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
         Else
            shadow = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
         End If

         ' Now pad the title area a bit for a standard title.
         If DrawTitleBackdrop Then
            If _DrawTitleFont.Bold Then
               sizeDiffer = 5
            End If
            ' The backdrop starts 2 px left of the text. Bold fonts get 5 extra pixels of width,
            ' so a 60 x 14 bold title clears a 65 x 14 area at (XOffset - 2, YOffset).
            titleBounds = New RectangleF(_DrawTitleXOffset - 2, _DrawTitleYOffset, TitleSize.Width + sizeDiffer, TitleSize.Height)

            ' The backdrop is clipped to the control so that the source rectangle taken from
            ' _Background never extends past the bitmap's edges.
            If (_DrawTitleXOffset - 2) + titleBounds.Width > Me.Width Then
               titleBounds.Width = Me.Width - (_DrawTitleXOffset - 2)
            End If

            If _DrawTitleYOffset + titleBounds.Height > Me.Height Then
               titleBounds.Height = Me.Height - _DrawTitleYOffset
            End If

            ' There is a problem in that specifing a DrawObj.SetClip will update the ClipBounds, but
            ' make a draw to the region that is supposedly excluded regardless.  So instead of fighting
            ' it, I have opted to draw this removing of the background without setting the graphics sections
            If _Background IsNot Nothing Then
               ' Copies the matching piece of the captured background back over the same spot,
               ' which erases the fill and border already drawn there without changing the clip
               ' region.
               DrawObj.DrawImage(_Background, _DrawTitleXOffset - 2, _DrawTitleYOffset, _
                                 New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, _
                                 CInt(titleBounds.Width), CInt(titleBounds.Height)), GraphicsUnit.Pixel)

            ElseIf _Background Is Nothing Then
               ' Without a captured background, the title area is cleared to the base color inside
               ' a temporary clip, and the clip is then widened back to the client area for the
               ' text drawing that follows.
               DrawObj.SetClip(New Rectangle(_DrawTitleXOffset - 2, _DrawTitleYOffset, _
                                 CInt(titleBounds.Width), CInt(titleBounds.Height)))
               DrawObj.Clear(_DrawBaseBackgroundColor)
               DrawObj.SetClip(Me.ClientRectangle)
            End If

         End If

         ' Calculate space
         If Not DrawTitleBackdrop Then
            ' Worked example with XOffset 10, corner curve 10 and a 60 x 14 title: xPos becomes
            ' 15, the tab spans 15 to 89 (5 + 10 + 14 + 60), widtho is 74, the centering offset
            ' CInt(14 / 2) is 7, and the final xPos is 7 + 15 - 1 = 21.
            xPos += roundedOff
            boundedWidth += CInt(roundedOff + _DrawTitleXOffset + (totalBounds * 2) + TitleSize.Width)
            widtho = boundedWidth - xPos
            textBounds = New Rectangle(xPos, 0, widtho, CInt(TitleSize.Height))
            xPos = CInt((textBounds.Width - TitleSize.Width) / 2)
            xPos += (textBounds.Left - 1)
         End If

         ' The shadow is the same text in translucent black, offset 1 px right and down, drawn
         ' first so that the real text covers most of it.
         If _DrawTitleShadow Then
            DrawObj.DrawString(_Title, _DrawTitleFont, shadow, xPos + 1, _DrawTitleYOffset + 1)
         End If

         DrawObj.DrawString(_Title, _DrawTitleFont, textBrush, xPos, _DrawTitleYOffset)

         textBrush.Dispose()
      End Sub

      ''' <summary>
      ''' Fills a gradient strip across the top of the control, TitleHeight pixels tall, with
      ''' rounded top corners when the corner style is Rounded. It draws the title text vertically
      ''' centered in the strip and a divider line under it when borders are on, then layers the
      ''' selected special effect over the strip. It is called from DrawBackgroundAndBorder after
      ''' the body fill and before the outer border.
      ''' </summary>
      Private Sub DrawHeadingTitle(ByVal DrawObj As Graphics)
         Dim titleYPos As Integer

         Dim graphPath As New GraphicsPath(FillMode.Alternate)
         Dim backArea As Rectangle
         Dim headingBackground As LinearGradientBrush
         Dim textBrush As SolidBrush
         Dim borderPen As Pen
         Dim shadow As SolidBrush
         Dim titleSize As SizeF
         Dim rect As New Rectangle

         rect = New Rectangle(0, 0, Me.Width, _DrawTitleHeight)

         headingBackground = New LinearGradientBrush(rect, _DrawTitleHeadingGradientBegin, _DrawTitleHeadingGradientEnd, _DrawTitleHeadingGradientDirection)

         textBrush = New SolidBrush(_DrawTitleTextColor)
         borderPen = New Pen(_DrawBorderColor, _DrawBorderWidth)

         If System.Windows.Forms.VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
            shadow = New SolidBrush(Color.FromArgb(100, 0, 0, 0))
         Else
            shadow = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
         End If

         backArea = New Rectangle(0, 0, Me.Width - 1, _DrawTitleHeight)

         'Define the heading title area header region
         If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then
            ' The two top arcs close into a cap from y = 0 to y = CornerCurve / 2, and the
            ' rectangle continues from there to the strip's bottom. The two figures only touch, so
            ' the Alternate fill mode leaves no holes.
            graphPath.AddArc(New RectangleF(backArea.Left, backArea.Top, _CornerCurve, _CornerCurve), 180, 90)
            graphPath.AddArc(New RectangleF(backArea.Width - _CornerCurve, backArea.Top, _CornerCurve, _CornerCurve), 270, 90)
            graphPath.AddRectangle(New RectangleF(backArea.Left, (_CornerCurve / 2) + backArea.Top, backArea.Width, backArea.Height - (_CornerCurve / 2)))
            graphPath.CloseAllFigures()
         Else
            graphPath.AddRectangle(New RectangleF(backArea.Left, backArea.Top, backArea.Width, _DrawTitleHeight))
         End If
         DrawObj.FillPath(headingBackground, graphPath)

         titleSize = DrawObj.MeasureString(_Title, _DrawTitleFont)
         ' With a 20 px strip and 14 px tall text, the text starts at y = 3, plus any
         ' TitleYOffset.
         titleYPos = CInt((_DrawTitleHeight - titleSize.Height) / 2)

         ' Shift the title vertically by the specified amount
         titleYPos += _DrawTitleYOffset

         ' Render the shadow, if requested
         If _DrawTitleShadow Then
            DrawObj.DrawString(_Title, _DrawTitleFont, shadow, _DrawTitleXOffset + 1, titleYPos + 1)
         End If

         DrawObj.DrawString(_Title, _DrawTitleFont, textBrush, _DrawTitleXOffset, titleYPos)

         If _DrawDrawBorder Then
            ' The divider sits on the strip's bottom edge and uses the same pen as the outer
            ' border.
            DrawObj.DrawLine(borderPen, backArea.Left, backArea.Bottom, backArea.Right, backArea.Bottom)
         End If

         ' Runs after the text is drawn, so a glass or refracted overlay is painted on top of the
         ' title as well.
         RenderEffects(DrawObj)

         graphPath.Dispose()
         headingBackground.Dispose()
         textBrush.Dispose()
         shadow.Dispose()
      End Sub

      ''' <summary>
      ''' Picks the heading overlay effect. Full support uses the theme's group effect, and partial
      ''' support uses SpecialEffect. The Windows theme is downgraded to no support, so the
      ''' developer's choice applies there. Effect values other than GlassReflection and
      ''' RefractedLight draw nothing.
      ''' </summary>
      Private Sub RenderEffects(ByVal DrawObj As Graphics)
         Dim effect As ApplicationThemeEffects
         Dim supportLevel As ApplicationThemeSupport = _ThemeSupport

         ' Ignore for Win2K
         If ApplicationTheme.Theme = ApplicationThemeName.Windows Then supportLevel = ApplicationThemeSupport.None

         ' If we are using full support, force the color of the theme
         ' over what was given by the user or developer
         If supportLevel = ApplicationThemeSupport.FullSupport Then
            effect = ApplicationTheme.ThemeProperties.GroupSpecialEffect
         Else
            effect = _SpecialEffect
         End If

         Select Case effect
            Case ApplicationThemeEffects.GlassReflection
               RenderGlass(DrawObj)
            Case ApplicationThemeEffects.RefractedLight
               RenderRefractedLight(DrawObj)
         End Select
      End Sub

      ''' <summary>
      ''' Builds two regions over the heading strip: an upper half shaped like the strip, rounded
      ''' when the corner style is Rounded, and a lower half rectangle. ApplicationTheme renders the
      ''' overlay image from these regions, and the image is drawn onto the strip and then disposed.
      ''' </summary>
      Private Sub RenderGlass(ByVal DrawObj As Graphics)
         Dim backArea As Rectangle
         Dim glassArea As GraphicsPath
         Dim outerPath As New GraphicsPath

         glassArea = New GraphicsPath
         backArea = New Rectangle(0, 0, Me.Width - 1, _DrawTitleHeight)

         'Define the heading title area header region
         If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then
            outerPath.AddArc(New RectangleF(backArea.Left, backArea.Top, _CornerCurve, _CornerCurve), 180, 90)
            outerPath.AddArc(New RectangleF(backArea.Width - _CornerCurve, backArea.Top, _CornerCurve, _CornerCurve), 270, 90)
            outerPath.AddRectangle(New RectangleF(backArea.Left, (_CornerCurve / 2) + backArea.Top, backArea.Width, (backArea.Height / 2) - (_CornerCurve / 2)))
            outerPath.CloseAllFigures()
         Else
            outerPath.AddRectangle(New RectangleF(backArea.Left, backArea.Top, backArea.Width, _DrawTitleHeight / 2))
         End If
         ' Create the glass sub-path
         glassArea.AddRectangle(New RectangleF(backArea.Left, _DrawTitleHeight / 2, backArea.Width, _DrawTitleHeight / 2))

         ' Get the overlay
         Dim bmp As Image = ApplicationTheme.RenderGlassOverlay(backArea, outerPath, glassArea)
         ' The overlay is drawn into the same rectangle it was built for, so the path coordinates
         ' and the image line up pixel for pixel.
         DrawObj.DrawImage(bmp, backArea)

         bmp.Dispose()
         outerPath.Dispose()
         glassArea.Dispose()
      End Sub

      ''' <summary>
      ''' Builds the upper half of the heading strip (rounded or square) as a single path, adding
      ''' the lower half as another figure only in the rounded case. ApplicationTheme turns that
      ''' path into an overlay image, which is drawn over the strip.
      ''' </summary>
      Private Sub RenderRefractedLight(ByVal DrawObj As Graphics)
         Dim backArea As Rectangle
         Dim effectPath As New GraphicsPath

         backArea = New Rectangle(0, 0, Me.Width - 1, _DrawTitleHeight)
         'Define the heading title area header region
         If _DrawCornerStyle = ThemedGroupBoxCornerType.Rounded Then
            effectPath.AddArc(New RectangleF(backArea.Left, backArea.Top, _CornerCurve, _CornerCurve), 180, 90)
            effectPath.AddArc(New RectangleF(backArea.Width - _CornerCurve, backArea.Top, _CornerCurve, _CornerCurve), 270, 90)

            effectPath.AddRectangle(New RectangleF(backArea.Left, (_CornerCurve / 2) + backArea.Top, _
                              backArea.Width, (backArea.Height / 2) - (_CornerCurve / 2)))
            effectPath.AddRectangle(New RectangleF(backArea.Left, _DrawTitleHeight / 2, backArea.Width, _DrawTitleHeight / 2))
            effectPath.CloseAllFigures()
         Else
            effectPath.AddRectangle(New RectangleF(backArea.Left, backArea.Top, backArea.Width, _DrawTitleHeight / 2))
         End If

         Dim bmp As Image = ApplicationTheme.RenderRefractedOverlay(backArea, effectPath)
         DrawObj.DrawImage(bmp, backArea)

         bmp.Dispose()
         effectPath.Dispose()
      End Sub

      ''' <summary>
      ''' Returns the closed body outline for a rounded, tabbed group box. The outline follows the
      ''' top-left arc, runs along the body's top edge to the tab, climbs over the tab with two
      ''' small arcs, and returns to the top edge at the top-right arc. A separate center rectangle
      ''' and the bottom arcs complete the fillable shape.
      ''' </summary>
      Private Function GetTabbedBorderPath(ByVal BackArea As Rectangle, ByVal TitleSize As SizeF) As GraphicsPath
         Dim borderPath As GraphicsPath = New GraphicsPath
         Dim rounded As Integer = CInt(_CornerCurve / 2)
         ' BackArea.Top is half the title height, so it serves both as the tab's corner diameter
         ' and as the extra room beside the text. With a 14 px title, the tab corners are 7 px
         ' arcs and the tab spans XOffset + 5 to XOffset + 5 + 14 + text width.
         Dim titleBackSpacing As Integer = BackArea.Top

         ' Add the complete rectangle since it is considerably easier
         borderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180.0F, 90)
         borderPath.AddLine(BackArea.Left + rounded, BackArea.Top, BackArea.Left + rounded + _DrawTitleXOffset, BackArea.Top)
         borderPath.AddArc(New RectangleF(BackArea.Left + rounded + _DrawTitleXOffset, 0, titleBackSpacing, titleBackSpacing), 180.0F, 90)
         borderPath.AddLine(BackArea.Left + rounded + _DrawTitleXOffset + titleBackSpacing, 0, BackArea.Left + rounded + _DrawTitleXOffset + titleBackSpacing + TitleSize.Width, 0)
         borderPath.AddArc(New RectangleF(BackArea.Left + rounded + _DrawTitleXOffset + titleBackSpacing + TitleSize.Width, 0, titleBackSpacing, titleBackSpacing), 270.0F, 90)
         borderPath.AddLine(BackArea.Left + rounded + _DrawTitleXOffset + (titleBackSpacing * 2) + TitleSize.Width, CInt(titleBackSpacing / 2), BackArea.Left + rounded + _DrawTitleXOffset + (titleBackSpacing * 2) + TitleSize.Width, BackArea.Top)
         borderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270.0F, 90)
         ' The center rectangle spans between the top and bottom corner arcs. Together with the
         ' arc figures closed by CloseAllFigures, it covers the full body for filling.
         borderPath.AddRectangle(New RectangleF(BackArea.Left, (_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - ((_CornerCurve / 2) * 2)))
         borderPath.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)
         borderPath.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)
         borderPath.CloseAllFigures()

         Return borderPath
      End Function

      ''' <summary>
      ''' Returns a fillable rounded rectangle made of the four corner arcs and a center rectangle,
      ''' each closed by CloseAllFigures. Right-side arcs are placed using BackArea.Width as the
      ''' right edge, which holds because BackArea.Left is always 0 here.
      ''' </summary>
      Private Function GetStandardBorderPath(ByVal BackArea As Rectangle) As GraphicsPath
         Dim path As New GraphicsPath

         ' Add the path for the UL segments
         path.AddArc(New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180.0F, 90)

         ' Add the path for the UR segments
         path.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270.0F, 90)

         ' Add the center area
         path.AddRectangle(New RectangleF(BackArea.Left, (_CornerCurve / 2) + BackArea.Top, BackArea.Width, BackArea.Height - ((_CornerCurve / 2) * 2)))

         ' Add the path for the BL segments
         path.AddArc(New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)

         ' Add the path for the BR segments
         path.AddArc(New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)

         ' Be sure to close the connected paths so the ends join
         path.CloseAllFigures()

         Return path
      End Function

      ''' <summary>
      ''' Fills the body and draws the outer border, and draws the heading strip when that style is
      ''' active. BackArea is the whole control for an empty title or a heading style; otherwise it
      ''' is lowered by half the text height so that the border runs through the title's middle. The
      ''' path, pen and brush are disposed in the Finally block even when drawing throws.
      ''' </summary>
      Private Sub DrawBackgroundAndBorder(ByVal DrawObj As Graphics)
         Dim graphPath As GraphicsPath = Nothing
         Dim backgroundGradientBrush As LinearGradientBrush = Nothing

         ' Get the metrics of the text we will draw
         Dim titleSize As SizeF = DrawObj.MeasureString(_Title, _DrawTitleFont)
         Dim rounded As Integer = CInt(_CornerCurve / 2)
         Dim isTabbed As Boolean = False
         Dim borderPen As Pen = Nothing

         Try
            graphPath = New GraphicsPath
            borderPen = New Pen(_DrawBorderColor, _DrawBorderWidth)

            Dim backArea As Rectangle
            ' Both cases cover the whole control, and a control only 1 px wide or tall is widened
            ' to a 1 px band so the gradient brush gets a non-empty rectangle.
            If _Title.Length = 0 OrElse _
                  _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then

               backArea = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
               ' Check to make sure we have good metrics in very narrow backAreas, like 1px wide or so
               If backArea.Width = 0 OrElse backArea.Height = 0 Then
                  If Me.Width = 1 Then
                     backArea = New Rectangle(0, 0, 1, Me.Height - 1)
                  Else
                     backArea = New Rectangle(0, 0, Me.Width - 1, 1)
                  End If
               End If
            Else

               ' With a 14 px title on a 200 x 100 control, the body becomes (0, 7, 199, 92). This
               ' applies to the Standard, HeadingBelowGroupBox and Tabbed styles alike.
               backArea = New Rectangle(0, CInt(titleSize.Height / 2), Me.Width - 1, Me.Height - CInt(titleSize.Height / 2) - 1)
               isTabbed = True
            End If

            ' If we are doing a standard border and the title is tabbed, then the border must match
            If isTabbed AndAlso _DrawTitleStyle = ThemedGroupBoxTitleType.Tabbed Then
               ' For a tabbed title, the gradient spans the whole control instead of the lowered
               ' body, so that the raised tab continues the same gradient.
               Dim tabbedArea As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
               backgroundGradientBrush = New LinearGradientBrush(tabbedArea, _
                                                                 Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), _
                                                                 Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _
                                                                 _DrawGradientDirection)
            Else
               backgroundGradientBrush = New LinearGradientBrush(backArea, _
                                                                 Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), _
                                                                 Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _
                                                                 _DrawGradientDirection)
            End If


            Select Case _DrawCornerStyle
               Case ThemedGroupBoxCornerType.Rounded

                  ' _Title.Length converts to a Boolean here, so any non-empty title takes the
                  ' tabbed path and an empty title gets the plain rounded rectangle.
                  If _DrawTitleStyle = ThemedGroupBoxTitleType.Tabbed AndAlso _
                        _Title.Length Then
                     graphPath = GetTabbedBorderPath(backArea, titleSize)

                  Else

                     graphPath = GetStandardBorderPath(backArea)
                  End If

               Case ThemedGroupBoxCornerType.Regular
                  If _DrawTitleStyle = ThemedGroupBoxTitleType.Tabbed AndAlso _
                     _Title.Length Then

                     ' Traces a square-cornered outline with a tab raised above the body. With a
                     ' body top of 7, XOffset 10, a rounded value of 5 and a 60 px title, the tab
                     ' runs from x = 15 to 15 + 14 + 60 = 89, the same span DrawTitle centers the
                     ' text in.
                     graphPath.AddLine(New Point(backArea.Left, backArea.Top), _
                                       New Point(backArea.Left + _DrawTitleXOffset + rounded, backArea.Top))

                     graphPath.AddLine(New Point(backArea.Left + _DrawTitleXOffset + rounded, backArea.Top), _
                                       New Point(backArea.Left + _DrawTitleXOffset + rounded, 0))

                     graphPath.AddLine(New Point(backArea.Left + _DrawTitleXOffset + rounded, 0), _
                                       New Point(CInt(backArea.Left + _DrawTitleXOffset + backArea.Top * 2 + rounded + titleSize.Width), 0))

                     graphPath.AddLine(New Point(CInt(backArea.Left + _DrawTitleXOffset + backArea.Top * 2 + rounded + titleSize.Width), 0), _
                                       New Point(CInt(backArea.Left + _DrawTitleXOffset + backArea.Top * 2 + rounded + titleSize.Width), backArea.Top))

                     graphPath.AddLine(New Point(CInt(backArea.Left + _DrawTitleXOffset + backArea.Top * 2 + rounded + titleSize.Width), backArea.Top), _
                                       New Point(backArea.Right, backArea.Top))
                     graphPath.AddLine(New Point(backArea.Right, backArea.Top), _
                                       New Point(backArea.Right, backArea.Bottom))
                     graphPath.AddLine(New Point(backArea.Right, backArea.Bottom), _
                                       New Point(backArea.Left, backArea.Bottom))
                     graphPath.AddLine(New Point(backArea.Left, backArea.Bottom), _
                                       New Point(backArea.Left, backArea.Top))

                  Else
                     graphPath.AddRectangle(backArea)
                  End If

            End Select

            ' The heading strip and border are drawn after this fill, so the fill never covers
            ' them.
            If _DrawFillBody Then DrawObj.FillPath(backgroundGradientBrush, graphPath)

            ' The heading strip overlays the top of the already-filled body, and the outer border
            ' drawn next frames both.
            If _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingInGroupBox Then _
                  DrawHeadingTitle(DrawObj)

            If _DrawDrawBorder Then
               ' For this style only a single line is drawn, at the lowered body top, and
               ' DrawTitle then blanks the part of it behind the text.
               If _DrawTitleStyle = ThemedGroupBoxTitleType.HeadingBelowGroupBox Then
                  DrawObj.DrawLine(borderPen, backArea.Left, backArea.Top, backArea.Right, backArea.Top)
               Else

                  Select Case _DrawCornerStyle
                     Case ThemedGroupBoxCornerType.Rounded
                        If _DrawTitleStyle = ThemedGroupBoxTitleType.Tabbed AndAlso _
                        titleSize.Height > 0 Then
                           ' A zero-height title measurement falls back to the plain rounded
                           ' border, because the tab geometry depends on half the text height.
                           DrawRoundedTabbedBorder(DrawObj, backArea, borderPen, titleSize)
                        Else
                           DrawRoundedBorder(DrawObj, backArea, borderPen)
                        End If
                     Case ThemedGroupBoxCornerType.Regular
                        ' Do this so that the control does not disappear or become unclicable when Height = 1
                        If Me.Width = 1 OrElse Me.Height = 1 Then
                           ' For a 1 px tall or wide control, the border collapses to a single
                           ' line, so something visible and clickable is still drawn.
                           If Me.Height = 1 Then
                              DrawObj.DrawLine(borderPen, backArea.Left, backArea.Top, backArea.Right, backArea.Top)
                           Else
                              DrawObj.DrawLine(borderPen, backArea.Left, backArea.Top, backArea.Left, backArea.Bottom)
                           End If
                        Else
                           DrawObj.DrawPath(borderPen, graphPath)
                        End If
                  End Select
               End If
            End If

         Finally
            ' Each object is checked for null, because an exception can leave some of them
            ' unassigned.
            If backgroundGradientBrush IsNot Nothing Then backgroundGradientBrush.Dispose()
            If borderPen IsNot Nothing Then borderPen.Dispose()
            If graphPath IsNot Nothing Then graphPath.Dispose()
         End Try
      End Sub

      ''' <summary>
      ''' Computes the base Padding from the developer's border width and title font, not the themed
      ''' values. For example, a width of 1 and a 14 px tall title give 2 px on every side and 16 px
      ''' on top.
      ''' </summary>
      Private Function GetPadding() As System.Windows.Forms.Padding
         Dim toReturn As New System.Windows.Forms.Padding(_BorderWidth + 1)

         If _Title.Length > 0 Then
            ' The measurement uses a temporary Graphics created for the control, so it needs a
            ' window handle and follows the control's current DPI.
            Dim textSize As SizeF = Me.CreateGraphics.MeasureString(_Title, _TitleFont)
            toReturn.Top += CInt(textSize.Height)
         End If
         Return toReturn
      End Function

      ''' <summary>
      ''' Strokes a rounded rectangle from four arcs joined by straight edges. The edges start and
      ''' stop one pixel inside each half-curve (4 px for a curve of 10), so they overlap the arcs
      ''' slightly and leave no gaps at the joins.
      ''' </summary>
      Private Sub DrawRoundedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As Pen)
         Dim rounded As Integer = CInt(_CornerCurve / 2) - 1

         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)
         DrawObj.DrawLine(BorderPen, rounded, BackArea.Top, BackArea.Width - rounded, BackArea.Top)

         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)
         DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + rounded, BackArea.Width, BackArea.Bottom - rounded)

         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)
         DrawObj.DrawLine(BorderPen, BackArea.Width - rounded, BackArea.Bottom, BackArea.Left + rounded, BackArea.Bottom)

         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)
         DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - rounded, BackArea.Left, BackArea.Top + rounded)
      End Sub

      ''' <summary>
      ''' Strokes the rounded tabbed border to match the outline from GetTabbedBorderPath. The tab's
      ''' sides, small corner arcs and top edge are drawn around the title's width, and then the
      ''' body's right, bottom and left edges and its corners are drawn as in DrawRoundedBorder.
      ''' </summary>
      Private Sub DrawRoundedTabbedBorder(ByVal DrawObj As Graphics, ByVal BackArea As Rectangle, ByVal BorderPen As Pen, ByVal TitleSize As SizeF)
         Dim rounded As Integer = CInt(_CornerCurve / 2) - 1

         ' UL
         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Top, _CornerCurve, _CornerCurve), 180, 90)

         ' We will draw part of the top half of the rectangle, the title text will block out appropriately
         Dim rounded2 As Integer = CInt(_CornerCurve / 2)
         Dim titleBackSpacing As Integer = BackArea.Top
         DrawObj.DrawLine(BorderPen, BackArea.Left + rounded2, BackArea.Top, BackArea.Left + rounded2 + _DrawTitleXOffset, BackArea.Top)
         ' The tab's left side rises from the body top to one pixel above the middle of the small
         ' arc. With a 7 px body top, it runs from y = 7 up to CInt(3.5) - 1 = 3, because CInt
         ' rounds half to even.
         DrawObj.DrawLine(BorderPen, BackArea.Left + rounded2 + _DrawTitleXOffset, BackArea.Top, BackArea.Left + rounded2 + _DrawTitleXOffset, CInt(titleBackSpacing / 2) - 1)
         ' Top Left
         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + rounded2 + _DrawTitleXOffset, 0, titleBackSpacing, titleBackSpacing), 180, 90)
         DrawObj.DrawLine(BorderPen, CSng(BackArea.Left + (rounded2 - 1) + _DrawTitleXOffset + CInt(titleBackSpacing / 2)), 0, BackArea.Left + _DrawTitleXOffset + (titleBackSpacing * 2) + 2 + TitleSize.Width, 0)
         ' Top Right
         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left + rounded2 + _DrawTitleXOffset + titleBackSpacing + TitleSize.Width, 0, titleBackSpacing, titleBackSpacing), 270, 90)
         DrawObj.DrawLine(BorderPen, BackArea.Left + rounded2 + _DrawTitleXOffset + (titleBackSpacing * 2) + TitleSize.Width, CInt(titleBackSpacing / 2) - 1, BackArea.Left + rounded2 + _DrawTitleXOffset + (titleBackSpacing * 2) + TitleSize.Width, BackArea.Top)
         ' Now connect the top line across the top
         DrawObj.DrawLine(BorderPen, BackArea.Left + rounded2 + _DrawTitleXOffset + (titleBackSpacing * 2) + TitleSize.Width, BackArea.Top, BackArea.Width - rounded, BackArea.Top)


         ' UR
         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Top, _CornerCurve, _CornerCurve), 270, 90)
         DrawObj.DrawLine(BorderPen, BackArea.Width, BackArea.Top + rounded, BackArea.Width, BackArea.Bottom - rounded)

         ' BR
         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Width - _CornerCurve, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 360, 90)
         DrawObj.DrawLine(BorderPen, BackArea.Width - rounded, BackArea.Bottom, BackArea.Left + rounded, BackArea.Bottom)

         ' BL
         DrawObj.DrawArc(BorderPen, New RectangleF(BackArea.Left, BackArea.Bottom - _CornerCurve, _CornerCurve, _CornerCurve), 90, 90)
         DrawObj.DrawLine(BorderPen, BackArea.Left, BackArea.Bottom - rounded, BackArea.Left, BackArea.Top + rounded)
      End Sub

      ''' <summary>
      ''' This only has an effect while _isVista is set. It then gives the body gradient the
      ''' system's active-caption gradient color as its start, but only when the developer left
      ''' GradientBegin at its default.
      ''' </summary>
      Private Sub UpdateColorsForVista()
         If Not _isVista Then Exit Sub

         If Not ShouldSerializeGradientBegin() Then
            _DrawGradientBegin = SystemColors.GradientActiveCaption
         End If
      End Sub
#End Region

#Region " Handle Parent Events "
      ''' <summary>
      ''' The captured background depends on where the parent is and how it looks, so parent moves,
      ''' resizes and re-parenting all trigger a repaint. Nothing is attached when there is no
      ''' parent yet.
      ''' </summary>
      Private Sub AddParentHandlers()
         If Me.Parent Is Nothing Then Exit Sub
         AddHandler Me.Parent.Move, AddressOf ForcedRedraw
         AddHandler Me.Parent.Resize, AddressOf ForcedRedraw
         AddHandler Me.Parent.ParentChanged, AddressOf ForcedRedraw
      End Sub

      ''' <summary>
      ''' Detaching goes through the current Parent, so it must run before Parent changes; otherwise
      ''' the handlers stay attached to the old parent.
      ''' </summary>
      Private Sub RemoveParentHandlers()
         If Me.Parent Is Nothing Then Exit Sub
         RemoveHandler Me.Parent.Move, AddressOf ForcedRedraw
         RemoveHandler Me.Parent.Resize, AddressOf ForcedRedraw
         RemoveHandler Me.Parent.ParentChanged, AddressOf ForcedRedraw
      End Sub

      Private Sub ForcedRedraw(ByVal sender As Object, ByVal e As EventArgs)
         If Me.IsHandleCreated Then Me.Invalidate()
      End Sub
#End Region

#Region " Control Event Handlers/Overrides from Content Panel "
      ''' <summary>
      ''' Combines the computed border and title padding with the developer's Padding and applies
      ''' the result to the base Padding once, with layout suspended, and then starts watching the
      ''' parent for changes that affect the transparent backdrop.
      ''' </summary>
      Private Sub ThemedGroupBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
         Dim newPadding As System.Windows.Forms.Padding = GetPadding()

         If Not Me.DesignMode Then _Loaded = True

         newPadding.Top += _Padding.Top
         newPadding.Left += _Padding.Left
         newPadding.Right += _Padding.Right
         newPadding.Bottom += _Padding.Bottom

         Me.SuspendLayout()
         MyBase.Padding = newPadding
         Me.ResumeLayout(False)

         AddParentHandlers()
      End Sub

      ''' <summary>
      ''' Moving shifts what lies behind the control, so the captured background has to be taken
      ''' again through a repaint. The handlers below follow the same rule and skip the repaint
      ''' until a handle exists.
      ''' </summary>
      Private Sub ThemedGroupBox_Move(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.LocationChanged
         If Not Me.IsHandleCreated Then Exit Sub
         Me.Invalidate()
      End Sub

      Private Sub ThemedGroupBox_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ParentChanged
         If Not Me.IsHandleCreated Then Exit Sub
         Me.Invalidate()
      End Sub

      Private Sub ThemedGroupBox_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SizeChanged
         If Not Me.IsHandleCreated Then Exit Sub
         Me.Invalidate()
      End Sub

      Private Sub ThemedGroupBox_SystemColorsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SystemColorsChanged
         If Not Me.IsHandleCreated Then Exit Sub
         Me.Invalidate()
      End Sub

      Private Sub ThemedGroupBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
         If Not Me.IsHandleCreated Then Exit Sub
         Me.Invalidate()
      End Sub
#End Region

#Region " ILocalizable Implementation "
      Private _LocalizationKey As String
      ''' <summary>
      ''' Assigning a key at runtime applies the localization at once, and any error from that is
      ''' ignored; in design mode the key is only stored.
      ''' </summary>
      Public Property LocalizationKey() As String Implements UI.ILocalizable.LocalizationKey
         Get
            Return _LocalizationKey
         End Get
         Set(ByVal value As String)
            _LocalizationKey = value

            Try
               If Not Me.DesignMode Then Localization.SetLocalizationOnControl(Me)
            Catch ex As Exception
            End Try
         End Set
      End Property

      ''' <summary>
      ''' By default the localization system targets Title, and SetLocalization accepts only that
      ''' property name.
      ''' </summary>
      Private _PropertyToLocalize As String = "Title"
      <Browsable(False)> _
      Public Property PropertyToLocalize() As String Implements UI.ILocalizable.PropertyToLocalize
         Get
            Return _PropertyToLocalize
         End Get
         Set(ByVal value As String)
            _PropertyToLocalize = value
         End Set
      End Property

      Public ReadOnly Property HasAdditionalLocalizations() As Boolean Implements UI.ILocalizable.HasAdditionalLocalizations
         Get
            Return False
         End Get
      End Property

      ''' <summary>
      ''' Returns True only for Title. The text goes through the Title setter, so a null value
      ''' becomes empty and the control repaints.
      ''' </summary>
      Public Function SetLocalization(ByVal PropertyName As String, ByVal LocalizedText As String) As Boolean Implements UI.ILocalizable.SetLocalization
         Dim WasSet As Boolean = False

         If PropertyName.Equals("Title") Then
            WasSet = True
            Title = LocalizedText
         End If

         Return WasSet
      End Function
#End Region

#Region " IThemeChangedWatcher Implementation "
      ''' <summary>
      ''' Invalidates even before a handle exists, unlike RedrawControl and the event handlers.
      ''' </summary>
      Public Sub ForceRedraw()
         Me.Invalidate()
      End Sub

      ''' <summary>
      ''' The passed theme properties are not stored; the next paint reads the current theme through
      ''' SetThemeProperties.
      ''' </summary>
      Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
         RedrawControl(True)
      End Sub
#End Region

#Region " IInitOnFormLoad Implementation "
      ''' <summary>
      ''' Always 0; assignments are ignored.
      ''' </summary>
      Protected Property InitializationPriority() As Integer Implements UI.IInitOnFormLoad.InitializationPriority
         Get
            Return 0
         End Get
         Set(ByVal value As Integer)
            'Do Nothing
         End Set
      End Property

      ''' <summary>
      ''' Called by the parent container after form load, once the ParentContainer setter has
      ''' registered this control, and applies the localization for the current key.
      ''' </summary>
      Protected Overridable Sub InitializeObject() Implements UI.IInitOnFormLoad.InitializeObject
         Localization.SetLocalizationOnControl(Me)
      End Sub

      Public Event ParentFormLoading() Implements UI.IInitOnFormLoad.ParentFormLoading

      ''' <summary>
      ''' Lets the container signal the form loading to anyone handling ParentFormLoading on this
      ''' control.
      ''' </summary>
      Protected Overridable Sub RaiseParentFormLoadingEvent() Implements UI.IInitOnFormLoad.RaiseParentFormLoadingEvent
         RaiseEvent ParentFormLoading()
      End Sub

#End Region

#Region " ISupportInitialize Implementation "
      Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit

      End Sub

      Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit

      End Sub
#End Region

   End Class
End Namespace
