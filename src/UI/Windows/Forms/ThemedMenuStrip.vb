Imports System.ComponentModel

Namespace UI.Windows.Forms

    ''' <summary>
    ''' A MenuStrip that swaps its renderer to follow the application theme. It registers itself to
    ''' be told about theme changes.
    ''' </summary>
    <ToolboxBitmap(GetType(IconFinder), "ThemedMenuStrip.bmp")> _
    Public Class ThemedMenuStrip
        Inherits System.Windows.Forms.MenuStrip
        Implements IThemeChangedWatcher

#Region " Private Member(s) "

        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.LikeTheme
        Private Const TS_THEMES As String = "StrataFrame: Application Theme"

#End Region 'Private Member(s)

#Region " Constructor(s)/Destructor "

        Public Sub New()

            'set the default toolstrip renderer
            SetRenderer()

            'Register control for future application Theme change notifications
            ApplicationTheme.AddControlToThemeChangedCollection(Me)

        End Sub

#End Region 'Constructor(s)/Destructor

#Region " Public Properties "

        <Category(TS_THEMES)> _
        <Description("Determines how the control will support the application theme.")> _
        Public Property ThemeSupport() As ApplicationThemeSupport
            Get
                Return _ThemeSupport
            End Get
            Set(ByVal Value As ApplicationThemeSupport)

                _ThemeSupport = Value

                'set item rendering
                SetRenderer()

            End Set
        End Property

#End Region 'Public Properites

#Region " Private Methods "

        Private Sub SetRenderer()


            ' The theme renderer is used only when the strip follows the theme and a theme is
            ' active. Any other combination goes back to the default renderer.
            If _ThemeSupport = ApplicationThemeSupport.LikeTheme AndAlso ApplicationTheme.Theme <> ApplicationThemeName.Disabled Then

                Me.Renderer = New ApplicationThemeToolstripRender

            Else

                ' Back to the default renderer. (Setting Renderer to Nothing does this in .NET, but
                ' under Mono it leaves the strip with no renderer, and painting throws.)
                Me.RenderMode = ToolStripRenderMode.ManagerRenderMode

            End If

            Me.Invalidate()

        End Sub

        Private Function ShouldSerializeThemeSupport() As Boolean

            ' The designer writes ThemeSupport only when it differs from LikeTheme, which is also
            ' the field's initial value.
            Return Not _ThemeSupport = ApplicationThemeSupport.LikeTheme

        End Function

        Private Sub ResetThemeSupport()

            _ThemeSupport = ApplicationThemeSupport.LikeTheme
            SetRenderer()

        End Sub

#End Region 'Private Methods

#Region " IThemeChangedWatcher Implementation "

        Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged

            If ApplicationTheme.Theme = ApplicationThemeName.Disabled Then

                'here we override the current renderer with the default system/office/XP renderer
                'which intern, will ignore any stylings/coloring set by the user in the designer.
                'Our suggestion will be to use the code behind coloring so that this never happens...
                'This will bring the control up to the BCL standard of having to style controls in code,
                'instead of in the designer.

                Me.RenderMode = ToolStripRenderMode.ManagerRenderMode
                Me.Invalidate()

            Else

                ' With a theme active, the outcome depends on ThemeSupport, so None still ends
                ' with no theme renderer.
                SetRenderer()

            End If

        End Sub

#End Region 'IThemeChangedWatcher Implementation

    End Class

End Namespace
