Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace UI.Windows.Forms

    ''' <summary>
    ''' A window with a themed title band across the top of its client area (the first
    ''' <see cref="HeaderHeight" /> pixels; place the controls below it). The band shows
    ''' <see cref="Title" />, which is also the window's caption, in the colours of the
    ''' application theme (see <see cref="ThemeSupport" />).
    ''' </summary>
    Public Class ThemeWindowBase
        Inherits Form
        Implements IThemeChangedWatcher

        ''' <summary>
        ''' The height of the title band.
        ''' </summary>
        Public Const HeaderHeight As Integer = 36

        Private _Title As String = ""
        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.ThemeEnabled
        Private _IgnoreTransparencySettings As Boolean = False
        Private ReadOnly _TitleFont As New Font("Microsoft Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point)

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub

        ''' <summary>
        ''' The text of the title band and of the window's caption.
        ''' </summary>
        <Category("Appearance"), DefaultValue("")>
        Public Property Title As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = If(value, "")
                Text = _Title
                Invalidate(New Rectangle(0, 0, ClientSize.Width, HeaderHeight))
            End Set
        End Property

        ''' <summary>
        ''' None paints the band in the system colours; any other value takes the colours of the
        ''' application theme while one is set (ApplicationTheme.Theme other than None).
        ''' </summary>
        <Category("Appearance"), DefaultValue(GetType(ApplicationThemeSupport), "ThemeEnabled")>
        Public Property ThemeSupport As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal value As ApplicationThemeSupport)
                _ThemeSupport = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' False lets the theme's panel background opacity show the window's back colour through
        ''' the band; True paints the band opaque whatever the theme says.
        ''' </summary>
        <Category("Appearance"), DefaultValue(False)>
        Public Property IgnoreTransparencySettings As Boolean
            Get
                Return _IgnoreTransparencySettings
            End Get
            Set(ByVal value As Boolean)
                _IgnoreTransparencySettings = value
                Invalidate()
            End Set
        End Property

        Private ReadOnly Property Themed As Boolean
            Get
                Return _ThemeSupport <> ApplicationThemeSupport.None AndAlso ApplicationTheme.Theme <> ApplicationThemeName.None
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim Band As New Rectangle(0, 0, ClientSize.Width, HeaderHeight)
            If Band.Width <= 0 Then Return
            Dim Begin As Color = SystemColors.MenuHighlight
            Dim [End] As Color = SystemColors.GradientInactiveCaption
            Dim TitleColor As Color = SystemColors.ActiveCaptionText
            Dim Line As Color = SystemColors.MenuHighlight
            Dim Alpha As Integer = 255
            If Themed Then
                Dim Properties As ApplicationThemeProperties = ApplicationTheme.ThemeProperties
                Begin = Properties.HeaderGradientBegin
                [End] = Properties.HeaderGradientEnd
                TitleColor = Properties.HeaderTitleColor
                Line = Properties.HeaderLineColor
                If Not _IgnoreTransparencySettings Then Alpha = Math.Max(0, Math.Min(255, Properties.PanelBackgroundOpacity))
            End If
            Using Fill As New LinearGradientBrush(Band, Color.FromArgb(Alpha, Begin), Color.FromArgb(Alpha, [End]), LinearGradientMode.Horizontal),
                  LinePen As New Pen(Line, 2)
                e.Graphics.FillRectangle(Fill, Band)
                e.Graphics.DrawLine(LinePen, 0, HeaderHeight - 1, Band.Width, HeaderHeight - 1)
            End Using
            TextRenderer.DrawText(e.Graphics, _Title, _TitleFont, New Rectangle(12, 0, Band.Width - 24, HeaderHeight - 2), TitleColor,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
        End Sub

        ''' <summary>
        ''' Nothing to do: the theme change invalidates every watching control, this window too.
        ''' </summary>
        Private Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _TitleFont.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
