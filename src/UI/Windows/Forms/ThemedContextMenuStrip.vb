Imports System.ComponentModel


Namespace UI.Windows.Forms
  ''' <summary>
  ''' Extends the <c>ContextMenuStrip</c> class to add various
  ''' properties related to the <c>StrataFrame: Application Theme</c>.
  ''' </summary>
  <ToolboxBitmap(GetType(IconFinder), "ThemedContextMenu.bmp")>
  Public Class ThemedContextMenuStrip : Inherits ContextMenuStrip : Implements IThemeChangedWatcher

#Region " Private Fields "
    ''' <summary>
    ''' Default is ThemeSupport, so new strips follow the application theme.
    ''' </summary>
    Private _ThemeSupport As ApplicationThemeSupport = ApplicationThemeSupport.ThemeSupport
#End Region

#Region " Private Constants "
    Private Const TS_THEMES As String = "StrataFrame: Application Theme"
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Initializes a new instance of this control.
    ''' </summary>
    Public Sub New()
      MyBase.New()

      ' Picks the renderer for the theme active at construction; later changes arrive through
      ' OnApplicationThemeChanged.
      SetRenderer()
      ApplicationTheme.AddControlToThemeChangedCollection(Me)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of this control and adds it to a
    ''' parent container.
    ''' </summary>
    ''' <param name="container">Container for this control.</param>
    Public Sub New(ByVal container As IContainer)
      MyBase.New(container)

      SetRenderer()
      ApplicationTheme.AddControlToThemeChangedCollection(Me)
    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Determine how the control will support the application theme.
    ''' </summary>
    <Category(TS_THEMES),
     Description("Determines how the control will support the application theme.")>
    Public Property ThemeSupport() As ApplicationThemeSupport
      Get
        Return _ThemeSupport
      End Get

      Set(value As ApplicationThemeSupport)
        _ThemeSupport = value
        SetRenderer()
      End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Releases all resources used by this control.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      ' Any exception while clearing items is ignored so that MyBase.Dispose always runs.
      Try
        Me.DisplayedItems.Clear()
      Catch ex As Exception
      End Try

      MyBase.Dispose(disposing)
    End Sub

    Private Sub SetRenderer()
      ' The themed renderer is used only when this control opts in and a theme is active; otherwise
      ' the strip goes back to the default renderer. (Setting Renderer to Nothing does this in
      ' .NET, but under Mono it leaves the strip with no renderer, and painting throws.)
      If (_ThemeSupport = ApplicationThemeSupport.ThemeSupport) AndAlso (ApplicationTheme.Theme <> ApplicationThemeName.None) Then
        Renderer = New ApplicationThemeToolstripRender
      Else
        RenderMode = ToolStripRenderMode.ManagerRenderMode
      End If

      Invalidate()
    End Sub

    ''' <summary>
    ''' controls the rendering of the component property
    ''' in the Windows Forms Designer </summary>
    ''' <returns>true/false</returns>
    Private Function ShouldSerializeThemeSupport() As Boolean
      ' The designer writes ThemeSupport only when it differs from the default, so this value must
      ' match the field initializer and ResetThemeSupport.
      Return (_ThemeSupport <> ApplicationThemeSupport.ThemeSupport)
    End Function

    ''' <summary>
    ''' resets the component property to its default state
    ''' in the Windows Forms Designer </summary>
    Private Sub ResetThemeSupport()
      _ThemeSupport = ApplicationThemeSupport.ThemeSupport
      SetRenderer()
    End Sub
#End Region

#Region " IThemeChangedWatcher Members "
    ''' <summary>
    ''' Implements the <c>IThemeChangedWatcher</c> interface use by
    ''' the <see cref="ApplicationTheme" /> component to notify listeners
    ''' when the application theme has changed.
    ''' </summary>
    Public Sub OnApplicationThemeChanged(ByVal properties As ApplicationThemeProperties) Implements IThemeChangedWatcher.OnApplicationThemeChanged
      ' With no active theme the standard look applies whatever ThemeSupport says; otherwise
      ' SetRenderer rechecks ThemeSupport, so an opted-out strip stays standard.
      If (ApplicationTheme.Theme = ApplicationThemeName.None) Then
        RenderMode = ToolStripRenderMode.ManagerRenderMode
        Invalidate()
      Else
        SetRenderer()
      End If
    End Sub

#End Region
  End Class
End Namespace
