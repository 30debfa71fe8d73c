Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Namespace UI.Windows.Forms

    ''' <summary>
    ''' A Panel that paints its own background through a buffer. It draws a base colour with a
    ''' translucent gradient on top, or a single solid colour, and then the background image.
    ''' </summary>
    <ToolboxBitmap(GetType(IconFinder), "ThemedPanel.bmp")> _
    Public Class ThemedPanel
        Inherits System.Windows.Forms.Panel
        Implements IThemeChangedWatcher

#Region " Private Member(s) "

        ''' <summary>
        ''' This is BufferedGraphicsManager.Current, which the whole application shares, so the
        ''' control disposes only its buffer and never this context.
        ''' </summary>
        Private _bufferManager As BufferedGraphicsContext
        Private _buffer As BufferedGraphics
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.LikeTheme
        Private _GradientBegin As Color = SystemColors.Control
        Private _GradientEnd As Color = SystemColors.Control
        Private _GradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Private _BackgroundOpacity As Integer = 80
        Private _BaseColor As Color = SystemColors.Control
        Private _RenderAsSolidBackground As Boolean = False
        ''' <summary>
        ''' The Draw* fields hold the values actually painted. Every background paint rebuilds them
        ''' from the properties and the theme.
        ''' </summary>
        Private _DrawGradientBegin As Color = SystemColors.GradientInactiveCaption
        Private _DrawGradientEnd As Color = SystemColors.GradientInactiveCaption
        Private _DrawGradientDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Private _DrawBackgroundOpacity As Integer = 80
        Private _DrawBaseColor As Color = SystemColors.Control
        Private Const TP_THEMES As String = "StrataFrame: Application Theme"
        Private Const TP_SETTINGS As String = "StrataFrame: Background Settings"

#End Region 'Private Member(s)

#Region " Constructor(s)/Destructor "

        Public Sub New()

            'Add our control to have its Theme changes notified
            ApplicationTheme.AddControlToThemeChangedCollection(Me)

        End Sub

#End Region 'Constructor(s)/Destructor

#Region " Theme rendering "

        Private Sub CleanUpBufferManager()
            If _buffer IsNot Nothing Then
                _buffer.Dispose()
            End If
        End Sub


        Private Sub CreateBufferedRenderingManager()

            ' A zero-sized panel gets no buffer, and _buffer keeps its previous value (Nothing on
            ' the first call).
            If Me.Width > 0 AndAlso Me.Height > 0 Then
                _bufferManager = BufferedGraphicsManager.Current
                ' One pixel larger than the panel in each direction, so a full client-area buffer
                ' stays within the context's limit. Larger requests get a temporary buffer instead
                ' of the cached one.
                _bufferManager.MaximumBuffer = New Size(Me.Width + 1, Me.Height + 1)
                CleanUpBufferManager()
                Using g As Graphics = Me.CreateGraphics
                    _buffer = _bufferManager.Allocate(g, Me.ClientRectangle)
                End Using
            End If

        End Sub

#End Region 'Theme rendering

#Region " Public Properites "

        <Category(TP_SETTINGS), _
         Description("The opacity of the background when rendered.  Valid values are 0 - 255."), _
         DefaultValue(80)> _
        Public Overridable Property BackgroundOpacity() As Integer
            Get
                Return _BackgroundOpacity
            End Get
            Set(ByVal Value As Integer)
                'check for valid opacity
                If Value >= 0 AndAlso Value <= 255 Then
                    _BackgroundOpacity = Value
                    Me.Invalidate()
                End If
            End Set
        End Property

        <Category(TP_SETTINGS), _
         Description("The base color on which all additional rendering is performed.")> _
        Public Overridable Property BaseColor() As Color
            Get
                Return _BaseColor
            End Get
            Set(ByVal value As Color)
                _BaseColor = value
                Me.Invalidate()
            End Set
        End Property

        <Category(TP_SETTINGS), _
         Description("Beginning background gradient color.")> _
        Public Overridable Property GradientBegin() As Color
            Get
                Return _GradientBegin
            End Get
            Set(ByVal value As Color)
                _GradientBegin = value
                Me.Invalidate()
            End Set
        End Property

        <Category(TP_SETTINGS), _
         Description("Ending background gradient color.")> _
        Public Overridable Property GradientEnd() As Color
            Get
                Return _GradientEnd
            End Get
            Set(ByVal value As Color)
                _GradientEnd = value
                Me.Invalidate()
            End Set
        End Property

        <Category(TP_SETTINGS), _
         Description("The direction of the background gradient.")> _
        Public Overridable Property GradientDirection() As LinearGradientMode
            Get
                Return _GradientDirection
            End Get
            Set(ByVal value As LinearGradientMode)
                _GradientDirection = value
                Me.Invalidate()
            End Set
        End Property

        <Category(TP_SETTINGS), _
         DefaultValue(False), _
         Description("Determines if the panel will be rendered as a solid background and ignore the gradient properties altogether.  This property will pull from Themes if an active Theme is selected, otherwise the BaseBackground color property is used for the solid color.")> _
        Public Overridable Property RenderAsSolidBackground() As Boolean
            Get
                Return _RenderAsSolidBackground
            End Get
            Set(ByVal value As Boolean)
                _RenderAsSolidBackground = value
                Me.Invalidate()
            End Set
        End Property

        <Category(TP_THEMES), _
         Description("Determines how the control will support the application theme.")> _
        Public Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal value As ApplicationThemeSupport)
                _ThemeSupport = value
                Me.Invalidate()
            End Set
        End Property

