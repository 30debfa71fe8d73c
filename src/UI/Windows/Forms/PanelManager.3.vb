Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms

	''' <summary>
	''' This control is implemented as a PageCollection managing control.  Each page in the collection
	''' is designed to be bound to a PageCollectionPage object that serves as the templated page that will
	''' be used during the standard operation of this control.  Note: consumers must serialize any logic
	''' they want to associate with the pages during the page creation phase of the parent form.
	''' </summary>
	''' <remarks></remarks>
	<DefaultEvent("PageActivated"), _
	ToolboxBitmap(GetType(StrataFrame.IconFinder), "PanelManager.bmp"), _
	Designer("VelmeNex.StrataFrame.Extensibility.PanelManagerDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.0.0, Culture=neutral, PublicKeyToken=99fe9917f71608a7")> _
	Public Class PanelManager

#Region "Declarations"

		''' <summary>
		''' Used to save a user rendered background once for the lifetime of the parent object
		''' </summary>
		''' <remarks></remarks>
		Private _RenderedBackground As Image

		''' <summary>
		''' A collection of pages that are bound to this panel manager
		''' </summary>
		''' <remarks></remarks>
		Private _PageCollection As New PanelManagerPageCollection

		''' <summary>
		''' The index of the page that is currently active.
		''' </summary>
		''' <remarks></remarks>
		Private _CurrentPageIndex As Integer = 0

		''' <summary>
		''' When this value is true in the designer string messages indicating the index as well as name
		''' of the page will be displayed when pages are bound (including via the collection editor).
		''' </summary>
		''' <remarks></remarks>
		Private _ShowPageNumbersInDesigner As Boolean = True

		''' <summary>
		''' When this value is true, the initial page activate event has not happened yet, when false it has.
		''' </summary>
		''' <remarks></remarks>
		Private _ExecuteInitialPageActivate As Boolean = True

		''' <summary>
		''' When set to true, this control will set all pages to invisible when this control initially activates.
		''' </summary>
		''' <remarks></remarks>
		Private _AllPagesInitiallyHidden As Boolean = False

#End Region

#Region "Constructor"

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			' Lets BackColor be set to a transparent color, which a control without this style
			' rejects.
			SetStyle(ControlStyles.SupportsTransparentBackColor, True)

			'Add any initialization after the InitializeComponent() call
		End Sub

#End Region

