' A SplitContainer that paints its own splitter bar in colors taken from the application theme or,
' failing that, from system colors. The constructor registers the control for theme-change
' callbacks, and that callback, every property setter and the resize and splitter-move handlers
' only invalidate, so all drawing happens in OnPaint. Each paint first rebuilds the drawing fields
' through SetThemeProperties. It then calls RenderVerticalBar or RenderHorizontalBar by
' orientation, which fill the bar and add an optional border and optional tick marks spaced four
' pixels apart.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Design

Namespace UI.Windows.Forms
    <ToolboxBitmap(GetType(IconFinder), "ThemedSplitter.bmp")> _
    Public Class ThemedSplitContainer : Inherits SplitContainer : Implements IThemeChangedWatcher

        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.PropertyDefault
        Private _TickMarks As Boolean = True
        Private _DrawBorder As Boolean = False
        Private _DrawFlat As Boolean = False
        Private _InvisibleSplitter As Boolean = False
        ''' <summary>
        ''' These drawing fields are overwritten by SetThemeProperties at the start of every paint,
        ''' so a value assigned to them anywhere else would not survive to the next render.
        ''' </summary>
        Private _DrawBorderColor As Color
        Private _DrawGradientBegin As Color
        Private _DrawGradientEnd As Color
        Private _DrawHorizontalGradientDirection As LinearGradientMode
        Private _DrawVerticalGradientDirection As LinearGradientMode

        Private Const SC_THEMES As String = "StrataFrame: Application Theme"
        Private Const SC_SETTINGS As String = "StrataFrame: Bar Settings"

#Region " Constructors, Events and Destructors "

        ''' <summary>
        ''' Registering here is what lets a theme switch reach OnApplicationThemeChanged, which only
        ''' forces a repaint.
        ''' </summary>
        Public Sub New()
            'Add the control to the theme changed collection.
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub

#End Region

#Region " Public Properties "

        <Category(SC_SETTINGS)> _
        <Description("Determines if a border will be drawn around the splitter bar.")> _
        <DefaultValue(False)> _
        Public Property DrawBorder() As Boolean
            Get
                Return _DrawBorder
            End Get
            Set(ByVal Value As Boolean)
                _DrawBorder = Value
                Invalidate()
            End Set
        End Property

        <Category(SC_SETTINGS)> _
        <Description("Determines if the splitters will be rendered flat versus a raised gradient.")> _
        <DefaultValue(False)> _
        Public Property DrawFlat() As Boolean
            Get
                Return _DrawFlat
            End Get
            Set(ByVal Value As Boolean)
                _DrawFlat = Value
                Invalidate()
            End Set
        End Property

        <Category(SC_SETTINGS)> _
        <Description("When True, the splitter bar will be invisible to the end-user.")> _
        <DefaultValue(False)> _
        Public Property InvisibleSplitter() As Boolean
            Get
                Return _InvisibleSplitter
            End Get
            Set(ByVal Value As Boolean)
                _InvisibleSplitter = Value
                Invalidate()
            End Set
        End Property

        <Category(SC_SETTINGS)> _
        <Description("Determines if ticks marks will appear on the splitter bar.")> _
        <DefaultValue(True)> _
        Public Property TickMarks() As Boolean
            Get
                Return _TickMarks
            End Get
            Set(ByVal Value As Boolean)
                _TickMarks = Value
                Invalidate()
            End Set
        End Property

        <Category(SC_THEMES)> _
        <Description("Determines how the control will support the application theme.")> _
        Public Overridable Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal Value As ApplicationThemeSupport)
                _ThemeSupport = Value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' ThemeSupport has no DefaultValue attribute, so this ShouldSerialize/Reset pair is what
        ''' lets the designer skip writing PropertyDefault and offer Reset in the property grid.
        ''' </summary>
        Private Function ShouldSerializeThemeSupport() As Boolean
            Return _ThemeSupport <> ApplicationThemeSupport.PropertyDefault
        End Function

        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.PropertyDefault
            Invalidate()
        End Sub

#End Region

