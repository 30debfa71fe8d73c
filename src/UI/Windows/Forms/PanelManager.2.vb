' Hosts a set of panel pages and shows one at a time, keeping the index of the shown page and
' passing that page's activation event on as its own PageActivated event. Page changes from the
' CurrentPage and CurrentPageIndex setters and the Move methods all end in SetActivePage(Integer).
' That method adds the chosen page as a child if needed, hides the other pages, moves the event
' handler from the old page to the new one and has the new page report its activation with the
' page being left. A negative index means no page is shown. The first time the control becomes
' visible at run time, the current page is activated, or every page is hidden when
' AllPagesInitiallyHidden is set.
Namespace UI.Windows.Forms
<ToolboxBitmap(GetType(VelmeNex.StrataFrame.IconFinder), "PanelManager.bmp")> _
<System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.PanelManagerDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
<System.ComponentModel.DefaultEvent("PageActivated")> _
Partial Public Class PanelManager
    Inherits UserControl
#Region " Private Variables "

#End Region

#Region "Constructor / New"

    Public Sub New()
        InitializeComponent()
        ' Lets a BackColor with an alpha below 255 be assigned without an exception.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' The bitmap is disposed and replaced on every background paint, so a caller should not keep
    ''' the returned instance.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Friend ReadOnly Property RenderedBackground() As Image
        Get
            Return _RenderedBackground
        End Get
    End Property

    ''' <summary>
    ''' Read only once, on the first run-time VisibleChanged.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Panel Settings")> _
    <System.ComponentModel.Description("When True, all pages will be hidden when the control instantiates.")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property AllPagesInitiallyHidden() As Boolean
        Get
            Return _AllPagesInitiallyHidden
        End Get
        Set(ByVal Value As Boolean)
            _AllPagesInitiallyHidden = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentPageIndex() As Integer
        Get
            Return _CurrentPageIndex
        End Get
        Set(ByVal Value As Integer)
            ' SetActivePage stores a valid index itself, after building the previous-page
            ' arguments from the page being left. A negative value is stored here, with the page's
            ' handlers removed first as HideAllPages does, and SetActivePage changes no pages for it.
            If Value < 0 Then
                If Not Me.CurrentPage Is Nothing Then
                    RemovePageHandlers(Me.CurrentPage)
                End If
                _CurrentPageIndex = Value
            End If
            SetActivePage(Value)
        End Set
    End Property

    <System.ComponentModel.Category("StrataFrame: Panel Settings")> _
    <System.ComponentModel.Description("The collection of panel pages that will be used during the standard operation of the control.")> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property PageCollection() As Windows.Forms.PanelManagerPageCollection
        Get
            Return _PageCollection
        End Get
        Set(ByVal Value As Windows.Forms.PanelManagerPageCollection)
            _PageCollection = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentPage() As PanelManagerPage
        Get
            ' Yields Nothing when the index is negative, the collection is empty or the index is
            ' past the last page, e.g. index 3 with three pages.
            If _CurrentPageIndex >= 0 AndAlso _PageCollection.Count > 0 AndAlso _
          Me.CurrentPageIndex <= (_PageCollection.Count - 1) Then
                Return _PageCollection(Me.CurrentPageIndex)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As PanelManagerPage)
            ' Assigning the page that is already current runs activation again, which the first
            ' VisibleChanged relies on.
            SetActivePage(_PageCollection.IndexOf(Value))
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ShowPageNumbersInDesigner() As Boolean
        Get
            Return _ShowPageNumbersInDesigner
        End Get
        Set(ByVal Value As Boolean)
            _ShowPageNumbersInDesigner = Value
        End Set
    End Property

#End Region

#Region " Page Activated Event "

    <System.ComponentModel.Category("StrataFrame: Page Events")> _
    <System.ComponentModel.Description("This event is raised when a page is activated within the PanelManager control.  This occurs after immediately after the page has been made visible.")> _
    Public Event PageActivated(ByVal e As PanelPageEventArgs)

    Private Sub InvokePageActivated(ByVal e As PanelPageEventArgs)
        RaiseEvent PageActivated(e)
    End Sub

    Private Delegate Sub Delegate_PageActivated(ByVal e As PanelPageEventArgs)

    ''' <summary>
    ''' Invoke runs the handlers on the thread that owns the control's handle and blocks the calling
    ''' thread until they finish.
    ''' </summary>
    Private Sub RaisePageActivated(ByVal e As PanelPageEventArgs)
        If Me.InvokeRequired = True Then
            Me.Invoke(New Delegate_PageActivated(AddressOf InvokePageActivated), e)
        Else
            InvokePageActivated(e)
        End If
    End Sub

#End Region

#Region " Rendering "

    ''' <summary>
    ''' Draws a centered hint only at design time while the control has no child controls; at run
    ''' time, or once pages are children, it draws nothing.
    ''' </summary>
    Private Sub PanelManager_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyClass.Paint

        Dim DesignerText As String = "(Add pages to remove this message)"

        If Me.DesignMode AndAlso Me.Controls.Count = 0 Then

            Dim MyFont As New Drawing.Font("Microsoft Sans Serif", 9, _
                                            Drawing.FontStyle.Regular, _
                                            Drawing.GraphicsUnit.Point)
            Dim Format As New Drawing.StringFormat(Drawing.StringFormatFlags.MeasureTrailingSpaces)
            Format.Alignment = Drawing.StringAlignment.Center
            Format.LineAlignment = StringAlignment.Center

            Dim TextBrush As New SolidBrush(Me.ForeColor)
            Dim MeasureRect As SizeF = e.Graphics.MeasureString(DesignerText, MyFont, Me.Size, _
                                                                 Format, DesignerText.Length, 1)
            ' Centers the text vertically across the full width: a 200-pixel-high control with
            ' 15-pixel text gives a top of (200-15)/2 = 92.5, which the Integer conversion rounds
            ' to 92.
            Dim DrawRect As New Rectangle(0, (Me.Height - MeasureRect.Height) / 2, Me.Width, _
                                          MeasureRect.Height)

            e.Graphics.DrawString(DesignerText, MyFont, TextBrush, DrawRect, Format)

            ' The font, brush and format are created on each paint, so they are released here each
            ' time.
            MyFont.Dispose()
            TextBrush.Dispose()
            Format.Dispose()

        End If

    End Sub

#End Region

#Region " Visibility Change "

    Private Sub PanelManager_VisibleChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) Handles MyClass.VisibleChanged
        If Me.DesignMode = False AndAlso _ExecuteInitialPageActivate = True Then
            ' The flag is cleared first, so later visibility changes do not activate a page again.
            _ExecuteInitialPageActivate = False
            If _AllPagesInitiallyHidden = True Then
                ' HideAllPages sets the index to -1, so CurrentPage then returns Nothing and the
                ' activation below is skipped.
                HideAllPages()
            End If
            If Not Me.CurrentPage Is Nothing Then
                ' Assigning the page to itself runs SetActivePage again, which shows it, hides the
                ' others and raises activation; the previous-page arguments then carry this same
                ' page.
                Me.CurrentPage = Me.CurrentPage
            End If
        End If
    End Sub

#End Region

#Region " Hide Controls "

    Public Sub HideAllPages()
        For Each Page As PanelManagerPage In _PageCollection
            Page.Visible = False
        Next
        ' The handler is removed before the index is cleared, because CurrentPage depends on the
        ' index to find the page.
        If Not Me.CurrentPage Is Nothing Then
            RemovePageHandlers(Me.CurrentPage)
        End If
        _CurrentPageIndex = -1
    End Sub

#End Region

#Region " Add / Remove Event Handlers "

    ''' <summary>
    ''' Only the current page is hooked. SetActivePage removes the handler from the old page before
    ''' adding it to the new one, so reactivating the same page leaves it with one subscription.
    ''' </summary>
    Private Sub AddPageHandlers(ByVal Page As PanelManagerPage)
        AddHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

    Private Sub RemovePageHandlers(ByVal Page As PanelManagerPage)
        RemoveHandler Page.PageActivated, AddressOf HandlePageActivated
    End Sub

#End Region

#Region " Handle Events - Page "

    Private Sub HandlePageActivated(ByVal e As PanelPageEventArgs)
        ' Forwards the page's event as the manager's own PageActivated, marshaled to the control's
        ' thread.
        RaisePageActivated(e)
    End Sub

#End Region

#Region " Set Active Page "

    Public Sub SetActivePage(ByVal PanelPage As PanelManagerPage)

        ' Goes through the CurrentPage setter, which looks up the page's position and calls the
        ' Integer overload.
        Me.CurrentPage = PanelPage

    End Sub

    'Make only one panel visible and fix focus issues
    Public Sub SetActivePage(ByVal Index As Integer)
        ' Built before the index changes, so it wraps the page being left, or Nothing if no page
        ' was shown.
        Dim PrevPageArgs As New PanelPageEventArgs(Me.CurrentPage)

        If Index >= 0 Then
            'We have a good index, so we're going to set it active!
            If Me.CurrentPage IsNot Nothing Then
                RemovePageHandlers(Me.CurrentPage)
            End If

            Dim I As Integer

            ' A page becomes a child on its first activation, so pages never activated need not be
            ' children.
            If Me.Controls.Contains(_PageCollection.Item(Index)) = False Then
                Me.Controls.Add(_PageCollection.Item(Index))
            End If

            Dim Page As PanelManagerPage = _PageCollection.Item(Index)

            ' For a disposed page, no visibility or index changes happen here, though the old
            ' page's handler was already removed above.
            If Page.IsDisposed = False Then
                Page.Visible = True
                ' Stored before the loop so that Me.CurrentPage below returns the new page.
                _CurrentPageIndex = Index

                For I = 0 To _PageCollection.Count - 1
                    If I <> Index Then
                        _PageCollection.Item(I).Visible = False
                    End If
                Next
                ' Puts the page on top of any overlapping siblings and first in tab order.
                Me.CurrentPage.BringToFront()
                Me.CurrentPage.TabIndex = 0
                If Not Me.CurrentPage Is Nothing Then
                    AddPageHandlers(Me.CurrentPage)
                End If

                ' At design time the page is shown but no activation is reported.
                If Me.DesignMode = False Then
                    Me.CurrentPage.RaisePageActivated(PrevPageArgs)
                End If
            End If

        End If

    End Sub

#End Region

#Region " Paint Background "

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' An exception in any step is caught and ignored, leaving that paint pass without a drawn
        ' background.
        Try
            If Not _RenderedBackground Is Nothing Then
                _RenderedBackground.Dispose()
                _RenderedBackground = Nothing
            End If
            ' The bitmap is sized to the whole control; a zero width or height makes the Bitmap
            ' constructor throw, which the Catch absorbs.
            _RenderedBackground = New Bitmap(Me.Width, Me.Height)
            Dim G As Graphics = Graphics.FromImage(_RenderedBackground)
            Dim PaintArgs As New PaintEventArgs(G, e.ClipRectangle)
            MyBase.OnPaintBackground(PaintArgs)
            ' The texture tiles from the control's origin, and because the bitmap matches the
            ' control's size, each pixel lands at its own position.
            Dim myBrush As New TextureBrush(_RenderedBackground)
            e.Graphics.FillRectangle(myBrush, e.ClipRectangle)
            PaintArgs.Dispose()
            G.Dispose()
            myBrush.Dispose()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Move within pages "

    Public Sub MoveToLastPage()
        If _PageCollection.Count > 0 Then
            SetActivePage(_PageCollection.Count - 1)
        End If
    End Sub

    Public Sub MoveToFirstPage()
        If _PageCollection.Count > 0 Then
            SetActivePage(0)
        End If
    End Sub

    Public Sub MoveToNextPage()
        ' From the hidden state (-1), this gives 0, the first page. On the last page, nothing
        ' happens.
        Dim NextIndex As Integer = _CurrentPageIndex + 1

        If _PageCollection.Count > 0 AndAlso NextIndex <= (_PageCollection.Count - 1) Then
            SetActivePage(NextIndex)
        End If
    End Sub

    Public Sub MoveToPreviousPage()
        ' Traces: index -1 gives -2, clamped to 0, so the first page is shown; index 0 stays 0 and
        ' reactivates page 0; index 5 with three pages gives 4, stepped down to 2.
        Dim NextIndex As Integer = _CurrentPageIndex - 1

        If NextIndex < 0 Then
            NextIndex = 0
        End If

        If _PageCollection.Count > 0 Then
            While NextIndex > (_PageCollection.Count - 1)
                NextIndex = NextIndex - 1
            End While
        End If

        If NextIndex >= 0 AndAlso _PageCollection.Count > 0 Then
            SetActivePage(NextIndex)
        End If
    End Sub

#End Region

End Class
End Namespace