#Region "Public Properties"

		''' <summary>
		''' Used to return an image where the background image is painted into a bitmap as a background to the
		''' derived object.  This is a read only object and provides a one time render of this background.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Browsable(False)> _
		Friend ReadOnly Property RenderedBackground() As Image
			Get
				Return _RenderedBackground
			End Get
		End Property

		''' <summary>
		''' When true, initially all panels will be set to not visible in the design view.  This is primarily
		''' intended to help the developer work with the designer.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Category("StrataFrame: Panel Settings"), _
		   Description("When True, all pages will be hidden when the control instantiates."), _
		   DefaultValue(False)> _
		Public Property AllPagesInitiallyHidden() As Boolean
			Get
				Return _AllPagesInitiallyHidden
			End Get
			Set(ByVal Value As Boolean)
				_AllPagesInitiallyHidden = Value
			End Set
		End Property

		''' <summary>
		''' Returns the current page's index
		''' </summary>
		''' <remarks></remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		   Browsable(False)> _
		Public Property CurrentPageIndex() As Integer
			Get
				Return _CurrentPageIndex
			End Get
			Set(ByVal Value As Integer)
				' SetActivePage stores a valid index itself, after building the event arguments from
				' the page being left. A negative value is stored here, with the page's handlers
				' removed first as HideAllPages does, and SetActivePage changes no pages for it.
				If Value < 0 Then
					If Not CurrentPage Is Nothing Then
						RemovePageHandlers(CurrentPage)
					End If
					_CurrentPageIndex = Value
				End If
				SetActivePage(Value)
			End Set
		End Property

		''' <summary>
		''' The page collection is the internal collection of pages that this control will utilize to implement
		''' its functionality.  
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Category("StrataFrame: Panel Settings"), _
		Description("The collection of panel pages that will be used during the standard operation of the control."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Property PageCollection() As PanelManagerPageCollection
			Get
				Return _PageCollection
			End Get
			Set(ByVal Value As PanelManagerPageCollection)
				_PageCollection = Value
			End Set
		End Property

		''' <summary>
		''' Returns a reference to the current panel manager page, or sets the current page.  Use this property
		''' to set the active page.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Browsable(False), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property CurrentPage() As PanelManagerPage
			Get
				' Returns Nothing for a negative index (as after HideAllPages), an empty
				' collection, or an index past the last page.
				If Not _CurrentPageIndex < 0 AndAlso _PageCollection.Count > 0 AndAlso CurrentPageIndex <= _PageCollection.Count - 1 Then
					Return _PageCollection(CurrentPageIndex)
				Else
					Return Nothing
				End If

			End Get
			Set(ByVal Value As PanelManagerPage)
				' SetActivePage ignores any negative index from IndexOf, leaving the active page
				' unchanged.
				SetActivePage(_PageCollection.IndexOf(Value))
			End Set
		End Property

		''' <summary>
		''' Provides the designer with a property for telling the control whether or not to render page name and page index 
		''' information when a page is bound.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Browsable(False), _
		   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ShowPageNumbersInDesigner() As Boolean
			Get
				Return _ShowPageNumbersInDesigner
			End Get
			Set(ByVal Value As Boolean)
				_ShowPageNumbersInDesigner = Value
			End Set
		End Property

#End Region

#Region "Events"

		Public Delegate Sub Delegate_PageActivated(ByVal e As PanelPageEventArgs)

		''' <summary>
		''' If the panel manager page has registered a page activate event, this is where the page activate event
		''' wil be raised.  This event is being implemented for the synchronous raising of events.
		''' </summary>
		''' <param name="e"></param>
		''' <remarks></remarks>
        Private Sub InvokePageActivated(ByVal e As PanelPageEventArgs)
            RaiseEvent PageActivated(e)
        End Sub

        Private Sub RaisePageActivated(ByVal e As PanelPageEventArgs)
            If Me.InvokeRequired Then
                Me.Invoke(New Delegate_PageActivated(AddressOf Me.InvokePageActivated), New Object() {e})
            Else
                Me.InvokePageActivated(e)
            End If
        End Sub

        ''' <summary>
        ''' If the panel manager page has registered a page activate event, this is where the page activate event
        ''' wil be raised.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        <Category("StrataFrame: Page Events"), _
           Description("This event is raised when a page is activated within the PanelManager control.  This occurs after immediately after the page has been made visible.")> _
        Public Event PageActivated(ByVal e As PanelPageEventArgs)

#End Region

#Region "User Defined Events"

        Private Sub PanelManager_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
            Dim strText As String = "(Add pages to remove this message)"
            ' The placeholder is drawn only in the designer and only while there are no child
            ' controls. Because pages join Controls when activated, it can show even when
            ' PageCollection has pages.
            If Me.DesignMode AndAlso Me.Controls.Count = 0 Then
                Dim fntText As New Font("Microsoft Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point)
                Dim brsText As SolidBrush
                Dim fmtText As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)
                fmtText.Alignment = StringAlignment.Center
                fmtText.LineAlignment = StringAlignment.Center
                brsText = New SolidBrush(Me.ForeColor)
                Dim rctSpace As Rectangle
                Dim szfStringSize As SizeF
                ' The last two arguments receive the characters fitted and lines filled; those
                ' results are discarded.
                szfStringSize = e.Graphics.MeasureString(strText, fntText, CType(Me.Size, SizeF), fmtText, strText.Length, 1)
                ' Centres the text vertically. With Height 446 and a text height of 15, the top is
                ' CInt(215.5), which rounds to 216.
                rctSpace = New Rectangle(0, CInt((Me.Height - szfStringSize.Height) / 2), Me.Width, CInt(szfStringSize.Height))
                e.Graphics.DrawString(strText, fntText, brsText, CType(rctSpace, RectangleF), fmtText)
                fntText.Dispose()
                brsText.Dispose()
            End If
        End Sub

