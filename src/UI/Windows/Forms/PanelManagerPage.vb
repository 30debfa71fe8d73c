' A page hosted by PanelManager: a themed panel that paints its background in one of several modes
' and raises PageActivated when the manager makes it active. PanelManager shows the page,
' subscribes to its PageActivated, then calls RaisePageActivated with args naming the page being
' left. Background painting goes by precedence: background image, solid color, the manager's
' cached bitmap, then base themed rendering.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms
  <Designer("VelmeNex.StrataFrame.Extensibility.PanelPageDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
  <DefaultEvent("PageActivated")> _
  <ToolboxItem(False)> _
  Public Class PanelManagerPage
    Inherits ThemedPanel

#Region "Declarations"

    ''' <summary>
    ''' Painted into the design-time hint drawn by PanelManagerPage_Paint.
    ''' </summary>
    Private _PageDescription As String = "(No Description Given)"
    ''' <summary>
    ''' These three flags select the OnPaintBackground branch; when several are True, the
    ''' background-image flag wins, then solid, then transparent.
    ''' </summary>
    Private _RenderAsTransparentPage As Boolean = False
    Private _RenderAsSolidBackground As Boolean = False
    Private _RenderUsingBackgroundImage As Boolean = False

    Public Delegate Sub Delegate_PageActivated(ByVal e As PanelPageEventArgs)
    Private Const PAGE_EVENTS As String = "StrataFrame: Page Events"
    Private Const PAGE_PANEL As String = "StrataFrame: Page Settings"
#End Region

#Region "Properties"
    <Category(PAGE_EVENTS), Description("This event is raised when a page is activated within the PanelManager control.  This occurs after immediately after the page has been made visible.")> _
    Public Event PageActivated(ByVal e As PanelPageEventArgs)

    Private Sub InvokePageActivated(ByVal e As PanelPageEventArgs)

      RaiseEvent PageActivated(e)

    End Sub

    ''' <summary>
    ''' Called by PanelManager after it makes this page visible; the args carry the page that was
    ''' active before (Nothing if none). Marshals to the control's UI thread so handlers can touch
    ''' controls.
    ''' </summary>
    Public Sub RaisePageActivated(ByVal e As PanelPageEventArgs)

      If Me.InvokeRequired Then
        Me.Invoke(New Delegate_PageActivated(AddressOf InvokePageActivated), New Object() {e})
      Else
        Me.InvokePageActivated(e)
      End If

    End Sub

    <[ReadOnly](True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DisplayName() As String
      Get
        ' Reads the name the designer site assigned to the component.
        Return Me.Site.Name
      End Get
    End Property

    <Category(PAGE_PANEL), Description("This is for identification purposes only and will not appear anywhere on the control.  This value will be used when identifying pages through the panel manager control designers."), DefaultValue("(No Description Given)")> _
    Public Property PageDescription() As String
      Get
        Return _PageDescription
      End Get
      Set(ByVal Value As String)
        _PageDescription = Value
      End Set
    End Property

    <Category(PAGE_PANEL), Description("Determines if the panel will be rendered as a solid background and ignore the gradient properties altogether.  This property will pull from Themes if an active Theme is selected, otherwise the BaseBackground color property is used for the solid color."), DefaultValue(False)> _
    Public Overrides Property RenderAsSolidBackground() As Boolean
      Get
        Return _RenderAsSolidBackground
      End Get
      Set(ByVal Value As Boolean)
        _RenderAsSolidBackground = Value
        Me.Invalidate()
      End Set
    End Property

    <Category(PAGE_PANEL), Description("Determines if the background of the page will render with the transparency of the panel manager.  When True, the themed properties will be ignored when rendering the background."), DefaultValue(False)> _
    Public Property RenderAsTransparentPage() As Boolean
      Get
        Return _RenderAsTransparentPage
      End Get
      Set(ByVal Value As Boolean)
        _RenderAsTransparentPage = Value
        Me.Invalidate()
      End Set
    End Property

    <Category(PAGE_PANEL), Description("When this is set to True and the background image has an image set, the background will be custom rendered instead of allowing Windows to render the background.  This can reduce screen flicker."), DefaultValue(False)> _
    Public Property RenderUsingBackgroundImage() As Boolean
      Get
        Return _RenderUsingBackgroundImage
      End Get
      Set(ByVal Value As Boolean)
        ' Only stores the value; no repaint is requested, so the change shows at the next
        ' background paint.
        If Not _RenderUsingBackgroundImage = Value Then
          _RenderUsingBackgroundImage = Value
        End If
      End Set
    End Property
#End Region

#Region "Methods"
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
      Try
        ' do not custom paint if we are allowing Windows to render 
        ' the background (can cause flicker)
        If Me._RenderUsingBackgroundImage AndAlso Not Me.BackgroundImage Is Nothing Then
          ' Skips all background painting; OnPaint draws BackgroundImage itself after the base
          ' paint.
          Exit Sub
        End If

        If Me._RenderAsSolidBackground Then
          Dim ThemeColor As Color

          ' Falls back to BaseColor when either the control opts out of themes or the application
          ' has no theme; only with both set does the theme's SolidBackground apply.
          If (Me.ThemeSupport = UI.Windows.Forms.ApplicationThemeSupport.None OrElse StrataFrame.UI.Windows.Forms.ApplicationTheme.Theme = ApplicationThemeName.None) Then
            ' themes have not been activated or chosen in the application, inherit the general color
            ThemeColor = Me.BaseColor
          Else
            ' set back to Theme values
            ThemeColor = ApplicationTheme.ThemeProperties.SolidBackground
          End If

          ' render the background based on the parent's rendering
          e.Graphics.Clear(ThemeColor)

        ElseIf Me._RenderAsTransparentPage AndAlso Not Me.Parent Is Nothing AndAlso Not CType(Me.Parent, PanelManager).RenderedBackground Is Nothing Then
          ' Tiles the bitmap PanelManager cached in its own OnPaintBackground, starting at this
          ' page's origin. If the parent is not a PanelManager the cast throws and the catch
          ' leaves this paint empty.
          Dim Background As New TextureBrush(CType(Me.Parent, PanelManager).RenderedBackground)
          e.Graphics.FillRectangle(Background, e.ClipRectangle)

          Background.Dispose()

        Else
          ' render the background port
          MyBase.OnPaintBackground(e)
        End If
      Catch ex As Exception
        ' swallow any errors that occur
        ' (image resizing issue)
      End Try
    End Sub

    ''' <summary>
    ''' Base painting runs first so the image lands on top; layouts other than Center and Stretch
    ''' use the single top-left draw.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      MyBase.OnPaint(e)

      If Not (Me.BackgroundImage Is Nothing) Then
        Select Case Me.BackgroundImageLayout
          ' Offsets round up: a 200-pixel-wide page and a 75-pixel image give Ceiling(62.5) = 63;
          ' a larger image gets a negative offset and is clipped on both sides.
          Case ImageLayout.Center
            ' place image in the center of the control
            Dim Left As Double = Math.Ceiling((Me.Width - Me.BackgroundImage.Width) / 2)
            Dim Top As Double = Math.Ceiling((Me.Height - Me.BackgroundImage.Height) / 2)

            e.Graphics.DrawImage(Me.BackgroundImage, CType(Left, Integer), CType(Top, Integer), Me.BackgroundImage.Width, Me.BackgroundImage.Height)

          Case ImageLayout.Stretch
            ' stretch the image to cover the entire control
            e.Graphics.DrawImage(Me.BackgroundImage, New Rectangle(0, 0, Me.Width, Me.Height), New Rectangle(0, 0, Me.BackgroundImage.Width, Me.BackgroundImage.Height), GraphicsUnit.Pixel)

          Case Else
            ' draw the image at its original size in the upper left corner
            e.Graphics.DrawImage(Me.BackgroundImage, 0, 0, Me.BackgroundImage.Width, Me.BackgroundImage.Height)
        End Select
      End If

    End Sub

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy without running a constructor, so reference fields of
    ''' the page and its base classes still point to the original's objects.
    ''' </summary>
    Public Function Clone() As PanelManagerPage
      Return CType(MyBase.MemberwiseClone, PanelManagerPage)
    End Function
#End Region

#Region "Event Handlers"

    Private Sub PanelManagerPage_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
      ' tweak for design time info message

      Dim TempString As String = Me.PageDescription & vbNewLine & "(Add controls to remove this message)"

      ' The hint shows only in the designer and only while the page has no child controls; adding
      ' one control removes it.
      If Me.DesignMode AndAlso Me.Controls.Count = 0 Then
        ' no controls have been added to the panel's surface

        Dim TempFont As New System.Drawing.Font("Microsoft Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point)
        Dim TempFormat As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)
        TempFormat.Alignment = StringAlignment.Center
        TempFormat.LineAlignment = StringAlignment.Center
        Dim TempBrush As New SolidBrush(Me.ForeColor)
        ' In this overload the last two arguments are output counts; the values passed are
        ' discarded, so only the returned size is used.
        Dim TempSize As SizeF = e.Graphics.MeasureString(TempString, TempFont, Me.Size, TempFormat, TempString.Length, 2)
        ' Centers the text band vertically: on a 300-pixel-high page with text 30 pixels high the
        ' band starts at (300 - 30) / 2 = 135 and spans the full width.
        Dim TempRect As New Rectangle(0, CType((Me.Height - TempSize.Height) / 2, Integer), Me.Width, CType(TempSize.Height, Integer))

        e.Graphics.DrawString(TempString, TempFont, TempBrush, TempRect, TempFormat)

        TempFont.Dispose()
        TempBrush.Dispose()
        TempFormat.Dispose()
      End If
    End Sub
#End Region

  End Class
End Namespace
