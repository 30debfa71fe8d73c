Imports System.Drawing.Drawing2D

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The application-wide theme. Themed controls register here and are told, through
    ''' <see cref="IThemeChangedWatcher" />, when <see cref="Theme" /> changes.
    ''' </summary>
    Public NotInheritable Class ApplicationTheme

        ''' <summary>
        ''' The theme name as last set. It only answers the Theme getter; the colours come from
        ''' _ThemeProperties.
        ''' </summary>
        Private Shared _Theme As ApplicationThemeName = ApplicationThemeName.None
        ''' <summary>
        ''' Starts as a CoolBreezeTheme while the name is None, so anything reading ThemeProperties
        ''' gets theme values before any theme is set.
        ''' </summary>
        Private Shared _ThemeProperties As ApplicationThemeProperties = New CoolBreezeTheme
        ''' <summary>
        ''' Weak references, so that registering a control does not keep it alive after its form is
        ''' gone. The list is shared by all threads and is only touched under SyncLock on itself.
        ''' </summary>
        Private Shared ReadOnly _Watchers As New List(Of WeakReference)

        ''' <summary>
        ''' Only shared members are used; the class is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Percentages become alpha values as 255 * percent / 100, so they must stay within 0..100.
        ''' Above 100 the alpha passes 255, which Color.FromArgb rejects.
        ''' </summary>
        Public Shared Property GlassOpacityPercent As Integer = 75
        Public Shared Property RefractedLightOpacityPercent As Integer = 75

        ''' <summary>
        ''' Every theme name other than None uses the one theme's values; changing the theme tells
        ''' every live watcher and repaints it.
        ''' </summary>
        Public Shared Property Theme As ApplicationThemeName
            Get
                Return _Theme
            End Get
            Set(ByVal value As ApplicationThemeName)
                ' Assigning through ThemeProperties rather than the field is what notifies and
                ' repaints the watchers. Every set, even of the current value or None, installs a
                ' new CoolBreezeTheme instance.
                _Theme = value
                ThemeProperties = New CoolBreezeTheme
            End Set
        End Property

        Public Shared Property ThemeProperties As ApplicationThemeProperties
            Get
                Return _ThemeProperties
            End Get
            Set(ByVal value As ApplicationThemeProperties)
                _ThemeProperties = value
                ' LiveWatchers returns a copy, so a watcher that registers another control from
                ' its callback does not change the list being walked.
                For Each Watcher As IThemeChangedWatcher In LiveWatchers()
                    Watcher.OnApplicationThemeChanged(_ThemeProperties)
                    ' Only watchers that are controls are repainted; Invalidate(True) also
                    ' invalidates their child controls.
                    If TypeOf Watcher Is Control Then DirectCast(Watcher, Control).Invalidate(True)
                Next
            End Set
        End Property

        ''' <summary>
        ''' Nothing checks for duplicates: a control added twice is notified and invalidated twice
        ''' per change.
        ''' </summary>
        Public Shared Sub AddControlToThemeChangedCollection(ByVal control As IThemeChangedWatcher)
            SyncLock _Watchers
                _Watchers.Add(New WeakReference(control))
            End SyncLock
        End Sub

        Private Shared Function LiveWatchers() As List(Of IThemeChangedWatcher)
            Dim Live As New List(Of IThemeChangedWatcher)
            SyncLock _Watchers
                ' Drops entries whose controls have been collected, so the list does not grow with
                ' every control ever registered.
                _Watchers.RemoveAll(Function(w) Not w.IsAlive)
                For Each Item As WeakReference In _Watchers
                    ' A target can still be collected between the IsAlive check and this read, so
                    ' a Nothing result is skipped rather than added.
                    Dim Watcher As IThemeChangedWatcher = TryCast(Item.Target, IThemeChangedWatcher)
                    If Watcher IsNot Nothing Then Live.Add(Watcher)
                Next
            End SyncLock
            Return Live
        End Function

        ''' <summary>
        ''' A white glass sheen over the upper part of the bounds, clipped to the given paths (or
        ''' rectangles) when any are passed.
        ''' </summary>
        Public Shared Function RenderGlassOverlay(ByVal bounds As Rectangle, ByVal ParamArray paths() As Object) As Image
            ' With the default 75, Alpha is CInt(191.25) = 191, and the gradient fades down to 191
            ' \ 4 = 47.
            Dim Alpha As Integer = CInt(255 * GlassOpacityPercent / 100)
            Return RenderOverlay(bounds, paths, Sub(g)
                                                    ' Only the top half of the image is filled. The
                                                    ' Max(1, ...) keeps the rectangle non-empty: with a
                                                    ' height of 1, 1 \ 2 is 0, and a zero-size rectangle
                                                    ' makes the gradient brush throw.
                                                    Dim Upper As New Rectangle(0, 0, Math.Max(1, bounds.Width), Math.Max(1, bounds.Height \ 2))
                                                    ' The brush rectangle is one pixel taller than the
                                                    ' filled area. This keeps the brush's tiling from
                                                    ' repeating its opaque start colour on the last
                                                    ' filled row.
                                                    Using Brush As New LinearGradientBrush(New Rectangle(0, 0, Upper.Width, Upper.Height + 1), Color.FromArgb(Alpha, Color.White), Color.FromArgb(Alpha \ 4, Color.White), LinearGradientMode.Vertical)
                                                        g.FillRectangle(Brush, Upper)
                                                    End Using
                                                End Sub)
        End Function

        ''' <summary>
        ''' A soft radial light from the lower centre of the bounds, clipped like the glass overlay.
        ''' </summary>
        Public Shared Function RenderRefractedOverlay(ByVal bounds As Rectangle, ByVal ParamArray paths() As Object) As Image
            Dim Alpha As Integer = CInt(255 * RefractedLightOpacityPercent / 100)
            Return RenderOverlay(bounds, paths, Sub(g)
                                                    Using Path As New GraphicsPath
                                                        ' The ellipse is centred horizontally and vertically
                                                        ' on the bottom edge. For a 100 x 40 bounds it runs
                                                        ' from (-25, 20) with size 150 x 40, so its centre
                                                        ' is (50, 40) and only its upper half shows. Max(2,
                                                        ' ...) keeps it from collapsing for tiny bounds.
                                                        Path.AddEllipse(-bounds.Width \ 4, bounds.Height \ 2, Math.Max(2, bounds.Width * 3 \ 2), Math.Max(2, bounds.Height))
                                                        Using Brush As New PathGradientBrush(Path)
                                                            Brush.CenterColor = Color.FromArgb(Alpha, Color.White)
                                                            ' The single surround colour is fully transparent,
                                                            ' so the light fades from Alpha at the centre to
                                                            ' nothing at the ellipse edge.
                                                            Brush.SurroundColors = New Color() {Color.FromArgb(0, Color.White)}
                                                            g.FillPath(Brush, Path)
                                                        End Using
                                                    End Using
                                                End Sub)
        End Function

        ''' <summary>
        ''' Paints into a new bitmap the size of the bounds, in the bitmap's own coordinates. The
        ''' bounds' X and Y are not used, so the clip paths must be given relative to the bounds'
        ''' top-left corner. The caller owns and disposes the returned image.
        ''' </summary>
        Private Shared Function RenderOverlay(ByVal bounds As Rectangle, ByVal paths() As Object, ByVal paint As Action(Of Graphics)) As Image
            ' Bitmap rejects a zero width or height, so empty bounds still give a 1 x 1 image.
            Dim Result As New Bitmap(Math.Max(1, bounds.Width), Math.Max(1, bounds.Height))
            Using g As Graphics = Graphics.FromImage(Result)
                g.SmoothingMode = SmoothingMode.AntiAlias
                If paths IsNot Nothing AndAlso paths.Length > 0 Then
                    ' The clip starts empty and grows by each path or rectangle. Items of any
                    ' other type are ignored, so if none match, nothing is painted and the image
                    ' stays transparent.
                    Dim Clip As New Region(Rectangle.Empty)
                    For Each Item As Object In paths
                        If TypeOf Item Is GraphicsPath Then
                            Clip.Union(DirectCast(Item, GraphicsPath))
                        ElseIf TypeOf Item Is Rectangle Then
                            Clip.Union(DirectCast(Item, Rectangle))
                        ElseIf TypeOf Item Is RectangleF Then
                            Clip.Union(DirectCast(Item, RectangleF))
                        End If
                    Next
                    g.Clip = Clip
                End If
                ' With no paths passed, no clip is set and the paint covers the whole image.
                paint(g)
            End Using
            Return Result
        End Function

    End Class

    ''' <summary>
    ''' The application themes. None (and its other names) paints the controls with their own
    ''' property values; every other name uses the theme's values.
    ''' </summary>
    Public Enum ApplicationThemeName
        ''' <summary>
        ''' These five names share 0, so parsing any of them gives None. Formatting 0 may give any
        ''' one of them.
        ''' </summary>
        None = 0
        Disabled = 0
        Classic = 0
        Normal = 0
        [Default] = 0
        CoolBreeze = 1
        Office2007 = 2
        VelmeNexWhite = 3
        Windows = 4
        VistaAero = 5
        VistaClassic = 6
        Basic = 7
        Metallic = 8
        HighContrast = 9
    End Enum

    ''' <summary>
    ''' How far a control follows the application theme: not at all, its colours only, or
    ''' completely. The controls name these levels in their own words.
    ''' </summary>
    Public Enum ApplicationThemeSupport
        ''' <summary>
        ''' Many names share each level. Code that compares values cannot tell which spelling was
        ''' used, and formatting a value may give any of its names.
        ''' </summary>
        None = 0
        DoNotDrawAnyElements = 0
        DoNotSupportThemes = 0
        DoNotSupport = 0
        NoSupport = 0
        DoNotUseTheme = 0
        Zero = 0
        Lightweight = 1
        System = 1
        Complete = 2
        Full = 2
        Two = 2
        DrawAllElements = 2
        OverrideTheme = 2
        ThemeSupport = 2
        LikeTheme = 2
        PropertyDefault = 2
        FollowApplicationSettings = 2
        FormatAndColors = 2
        UseParentForm = 2
        [Default] = 2
        DefaultTheme = 2
        ThemeEnabled = 2
        Inherit = 2
    End Enum

    ''' <summary>
    ''' Glass and RefractedLight are 1 and 2 under several names each. Without a Flags attribute, a
    ''' combined value of 3 formats as the number.
    ''' </summary>
    Public Enum ApplicationThemeEffects
        None = 0
        Glass = 1
        Gloss = 1
        PrimaryGlassOverlay = 1
        RefractedLight = 2
        RefractiveLight = 2
        Refraction = 2
        RefractedOverlay = 2
    End Enum

    ''' <summary>
    ''' Paints tool strips, menus and status strips in the colours of the application theme,
    ''' read at paint time so that a theme change shows at the next repaint.
    ''' </summary>
    Public Class ApplicationThemeToolstripRender
        Inherits ToolStripProfessionalRenderer

        Public Sub New()
            ' The colour table holds no colours of its own; every property below reads the current
            ' theme when the renderer asks.
            MyBase.New(New ThemeColorTable)
        End Sub

        Private Class ThemeColorTable
            Inherits ProfessionalColorTable

            ''' <summary>
            ''' Read at each call, so a renderer created before a theme change still paints in the
            ''' new theme's colours.
            ''' </summary>
            Private ReadOnly Property Theme As ApplicationThemeProperties
                Get
                    Return ApplicationTheme.ThemeProperties
                End Get
            End Property

            Public Overrides ReadOnly Property ToolStripGradientBegin As Color
                Get
                    Return Theme.PanelGradientBegin
                End Get
            End Property
            ''' <summary>
            ''' The middle colour equals the begin colour, so the tool strip gradient stays at
            ''' PanelGradientBegin through its first half.
            ''' </summary>
            Public Overrides ReadOnly Property ToolStripGradientMiddle As Color
                Get
                    Return Theme.PanelGradientBegin
                End Get
            End Property
            Public Overrides ReadOnly Property ToolStripGradientEnd As Color
                Get
                    Return Theme.PanelGradientEnd
                End Get
            End Property
            Public Overrides ReadOnly Property ToolStripBorder As Color
                Get
                    Return Theme.BorderColor
                End Get
            End Property
            Public Overrides ReadOnly Property MenuStripGradientBegin As Color
                Get
                    Return Theme.PanelGradientBegin
                End Get
            End Property
            Public Overrides ReadOnly Property MenuStripGradientEnd As Color
                Get
                    Return Theme.PanelGradientEnd
                End Get
            End Property
            Public Overrides ReadOnly Property StatusStripGradientBegin As Color
                Get
                    Return Theme.PanelGradientBegin
                End Get
            End Property
            Public Overrides ReadOnly Property StatusStripGradientEnd As Color
                Get
                    ' The status strip ends in its own colour, not PanelGradientEnd as the tool
                    ' and menu strips do.
                    Return Theme.StatusStripGradientEnd
                End Get
            End Property
            Public Overrides ReadOnly Property ToolStripDropDownBackground As Color
                Get
                    Return Theme.SolidBackground
                End Get
            End Property
            Public Overrides ReadOnly Property ImageMarginGradientBegin As Color
                Get
                    Return Theme.PanelGradientBegin
                End Get
            End Property
            Public Overrides ReadOnly Property ImageMarginGradientEnd As Color
                Get
                    Return Theme.PanelGradientEnd
                End Get
            End Property
            Public Overrides ReadOnly Property MenuBorder As Color
                Get
                    Return Theme.BorderColor
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonSelectedGradientBegin As Color
                Get
                    Return Theme.ThemedLinkMenuItemBackHoverBegin
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonSelectedGradientEnd As Color
                Get
                    Return Theme.ThemedLinkMenuItemBackHoverEnd
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonPressedGradientBegin As Color
                Get
                    Return Theme.ThemedLinkMenuItemBackDownBegin
                End Get
            End Property
            Public Overrides ReadOnly Property ButtonPressedGradientEnd As Color
                Get
                    Return Theme.ThemedLinkMenuItemBackDownEnd
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemSelected As Color
                Get
                    ' The same colour as ButtonSelectedGradientBegin, so a highlighted menu item
                    ' matches the start of a hovered button.
                    Return Theme.ThemedLinkMenuItemBackHoverBegin
                End Get
            End Property
            Public Overrides ReadOnly Property MenuItemBorder As Color
                Get
                    Return Theme.ThemedLinkMenuItemBorderColor
                End Get
            End Property
        End Class
    End Class

End Namespace

Namespace UI

    ''' <summary>
    ''' A control that repaints itself from the new theme values when the application theme changes.
    ''' </summary>
    Public Interface IThemeChangedWatcher
        ''' <summary>
        ''' Called on the thread that set ThemeProperties, before that code invalidates the control
        ''' when the watcher is a control.
        ''' </summary>
        Sub OnApplicationThemeChanged(ByVal properties As Windows.Forms.ApplicationThemeProperties)
    End Interface

    Public Enum HeaderImagePosition
        None = 0
        Automatic = 1
        AutomaticTopRight = 2
        Right = 3
        Manual = 4
    End Enum

    Public Enum HeaderWatermarkPattern
        None = 0
        CornerWaves = 1
    End Enum

    Public Enum ThemedGroupBoxCornerType
        Rounded = 0
        ''' <summary>
        ''' All is another name for Rounded.
        ''' </summary>
        All = 0
        Squared = 1
    End Enum

    Public Enum ThemedGroupBoxTitleType
        None = 0
        HeadingInGroupBox = 1
        Tabbed = 2
        TabbedWithoutLine = 3
        TabbedWithoutFilling = 4
    End Enum

    Public Enum LinkMenuItemRenderStyle
        Office2007 = 0
        Classic = 1
    End Enum

End Namespace