#End Region

#Region "Functions & Subs"

		''' <summary>
		''' In order to prevent pageactivation before the propegation of this page as the current active page, this
		''' control will set the visibility of the first page it encouters to true on the VisibleChanged event.
		''' Note: Need to track when the first page becomes visible, not
		''' the page passed by the current page property (just in case some wise guy changes the current page before
		''' this control is fully initialized.
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub PanelManager_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
			' Runs only at the first visibility change outside the designer. The flag is cleared
			' first, so later shows and hides never reactivate a page.
			If Not Me.DesignMode Then
				If _ExecuteInitialPageActivate Then
					_ExecuteInitialPageActivate = False
					If _AllPagesInitiallyHidden Then HideAllPages()
					' Assigning the current page to itself goes through SetActivePage, so
					' PageActivated is raised for the initial page. After HideAllPages,
					' CurrentPage is Nothing and no page is activated.
					If CurrentPage IsNot Nothing Then CurrentPage = CurrentPage
				End If
			End If
		End Sub

        ''' <summary>
        ''' Hide all pages.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub HideAllPages()
			Dim myPage As PanelManagerPage
			For Each myPage In _PageCollection
				myPage.Visible = False
			Next

			' The handler must be detached before the index becomes -1, because afterwards
			' CurrentPage returns Nothing and the page could no longer be found.
			If Not CurrentPage Is Nothing Then
				RemovePageHandlers(CurrentPage)
			End If

			' -1 makes CurrentPage return Nothing until another page is activated; MoveToNextPage
			' then goes to page 0.
			_CurrentPageIndex = -1
		End Sub

		''' <summary>
		''' Attaches the page activated handler to the given page.
		''' </summary>
		''' <remarks></remarks>
		Private Sub AddPageHandlers(ByVal Page As PanelManagerPage)
			AddHandler Page.PageActivated, AddressOf Me.HandlePageActivated
		End Sub

		''' <summary>
		''' Detaches the page activated handler from the given page.
		''' </summary>
		''' <remarks></remarks>
		Private Sub RemovePageHandlers(ByVal Page As PanelManagerPage)
			RemoveHandler Page.PageActivated, AddressOf Me.HandlePageActivated
		End Sub

        Private Sub HandlePageActivated(ByVal e As PanelPageEventArgs)
            RaisePageActivated(e)
        End Sub

		''' <summary>
		''' Sets a panel to be active.  Note the panel MUST be a member of the page collection in order for this
		''' property to be set correctly.
		''' </summary>
		''' <param name="PanelPage"></param>
		''' <remarks></remarks>
		Public Sub SetActivePage(ByVal PanelPage As PanelManagerPage)
			CurrentPage = PanelPage
		End Sub

		''' <summary>
		''' The event arguments are built before anything changes. They carry the page that was
		''' current on entry, or Nothing when none was.
		''' </summary>
		Public Sub SetActivePage(ByVal Index As Integer)
			Dim I As Integer
			Dim e As New PanelPageEventArgs(CurrentPage)

			If Index < 0 Then Exit Sub

			If Not CurrentPage Is Nothing Then
				'Remove the page handlers automatically when a page is deactivated.
				RemovePageHandlers(CurrentPage)
			End If

			' Pages join the Controls collection only when first activated, so pages never shown
			' are not child controls.
			If Not Me.Controls.Contains(_PageCollection(Index)) Then
				Me.Controls.Add(_PageCollection(Index))
			End If

			' A disposed page is not shown, and the current index is left as it was.
			If _PageCollection(Index).IsDisposed Then Exit Sub

			_PageCollection(Index).Visible = True
			_CurrentPageIndex = Index

			' Every other page is hidden; with three pages and Index 1, pages 0 and 2 are hidden.
			For I = 0 To _PageCollection.Count - 1
				If I <> Index Then
					_PageCollection(I).Visible = False
				End If
			Next I

			CurrentPage.BringToFront()
			CurrentPage.TabIndex = 0

			If Not CurrentPage Is Nothing Then
				AddPageHandlers(CurrentPage)
			End If

			' The page's event reaches HandlePageActivated through the handler attached just
			' above, which then raises this control's PageActivated. Attaching after this call
			' would lose that event.
			If Not Me.DesignMode Then
				'Tell the current page to throw the page activated event that was passed into this control from
				'the parent of this control.
				CurrentPage.RaisePageActivated(e)
			End If

		End Sub

		''' <summary>
		''' This is a stepping stone to turn on transparent color mode during the designer.
		''' </summary>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
			Try
                ' The previous bitmap is disposed on every background paint, so an image obtained
                ' from RenderedBackground is only valid until the next paint.
                If _RenderedBackground IsNot Nothing Then _RenderedBackground.Dispose() : _RenderedBackground = Nothing
				' A zero width or height makes the Bitmap constructor throw, and the catch below
				' then skips painting the background.
				_RenderedBackground = New Bitmap(Me.Width, Me.Height)
				Dim g As Graphics = Graphics.FromImage(_RenderedBackground)
				Dim e2 As New PaintEventArgs(g, e.ClipRectangle)
				' The base background is painted into the bitmap rather than the screen so it can
				' be kept for RenderedBackground. It is then copied onto the clip area through a
				' texture brush.
				MyBase.OnPaintBackground(e2)

				Dim tb As New TextureBrush(_RenderedBackground)
				e.Graphics.FillRectangle(tb, e.ClipRectangle)

				e2.Dispose()
				g.Dispose()
				tb.Dispose()
			Catch ex As Exception
				'do nothing, we couldnt draw the bmp
			End Try
		End Sub

		''' <summary>
		''' Code to implement moving the currently active page to the last page.
		''' </summary>
		''' <remarks></remarks>
		Public Sub MoveToLastPage()
			If _PageCollection.Count > 0 Then
				SetActivePage(_PageCollection.Count - 1)
			End If
		End Sub

		''' <summary>
		''' Code to implement moving to the first page.
		''' </summary>
		''' <remarks></remarks>
		Public Sub MoveToFirstPage()
			If _PageCollection.Count > 0 Then
				SetActivePage(0)
			End If
		End Sub

		''' <summary>
		''' Code to implement moving to the next page.
		''' </summary>
		''' <remarks></remarks>
		Public Sub MoveToNextPage()
			' From -1 after HideAllPages this moves to page 0; on the last page it does nothing.
			Dim NewIndex As Integer = _CurrentPageIndex + 1
			If _PageCollection.Count > 0 AndAlso NewIndex <= _PageCollection.Count - 1 Then
				SetActivePage(NewIndex)
			End If
		End Sub

		''' <summary>
		''' Code to implement moving to the prior page.
		''' </summary>
		''' <remarks></remarks>
		Public Sub MoveToPreviousPage()
			' Clamped to 0, so on the first page, or after HideAllPages, the first page is
			' activated again.
			Dim NewIndex As Integer = _CurrentPageIndex - 1
			If NewIndex < 0 Then NewIndex = 0
			If _PageCollection.Count > 0 Then
				' Walks back to the last valid index when the current index is past the end. For
				' example, with two pages a current index of 6 gives 5, which becomes 1.
				Do  'Make sure that we are dealing with a valid index
					If NewIndex <= _PageCollection.Count - 1 Then
						Exit Do
					End If
					NewIndex -= 1
				Loop
			End If
			If NewIndex >= 0 AndAlso _PageCollection.Count > 0 Then
				SetActivePage(NewIndex)
			End If
		End Sub

#End Region

	End Class

End Namespace
