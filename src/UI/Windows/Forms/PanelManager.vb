Imports System.ComponentModel

Namespace UI.Windows.Forms
  <Designer("VelmeNex.StrataFrame.Extensibility.PanelManagerDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7"), _
   DefaultEvent("PageActivated"), _
   ToolboxBitmap(GetType(IconFinder), "PanelManager.bmp")> _
  Public Class PanelManager
    Inherits UserControl

#Region "Declarations"

    ''' <summary>
    ''' Pages stay only in this collection until their first activation, when SetActivePage adds
    ''' them as child controls.
    ''' </summary>
    Private _PageCollection As New PanelManagerPageCollection
    ''' <summary>
    ''' -1 means no page is active. CurrentPage returns Nothing for any index outside 0 to Count -
    ''' 1.
    ''' </summary>
    Private _CurrentPageIndex As Integer = 0
    Private _ShowPageNumbersInDesigner As Boolean = True
    ''' <summary>
    ''' This flag makes the initial activation run only on the first VisibleChanged at runtime.
    ''' </summary>
    Private _ExecuteInitialPageActivate As Boolean = True
    Private _AllPagesInitiallyHidden As Boolean = False
    Private _RenderedBackground As Image

    Public Delegate Sub Delegate_PageActivated(ByVal e As PanelPageEventArgs)
    Private Const PANEL_GENERAL As String = "StrataFrame: Panel Settings"
    Private Const PAGE_EVENTS As String = "StrataFrame: Page Events"
#End Region

#Region "Construction"
    Public Sub New()
      Me.InitializeComponent()

      Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub
#End Region

#Region "Framework Assigned Properties"

    <Browsable(False)> _
    Friend ReadOnly Property RenderedBackground() As Image
      Get
        Return _RenderedBackground
      End Get
    End Property

    <Category(PANEL_GENERAL), Description("When True, all pages will be hidden when the control instantiates."), DefaultValue(False)> _
    Public Property AllPagesInitiallyHidden() As Boolean
      Get
        Return _AllPagesInitiallyHidden
      End Get
      Set(ByVal value As Boolean)
        _AllPagesInitiallyHidden = value
      End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentPageIndex() As Integer
      Get
        Return _CurrentPageIndex
      End Get
      Set(ByVal value As Integer)
        ' SetActivePage stores a valid index itself, after building the event args from the page
        ' being left. A negative value is stored here, with the page's handlers removed first as
        ' HideAllPages does, and SetActivePage changes no pages for it.
        If value < 0 Then
          If Not Me.CurrentPage Is Nothing Then
            Me.RemovePageHandlers(Me.CurrentPage)
          End If
          _CurrentPageIndex = value
        End If
        Me.SetActivePage(value)
      End Set
    End Property

    <Category(PANEL_GENERAL), Description("The collection of panel pages that will be used during the standard operation of the control."), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property PageCollection() As PanelManagerPageCollection
      Get
        Return _PageCollection
      End Get
      Set(ByVal value As PanelManagerPageCollection)
        _PageCollection = value
      End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentPage() As PanelManagerPage
      Get
        If Me._CurrentPageIndex >= 0 AndAlso Me._PageCollection.Count > 0 AndAlso Me.CurrentPageIndex <= Me._PageCollection.Count - 1 Then
          Return Me._PageCollection.Item(Me.CurrentPageIndex)
        Else
          Return Nothing
        End If
      End Get
      Set(ByVal value As PanelManagerPage)
        ' SetActivePage ignores a negative index from IndexOf, so the pages are left unchanged.
        Me.SetActivePage(Me._PageCollection.IndexOf(value))
      End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ShowPageNumbersInDesigner() As Boolean
      Get
        Return _ShowPageNumbersInDesigner
      End Get
      Set(ByVal value As Boolean)
        _ShowPageNumbersInDesigner = value
      End Set
    End Property

    <Category(PAGE_EVENTS), Description("This event is raised when a page is activated within the PanelManager control.  This occurs after immediately after the page has been made visible.")> _
    Public Event PageActivated(ByVal e As PanelPageEventArgs)

    Private Sub InvokePageActivated(ByVal e As PanelPageEventArgs)

      RaiseEvent PageActivated(e)

    End Sub

    Private Sub RaisePageActivated(ByVal e As PanelPageEventArgs)

      ' When called from another thread, the call is marshalled onto the control's thread so
      ' PageActivated handlers can touch controls.
      If Me.InvokeRequired Then
        Me.Invoke(New Delegate_PageActivated(AddressOf InvokePageActivated), New Object() {e})
      Else
        Me.InvokePageActivated(e)
      End If

    End Sub

    Private Sub PanelManager_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
      ' tweak for design time info message

      Dim DisplayString As String = "(Add pages to remove this message)"

      ' This hint is shown only in the designer while no pages have been added as child controls.
      If Me.DesignMode AndAlso Me.Controls.Count = 0 Then
        ' no controls have been added to the panel's surface

        Dim DisplayFont As New System.Drawing.Font("Microsoft Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point)
        Dim DisplayFormat As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)
        DisplayFormat.Alignment = StringAlignment.Center
        DisplayFormat.LineAlignment = StringAlignment.Center
        Dim DisplayBrush As New SolidBrush(Me.ForeColor)
        Dim DisplaySize As SizeF = e.Graphics.MeasureString(DisplayString, DisplayFont, Me.Size, DisplayFormat, DisplayString.Length, 1)
        ' This centres the measured text vertically. For example, with a height of 446 and text 15
        ' high, (446 - 15) / 2 = 215.5, which CType rounds to 216.
        Dim DisplayRect As New Rectangle(0, CType((Me.Height - DisplaySize.Height) / 2, Integer), Me.Width, CType(DisplaySize.Height, Integer))

        e.Graphics.DrawString(DisplayString, DisplayFont, DisplayBrush, DisplayRect, DisplayFormat)

        DisplayFont.Dispose()
        DisplayBrush.Dispose()
        DisplayFormat.Dispose()

      End If
    End Sub

    Private Sub PanelManager_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
      ' first time pre-selection of a control ... initial page selection

      If Not (Me.DesignMode) AndAlso Me._ExecuteInitialPageActivate Then
        Me._ExecuteInitialPageActivate = False

        ' hide pages being told that all pages should be hidden
        If Me._AllPagesInitiallyHidden Then
          ' set all pages visible property to false
          ' (do not use standard hide method as it executes the
          '  page hidden methods, and won't contain the control
          ' references at this point)
          Me.HideAllPages()
        End If

        ' turn on the current page if it was set
        If Not (Me.CurrentPage Is Nothing) Then
          ' Assigning the page to itself runs SetActivePage, which adds the page, shows it, hides
          ' the others and raises PageActivated. After HideAllPages the index is -1, so this is
          ' skipped.
          Me.CurrentPage = Me.CurrentPage
        End If
      End If
    End Sub

    Public Sub HideAllPages()
      For Each CurrentPage As PanelManagerPage In Me._PageCollection
        CurrentPage.Visible = False
      Next CurrentPage

      ' Handlers must be removed before the index becomes -1, because after that CurrentPage
      ' returns Nothing.
      If Not Me.CurrentPage Is Nothing Then
        Me.RemovePageHandlers(Me.CurrentPage)
      End If

      Me._CurrentPageIndex = -1
    End Sub

    Private Sub AddPageHandlers(ByVal Page As PanelManagerPage)
      ' The manager re-raises the page's event. Only the active page keeps this hook.
      AddHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

    Private Sub RemovePageHandlers(ByVal Page As PanelManagerPage)
      RemoveHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

    Private Sub HandlePageActivated(ByVal e As PanelPageEventArgs)

      Me.RaisePageActivated(e)

    End Sub

    Public Sub SetActivePage(ByVal PanelPage As PanelManagerPage)
      Me.CurrentPage = PanelPage
    End Sub

    Public Sub SetActivePage(ByVal Index As Integer)

      ' These args are captured before the index changes, so they carry the previously active page
      ' (Nothing if there was none).
      Dim ThisPageEventArgs As New PanelPageEventArgs(Me.CurrentPage)

      ' Only negative values are filtered here. Callers must keep Index below the page count.
      If Index >= 0 Then
        ' make any active page control invisible and remove event hooks
        ' (control visible property will execute hide events if necessary)

        If Not Me.CurrentPage Is Nothing Then
          Me.RemovePageHandlers(Me.CurrentPage)
        End If

        ' add control to control collection if there is not a current reference
        If Not Me.Controls.Contains(Me._PageCollection(Index)) Then
          Me.Controls.Add(Me._PageCollection(Index))
        End If

        ' turn on the new page
        Dim NewPage As PanelManagerPage = Me._PageCollection(Index)

        ' only if the page has been loaded
        If Not NewPage.IsDisposed Then
          ' If the page is disposed, the index stays unchanged and no event is raised.
          NewPage.Visible = True

          ' set the current active page indicator variables
          Me._CurrentPageIndex = Index

          ' turn off all other pages
          For pageCnt As Integer = 0 To Me._PageCollection.Count - 1
            If pageCnt <> Index Then
              Me._PageCollection(pageCnt).Visible = False
            End If
          Next pageCnt

          ' The page is placed above its siblings in the z-order and made first in the tab order.
          Me.CurrentPage.BringToFront()
          Me.CurrentPage.TabIndex = 0

          If Not Me.CurrentPage Is Nothing Then
            ' The hook must be attached before the page raises its event, or the manager's
            ' PageActivated would not fire.
            Me.AddPageHandlers(Me.CurrentPage)
          End If

          ' raise event only during runtime
          If Not Me.DesignMode Then
            Me.CurrentPage.RaisePageActivated(ThisPageEventArgs)
          End If

        End If
      End If
    End Sub

    ''' <summary>
    ''' The base background is painted into an offscreen bitmap kept in RenderedBackground.
    ''' Transparent pages tile the same image.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
      Try
        If Not Me._RenderedBackground Is Nothing Then
          Me._RenderedBackground.Dispose()
          Me._RenderedBackground = Nothing
        End If

        ' A width or height of 0 makes Bitmap throw. The catch then leaves RenderedBackground as
        ' Nothing, because it was cleared above.
        Me._RenderedBackground = New Bitmap(Me.Width, Me.Height)
        Dim ThisGraphics As Graphics = Graphics.FromImage(Me._RenderedBackground)
        Dim PaintArgs As New PaintEventArgs(ThisGraphics, e.ClipRectangle)

        ' use the control's background rendering to create the rendered background
        MyBase.OnPaintBackground(PaintArgs)

        ' render the background to the control
        Dim BackgroundBrush As New TextureBrush(Me._RenderedBackground)
        ' The texture tiles from the graphics origin, so bitmap pixels line up with control
        ' pixels.
        e.Graphics.FillRectangle(BackgroundBrush, e.ClipRectangle)

        ' dispose of resources
        PaintArgs.Dispose()
        ThisGraphics.Dispose()
        BackgroundBrush.Dispose()
      Catch ex As Exception
        ' swallow any errors that occur
        ' (image resizing issue)
      End Try
    End Sub

    Public Sub MoveToLastPage()
      ' make page active
      If Me._PageCollection.Count > 0 Then
        Me.SetActivePage(Me._PageCollection.Count - 1)
      End If
    End Sub

    Public Sub MoveToFirstPage()
      ' make page active
      If Me._PageCollection.Count > 0 Then
        Me.SetActivePage(0)
      End If
    End Sub

    Public Sub MoveToNextPage()
      ' From -1 (no page) this moves to page 0. At the last page it does nothing.
      Dim NextPage As Integer = Me._CurrentPageIndex + 1

      ' make page active
      If Me._PageCollection.Count > 0 AndAlso NextPage <= Me._PageCollection.Count - 1 Then
        Me.SetActivePage(NextPage)
      End If
    End Sub

    Public Sub MoveToPreviousPage()
      Dim PreviousPage As Integer = Me._CurrentPageIndex - 1

      ' ensure the previous page selection will work with the system
      If PreviousPage < 0 Then PreviousPage = 0
      If Me._PageCollection.Count > 0 Then
        ' An index past the end is pulled back to the last page. For example, with 5 pages and a
        ' current index of 7, the index goes 6, 5, 4.
        Do Until PreviousPage <= Me._PageCollection.Count - 1
          PreviousPage -= 1
        Loop
      End If

      If PreviousPage >= 0 AndAlso Me._PageCollection.Count > 0 Then
        ' make page active
        Me.SetActivePage(PreviousPage)
      End If
    End Sub

#End Region

  End Class
End Namespace