#End Region 'Public Properites

#Region " ShouldSerialize / Reset Methods "

        ''' <summary>
        ''' Each ShouldSerialize/Reset pair tells the designer which value to treat as default. The
        ''' default here matches the field's initial value.
        ''' </summary>
        Private Function ShouldSerializeBaseColor() As Boolean
            Return Not _BaseColor = SystemColors.Control
        End Function

        Private Sub ResetBaseColor()
            _BaseColor = SystemColors.Control
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeGradientBegin() As Boolean
            Return Not _GradientBegin = SystemColors.Control
        End Function

        Private Sub ResetGradientBegin()
            _GradientBegin = SystemColors.Control
            Me.Invalidate()
        End Sub
        
        Private Function ShouldSerializeGradientEnd() As Boolean
            Return Not _GradientEnd = SystemColors.Control
        End Function

        Private Sub ResetGradientEnd()
            _GradientEnd = SystemColors.Control
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeGradientDirection() As Boolean
            Return Not _GradientDirection = LinearGradientMode.ForwardDiagonal
        End Function

        Private Sub ResetGradientDirection()
            _GradientDirection = LinearGradientMode.ForwardDiagonal
            Me.Invalidate()
        End Sub

        Private Function ShouldSerializeThemeSupport() As Boolean
            Return Not _ThemeSupport = ApplicationThemeSupport.LikeTheme
        End Function

        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.LikeTheme
            Me.Invalidate()
        End Sub

#End Region 'ShouldSerialize / Reset Methods