#Region " Protected Methods "

        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaintBackground(e)
        End Sub

        ''' <summary>
        ''' Only negative sizes leave here; a zero-sized bar reaches the render methods, which
        ''' return early before building a gradient brush.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            'Possibly a minimize or maximize -- then get out.
            If Width < 0 OrElse Height < 0 Then Exit Sub

            'Set the theme properties -- always call before any rendering.
            SetThemeProperties()

            'Can we draw the splitter.
            If Not _InvisibleSplitter Then
                ' When either panel is collapsed, no bar is painted.
                If Not Panel1Collapsed AndAlso Not Panel2Collapsed Then
                    ' Vertical orientation places the panels side by side, so the bar is a
                    ' full-height strip starting at SplitterDistance on the x axis.
                    If Orientation = Orientation.Vertical Then
                        RenderVerticalBar(e.Graphics)
                    Else
                        RenderHorizontalBar(e.Graphics)
                    End If
                End If
            End If
        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' System-color defaults; they stay in effect whenever theme support is off or no theme is
        ''' active.
        ''' </summary>
        Private Sub SetDrawingProperties()
            'Put in defaults
            _DrawBorderColor = SystemColors.Highlight
            _DrawGradientBegin = SystemColors.GradientInactiveCaption
            _DrawGradientEnd = SystemColors.GradientInactiveCaption
            _DrawHorizontalGradientDirection = LinearGradientMode.Vertical
            _DrawVerticalGradientDirection = LinearGradientMode.Horizontal
        End Sub

        ''' <summary>
        ''' Defaults are applied first and the theme laid over them. With ThemeSupport None or no
        ''' active theme, all defaults stand. With any other non-PropertyDefault setting, the theme
        ''' colors are used but the gradient directions stay at their defaults. Only PropertyDefault
        ''' takes the theme's directions as well.
        ''' </summary>
        Private Sub SetThemeProperties()
            SetDrawingProperties()

            'Disabled theme support -- use defaults.
            If _ThemeSupport = ApplicationThemeSupport.None OrElse ApplicationTheme.Theme = ApplicationThemeName.None Then Exit Sub

            _DrawBorderColor = ApplicationTheme.ThemeProperties.SplitterBorderColor
            _DrawGradientBegin = ApplicationTheme.ThemeProperties.SplitterGradientBegin
            _DrawGradientEnd = ApplicationTheme.ThemeProperties.SplitterGradientEnd

            If _ThemeSupport = ApplicationThemeSupport.PropertyDefault Then
                'Default theme support includes gradient direction.
                _DrawHorizontalGradientDirection = ApplicationTheme.ThemeProperties.SplitterHorizontalGradientDirection
                _DrawVerticalGradientDirection = ApplicationTheme.ThemeProperties.SplitterVerticalGradientDirection
            End If
        End Sub

        Private Sub RenderVerticalBar(ByVal DrawObj As Graphics)
            Dim RectangleObj As New Rectangle(SplitterDistance, 0, SplitterWidth, Height)
            ' LinearGradientBrush throws on a rectangle with zero width or height, so this check
            ' has to come before the brush is created.
            If RectangleObj.Width = 0 OrElse RectangleObj.Height = 0 Then Exit Sub
            Dim Lgb As New LinearGradientBrush(RectangleObj, _DrawGradientBegin, _DrawGradientEnd, _DrawVerticalGradientDirection)
            Dim Pen As New Pen(_DrawBorderColor, 1)
            Dim Solid As New SolidBrush(_DrawGradientBegin)

            Dim i As Integer
            Dim n As Integer
            Dim center As Integer

            i = 2
            ' Integer midpoint of the bar in client coordinates, e.g. SplitterDistance 100 and
            ' SplitterWidth 5 gives Floor(2.5) + 100 = 102.
            center = CInt(Math.Floor(RectangleObj.Width / 2)) + RectangleObj.Left
            ' The loop runs 0 To n, i.e. n + 1 ticks; for Height 100, n = 25 and 26 ticks are
            ' drawn at y = 2, 6, 10 … 102.
            n = CInt(Math.Floor(RectangleObj.Height / 4))

            'Draw the gradient background.
            If Not _DrawFlat Then
                DrawObj.FillRectangle(Lgb, RectangleObj)
            Else
                DrawObj.FillRectangle(Solid, RectangleObj)
            End If

            'Draw a border if true.
            If _DrawBorder Then
                ' DrawRectangle outlines out to X + Width, so one is taken off each dimension to
                ' keep the 1-pixel outline on the bar's last row and column.
                DrawObj.DrawRectangle(Pen, New Rectangle(RectangleObj.X, RectangleObj.Y, RectangleObj.Width - 1, RectangleObj.Height - 1))
            End If

            If _TickMarks Then
                For tick As Integer = 0 To n
                    ' Each tick is a short horizontal line from center - 1 to center at height i,
                    ' drawn with the border pen's color.
                    DrawObj.DrawLine(Pen, center - 1, i, center, i)
                    i += 4
                Next
            End If

            ' The pen and brushes wrap GDI+ handles, so they are released on every path that
            ' created them.
            Solid.Dispose()
            Lgb.Dispose()
            Pen.Dispose()
        End Sub

        Private Sub RenderHorizontalBar(ByVal DrawObj As Graphics)
            ' The horizontal bar spans the full control width, starting SplitterDistance pixels
            ' down.
            Dim bRectangleObj As New Rectangle(0, SplitterDistance, Width, SplitterWidth)
            Dim Lgb As LinearGradientBrush
            Dim Solid As New SolidBrush(_DrawGradientBegin)
            Dim Pen As New Pen(_DrawBorderColor, 1)

            Dim i As Integer
            Dim n As Integer
            Dim middle As Integer

            ' Same midpoint rule as the vertical bar, applied to height; e.g. SplitterDistance 200
            ' and SplitterWidth 4 gives middle = 2 + 200 = 202.
            middle = CInt(Math.Floor(bRectangleObj.Height / 2)) + bRectangleObj.Top
            i = 2
            n = CInt(Math.Floor(bRectangleObj.Width / 4))

            ' Unlike the vertical method, the solid brush and pen already exist at this point, so
            ' this early exit disposes them itself. The gradient brush is only created after the
            ' size check.
            If bRectangleObj.Width = 0 OrElse bRectangleObj.Height = 0 Then
                Solid.Dispose()
                Pen.Dispose()
                Exit Sub
            End If

            Lgb = New LinearGradientBrush(bRectangleObj, _DrawGradientBegin, _DrawGradientEnd, _DrawHorizontalGradientDirection)

            'Draw the gradient background.
            If Not _DrawFlat Then
                DrawObj.FillRectangle(Lgb, bRectangleObj)
            Else
                DrawObj.FillRectangle(Solid, bRectangleObj)
            End If

            'Draw a border if true.
            If _DrawBorder Then
                DrawObj.DrawRectangle(Pen, New Rectangle(bRectangleObj.X, bRectangleObj.Y, bRectangleObj.Width - 1, bRectangleObj.Height - 1))
            End If

            If _TickMarks Then
                For tick As Integer = 0 To n
                    ' Ticks here are short vertical lines from middle - 1 to middle, stepping four
                    ' pixels along x; there are Floor(Width / 4) + 1 of them.
                    DrawObj.DrawLine(Pen, i, middle - 1, i, middle)
                    i += 4
                Next
            End If

            Solid.Dispose()
            Lgb.Dispose()
            Pen.Dispose()
        End Sub

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Resize, SizeChanged and SplitterMoved all invalidate so the bar is repainted at its new
        ''' size or position rather than leaving stale pixels.
        ''' </summary>
        Private Sub ThemedSplitContainer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
            Invalidate()
        End Sub

        Private Sub ThemedSplitContainer_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
            Invalidate()
        End Sub

        Private Sub ThemedSplitContainer_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles Me.SplitterMoved
            Invalidate()
        End Sub

#End Region

#Region " Interface Implementation "

        ''' <summary>
        ''' The passed properties are not needed here because SetThemeProperties reads
        ''' ApplicationTheme directly on the next paint.
        ''' </summary>
        Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            'Force a repaint.
            Invalidate()
        End Sub

#End Region

    End Class
End Namespace
