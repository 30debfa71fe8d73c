' Draws an owner-painted list in a UserControl. Columns, the grid-line flag, the font and the fore
' color are kept on an inner ListView, and rows are kept in a ThemedListViewItemCollection. Each
' OnPaint first calls SetScroll to size and show the two scrollbar children, then paints into an
' offscreen bitmap in a fixed order: border, column headers, white body, optional frozen first
' column, rows, grid lines, scrollbar corner. DrawBody fills the shared _GridPoints/_GridWidths
' lists that DrawGrid reads, and fills _DrawnCells, which DrawExtras passes to derived classes.
' Dragging a header edge resizes a column and clicking a row toggles its selection; the vertical
' bar's value counts rows, the horizontal bar's value counts pixels.
Option Strict On
Option Explicit On

Imports System.Drawing.Bitmap
Imports System.Drawing.Drawing2D

Namespace UI.Windows.Forms

    ''' <summary>
    ''' ToolboxBitmap reuses the stock ListView icon, and ToolboxItem(False) keeps the control out
    ''' of the designer toolbox.
    ''' </summary>
    <System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.ListView))>
    <System.ComponentModel.ToolboxItem(False)> Public Class ThemedListView
        Inherits UserControl

        ''' <summary>
        ''' Pixel thickness of the frame on the left, right and bottom edges, and the left inset of
        ''' column content; the top has no frame because the header row starts at y = 0.
        ''' </summary>
        Private Const BORDER As Integer = 4
        ''' <summary>
        ''' Thickness of both scrollbars, and the space reserved when a bar is needed, including the
        ''' square where the two bars meet.
        ''' </summary>
        Private Const SCROLL_BAR_WIDTH As Integer = 15

        ''' <summary>
        ''' The constructor adds only the scrollbars as children, so this ListView is never shown;
        ''' the painting code reads its columns, GridLines flag, font and fore color.
        ''' </summary>
        Private WithEvents _ListView As New ListView

        'Variables & Objects
        Private _Items As New ThemedListViewItemCollection(Me)
        ''' <summary>
        ''' Header bar height in pixels, which is also the y where row 0 starts when scrolled to the
        ''' top.
        ''' </summary>
        Private _HeaderHeight As Integer = 22
        ''' <summary>
        ''' Pixel height of each row; SelectRow and GetVisibleHeight divide by it, so it has to stay
        ''' above zero.
        ''' </summary>
        Private _RowHeight As Integer = 30
        ''' <summary>
        ''' Inset applied on both sides of each cell's text; the padding is added back when sizing
        ''' grid lines.
        ''' </summary>
        Private _CellPadding As Integer = 3

        ''' <summary>
        ''' Rebuilt during header and first-column painting with an alpha that depends on the color
        ''' scheme, so both kinds of text shadow match.
        ''' </summary>
        Private _ShadowBrush As New SolidBrush(Color.FromArgb(80, 0, 0, 0))
        ''' <summary>
        ''' End and middle colors of the light-dark-light gradient in the separator bitmaps.
        ''' </summary>
        Private _GridLight As Color = Color.FromArgb(100, 255, 255, 255)
        Private _GridDark As Color = Color.FromArgb(65, 0, 0, 0)
        ''' <summary>
        ''' Parallel lists rebuilt by DrawBody on each paint and read by DrawGrid by index. Each
        ''' point is the lower-left corner of a drawn cell, and the matching width is that cell's
        ''' full width including padding.
        ''' </summary>
        Private _GridPoints As New List(Of Point)
        Private _GridWidths As New List(Of Integer)

        Private _SelectionPoints As New List(Of Point)
        ''' <summary>
        ''' When True, display column 0 stays fixed at the left, ignores horizontal scrolling, and
        ''' is painted by DrawFirstColumn instead of DrawBody.
        ''' </summary>
        Private _FirstColumnSpecial As Boolean = False
        ''' <summary>
        ''' Its Value is the index of the top visible row.
        ''' </summary>
        Private WithEvents _VScrollbar As New VScrollBar
        ''' <summary>
        ''' Its Value is the pixel offset subtracted from every scrollable column position.
        ''' </summary>
        Private WithEvents _HScrollbar As New HScrollBar
        ''' <summary>
        ''' Extra x offset for cell text in DrawBody, settable only by derived classes.
        ''' </summary>
        Private _LeftCellPadding As Integer = 0

        ''' <summary>
        ''' Rebuilt on every DrawBody pass with each painted cell's clip rectangle, row and column
        ''' index, then handed to DrawExtras.
        ''' </summary>
        Private _DrawnCells As New ThemedListViewDrawnCellCollection
        ''' <summary>
        ''' Set by ParseMouseOverColumnHeader when the pointer is within two pixels of a header's
        ''' right edge; OnMouseDown reads it to choose between resizing and row selection.
        ''' </summary>
        Private _MouseOverColumnHeader As Boolean = False
        ''' <summary>
        ''' True from a mouse down on a header edge until mouse up; while it is set, mouse moves
        ''' resize the column instead of re-testing hover.
        ''' </summary>
        Private _MouseDownOverColumnHeader As Boolean = False
        ''' <summary>
        ''' Position in GetDisplayColumns order, not the ListView column Index.
        ''' </summary>
        Private _ColumnGrabbed As Integer
        ''' <summary>
        ''' Pointer position at the last resize step; each step's width change is measured from it.
        ''' </summary>
        Private _OldMousePoint As Point

        Private _ScrollXOffset As Integer
        Private _ScrollYOffset As Integer


        ''' <summary>
        ''' Returns the same collection object for the control's lifetime; the collection was built
        ''' with a reference to this control.
        ''' </summary>
        Public ReadOnly Property Items() As ThemedListViewItemCollection
            Get
                Return _Items
            End Get
        End Property

        ''' <summary>
        ''' Content serialization makes the designer write out each column of the inner ListView
        ''' instead of the collection reference.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Columns() As ListView.ColumnHeaderCollection
            Get
                Return _ListView.Columns
            End Get
        End Property

        ''' <summary>
        ''' Hidden serialization means a value set in the designer is not written to the form's
        ''' code, so this property and the ones below take effect only when set at run time.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property GridLines() As [Boolean]
            Get
                Return _ListView.GridLines
            End Get
            Set(ByVal Value As [Boolean])
                _ListView.GridLines = Value
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property FirstColumnSpecial() As [Boolean]
            Get
                Return _FirstColumnSpecial
            End Get
            Set(ByVal Value As [Boolean])
                _FirstColumnSpecial = Value
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property RowHeight() As Integer
            Get
                Return _RowHeight
            End Get
            Set(ByVal Value As Integer)
                _RowHeight = Value
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property HeaderHeight() As Integer
            Get
                Return _HeaderHeight
            End Get
            Set(ByVal Value As Integer)
                _HeaderHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Delegates to the item collection, which holds the selection mode.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property SelectionType() As UI.ListViewItemSelectionType
            Get
                Return _Items.SelectionType
            End Get
            Set(ByVal value As UI.ListViewItemSelectionType)
                Items.SelectionType = value
            End Set
        End Property

        Protected Property LeftCellPadding() As Integer
            Get
                Return _LeftCellPadding
            End Get
            Set(ByVal Value As Integer)
                _LeftCellPadding = Value
            End Set
        End Property

        ''' <summary>
        ''' Gives derived classes the top row index; a value outside the bar's Minimum..Maximum
        ''' range makes the ScrollBar setter throw ArgumentOutOfRangeException.
        ''' </summary>
        Protected Property VScrollValue() As Integer
            Get
                Return _VScrollbar.Value
            End Get
            Set(ByVal Value As Integer)
                _VScrollbar.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Gives derived classes the horizontal pixel offset, under the same range rule as the
        ''' vertical value.
        ''' </summary>
        Protected Property HScrollValue() As Integer
            Get
                Return _HScrollbar.Value
            End Get
            Set(ByVal Value As Integer)
                _HScrollbar.Value = Value
            End Set
        End Property


        ''' <summary>
        ''' Only the two scrollbars become child controls, and they paint themselves above the
        ''' buffered image; they stay hidden until SetScroll finds them needed.
        ''' </summary>
        Public Sub New()
            Controls.Add(_VScrollbar)
            Controls.Add(_HScrollbar)
            DoubleBuffered = True
        End Sub


        'Just want OnPaint to be called
        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        End Sub

        ''' <summary>
        ''' The lock on the control instance stops two paints, or other code locking the same
        ''' instance, from interleaving on the shared grid, cell and brush fields.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            SyncLock Me

                ' Everything is drawn into a bitmap the size of the control and copied to the
                ' screen with one DrawImage call.
                Dim Buffer As New Bitmap(Width, Height)
                Dim Canvas As Graphics = Graphics.FromImage(Buffer)

                ' Has to run first, because later steps read the scrollbars' Visible and Value to
                ' reserve space and to offset content.
                SetScroll()

                DrawBorder(Canvas)
                DrawColumnHeaders(Canvas)
                DrawCellsBackground(Canvas)
                ' The body's clip rectangle starts right of the frozen column, so this panel and
                ' the row cells never overlap.
                If _FirstColumnSpecial Then DrawFirstColumn(Canvas)
                DrawBody(Canvas)
                ' DrawGrid uses the positions DrawBody recorded in this same pass, so it has to
                ' come after DrawBody.
                If _ListView.GridLines AndAlso _Items.Count > 0 Then DrawGrid(Canvas)

                ' Neither scrollbar covers the square where the two meet, so it is filled here.
                If _HScrollbar.Visible AndAlso _VScrollbar.Visible Then
                    DrawBottomCorner(Canvas)
                End If

                e.Graphics.DrawImage(Buffer, New Point(0, 0))
                Canvas.Dispose()
                Buffer.Dispose()

                ' Draws straight onto the screen Graphics after the buffer, so overrides paint on
                ' top of everything and see the cells recorded by this pass.
                DrawExtras(e.Graphics, _DrawnCells)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Sum of all column widths in pixels, a frozen first column included; SetScroll compares
        ''' it with GetVisibleWidth to decide whether the horizontal bar shows.
        ''' </summary>
        Protected Function GetScrollableWidth() As Integer
            'Returns the total width needed to display all cells

            Dim ScrollableWidth As Integer = 0

            For Each Column As ColumnHeader In _ListView.Columns
                ScrollableWidth += Column.Width
            Next

            Return ScrollableWidth
        End Function

        ''' <summary>
        ''' The result is a row count, not pixels, which is the same unit as GetVisibleHeight and
        ''' the vertical bar's Value.
        ''' </summary>
        Protected Function GetScrollableHeight() As Integer
            'Returns the total height needed to display all rows

            Return _Items.Count
        End Function

        ''' <summary>
        ''' Example: Height 200 and header 22 give 200 - 22 - 4 = 174 pixels, or 159 when a
        ''' horizontal bar is needed; integer division by a row height of 30 gives 5 whole rows, and
        ''' partial rows do not count.
        ''' </summary>
        Protected Function GetVisibleHeight() As Integer
            'Returns the total heigth of rows that can be shown
            'given the current heigth of the control
            Dim VisibleHeight As Integer = Height - _HeaderHeight - BORDER
            ' Uses the same width test as SetScroll, so both agree on whether the horizontal bar
            ' takes space.
            If GetScrollableWidth() > GetVisibleWidth() Then VisibleHeight -= SCROLL_BAR_WIDTH
            Return VisibleHeight \ _RowHeight
        End Function

        Protected Function GetVisibleWidth() As Integer
            ' Subtracts only the two side frames and never a vertical scrollbar.
            Return Width - BORDER * 2
        End Function

        ''' <summary>
        ''' Builds an array ordered by DisplayIndex, so slot i holds the column shown i-th after any
        ''' reordering, while ColumnHeader.Index still selects a row's SubItem; with no columns the
        ''' array is empty.
        ''' </summary>
        Protected Function GetDisplayColumns() As ColumnHeader()
            Dim Columns(_ListView.Columns.Count - 1) As ColumnHeader

            For Each Column As ColumnHeader In _ListView.Columns
                Columns(Column.DisplayIndex) = Column
            Next

            Return Columns
        End Function

        ''' <summary>
        ''' Uses the system control color so the corner matches the scrollbars' background.
        ''' </summary>
        Protected Sub DrawBottomCorner(ByVal Canvas As Graphics)
            Dim X As Integer = Width - BORDER - SCROLL_BAR_WIDTH
            Dim Y As Integer = Height - BORDER - SCROLL_BAR_WIDTH

            Dim W As Integer = SCROLL_BAR_WIDTH
            Dim H As Integer = SCROLL_BAR_WIDTH

            Dim R As New Rectangle(X, Y, W, H)

            Canvas.FillRectangle(SystemBrushes.Control, R)
        End Sub

        ''' <summary>
        ''' Works in two passes. The first decides for each display column whether any of it is on
        ''' screen and which rectangle its header gets; the second paints the header background and
        ''' the shadowed, clipped caption. With no columns, one blank header spans the whole width.
        ''' </summary>
        Protected Sub DrawColumnHeaders(ByVal Canvas As Graphics)

            Dim Columns(_ListView.Columns.Count - 1) As ColumnHeader
            Dim Showing() As Boolean
            Dim EndPos(), ShowingWidth() As Integer
            Dim HeaderTextBrush As SolidBrush
            Dim ColumnOffset As Integer = 0
            Dim CurrentColumn As ColumnHeader
            Dim DrawRegion, HeaderRectangle As Rectangle
            Dim TextSize As SizeF
            Dim HeaderFont As Font
            Dim TextX, TextY As Integer
            Dim CurrentColumnIndex As Integer
            Dim CurrentHeaderIndex As Integer
            Dim SetLeft As Boolean = Not _FirstColumnSpecial
            Dim HeaderLeft As Integer = 0
            Dim HeaderTop As Integer = 0
            Dim HeaderWidth As Integer = 0
            Dim HeaderHeight As Integer = _HeaderHeight

            If _ListView.Columns.Count > 0 Then
                Columns = GetDisplayColumns()
                ColumnOffset = -_HScrollbar.Value

                ReDim EndPos(Columns.Length - 1)
                ReDim Showing(Columns.Length - 1)
                ReDim ShowingWidth(Columns.Length - 1)

                ' The frozen header sits at x = 0 and is widened by BORDER to cover the left
                ' frame; scrollable headers then start at its right edge and are never drawn left
                ' of HeaderLeft.
                If _FirstColumnSpecial Then
                    Showing(0) = True
                    EndPos(0) = 0
                    ShowingWidth(0) = Columns(0).Width + BORDER
                    CurrentHeaderIndex = 1
                    ColumnOffset = -_HScrollbar.Value + Columns(0).Width + BORDER
                    HeaderLeft = Columns(0).Width + BORDER
                Else
                    CurrentHeaderIndex = 0
                    ColumnOffset = -_HScrollbar.Value + BORDER
                    HeaderLeft = BORDER
                End If

                ' Example with no frozen column, scroll 0, widths 100 and 80, and Width 300:
                ' column 0 starts at 4 and, being first shown, moves left by BORDER to x 0 with
                ' width 104; column 1 starts at 104 and is last, so it stretches to 196, then
                ' shifts one pixel left to x 103 with width 197.
                For CurrentColumnIndex = CurrentHeaderIndex To Columns.Length - 1
                    Showing(CurrentColumnIndex) = False

                    ' A column is laid out only if some part of it lies between x = 0 and the
                    ' control's right edge.
                    If ColumnOffset < Width AndAlso ColumnOffset + Columns(CurrentColumnIndex).Width > 0 Then
                        Showing(CurrentColumnIndex) = True

                        ' Branch order matters. A column cut at the right edge keeps its left, a
                        ' column scrolled under HeaderLeft is trimmed on the left, and only
                        ' otherwise is the last column stretched to the right edge.
                        If ColumnOffset + Columns(CurrentColumnIndex).Width > Width Then
                            EndPos(CurrentColumnIndex) = ColumnOffset
                            ShowingWidth(CurrentColumnIndex) = Width - ColumnOffset
                        ElseIf ColumnOffset < HeaderLeft Then
                            EndPos(CurrentColumnIndex) = HeaderLeft
                            ShowingWidth(CurrentColumnIndex) = Columns(CurrentColumnIndex).Width - (HeaderLeft - ColumnOffset)
                        ElseIf CurrentColumnIndex = Columns.Length - 1 Then
                            EndPos(CurrentColumnIndex) = ColumnOffset
                            ShowingWidth(CurrentColumnIndex) = Width - ColumnOffset
                        Else
                            EndPos(CurrentColumnIndex) = ColumnOffset
                            ShowingWidth(CurrentColumnIndex) = Columns(CurrentColumnIndex).Width
                        End If

                        ' The first shown header is pulled left over the frame, and every later
                        ' one moves one pixel left so neighboring outlines share a line; with a
                        ' frozen column SetLeft starts False, so all scrollable headers take the
                        ' one-pixel shift.
                        If SetLeft Then
                            EndPos(CurrentColumnIndex) -= BORDER
                            ShowingWidth(CurrentColumnIndex) += BORDER
                            SetLeft = False
                        Else
                            EndPos(CurrentColumnIndex) -= 1
                            ShowingWidth(CurrentColumnIndex) += 1
                        End If
                    End If

                    ' Advances by the full width even for off-screen columns, so later columns
                    ' keep their positions.
                    ColumnOffset += Columns(CurrentColumnIndex).Width
                Next

                ' The shared shadow brush is rebuilt on every paint: black text with a faint
                ' shadow under the Metallic color scheme, white text with a stronger shadow
                ' otherwise.
                _ShadowBrush.Dispose()
                If VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                    HeaderTextBrush = New SolidBrush(Color.Black)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
                Else
                    HeaderTextBrush = New SolidBrush(Color.White)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(130, 0, 0, 0))
                End If

                ' The caption font is the list font enlarged by one unit.
                HeaderFont = New Font(_ListView.Font.FontFamily, _ListView.Font.Size + 1, FontStyle.Regular, _ListView.Font.Unit)

                For CurrentColumnIndex = 0 To Columns.Length - 1
                    If Showing(CurrentColumnIndex) Then
                        CurrentColumn = Columns(CurrentColumnIndex)
                        HeaderLeft = EndPos(CurrentColumnIndex)
                        HeaderWidth = ShowingWidth(CurrentColumnIndex)
                        HeaderRectangle = New Rectangle(HeaderLeft, HeaderTop, HeaderWidth, HeaderHeight)

                        ' The empty catch lets the caption still be drawn if the background fails;
                        ' for example, a zero-width rectangle makes the gradient brush constructor
                        ' throw.
                        Try
                            RenderColumnHeader(Canvas, HeaderRectangle)
                        Catch x As Exception
                        End Try

                        TextSize = Canvas.MeasureString(CurrentColumn.Text, HeaderFont)

                        ' Offsets come from the column's own width, not the possibly trimmed
                        ' header width, so a header cut at the right keeps its text where the full
                        ' header would put it.
                        Select Case CurrentColumn.TextAlign
                            Case HorizontalAlignment.Center
                                TextX = CInt((CurrentColumn.Width - TextSize.Width) / 2)
                            Case HorizontalAlignment.Left
                                TextX = 3
                            Case HorizontalAlignment.Right
                                TextX = CInt(CurrentColumn.Width - TextSize.Width - _CellPadding)
                        End Select

                        TextX += HeaderRectangle.X
                        TextY = CInt((_HeaderHeight - TextSize.Height) / 2) + HeaderRectangle.Y

                        ' The clip ends BORDER + 1 pixels short of the header's right side, so
                        ' captions stay off the outline and the next header.
                        DrawRegion = New Rectangle(HeaderRectangle.X, HeaderRectangle.Y, HeaderRectangle.Width - BORDER - 1, HeaderRectangle.Height)

                        Canvas.Clip = New Region(DrawRegion)

                        ' The shadow is drawn one pixel down and right, then the text on top.
                        Canvas.DrawString(CurrentColumn.Text, HeaderFont, _ShadowBrush, TextX + 1, TextY + 1)
                        Canvas.DrawString(CurrentColumn.Text, HeaderFont, HeaderTextBrush, TextX, TextY)
                        Canvas.ResetClip()
                    End If
                Next

                HeaderFont.Dispose()
                HeaderTextBrush.Dispose()
                ' Leaves early so the no-columns fallback below is skipped.
                Return
            End If

            HeaderLeft = 0
            HeaderTop = 0
            HeaderWidth = Width
            HeaderHeight = _HeaderHeight
            HeaderRectangle = New Rectangle(HeaderLeft, HeaderTop, HeaderWidth, HeaderHeight)
            RenderColumnHeader(Canvas, HeaderRectangle)
        End Sub

        ''' <summary>
        ''' Paints the left, right and bottom sides in that order, so the bottom's corner triangles
        ''' land over the lower ends of the side strips.
        ''' </summary>
        Protected Sub DrawBorder(ByVal Canvas As Graphics)

            Dim BorderLeft As Integer = 0
            Dim BorderTop As Integer = 0
            Dim BorderWidth As Integer = Width
            Dim BorderHeight As Integer = Height

            Dim Bounds As New Rectangle(BorderLeft, BorderTop, BorderWidth, BorderHeight)

            DrawBorderSide(Canvas, Bounds, BORDER, BorderToDraw.Left)
            DrawBorderSide(Canvas, Bounds, BORDER, BorderToDraw.Right)
            DrawBorderSide(Canvas, Bounds, BORDER, BorderToDraw.Bottom)
        End Sub

        ''' <summary>
        ''' The white fill covers everything below the header inside the side and bottom frames, the
        ''' area under the scrollbars included.
        ''' </summary>
        Protected Sub DrawCellsBackground(ByVal Canvas As Graphics)
            Dim FillRectangle As Rectangle = New Rectangle(BORDER, _HeaderHeight, Width - (BORDER * 2), Height - _HeaderHeight - BORDER)

            Canvas.FillRectangle(Brushes.White, FillRectangle)
        End Sub

        ''' <summary>
        ''' Paints the frozen first display column as a gradient panel that ignores horizontal
        ''' scrolling, with each row's caption shadowed like the headers. Any exception is
        ''' swallowed, for example the index into GetDisplayColumns()(0) failing when there are no
        ''' columns; the Try inside Finally absorbs disposing brushes that were never created.
        ''' </summary>
        Protected Sub DrawFirstColumn(ByVal Canvas As Graphics)
            Dim SRectangle As Rectangle
            Dim SItem As ThemedListViewItem
            Dim SHeight As SizeF
            Dim SepBitmap As Bitmap = Nothing
            Dim SRemaining As Integer
            Dim SBrush As SolidBrush = Nothing
            Dim SContentsBrush As LinearGradientBrush = Nothing
            Dim ContentColors As ColorBlend
            Dim SHeaderFont As Font = _ListView.Font

            Try
                Dim SColumn As ColumnHeader = GetDisplayColumns()(0)

                _ShadowBrush.Dispose()
                If VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                    SBrush = New SolidBrush(Color.Black)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
                Else
                    SBrush = New SolidBrush(Color.White)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(130, 0, 0, 0))
                End If

                ' A horizontal gradient across the column width, using the same four colors and
                ' stops that RenderColumnHeader applies vertically.
                SContentsBrush = New Drawing2D.LinearGradientBrush(New Point(3, _HeaderHeight), New Point(4 + SColumn.Width, _HeaderHeight), Color.Black, Color.White)
                ContentColors = New ColorBlend(4)
                ContentColors.Colors = {Color.FromArgb(200, SystemColors.ActiveCaption), Color.FromArgb(128, SystemColors.ActiveCaption), SystemColors.GradientActiveCaption, Color.FromArgb(60, SystemColors.GradientInactiveCaption)}
                ContentColors.Positions = {0.0F, 0.2F, 0.8F, 1.0F}
                SContentsBrush.InterpolationColors = ContentColors

                Dim SColumnLeft As Integer = BORDER
                Dim SColumnTop As Integer = _HeaderHeight
                Dim SColumnWidth As Integer = SColumn.Width
                Dim SColumnHeight As Integer = Height - _HeaderHeight - BORDER

                ' Stops above the horizontal bar when that bar is shown.
                If _HScrollbar.Visible Then SColumnHeight -= SCROLL_BAR_WIDTH


                SRectangle = New Rectangle(SColumnLeft, SColumnTop, SColumnWidth, SColumnHeight)
                ' A solid system-color base goes down first so the partly transparent gradient
                ' stops blend over it.
                Canvas.FillRectangle(SystemBrushes.GradientInactiveCaption, SRectangle)
                Canvas.FillRectangle(SContentsBrush, SRectangle)

                ' The clip keeps row text out of the column's right padding and below the header.
                Canvas.SetClip(New Rectangle(SColumnLeft, SColumnTop, SColumnWidth - _CellPadding, SColumnHeight))

                ' A sample string's height centers text in the row: a row of 30 with text 15 high
                ' gives CInt(7.5) = 8, because CInt rounds halves to even.
                SHeight = Canvas.MeasureString("TEXT", SHeaderFont)

                SColumnLeft = BORDER + _CellPadding
                SRemaining = CInt((_RowHeight - SHeight.Height) / 2)
                ' Rows start above the header by the top row index times the row height; every row
                ' is drawn and the clip hides those out of view.
                SColumnTop = _HeaderHeight - (_VScrollbar.Value * _RowHeight)

                For Each SItem In _Items
                    ' Text comes from the SubItem at the column's Index, its position in the data,
                    ' not its display position.
                    Canvas.DrawString(SItem.SubItems(SColumn.Index).Text, SHeaderFont, _ShadowBrush, SColumnLeft + 1, SColumnTop + 1 + SRemaining)
                    Canvas.DrawString(SItem.SubItems(SColumn.Index).Text, SHeaderFont, SBrush, SColumnLeft, SColumnTop + SRemaining)

                    If _ListView.GridLines Then
                        ' The separator bitmap is built on first use and reused for every later
                        ' row.
                        SepBitmap = If(SepBitmap Is Nothing, CreateHorizontalSep(SColumnWidth), SepBitmap)
                        ' Drawn at x = BORDER across the full column width, on the row's bottom
                        ' line.
                        Canvas.DrawImage(SepBitmap, New Point(SColumnLeft - _CellPadding, SColumnTop + _RowHeight))

                    End If

                    SColumnTop += _RowHeight
                Next

                Canvas.ResetClip()
            Catch SEx As Exception
            Finally
                Try
                    If SepBitmap IsNot Nothing Then SepBitmap.Dispose()
                    SBrush.Dispose()
                    SContentsBrush.Dispose()
                Catch Ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Lays out the visible columns once, then walks the rows from the scrolled top, painting
        ''' selection bands and cell text clipped to the body area. Each painted cell is recorded in
        ''' _GridPoints/_GridWidths for DrawGrid and in _DrawnCells for DrawExtras. A frozen first
        ''' column takes up width here but is painted by DrawFirstColumn.
        ''' </summary>
        Protected Sub DrawBody(ByVal Canvas As Graphics)
            Dim CellRectangle, ClipRectangle As Rectangle
            Dim SampleSize As SizeF
            Dim RemainingHeight As Integer
            ' Column positions start at the left frame minus the horizontal pixel offset.
            Dim LeftPosition As Integer = BORDER - _HScrollbar.Value
            Dim Columns As ColumnHeader()
            Dim CurrentRowIndex As Integer
            Dim CurrentRow As ThemedListViewItem
            Dim CellTextBrush As SolidBrush = New SolidBrush(_ListView.ForeColor)
            Dim SubItemFont As Font = New Font(Me._ListView.Font, FontStyle.Bold)
            Dim Showing As Boolean()
            Dim CellLeft As Integer()
            Dim CellWidth As Integer()

            Columns = GetDisplayColumns()
            ReDim Showing(Columns.Length - 1)
            ReDim CellLeft(Columns.Length - 1)
            ReDim CellWidth(Columns.Length - 1)

            'Grid/Selection Variables
            _GridPoints.Clear()
            ' The per-paint lists restart empty, so DrawGrid and DrawExtras only see cells from
            ' this pass.
            _GridWidths.Clear()
            _SelectionPoints.Clear()

            _DrawnCells.Clear()

            'Selection Variables
            Dim SelectionGradient As LinearGradientBrush
            Dim StartColor, EndColor As Color
            Dim SelectionColor As Integer = SystemColors.ActiveCaption.R
            ' The outline pen uses the 200-alpha caption color; all four blend stops below use the
            ' 125-alpha color, so the selection fill comes out uniform.
            StartColor = Color.FromArgb(200, SystemColors.ActiveCaption.R, SystemColors.ActiveCaption.G, SystemColors.ActiveCaption.B)
            EndColor = Color.FromArgb(125, SystemColors.ActiveCaption.R, SystemColors.ActiveCaption.G, SystemColors.ActiveCaption.B)
            Dim SelectionColors As ColorBlend = New ColorBlend(4)
            SelectionColors.Colors = {EndColor, EndColor, EndColor, EndColor}
            SelectionColors.Positions = {0.0F, 0.15F, 0.85F, 1.0F}

            Dim BorderPen As Pen = New Pen(StartColor)

            ' The body rectangle sits one pixel inside the frame and below the header, and is
            ' narrowed by each visible scrollbar and by a frozen column.
            Dim SelectionLeft As Integer = 5
            Dim SelectionTop As Integer = _HeaderHeight + 1
            Dim SelectionWidth As Integer = Width - BORDER * 2 - 2
            Dim SelectionHeight As Integer = Height - _HeaderHeight - BORDER - 2


            If _VScrollbar.Visible Then SelectionWidth -= SCROLL_BAR_WIDTH
            If _HScrollbar.Visible Then SelectionHeight -= SCROLL_BAR_WIDTH


            If _FirstColumnSpecial AndAlso Columns.Length > 0 Then
                SelectionLeft += Columns(0).Width
                SelectionWidth -= Columns(0).Width
            End If

            CellRectangle = New Rectangle(SelectionLeft, SelectionTop, SelectionWidth, SelectionHeight)


            'Go ahead and take care of setting the left positions and showing flags.
            SampleSize = Canvas.MeasureString("TEXT", _ListView.Font)
            ' Same centering as the frozen column: text 13 high in a row of 30 gives CInt(8.5) =
            ' 8.
            RemainingHeight = CInt((_RowHeight - SampleSize.Height) / 2)

            For CurrentColumnIndex As Integer = 0 To Columns.Length - 1
                Showing(CurrentColumnIndex) = False

                ' The frozen column advances the position without being shown here.
                If CurrentColumnIndex = 0 AndAlso _FirstColumnSpecial Then
                    LeftPosition += Columns(CurrentColumnIndex).Width
                Else
                    ' A column is shown when it overlaps the body rectangle horizontally.
                    If LeftPosition < CellRectangle.Right AndAlso LeftPosition + Columns(CurrentColumnIndex).Width > CellRectangle.Left Then
                        Showing(CurrentColumnIndex) = True

                        CellLeft(CurrentColumnIndex) = LeftPosition + _CellPadding
                        CellWidth(CurrentColumnIndex) = Columns(CurrentColumnIndex).Width - 2 * _CellPadding

                        ' Example: with Width 300, a last column at LeftPosition 200 and width 60
                        ' ends at 260, which is less than 296, so its cell widens to 300 - 4 - 200
                        ' - 6 = 90.
                        If CurrentColumnIndex = Columns.Length - 1 AndAlso LeftPosition + Columns(CurrentColumnIndex).Width < Width - BORDER Then
                            CellWidth(CurrentColumnIndex) = Width - BORDER - LeftPosition - (_CellPadding * 2)
                        End If
                    End If

                    LeftPosition += Columns(CurrentColumnIndex).Width
                End If
            Next

            ' Row 0's top is above the header by the top row index times the row height: with
            ' value 3, header 22 and row 30, it is -68.
            SelectionTop = _HeaderHeight - (_VScrollbar.Value * _RowHeight)

            If _VScrollbar.Value > 0 Then _VScrollbar.Value = _VScrollbar.Value

            SelectionHeight = _RowHeight

            For Each CurrentRow In _Items

                ' From that start, rows 0 and 1 end above the header and are skipped; row 2 ends
                ' exactly at 22 and passes, but none of it falls inside the body rectangle, which
                ' starts at 23.
                If SelectionTop + _RowHeight >= _HeaderHeight Then
                    If SelectionTop > Height Then Exit For 'no need to draw if we won't see it.
                Else
                    'if the bottom part of the cell is not visible then skip drawing because there will be nothing to see
                    SelectionTop += _RowHeight
                    Continue For
                End If

                ' A selected row gets a band inset 3 pixels at the top and 2 at the bottom with a
                ' one-pixel outline, clipped to the body rectangle across all columns.
                If CurrentRow.Selected Then
                    Canvas.SetClip(CellRectangle)
                    SelectionLeft = CellRectangle.X
                    SelectionWidth = CellRectangle.Width - 1

                    SelectionGradient = New LinearGradientBrush(New Point(0, SelectionTop + 3), New Point(0, SelectionTop + _RowHeight - 5), StartColor, EndColor)
                    SelectionGradient.InterpolationColors = SelectionColors

                    Canvas.FillRectangle(SelectionGradient, New Rectangle(SelectionLeft, SelectionTop + 3, SelectionWidth, SelectionHeight - 5))

                    Canvas.DrawLine(BorderPen, SelectionLeft, SelectionTop + 3, SelectionLeft, SelectionTop + SelectionHeight - 3)
                    Canvas.DrawLine(BorderPen, SelectionLeft, SelectionTop + 3, SelectionLeft + SelectionWidth, SelectionTop + 3)
                    Canvas.DrawLine(BorderPen, SelectionLeft + SelectionWidth, SelectionTop + 3, SelectionLeft + SelectionWidth, SelectionTop + SelectionHeight - 3)
                    Canvas.DrawLine(BorderPen, SelectionLeft + SelectionWidth, SelectionTop + SelectionHeight - 3, SelectionLeft, SelectionTop + SelectionHeight - 3)
                    SelectionGradient.Dispose()
                Else
                    CellTextBrush.Color = _ListView.ForeColor
                End If

                For CurrentColumnIndex As Integer = 0 To Columns.Length - 1
                    ' An exception inside a cell skips only the rest of that cell, and later
                    ' columns of the row still draw.
                    Try
                        If Showing(CurrentColumnIndex) Then
                            SelectionLeft = CellLeft(CurrentColumnIndex)
                            SelectionWidth = CellWidth(CurrentColumnIndex)

                            ' The cell clip is the padded cell intersected with the body
                            ' rectangle, so text never spills into the header, the frozen column
                            ' or the scrollbars; when the two don't overlap, Intersect leaves an
                            ' empty rectangle that hides everything.
                            ClipRectangle = New Rectangle(SelectionLeft, SelectionTop, SelectionWidth, SelectionHeight)
                            ClipRectangle.Intersect(CellRectangle)
                            Canvas.SetClip(ClipRectangle)

                            ' The grid point is the cell's left edge without padding, on the row's
                            ' bottom line; the width adds the padding back on both sides.
                            _GridPoints.Add(New Point(SelectionLeft - _CellPadding, SelectionTop + _RowHeight))
                            _GridWidths.Add(SelectionWidth + (2 * _CellPadding))

                            ' The last on-screen column's line is shortened by the scrollbar width
                            ' so it stops before the vertical scrollbar, but is kept above the 2
                            ' pixels that CreateHorizontalSep needs.
                            If _VScrollbar.Visible AndAlso Columns(CurrentColumnIndex).DisplayIndex = Columns.Length - 1 Then _GridWidths(_GridWidths.Count - 1) = Math.Max(3, _GridWidths(_GridWidths.Count - 1) - SCROLL_BAR_WIDTH)

                            ' _LeftCellPadding shifts text further right inside the same clip.
                            Canvas.DrawString(CurrentRow.SubItems(Columns(CurrentColumnIndex).Index).Text, _ListView.Font, CellTextBrush, SelectionLeft + _LeftCellPadding, SelectionTop + RemainingHeight)

                            ' Recorded with ColumnHeader.Index, the data index, so overrides of
                            ' DrawExtras can map a cell back to its SubItem.
                            _DrawnCells.Add(ClipRectangle, CurrentRow, Columns(CurrentColumnIndex).Index)
                        End If
                    Catch x As Exception

                    End Try
                Next

                SelectionTop += _RowHeight
            Next

            Canvas.ResetClip()
            CellTextBrush.Dispose()
            SubItemFont.Dispose()
            BorderPen.Dispose()
        End Sub

        ''' <summary>
        ''' An overridable hook called after the buffered image reaches the screen; overrides draw
        ''' straight on the screen Graphics, using each drawn cell's clip rectangle, row and column
        ''' index.
        ''' </summary>
        Protected Overridable Sub DrawExtras(ByVal Canvas As Graphics, ByVal DrawnCells As ThemedListViewDrawnCellCollection)
            'Does nothing here, override and use this to draw custom stuff like buttons

        End Sub

        ''' <summary>
        ''' Draws a horizontal separator under every cell DrawBody recorded, then a vertical
        ''' separator at each column's left edge, down to the lowest of those horizontal lines.
        ''' </summary>
        Protected Sub DrawGrid(ByVal Canvas As Graphics)
            Dim CurrentIndex As Integer
            Dim CurrentColumn As ColumnHeader
            Dim SepBitmaps As New Dictionary(Of Integer, Bitmap)
            Dim SepBitmap As Bitmap
            Dim CurrentWidth As Integer
            Dim VSepHeight As Integer = 0

            'Draw horizontal separators
            Dim HorizontalLeft As Integer = 5
            Dim HorizontalTop As Integer = _HeaderHeight + 1
            Dim HorizontalWidth As Integer = Width - BORDER * 2 - 2
            Dim HorizontalHeight As Integer = Height - _HeaderHeight - BORDER - 2

            If _FirstColumnSpecial AndAlso _ListView.Columns.Count > 0 Then
                HorizontalLeft += GetDisplayColumns()(0).Width
                HorizontalWidth -= GetDisplayColumns()(0).Width
            End If

            ' The clip matches the body area narrowed by a frozen column, so neither kind of line
            ' reaches into the frozen panel or the frame.
            Canvas.SetClip(New Rectangle(HorizontalLeft, HorizontalTop, HorizontalWidth, HorizontalHeight))

            For CurrentIndex = 0 To _GridPoints.Count - 1
                CurrentWidth = _GridWidths(CurrentIndex)

                ' Bitmaps are cached by width for this call, since the cells of one column share a
                ' width.
                If Not SepBitmaps.ContainsKey(CurrentWidth) Then
                    SepBitmaps.Add(CurrentWidth, CreateHorizontalSep(CurrentWidth))
                End If

                Canvas.DrawImage(SepBitmaps.Item(CurrentWidth), _GridPoints(CurrentIndex))

                'Mark the foot of the grid
                If _GridPoints(CurrentIndex).Y > VSepHeight Then VSepHeight = _GridPoints(CurrentIndex).Y
            Next

            'Draw vertical separators
            VSepHeight -= _HeaderHeight

            ' With no recorded cells VSepHeight is still 0 and turns negative here, so no vertical
            ' lines are drawn.
            If VSepHeight < 0 Then Exit Sub 'Ie. no rows -> no vertical lines to draw

            ' Clamped so a line never runs below the top of the bottom frame.
            If VSepHeight > Height - _HeaderHeight - BORDER Then VSepHeight = Height - _HeaderHeight - BORDER

            SepBitmap = CreateVerticalSep(VSepHeight)

            Dim VerticalTop As Integer = _HeaderHeight
            ' Starts where the body columns start, so each line falls on a column's left edge.
            Dim VerticalLeft As Integer = -_HScrollbar.Value + BORDER

            For Each CurrentColumn In GetDisplayColumns()
                ' The first column gets no line on its left; with a frozen column, the column
                ' after it is skipped too, since its left edge borders the frozen panel.
                If CurrentColumn.DisplayIndex <> 0 Then
                    If CurrentColumn.DisplayIndex <> 1 OrElse Not _FirstColumnSpecial Then
                        Canvas.DrawImage(SepBitmap, New Point(VerticalLeft, VerticalTop))
                    End If
                End If

                ' Advances past every column, skipped or not, so positions stay in step.
                VerticalLeft += CurrentColumn.Width
            Next

            Canvas.ResetClip()
            SepBitmap.Dispose()
            For Each CachedSep As Bitmap In SepBitmaps.Values
                CachedSep.Dispose()
            Next
        End Sub

        ''' <summary>
        ''' Returns a bitmap one pixel high and SepWidth wide. Pixels 1 to SepWidth - 2 get the
        ''' light-dark-light gradient and the two end pixels stay transparent, which leaves a small
        ''' gap between neighboring cells' lines.
        ''' </summary>
        Protected Function CreateHorizontalSep(ByVal SepWidth As Integer) As Bitmap
            Dim LSepBitmap As New Bitmap(SepWidth, 1)
            Dim LCanvas As Graphics = Graphics.FromImage(LSepBitmap)
            Dim GridBrush As New LinearGradientBrush(New Point(1, 0), New Point(SepWidth - 1, 0), _GridLight, _GridDark)
            Dim GridColors As ColorBlend = New ColorBlend(3)

            GridColors.Colors = {_GridLight, _GridDark, _GridLight}
            GridColors.Positions = {0.0F, 0.5F, 1.0F}
            GridBrush.InterpolationColors = GridColors

            LCanvas.FillRectangle(GridBrush, New Rectangle(1, 0, SepWidth - 2, 1))
            GridBrush.Dispose()
            LCanvas.Dispose()

            Return LSepBitmap
        End Function

        ''' <summary>
        ''' Vertical counterpart: one pixel wide and SepHeight high, with the top and bottom pixels
        ''' left transparent.
        ''' </summary>
        Protected Function CreateVerticalSep(ByVal SepHeight As Integer) As Bitmap
            Dim LSepBitmap As New Bitmap(1, SepHeight)
            Dim LCanvas As Graphics = Graphics.FromImage(LSepBitmap)
            Dim GridBrush As New LinearGradientBrush(New Point(0, 1), New Point(0, SepHeight - 1), _GridLight, _GridDark)
            Dim GridColors As ColorBlend = New ColorBlend(3)

            GridColors.Colors = {_GridLight, _GridDark, _GridLight}
            GridColors.Positions = {0.0F, 0.5F, 1.0F}
            GridBrush.InterpolationColors = GridColors

            LCanvas.FillRectangle(GridBrush, New Rectangle(0, 1, 1, SepHeight - 2))
            GridBrush.Dispose()
            LCanvas.Dispose()

            Return LSepBitmap
        End Function

        ''' <summary>
        ''' Paints one header cell: a system-color base, then a vertical four-stop gradient from
        ''' strong caption color to a faint inactive-caption tint, then an ActiveCaption outline and
        ''' a one-pixel highlight inside the top and left edges.
        ''' </summary>
        Protected Sub RenderColumnHeader(ByVal Canvas As Graphics, ByVal Bounds As Rectangle)
            Dim R As Graphics = Canvas
            Dim ListColorsArray As Color() = New Color(3) {}
            ListColorsArray(0) = Color.FromArgb(200, System.Drawing.SystemColors.ActiveCaption)
            ListColorsArray(1) = Color.FromArgb(128, System.Drawing.SystemColors.ActiveCaption)
            ListColorsArray(2) = System.Drawing.SystemColors.GradientActiveCaption
            ListColorsArray(3) = Color.FromArgb(60, System.Drawing.SystemColors.GradientInactiveCaption)

            Dim linearblend As System.Drawing.Drawing2D.ColorBlend = New System.Drawing.Drawing2D.ColorBlend(4)
            linearblend.Colors = ListColorsArray
            linearblend.Positions = New Single(3) {0F, 0.2F, 0.8F, 1F}

            Dim BrushPath As New GraphicsPath
            BrushPath.AddRectangle(Bounds)
            Dim HeaderContent As New Drawing2D.LinearGradientBrush(Bounds, Color.White, Color.White, LinearGradientMode.Vertical)
            HeaderContent.InterpolationColors = linearblend

            ' The solid base goes first so the partly transparent gradient stops blend over it.
            R.FillRectangle(SystemBrushes.GradientInactiveCaption, Bounds)
            R.FillRectangle(HeaderContent, Bounds)

            ' The outline uses Right - 1 and Bottom - 1 so it stays inside Bounds.
            R.DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Left, Bounds.Bottom)
            R.DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Right - 1, Bounds.Top)
            R.DrawLine(SystemPens.ActiveCaption, Bounds.Right - 1, Bounds.Top, Bounds.Right - 1, Bounds.Bottom - 1)
            R.DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Bottom - 1, Bounds.Right - 1, Bounds.Bottom - 1)

            R.DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Left + 1, Bounds.Bottom - 2)
            R.DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Right - 2, Bounds.Top + 1)

            R = Nothing
            BrushPath.Dispose()
            HeaderContent.Dispose()
        End Sub


        ''' <summary>
        ''' Fills one side of the frame with a gradient between the inactive and active caption
        ''' colors, then draws an ActiveCaption line along it; the top side has no case here, and x
        ''' is the right edge.
        ''' </summary>
        Private Sub DrawBorderSide(ByVal Canvas As Graphics, ByVal DrawBounds As Rectangle, ByVal BorderWidth As Integer, ByVal Border As BorderToDraw)
            Dim BorderPath As GraphicsPath = New GraphicsPath(FillMode.Winding)

            ' Give background a gradient treatment
            Dim Bounds As System.Drawing.RectangleF

            Dim Background As System.Drawing.RectangleF = Nothing

            Dim SolidBack As System.Drawing.Drawing2D.LinearGradientBrush = Nothing

            Dim x As Integer = DrawBounds.Right

            Dim GradientEnd As Color = SystemColors.GradientInactiveCaption
            Dim GradientStart As Color = SystemColors.ActiveCaption


            Select Case Border
                ' The bottom strip runs between the side strips, and triangles added at both lower
                ' corners fill the corners diagonally; Winding fill mode paints the overlapping
                ' figures as one area.
                Case Is = BorderToDraw.Bottom
                    Bounds = New Rectangle(DrawBounds.Left + BorderWidth, DrawBounds.Bottom - BorderWidth, DrawBounds.Width - (BorderWidth * 2), BorderWidth)
                    BorderPath.AddRectangle(Bounds)

                    BorderPath.AddLine(New PointF(DrawBounds.Left, DrawBounds.Bottom), New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom))
                    BorderPath.AddLine(New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom), New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom - BorderWidth))
                    BorderPath.AddLine(New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom - BorderWidth), New PointF(DrawBounds.Left, DrawBounds.Bottom))

                    BorderPath.AddLine(New PointF(x - BorderWidth, DrawBounds.Bottom), New PointF(x, DrawBounds.Bottom))
                    BorderPath.AddLine(New PointF(x, DrawBounds.Bottom), New PointF(x - BorderWidth, DrawBounds.Bottom - BorderWidth))
                    BorderPath.AddLine(New PointF(x - BorderWidth, DrawBounds.Bottom - BorderWidth), New PointF(x - BorderWidth, DrawBounds.Bottom))

                    ' The bottom uses a vertical gradient and the sides a horizontal one, so the
                    ' color runs across each strip's thickness.
                    SolidBack = New System.Drawing.Drawing2D.LinearGradientBrush(Bounds, GradientEnd, GradientStart, Drawing2D.LinearGradientMode.Vertical)

                Case BorderToDraw.Left
                    Bounds = New Rectangle(DrawBounds.Left, DrawBounds.Top, BorderWidth, DrawBounds.Height)
                    BorderPath.AddRectangle(Bounds)
                    SolidBack = New System.Drawing.Drawing2D.LinearGradientBrush(Bounds, GradientEnd, GradientStart, Drawing2D.LinearGradientMode.Horizontal)

                Case BorderToDraw.Right
                    Bounds = New Rectangle(DrawBounds.Right - BorderWidth, DrawBounds.Top, BorderWidth, DrawBounds.Height)
                    BorderPath.AddRectangle(Bounds)
                    SolidBack = New System.Drawing.Drawing2D.LinearGradientBrush(Bounds, GradientEnd, GradientStart, Drawing2D.LinearGradientMode.Horizontal)
            End Select

            If SolidBack IsNot Nothing Then
                Canvas.FillPath(SolidBack, BorderPath)

                ' The accent line runs along the outer edge on the left, the inner top edge on the
                ' bottom, and the inner edge on the right, where it stops BorderWidth + 1 pixels
                ' above the bottom.
                Select Case Border
                    Case BorderToDraw.Left
                        Canvas.DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Left, Bounds.Bottom - 1)
                    Case BorderToDraw.Bottom
                        Canvas.DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Right, Bounds.Top)
                    Case BorderToDraw.Right
                        Canvas.DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Left, Bounds.Bottom - BorderWidth - 1)
                End Select
                SolidBack.Dispose()
            End If
            BorderPath.Dispose()
        End Sub


        ''' <summary>
        ''' Runs inside OnPaint, so every scrollbar property is written only when its value differs.
        ''' Setting the bounds, Visible or Value of a child control can trigger more painting, and
        ''' unconditional writes on every paint would keep it churning. The horizontal need is
        ''' judged against the full width, the vertical need against the rows left above a needed
        ''' horizontal bar.
        ''' </summary>
        Protected Sub SetScroll()
            'Resize scrollbars
            Dim ScrollableHeight As Integer = GetScrollableHeight()
            Dim VisibleHeight As Integer = GetVisibleHeight()
            ' Both needs are computed before either bar is changed, so each bar's size can account
            ' for the other.
            Dim NeedVScroll As Boolean = ScrollableHeight > VisibleHeight
            Dim ScrollableWidth As Integer = GetScrollableWidth()
            Dim VisibleWidth As Integer = GetVisibleWidth()
            Dim NeedHScroll As Boolean = ScrollableWidth > VisibleWidth

            If NeedVScroll Then
                'The scrollbar was reported as not functioning properly,
                'further investigation revealed that the issue was caused by rounding issues related to setting up the
                'scrollbar thumb
                Dim VSBMaximum As Integer = ScrollableHeight - 1
                ' Example: with 10 rows and 5 visible, Maximum is 9 and LargeChange 4; a scrollbar
                ' only lets the user reach Maximum - LargeChange + 1 = 6 as the top row.
                If _VScrollbar.Maximum <> VSBMaximum Then _VScrollbar.Maximum = VSBMaximum

                Dim VSBLeft As Integer = Width - BORDER - SCROLL_BAR_WIDTH
                If _VScrollbar.Left <> VSBLeft Then _VScrollbar.Left = VSBLeft

                Dim VSBTop As Integer = _HeaderHeight
                If _VScrollbar.Top <> VSBTop Then _VScrollbar.Top = _HeaderHeight

                Dim VSBHeight As Integer = Height - BORDER - _HeaderHeight
                ' The vertical bar stops above the horizontal bar when both show.
                If NeedHScroll Then VSBHeight -= SCROLL_BAR_WIDTH
                If _VScrollbar.Height <> VSBHeight Then _VScrollbar.Height = VSBHeight

                Dim VSBWidth As Integer = SCROLL_BAR_WIDTH
                If _VScrollbar.Width <> VSBWidth Then _VScrollbar.Width = VSBWidth

                ' Math.Max keeps LargeChange from going negative when less than one row fits.
                Dim VSBlargeChange As Integer = Math.Max(0, VisibleHeight - 1)
                If _VScrollbar.LargeChange <> VSBlargeChange Then _VScrollbar.LargeChange = VSBlargeChange

                If Not _VScrollbar.Visible Then _VScrollbar.Visible = True
            Else
                If _VScrollbar.Visible Then
                    _VScrollbar.Visible = False
                    ' Hiding the bar resets the top row to 0, so a list that now fits is drawn
                    ' from its first row.
                    _VScrollbar.Value = 0
                End If
            End If

            If NeedHScroll Then
                ' Example: columns totalling 500 in a control 300 wide give VisibleWidth 292 and
                ' Maximum 500 - 4 - 1 + 15 = 510; with LargeChange 292, the largest reachable
                ' offset is 510 - 292 + 1 = 219 pixels.
                Dim HSBMaximum As Integer = ScrollableWidth - BORDER - 1 + SCROLL_BAR_WIDTH
                If _HScrollbar.Maximum <> HSBMaximum Then _HScrollbar.Maximum = HSBMaximum

                Dim HSBLeft As Integer = BORDER
                If _HScrollbar.Left <> HSBLeft Then _HScrollbar.Left = HSBLeft

                Dim HSBTop As Integer = Height - BORDER - SCROLL_BAR_WIDTH
                If _HScrollbar.Top <> HSBTop Then _HScrollbar.Top = HSBTop

                Dim HSBHeight As Integer = SCROLL_BAR_WIDTH
                If _HScrollbar.Height <> HSBHeight Then _HScrollbar.Height = HSBHeight

                Dim HSBWidth As Integer = Width - (BORDER * 2)
                ' The horizontal bar stops short of the vertical bar when both show.
                If NeedVScroll Then HSBWidth -= SCROLL_BAR_WIDTH
                If _HScrollbar.Width <> HSBWidth Then _HScrollbar.Width = HSBWidth

                Dim HSBLargeChange As Integer = VisibleWidth
                If _HScrollbar.LargeChange <> HSBLargeChange Then _HScrollbar.LargeChange = HSBLargeChange

                If Not _HScrollbar.Visible Then _HScrollbar.Visible = True
            Else
                If _HScrollbar.Visible Then
                    _HScrollbar.Visible = False
                    _HScrollbar.Value = 0
                End If
            End If
        End Sub

        ''' <summary>
        ''' Hit-tests the header row for column edges. A hit is within 2 pixels either side of a
        ''' column's right edge, which sits at BORDER plus the running width total minus the scroll
        ''' offset. Example with no frozen column, scroll 0, and widths 100 and 80: the edges are at
        ''' 104 and 184, so X from 102 to 106 grabs display column 0.
        ''' </summary>
        Protected Sub ParseMouseOverColumnHeader(ByVal e As MouseEventArgs)
            Dim i, j, l As Integer
            Dim Columns As ColumnHeader() = GetDisplayColumns()

            _MouseOverColumnHeader = False
            If e.Y <= _HeaderHeight Then
                'Do special case if first column is special
                If _FirstColumnSpecial AndAlso Columns.Length > 0 Then
                    l = Columns(0).Width
                    ' The frozen column's edge does not move with scrolling; i is still 0 here, so
                    ' display column 0 is grabbed.
                    If e.X <= l + BORDER + 2 AndAlso e.X >= l + BORDER - 2 Then
                        _MouseOverColumnHeader = True
                        _ColumnGrabbed = i
                    Else
                        ' Otherwise the scan starts at display column 1 with the frozen width
                        ' already counted, shifted by the scroll offset.
                        l = -_HScrollbar.Value + Columns(0).Width
                        j = 1
                    End If
                Else
                    j = 0
                    l = -_HScrollbar.Value
                End If

                If Not _MouseOverColumnHeader Then
                    For i = j To Columns.Length - 1
                        l += Columns(i).Width

                        If e.X <= l + BORDER + 2 AndAlso e.X >= l + BORDER - 2 Then
                            _MouseOverColumnHeader = True
                            _ColumnGrabbed = i
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The split cursor shows that pressing the button will start a resize.
            If _MouseOverColumnHeader Then
                Cursor = Cursors.VSplit
            Else
                Cursor = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Adds the pointer's horizontal movement since the last step to the grabbed column's
        ''' width, never going below 10 pixels. Example: width 100, last X 150 and new X 140 give
        ''' 90; the stored point updates on every step, so the width follows each small move.
        ''' </summary>
        Protected Sub ParseMouseMovingColumn(ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim Column As ColumnHeader = GetDisplayColumns()(_ColumnGrabbed)
            Dim dx As Integer = e.X - _OldMousePoint.X
            Dim W As Integer = Column.Width + dx

            _OldMousePoint = New System.Drawing.Point(e.X, e.Y)

            If W < 10 Then W = 10
            Column.Width = W

            ' A width change affects the header, the body and the scroll range, so the whole
            ' control repaints.
            MyBase.Invalidate()
        End Sub

        ''' <summary>
        ''' Maps a click to a row: Y 85, header 22, row 30 and top row 3 give (63 \ 30) + 3 = 5. The
        ''' click toggles only that row's Selected flag, so other rows keep theirs.
        ''' </summary>
        Protected Sub SelectRow(ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim NewSelected As Integer = 0

            NewSelected = ((e.Y - _HeaderHeight) \ _RowHeight) + _VScrollbar.Value

            ' Clicks on the header or below the last row change nothing, though the control still
            ' repaints.
            If NewSelected < _Items.Count AndAlso e.Y > _HeaderHeight Then _Items(NewSelected).Selected = Not _Items(NewSelected).Selected

            MyBase.Invalidate()
        End Sub

        '*********************************
        ' Overrides and event handlers
        '*********************************
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)

            ' The choice rests on the hover state that the last mouse move left behind.
            If Not _MouseOverColumnHeader Then
                SelectRow(e)
            Else
                _OldMousePoint = New Point(e.X, e.Y)
                _MouseDownOverColumnHeader = True
            End If

        End Sub

        ''' <summary>
        ''' Repaints only when the scroll value actually changed.
        ''' </summary>
        Protected Sub _VScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles _VScrollbar.Scroll
            If e.OldValue <> e.NewValue Then MyBase.Invalidate()
        End Sub

        Protected Sub _HScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles _HScrollbar.Scroll
            If e.OldValue <> e.NewValue Then MyBase.Invalidate()
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)

            ' Static locals keep the last handled position between calls, so repeated move events
            ' at the same point are ignored.
            Static LastX As Integer = -1
            Static LastY As Integer = -1

            If e.X <> LastX OrElse e.Y <> LastY Then
                ' During a drag hover is not re-tested, so the grabbed column and the split cursor
                ' stay fixed until mouse up.
                If Not Me._MouseDownOverColumnHeader Then ParseMouseOverColumnHeader(e)
                If Me._MouseDownOverColumnHeader Then ParseMouseMovingColumn(e)
                LastX = e.X
                LastY = e.Y

            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseUp(e)
            ' Ends a resize and restores the default cursor; the next move re-tests hover.
            If _MouseDownOverColumnHeader Then
                _MouseDownOverColumnHeader = False
                _MouseOverColumnHeader = False
                Cursor = Cursors.Default
            End If

        End Sub
    End Class

End Namespace