#Region " Protected Methods "

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then

                'clean up buffer
                CleanUpBufferManager()

            End If

            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnCreateControl()

            MyBase.OnCreateControl()

            'create a buffer manager to handle buffering of 
            'graphics operations on the control
            'we do it here to ensure it happens AFTER the control
            'has been created, otherwise we will have a 0.0 size
            'buffer as the control's width and heigth are still
            'not set yet
            CreateBufferedRenderingManager()

        End Sub

        ''' <summary>
        ''' The base method is not called. Every pixel is drawn into the buffer and copied to the
        ''' screen in a single Render call.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            'If a theme is active, we will paint the control according to
            'the active theme properties. if No theme is active, then the
            'control properties are used for rendering, OR the system defined
            'settings taken from the System class.
            SetThemeProperties()

            'get out if we have a 0.0 surface area
            If Me.Width = 0 OrElse Me.Height = 0 Then
                ' This check must run before DrawBackArea, because LinearGradientBrush throws for
                ' a zero-width or zero-height rectangle.
                Exit Sub
            End If

            'we want to intercept the drawing of the background and supply our own paint
            'functionality, so don't call the base OnPaint method.

            'always double buffer any drawing, check if we need to create the buffer first
            If _buffer Is Nothing Then
                ' This handles a paint that arrives before OnCreateControl, or after the panel was
                ' last sized at zero.
                CreateBufferedRenderingManager()
            End If

            'selection of background based on settings
            DrawBackArea(_buffer.Graphics)

            'draw a background image
            If Not Me.BackgroundImage Is Nothing Then

                'based on the background image and control size, draw the image
                'according to the layout of the background image.
                Select Case Me.BackgroundImageLayout

                    Case ImageLayout.Center

                        'set x/y coords for top left corner
                        Dim x As Double
                        Dim y As Double

                        ' Worked example: a 200-wide panel with a 51-wide image gives Ceiling(149
                        ' / 2) = 75. An image larger than the panel gets a negative offset and is
                        ' cropped evenly, so (100 - 150) / 2 = -25.
                        x = Math.Ceiling((Me.Width - Me.BackgroundImage.Width) / 2)
                        y = Math.Ceiling((Me.Height - Me.BackgroundImage.Height) / 2)

                        'draw centered
                        _buffer.Graphics.DrawImage(Me.BackgroundImage, CInt(x), CInt(y), Me.BackgroundImage.Width, Me.BackgroundImage.Height)

                    ' The whole image is scaled to the panel size, ignoring its aspect ratio.
                    Case ImageLayout.Stretch

                        'draw image stretched
                        _buffer.Graphics.DrawImage(Me.BackgroundImage, New Rectangle(0, 0, Me.Width, Me.Height), New Rectangle(0, 0, Me.BackgroundImage.Width, Me.BackgroundImage.Height), GraphicsUnit.Pixel)

                    ' Tile and Zoom also end up here, so the image is drawn once at its own size
                    ' from the top-left corner.
                    Case Else

                        'draw in top left corner
                        _buffer.Graphics.DrawImage(Me.BackgroundImage, 0, 0, Me.BackgroundImage.Width, Me.BackgroundImage.Height)

                End Select

            End If

            'render buffer
            _buffer.Render(e.Graphics)

        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            'we dont simply check Me.Created before calling any creation functions because 
            'OnSizeChanged will be fired before the control is actually created

            If Me.IsHandleCreated Then
                ' Reallocates the buffer so it matches the new size. Before the handle exists,
                ' OnCreateControl does this instead.
                CreateBufferedRenderingManager()
            End If
            MyBase.OnSizeChanged(e)
        End Sub

#End Region 'Protected Methods

#Region " Private Methods "

        Private Sub SetDrawingProperties()
            _DrawGradientBegin = _GradientBegin
            _DrawGradientEnd = _GradientEnd
            _DrawGradientDirection = _GradientDirection
            _DrawBackgroundOpacity = _BackgroundOpacity
            _DrawBaseColor = _BaseColor
        End Sub

        ''' <summary>
        ''' Order matters here. The control's own values are copied first and then partly
        ''' overwritten by the theme.
        ''' </summary>
        Private Sub SetThemeProperties()
            'here we override the current Draw****** properties with those of the
            'theme support setting

            'set items to draw from base elements
            SetDrawingProperties()

            'if we are set to theme, use theme properties, otherwise
            'if no theme support, use the properites in this control.
            If _ThemeSupport <> ApplicationThemeSupport.None AndAlso ApplicationTheme.Theme <> ApplicationThemeName.Disabled Then

                'this control has the same rendering for all levels of theme support
                _DrawGradientBegin = ApplicationTheme.ThemeProperties.PanelGradientBegin
                _DrawGradientEnd = ApplicationTheme.ThemeProperties.PanelGradientEnd
                _DrawBaseColor = ApplicationTheme.ThemeProperties.PanelBaseColor

                ' For any ThemeSupport other than None and LikeTheme, colours come from the theme
                ' while direction and opacity stay from the properties.
                If _ThemeSupport = ApplicationThemeSupport.LikeTheme Then
                    'these rendering properties are only taken from the theme when
                    'the control follows the current active theme
                    _DrawGradientDirection = ApplicationTheme.ThemeProperties.PanelGradientDirection
                    _DrawBackgroundOpacity = ApplicationTheme.ThemeProperties.PanelBackgroundOpacity
                End If

            End If

        End Sub

        ''' <summary>
        ''' The gradient colours carry the opacity as alpha over the opaque base fill. At the
        ''' default of 80, the gradient is 80/255 opaque, about 31 %.
        ''' </summary>
        Private Sub DrawBackArea(ByVal dc As Graphics)
            'draw drawing regions

            'BASE SOLID COLOR FILL

            'create a solid brush of base color
            Dim bgb As New SolidBrush(_DrawBaseColor)

            'create a gradient brush for usage
            Dim grad As New LinearGradientBrush(Me.ClientRectangle, _
                                                Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientBegin), _
                                                Color.FromArgb(_DrawBackgroundOpacity, _DrawGradientEnd), _
                                                _DrawGradientDirection)

            If _RenderAsSolidBackground Then
                'use a solid background for drawing
                Dim bg As Color

                ' The solid branch reads _BaseColor and the theme's SolidBackground directly
                ' rather than the Draw* fields, so PanelBaseColor does not apply here.
                If Me.ThemeSupport = ApplicationThemeSupport.None OrElse ApplicationTheme.Theme = ApplicationThemeName.Disabled Then
                    bg = _BaseColor
                Else
                    bg = ApplicationTheme.ThemeProperties.SolidBackground
                End If

                ' Clear fills the whole buffer surface, not only the client rectangle.
                dc.Clear(bg)

            Else
                'draw gradient background
                dc.FillRectangle(bgb, Me.ClientRectangle)
                dc.FillRectangle(grad, Me.ClientRectangle)

            End If

            ' Both brushes are created even when only the solid branch runs, so both are disposed
            ' here.
            bgb.Dispose()
            grad.Dispose()

        End Sub

#End Region 'Private Methods

#Region " Overrides "

        Protected Overrides Sub OnResize(ByVal eventargs As EventArgs)
            If Me.IsHandleCreated Then
                ' Invalidates the whole control, because the gradient spans the full client area
                ' and every pixel changes with the size.
                MyBase.Invalidate()
            End If
            MyBase.OnResize(eventargs)
        End Sub

#End Region 'Overrides

#Region " IThemeWatcher Interface "

        ''' <summary>
        ''' This only repaints. SetThemeProperties reads the theme values again at paint time.
        ''' </summary>
        Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            'Force a redraw of our control based on new Theme properties
            Me.Invalidate()
        End Sub

#End Region 'IThemeWatcher Interface

    End Class

End Namespace
