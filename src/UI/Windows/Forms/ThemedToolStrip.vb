Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Namespace UI.Windows.Forms
    ''' <summary>
    ''' Tool strip that uses the theme renderer when ThemeSupport is PropertyDefault and a theme is
    ''' active, and follows theme changes.
    ''' </summary>
    <ToolboxBitmap(GetType(IconFinder), "ThemedToolstrip.bmp")> _
    Public Class ThemedToolStrip : Inherits ToolStrip : Implements IThemeChangedWatcher

        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.PropertyDefault
        Private _UseAlternateThemeColors As Boolean = False

        Private Const TS_THEMES As String = "StrataFrame: Application Theme"

#Region " Constructors, Events and Destructors "

        ''' <summary>
        ''' The renderer is set before registering, so the strip paints themed from its first
        ''' display.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            'Set the renderer.
            SetRenderer()

            'Add the control to the theme changed collection.
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub

        ''' <summary>
        ''' Same setup as the parameterless constructor, run after the base has taken the given
        ''' items.
        ''' </summary>
        Public Sub New(ByVal ParamArray items() As ToolStripItem)
            MyBase.New(items)

            'Set the renderer.
            SetRenderer()

            'Add the control to the theme changed collection.
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub

        ''' <summary>
        ''' Any exception from clearing the displayed items is swallowed, so base disposal always
        ''' runs.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                'Clear the displayed items.
                DisplayedItems.Clear()
            Catch e As Exception

            End Try

            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region " Public Properties "

        <Category(TS_THEMES)> _
        <Description("Determines if the colors will be pulled from the alternate toolstrip colors.  This property is only valid the ThemeSupport is set to a value other than None.")> _
        <DefaultValue(False)> _
        Public Overridable Property UseAlternateThemeColors() As Boolean
            Get
                Return _UseAlternateThemeColors
            End Get
            Set(ByVal Value As Boolean)
                _UseAlternateThemeColors = Value
                Invalidate()
            End Set
        End Property

        <Category(TS_THEMES)> _
        <Description("Determines how the control will support the application theme.")> _
        Public Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal Value As ApplicationThemeSupport)
                ' Changing the support level swaps the renderer at once rather than waiting for
                ' the next theme change.
                _ThemeSupport = Value
                SetRenderer()
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Each call assigns a new renderer instance or the default one, then repaints.
        ''' </summary>
        Friend Sub SetRenderer()
            If _ThemeSupport = ApplicationThemeSupport.PropertyDefault AndAlso ApplicationTheme.Theme <> ApplicationThemeName.None Then
                Renderer = New ApplicationThemeToolstripRender()
            Else
                ' Back to the default renderer. (Setting Renderer to Nothing does this in .NET, but
                ' under Mono it leaves the strip with no renderer, and painting throws.)
                RenderMode = ToolStripRenderMode.ManagerRenderMode
            End If

            Invalidate()
        End Sub

        ''' <summary>
        ''' Designer hook: ThemeSupport is serialized only when it differs from PropertyDefault.
        ''' </summary>
        Private Function ShouldSerializeThemeSupport() As Boolean
            Return _ThemeSupport <> ApplicationThemeSupport.PropertyDefault
        End Function

        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.PropertyDefault
            SetRenderer()
        End Sub

#Region " Interface Implementation "

        ''' <summary>
        ''' With no active theme the renderer is cleared directly; otherwise SetRenderer applies the
        ''' ThemeSupport rule.
        ''' </summary>
        Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
            'No theme is active -- toss.
            If ApplicationTheme.Theme = ApplicationThemeName.None Then
                RenderMode = ToolStripRenderMode.ManagerRenderMode
                Invalidate()
            Else
                'Set the renderer.
                SetRenderer()
            End If
        End Sub

#End Region

    End Class
End Namespace
