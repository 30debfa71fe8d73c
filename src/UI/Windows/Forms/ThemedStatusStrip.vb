Namespace UI.Windows.Forms
    ''' <summary>
    ''' Status strip that switches between the theme renderer and the standard one as the active
    ''' theme changes.
    ''' </summary>
    <ToolboxBitmap(GetType(StatusStrip))> _
    Public Class ThemedStatusStrip : Inherits StatusStrip : Implements IThemeChangedWatcher

        Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.PropertyDefault

        Private Const TS_THEMES As String = "StrataFrame: Application Theme"

        Public Sub New()
            'Set the renderer.
            SetRenderer()

            'Add the control to the theme changed collection.
            ApplicationTheme.AddControlToThemeChangedCollection(Me)
        End Sub

        Private Sub SetRenderer()
            ' The theme renderer is used only for PropertyDefault with an active theme. Every
            ' other case goes back to the default renderer (not Renderer = Nothing, which under
            ' Mono leaves the strip with no renderer, and painting throws).
            If _ThemeSupport = ApplicationThemeSupport.PropertyDefault AndAlso ApplicationTheme.Theme <> ApplicationThemeName.None Then
                Renderer = New ApplicationThemeToolstripRender()
            Else
                RenderMode = ToolStripRenderMode.ManagerRenderMode
            End If

            Invalidate()
        End Sub

        Private Function ShouldSerializeThemeSupport() As Boolean
            Return _ThemeSupport <> ApplicationThemeSupport.PropertyDefault
        End Function

        Private Sub ResetThemeSupport()
            _ThemeSupport = ApplicationThemeSupport.PropertyDefault
            Invalidate()
        End Sub

        ''' <summary>
        ''' With no active theme the default renderer is set here directly; otherwise SetRenderer
        ''' decides.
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

    End Class
End Namespace
