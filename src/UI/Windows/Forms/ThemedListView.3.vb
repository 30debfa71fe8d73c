' Paints a custom list view on a UserControl: an inner ListView supplies the columns, font, fore
' colour and grid-line flag, and rows come from the control's own item collection. Each paint
' sizes the two scroll bars and then draws, in order, the border, the header, the white body, the
' optional pinned first column, the rows and the grid into an off-screen bitmap. It copies that
' bitmap to the screen and passes the cells it drew to the overridable DrawExtras. DrawBody must
' run before DrawGrid, because it refills the grid point and width lists and the drawn-cell
' collection that DrawGrid and DrawExtras read. Vertical scrolling counts rows and horizontal
' scrolling counts pixels.
Imports System.Drawing.Drawing2D

Namespace UI.Windows.Forms
    ''' <summary>
    ''' Immutable record of one cell painted by DrawBody, collected into the collection that OnPaint
    ''' hands to DrawExtras.
    ''' </summary>
    Public Class ThemedListViewDrawnCell
        Public Sub New(ByVal Item As System.Windows.Forms.ListViewItem, ByVal SubItem As Integer, ByVal Area As System.Drawing.Rectangle)
            Me.Item = Item
            Me.SubItem = SubItem
            Me.Area = Area
        End Sub
        Public ReadOnly Item As System.Windows.Forms.ListViewItem
        ''' <summary>
        ''' Position of the cell's text in the item's SubItems, taken from ColumnHeader.Index (data
        ''' order), not from the column's on-screen DisplayIndex.
        ''' </summary>
        Public ReadOnly SubItem As Integer
        ''' <summary>
        ''' Cell rectangle in control coordinates after it has been intersected with the body
        ''' clipping area, so a partly scrolled-out cell holds only its visible part.
        ''' </summary>
        Public ReadOnly Area As System.Drawing.Rectangle
    End Class

    <ToolboxBitmap(GetType(System.Windows.Forms.ListView)), System.ComponentModel.ToolboxItem(False)> _
    Partial Public Class ThemedListView : Inherits UserControl

#Region " Declarations "

        ''' <summary>
        ''' Rows shown by the control; every drawing and hit-testing method iterates this
        ''' collection, not the inner ListView's items.
        ''' </summary>
        Public ReadOnly Property [Items]() As ThemedListViewItemCollection
            Get
                Return _Items
            End Get
        End Property

        ''' <summary>
        ''' Pixel height of the header band at the top; the body, the vertical scroll bar and all
        ''' row positions start below it. The setter does not repaint.
        ''' </summary>
        Public Property HeaderHeight() As Integer
            Get
                Return _HeaderHeight
            End Get
            Set(ByVal Value As Integer)
                _HeaderHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Pixel height of every row. GetVisibleHeight and SelectRow divide by it, so a zero value
        ''' makes their conversions to Integer overflow. The setter does not repaint.
        ''' </summary>
        Public Property RowHeight() As Integer
            Get
                Return _RowHeight
            End Get
            Set(ByVal Value As Integer)
                _RowHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Content visibility lets the designer serialize the individual column headers of the
        ''' inner ListView's collection, since the property itself is read-only.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Columns() As System.Windows.Forms.ListView.ColumnHeaderCollection
            Get
                Return _ListView.Columns
            End Get
        End Property
        ''' <summary>
        ''' Stored on the inner ListView; OnPaint reads it to decide whether DrawGrid runs, and
        ''' DrawFirstColumn reads it to draw row separators in the pinned column.
        ''' </summary>
        Public Property GridLines() As Boolean
            Get
                Return _ListView.GridLines
            End Get
            Set(ByVal Value As Boolean)
                _ListView.GridLines = Value
            End Set
        End Property
        ''' <summary>
        ''' When True, the first display column is pinned: it is drawn by DrawFirstColumn, does not
        ''' scroll horizontally and is excluded from DrawBody's and DrawGrid's clipping areas.
        ''' </summary>
        Public Property FirstColumnSpecial() As Boolean
            Get
                Return _FirstColumnSpecial
            End Get
            Set(ByVal Value As Boolean)
                _FirstColumnSpecial = Value
            End Set
        End Property

        ''' <summary>
        ''' Kept on the item collection rather than on the control, so the collection itself applies
        ''' the selection rule.
        ''' </summary>
        Public Property SelectionType() As ListViewItemSelectionType
            Get
                Return _Items.SelectionType
            End Get
            Set(ByVal Value As ListViewItemSelectionType)
                [Items].SelectionType = Value
            End Set
        End Property

        ''' <summary>
        ''' Extra horizontal offset of each cell's text from the cell's left edge in DrawBody, added
        ''' on top of _CellPadding.
        ''' </summary>
        Protected Property LeftCellPadding() As Integer
            Get
                Return _LeftCellPadding
            End Get
            Set(ByVal Value As Integer)
                _LeftCellPadding = Value
            End Set
        End Property

        ''' <summary>
        ''' Index of the topmost row scrolled into view, because vertical scrolling counts rows, not
        ''' pixels.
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
        ''' Pixel offset of horizontal scrolling; header, body and grid positions all subtract it
        ''' from their starting x.
        ''' </summary>
        Protected Property HScrollValue() As Integer
            Get
                Return _HScrollbar.Value
            End Get
            Set(ByVal Value As Integer)
                _HScrollbar.Value = Value
            End Set
        End Property

        'Used for rendering

        'variables needed for determining how the column headers need to render and what they will do
        Protected _ColumnGrabbedLeft As Integer
        Protected _ColumnGrabbedWidth As Integer

#End Region

#Region " Constructors "

        ''' <summary>
        ''' The scroll bars are added as child controls so they draw and take input themselves;
        ''' SetScroll positions and shows them on each paint. Double buffering adds a second buffer
        ''' on top of OnPaint's own bitmap.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Controls.Add(Me._VScrollbar)
            Controls.Add(Me._HScrollbar)
            DoubleBuffered = True
        End Sub

#End Region

#Region " Event Overrides "

        ''' <summary>
        ''' Left empty so the base class does not erase the background first; OnPaint covers the
        ''' whole Width by Height surface with its bitmap.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            'don't do anything......ya neat huh?
        End Sub

        ''' <summary>
        ''' Fills one 4-pixel side of the frame with a caption-coloured gradient and draws a darker
        ''' line along its inner edge. Only the left, right and bottom sides are drawn; the header
        ''' covers the top.
        ''' </summary>
        Private Sub DrawBorderSide(ByVal Canvas As Graphics, ByVal DrawBounds As Rectangle, ByVal BorderWidth As Integer, ByVal Border As BorderToDraw)
            Dim BorderRect As RectangleF
            Dim OldGraphicsPath As New GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
            Dim OldGradientBrush As LinearGradientBrush = Nothing
            Dim RightXCoord As Integer = DrawBounds.Right

            Dim BorderGradientTopColor As Color = SystemColors.GradientInactiveCaption
            Dim BorderGradientBottomColor As Color = SystemColors.ActiveCaption

            Select Case Border
                Case BorderToDraw.BottomBorder
                    ' The bottom strip is inset by BorderWidth at both ends so it does not overlap
                    ' the side strips. For bounds 0,0,200,150 and width 4 it is 4,146,192,4.
                    Dim BorderRectTemp As Rectangle = New Rectangle(DrawBounds.Left + BorderWidth, DrawBounds.Bottom - BorderWidth, DrawBounds.Width - (BorderWidth * 2), BorderWidth)
                    BorderRect = BorderRectTemp
                    OldGraphicsPath.AddRectangle(BorderRect)
                    ' These three lines form a triangle in the bottom-left corner square, so the
                    ' bottom strip meets the left strip with a mitred corner. With Winding fill
                    ' mode the triangle is filled together with the rectangle.
                    OldGraphicsPath.AddLine(New PointF(DrawBounds.Left, DrawBounds.Bottom), New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom))
                    OldGraphicsPath.AddLine(New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom), New PointF((DrawBounds.Left + BorderWidth), (DrawBounds.Bottom - BorderWidth)))
                    OldGraphicsPath.AddLine(New PointF((DrawBounds.Left + BorderWidth), (DrawBounds.Bottom - BorderWidth)), New PointF(DrawBounds.Left, DrawBounds.Bottom))

                    ' Matching triangle for the bottom-right corner square, from RightXCoord minus
                    ' BorderWidth to RightXCoord.
                    OldGraphicsPath.AddLine(New PointF((RightXCoord - BorderWidth), DrawBounds.Bottom), New PointF(RightXCoord, DrawBounds.Bottom))
                    OldGraphicsPath.AddLine(New PointF(RightXCoord, DrawBounds.Bottom), New PointF((RightXCoord - BorderWidth), (DrawBounds.Bottom - BorderWidth)))
                    OldGraphicsPath.AddLine(New PointF((RightXCoord - BorderWidth), (DrawBounds.Bottom - BorderWidth)), New PointF((RightXCoord - BorderWidth), DrawBounds.Bottom))

                    OldGradientBrush = New LinearGradientBrush(BorderRect, BorderGradientTopColor, BorderGradientBottomColor, LinearGradientMode.Vertical)

                ' Side strips span the full height and blend horizontally, from the inactive
                ' caption colour on the left to the active caption colour on the right.
                Case BorderToDraw.LeftBorder
                    Dim BorderRectTemp As Rectangle = New Rectangle(DrawBounds.Left, DrawBounds.Top, BorderWidth, DrawBounds.Height)
                    BorderRect = BorderRectTemp
                    OldGraphicsPath.AddRectangle(BorderRect)
                    OldGradientBrush = New LinearGradientBrush(BorderRect, BorderGradientTopColor, BorderGradientBottomColor, LinearGradientMode.Horizontal)

                Case BorderToDraw.RightBorder
                    Dim BorderRectTemp As Rectangle = New Rectangle((DrawBounds.Right - BorderWidth), DrawBounds.Top, BorderWidth, DrawBounds.Height)
                    BorderRect = BorderRectTemp
                    OldGraphicsPath.AddRectangle(BorderRect)
                    OldGradientBrush = New LinearGradientBrush(BorderRect, BorderGradientTopColor, BorderGradientBottomColor, LinearGradientMode.Horizontal)

            End Select

            ' The brush stays Nothing for any other BorderToDraw value, so nothing is filled or
            ' outlined for that value.
            If Not OldGradientBrush Is Nothing Then
                Canvas.FillPath(OldGradientBrush, OldGraphicsPath)
                Select Case Border
                    Case BorderToDraw.LeftBorder
                        Canvas.DrawLine(SystemPens.ActiveCaption, BorderRect.Left, BorderRect.Top, BorderRect.Left, BorderRect.Bottom - 1)

                    Case BorderToDraw.BottomBorder
                        Canvas.DrawLine(SystemPens.ActiveCaption, BorderRect.Left, BorderRect.Top, BorderRect.Right, BorderRect.Top)

                    Case BorderToDraw.RightBorder
                        ' The right side's inner line stops BorderWidth plus one pixel above the
                        ' bottom, where the bottom strip's mitred corner begins.
                        Canvas.DrawLine(SystemPens.ActiveCaption, BorderRect.Left, BorderRect.Top, BorderRect.Left, BorderRect.Bottom - BorderWidth - 1)

                End Select
                OldGradientBrush.Dispose()
            End If
            OldGraphicsPath.Dispose()

        End Sub

        ''' <summary>
        ''' Builds the whole frame in an off-screen bitmap and copies it to the screen in one
        ''' DrawImage call. The order matters: SetScroll first, because later steps read scroll bar
        ''' visibility and values, and DrawBody before DrawGrid and DrawExtras, because it fills the
        ''' lists they read.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' Locks on the control instance, so paints running on different threads do not
            ' interleave.
            SyncLock Me
                Dim image As New Bitmap(Me.Width, Me.Height)
                Dim Canvas As Graphics = Graphics.FromImage(image)

                ' Scroll bar visibility and values must be current before any drawing step uses
                ' them to shrink the body area or offset positions.
                SetScroll()
                DrawBorder(Canvas)
                DrawColumnHeaders(Canvas)
                DrawCellsBackground(Canvas)

                If _FirstColumnSpecial Then
                    DrawFirstColumn(Canvas)
                End If
                ' Draws the rows and, as a side effect, records grid points, grid widths and drawn
                ' cells for the steps below.
                DrawBody(Canvas)

                ' With no items there are no recorded grid points, so the grid is skipped.
                If _ListView.GridLines AndAlso _Items.Count > 0 Then DrawGrid(Canvas)
                ' Fills the square where both scroll bars meet, which neither bar covers.
                If _HScrollbar.Visible AndAlso _VScrollbar.Visible Then DrawBottomCorner(Canvas)

                e.Graphics.DrawImage(image, New Point(0, 0))
                Canvas.Dispose()
                image.Dispose()

                ' Runs after the bitmap has been copied, so an override draws directly on the
                ' screen Graphics, on top of the finished frame, using the cells DrawBody recorded
                ' in this paint.
                DrawExtras(e.Graphics, _DrawnCells)

            End SyncLock
        End Sub
#End Region

#Region " Main Rendering Functions "

        ''' <summary>
        ''' Total column width in pixels, compared by SetScroll with GetVisibleWidth to decide
        ''' whether horizontal scrolling is needed.
        ''' </summary>
        Protected Function GetScrollableWidth() As Integer
            Dim ret As Integer = 0
            Dim h As ColumnHeader
            For Each h In _ListView.Columns
                ret += h.Width
            Next
            Return ret
        End Function
        ''' <summary>
        ''' Measured in rows, matching the row-based vertical scroll bar.
        ''' </summary>
        Protected Function GetScrollableHeight() As Integer
            Return _Items.Count
        End Function
        ''' <summary>
        ''' Number of rows that fit below the header and above the 4-pixel bottom border. The Double
        ''' result is rounded on conversion, so Height 200, header 24 and row 20 give 172 / 20 =
        ''' 8.6, which rounds to 9.
        ''' </summary>
        Protected Function GetVisibleHeight() As Integer
            Return (Me.Height - _HeaderHeight - 4) / _RowHeight
        End Function
        ''' <summary>
        ''' Body width in pixels inside the two 4-pixel side borders.
        ''' </summary>
        Protected Function GetVisibleWidth() As Integer
            Return Me.Width - 8
        End Function

        ''' <summary>
        ''' Returns the columns in on-screen order. The code assumes the DisplayIndex values are
        ''' exactly 0 to Count - 1 with no repeats; a gap leaves a Nothing slot, and an index at or
        ''' above Count throws.
        ''' </summary>
        Protected Function GetDisplayColumns() As ColumnHeader()
            Dim retColumns(_ListView.Columns.Count - 1) As ColumnHeader

            For Each Column As ColumnHeader In _ListView.Columns
                retColumns(Column.DisplayIndex) = Column
            Next

            Return retColumns
        End Function
        ''' <summary>
        ''' Square at the bottom-right inside the border, SCROLL_BAR_WIDTH on each side, filled with
        ''' the control colour.
        ''' </summary>
        Protected Sub DrawBottomCorner(ByVal Canvas As Graphics)
            Dim StuffPoint As Integer = Me.Width - 4 - ThemedListView.SCROLL_BAR_WIDTH
            Dim OtherStuffPoint As Integer = Me.Height - 4 - ThemedListView.SCROLL_BAR_WIDTH
            Canvas.FillRectangle(SystemBrushes.Control, New Rectangle(StuffPoint, OtherStuffPoint, ThemedListView.SCROLL_BAR_WIDTH, ThemedListView.SCROLL_BAR_WIDTH))
        End Sub
        ''' <summary>
        ''' Works out the visible span of each header in a first pass, then renders the backgrounds
        ''' and shadowed captions in a second pass. With no columns, a single empty header spans the
        ''' full width.
        ''' </summary>
        Protected Sub DrawColumnHeaders(ByVal Canvas As Graphics)
            Dim HeaderHeight As Integer
            Dim DisplayColumns(_ListView.Columns.Count - 1) As ColumnHeader
            Dim x As Integer = 0

            'Needed to count number of rendered columns so I could handle widths correctly
            Dim rendered As Integer
            Dim columnRenderValue As Integer
            Dim StaticX As Boolean = True
            Dim StaticW As Boolean = True
            ' Only the first header drawn is widened 4 pixels to the left to cover the left
            ' border. When the first column is pinned, the pinned header already starts at 0, so
            ' no widening is done.
            Dim ExtendHeight As Boolean = Not _FirstColumnSpecial

            Dim Indexes As Integer()
            Dim Widths As Integer()
            Dim LeftPadding As Integer = 0
            Dim y As Integer = 0
            Dim ColumnHeadingText As String
            Dim ColumnAlignment As HorizontalAlignment
            Dim w As Integer = 0
            Dim TextPosition As Integer
            Dim TextOffset As Integer
            Dim RenderColumns As Boolean()
            Dim StringDraw As SizeF
            Dim F As Font
            Dim StringBrush As SolidBrush
            Dim DrawBounds As Rectangle

            HeaderHeight = _HeaderHeight

            If _ListView.Columns.Count > 0 Then
                DisplayColumns = GetDisplayColumns()

                x = -_HScrollbar.Value

                ReDim Indexes(DisplayColumns.Length - 1)
                ReDim RenderColumns(DisplayColumns.Length - 1)
                ReDim Widths(DisplayColumns.Length - 1)

                ' The pinned header always sits at x = 0 with its width plus the 4-pixel border
                ' and ignores horizontal scrolling. The other headers start after it and cannot be
                ' drawn left of LeftPadding.
                If _FirstColumnSpecial Then
                    RenderColumns(0) = True
                    Indexes(0) = 0
                    Widths(0) = DisplayColumns(0).Width + 4
                    rendered = 1
                    x = -_HScrollbar.Value + DisplayColumns(0).Width + 4
                    LeftPadding = DisplayColumns(0).Width + 4
                Else
                    rendered = 0
                    x = -_HScrollbar.Value + 4
                    LeftPadding = 4
                End If

                Dim i As Integer
                ' Example without pinning, Width 300, scroll 0, column widths 100, 150 and 200:
                ' the columns get x = 4, 104 and 254. After the adjustments below they are drawn
                ' at 0 (width 104), 103 (width 151) and 253 (width 47).
                For i = rendered To DisplayColumns.Length - 1
                    RenderColumns(i) = False

                    ' A header is drawn only if some part of it lies between 0 and the control's
                    ' width.
                    If x < Me.Width AndAlso x + DisplayColumns(i).Width > 0 Then
                        RenderColumns(i) = True

                        ' A header running past the right edge is cut off at Width.
                        If x + DisplayColumns(i).Width > Me.Width Then
                            'something hangs off the end a bit
                            Indexes(i) = x
                            Widths(i) = Me.Width - x
                        Else
                            ' A header partly scrolled under the pinned column or the left border
                            ' starts at LeftPadding and loses the hidden part of its width.
                            If (x < LeftPadding) Then
                                Indexes(i) = LeftPadding
                                Widths(i) = DisplayColumns(i).Width - (LeftPadding - x)
                            Else
                                ' The last display column is stretched to the control's right edge
                                ' so no bare strip remains after the final header.
                                If i = DisplayColumns.Length - 1 Then
                                    Indexes(i) = x
                                    Widths(i) = Me.Width - x
                                Else
                                    Indexes(i) = x
                                    Widths(i) = DisplayColumns(i).Width
                                End If
                            End If
                        End If

                        ' Every header after the first is shifted 1 pixel left and widened 1
                        ' pixel, so its left outline overlaps the right outline of the header
                        ' before it.
                        If ExtendHeight Then
                            Indexes(i) -= 4
                            Widths(i) += 4
                            ExtendHeight = False
                        Else
                            Indexes(i) -= 1
                            Widths(i) += 1
                        End If

                    End If

                    x += DisplayColumns(i).Width
                Next

                ' The shared _ShadowBrush is replaced on every call, and DrawFirstColumn replaces
                ' it again later in the same paint.
                If _ShadowBrush IsNot Nothing Then _ShadowBrush.Dispose()
                ' Under the "Metallic" colour scheme captions are black with a light shadow; under
                ' any other scheme they are white with a darker, more opaque shadow.
                If VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                    StringBrush = New SolidBrush(Color.Black)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
                Else
                    StringBrush = New SolidBrush(Color.White)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(130, 0, 0, 0))
                End If

                ' Caption font is the list font one unit larger.
                F = New Font(_ListView.Font.FontFamily, _ListView.Font.Size + 1, FontStyle.Regular, _ListView.Font.Unit)

                For i = 0 To DisplayColumns.Length - 1
                    If RenderColumns(i) Then
                        Dim Column As ColumnHeader = DisplayColumns(i)
                        x = Indexes(i)
                        w = Widths(i)
                        DrawBounds = New Rectangle(x, y, w, HeaderHeight)
                        ' An exception from RenderColumnHeader is ignored, so the caption is still
                        ' drawn. For example, a gradient brush over a zero-width or zero-height
                        ' rectangle throws.
                        Try
                            RenderColumnHeader(Canvas, DrawBounds)
                        Catch ex As Exception
                        End Try

                        ColumnHeadingText = Column.Text
                        ColumnAlignment = Column.TextAlign
                        StringDraw = Canvas.MeasureString(ColumnHeadingText, F)

                        Select Case ColumnAlignment
                            Case HorizontalAlignment.Center
                                ' Alignment offsets are computed from the column's full width, not
                                ' from the clipped DrawBounds width. Assigning the Single result
                                ' to an Integer rounds it.
                                TextPosition = ((Column.Width - StringDraw.Width) / 2.0F)
                                Exit Select
                            Case HorizontalAlignment.Left
                                TextPosition = 3
                                Exit Select
                            Case HorizontalAlignment.Right
                                TextPosition = Column.Width - StringDraw.Width - _CellPadding
                                Exit Select
                        End Select

                        TextPosition += DrawBounds.X

                        ' Centres the caption vertically in the header band.
                        TextOffset = CInt((_HeaderHeight - StringDraw.Height) / 2.0F) + DrawBounds.Y

                        ' Clipping 5 pixels short of the right edge keeps long captions from
                        ' running over the header's outline and into the next header.
                        Canvas.Clip = New Region(New Rectangle(DrawBounds.X, DrawBounds.Y, DrawBounds.Width - 5, DrawBounds.Height))
                        ' The shadow is drawn one pixel down and right first, then the caption on
                        ' top of it.
                        Canvas.DrawString(ColumnHeadingText, F, _ShadowBrush, TextPosition + 1, TextOffset + 1)
                        Canvas.DrawString(ColumnHeadingText, F, StringBrush, TextPosition, TextOffset)
                        Canvas.ResetClip()

                    End If
                Next
                StringBrush.Dispose()
                F.Dispose()
            Else
                x = 0
                y = 0
                w = Me.Width
                HeaderHeight = _HeaderHeight

                DrawBounds = New Rectangle(x, y, w, HeaderHeight)
                RenderColumnHeader(Canvas, DrawBounds)
            End If

        End Sub

        ''' <summary>
        ''' Draws all three frame sides 4 pixels wide; many layout calculations in this file
        ''' subtract this 4 from the edges.
        ''' </summary>
        Protected Sub DrawBorder(ByVal Canvas As Graphics)
            Dim DrawBounds As New Rectangle(0, 0, Me.Width, Me.Height)
            DrawBorderSide(Canvas, DrawBounds, 4, BorderToDraw.LeftBorder)
            DrawBorderSide(Canvas, DrawBounds, 4, BorderToDraw.RightBorder)
            DrawBorderSide(Canvas, DrawBounds, 4, BorderToDraw.BottomBorder)
        End Sub

        ''' <summary>
        ''' Whitens the whole area inside the border below the header before the pinned column and
        ''' the rows are drawn on top.
        ''' </summary>
        Protected Sub DrawCellsBackground(ByVal Canvas As Graphics)
            Dim NewDrawBounds As New Rectangle(4, _HeaderHeight, Me.Width - 8, Me.Height - _HeaderHeight - 4)
            Canvas.FillRectangle(System.Drawing.Brushes.White, NewDrawBounds)
        End Sub

        ''' <summary>
        ''' Paints the pinned first column beneath the header: the same translucent gradient as the
        ''' headers, then each item's first sub-item text, scrolled vertically with the rows. Any
        ''' exception ends the method quietly; for example, with no columns the indexing throws, and
        ''' disposing the brushes that were never created is absorbed by the inner Try.
        ''' </summary>
        Protected Sub DrawFirstColumn(ByVal Canvas As Graphics)

            Dim ShadowBrush As SolidBrush = Nothing
            Dim SeparatorBitmap As Bitmap = Nothing
            Dim ColumnHeadingBackgroundBrush As LinearGradientBrush = Nothing
            Dim Font As Font = _ListView.Font

            Dim texty As Integer
            Dim ColumnHeadingText As String
            Dim StringDraw As SizeF
            Dim x, y, w, h As Integer

            Try
                Dim Column As ColumnHeader = GetDisplayColumns()(0)

                ' The local ShadowBrush holds the text colour, and _ShadowBrush holds the
                ' translucent offset shadow, chosen by colour scheme as in DrawColumnHeaders.
                If _ShadowBrush IsNot Nothing Then _ShadowBrush.Dispose()
                If VisualStyles.VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                    ShadowBrush = New SolidBrush(Color.Black)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
                Else
                    ShadowBrush = New SolidBrush(Color.White)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(130, 0, 0, 0))
                End If

                ' The gradient runs horizontally across the pinned column, from x = 3 to 4 plus
                ' the column width. InterpolationColors replaces the black-to-white end colours
                ' with the four caption-based stops.
                Dim GradientStart As New Point(3, Me._HeaderHeight)
                Dim GradientEnd As New Point(4 + Column.Width, Me._HeaderHeight)
                ColumnHeadingBackgroundBrush = New LinearGradientBrush(GradientStart, GradientEnd, Color.Black, System.Drawing.Color.White)

                Dim ColorBlender As New ColorBlend(4)

                ColorBlender.Colors = New Color() {Color.FromArgb(200, SystemColors.ActiveCaption), _
                                                     Color.FromArgb(128, SystemColors.ActiveCaption), _
                                                     SystemColors.GradientActiveCaption, _
                                                     Color.FromArgb(60, SystemColors.GradientInactiveCaption)}
                ColorBlender.Positions = New Single() {0.0F, 0.2F, 0.8F, 1.0F}

                ColumnHeadingBackgroundBrush.InterpolationColors = ColorBlender

                x = 4
                y = Me._HeaderHeight
                w = Column.Width
                h = Me.Height - Me._HeaderHeight - 4

                ' The column stops above the horizontal scroll bar when that bar is shown.
                If _HScrollbar.Visible Then
                    h -= ThemedListView.SCROLL_BAR_WIDTH
                End If

                Dim FirstColumnBounds As New Rectangle(x, y, w, h)
                Canvas.FillRectangle(SystemBrushes.GradientInactiveCaption, FirstColumnBounds)
                Canvas.FillRectangle(ColumnHeadingBackgroundBrush, FirstColumnBounds)

                ' Clipping cuts text _CellPadding short of the column's right edge and hides rows
                ' scrolled above the header.
                Canvas.SetClip(New Rectangle(x, y, w - _CellPadding, h))

                ' Measuring a fixed sample string gives the font's line height, used to centre
                ' text in a row independent of each row's content.
                StringDraw = Canvas.MeasureString("TEXT", Font)

                x += _CellPadding

                texty = (_RowHeight - StringDraw.Height) / 2

                ' Rows start VScrollbar.Value rows above the header, so rows scrolled out are
                ' drawn above the clip and not seen. Example: header 24, row 20 and scroll 3 give
                ' a first y of -36.
                y = _HeaderHeight - (_VScrollbar.Value * _RowHeight)
                Dim i As ThemedListViewItem
                For Each i In _Items

                    ColumnHeadingText = i.SubItems(0).Text

                    Canvas.DrawString(ColumnHeadingText, Font, _ShadowBrush, x + 1, y + 1 + texty)
                    Canvas.DrawString(ColumnHeadingText, Font, ShadowBrush, x, y + texty)

                    If _ListView.GridLines Then
                        ' One separator bitmap the width of the column is created on first use and
                        ' reused for every row in this call.
                        If SeparatorBitmap Is Nothing Then SeparatorBitmap = CreateHorizontalSep(w)
                        Canvas.DrawImage(SeparatorBitmap, New Point(x - _CellPadding, y + _RowHeight))
                    End If

                    y += _RowHeight
                Next

                Canvas.ResetClip()
            Catch ex As Exception
            Finally
                ' Disposal is wrapped in its own Try, because either brush may still be Nothing if
                ' the main block failed early.
                Try
                    'Dispose to avoid memory leaks
                    ShadowBrush.Dispose()
                    ColumnHeadingBackgroundBrush.Dispose()
                Catch ex2 As Exception
                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Draws the rows in two passes over the columns: first it decides which display columns
        ''' intersect the body and their text spans, then it draws each visible row's selection
        ''' frame and cell text. It also records grid points, grid widths and drawn cells for
        ''' DrawGrid and DrawExtras.
        ''' </summary>
        Protected Sub DrawBody(ByVal Canvas As Graphics)

            Dim Indexes As Integer()
            Dim Widths As Integer()
            Dim StartRow As Integer

            Dim TextOffset As Integer
            Dim CellBounds As Rectangle
            Dim x, y, w, h As Integer
            Dim XCoord As Integer = (-_HScrollbar.Value) + 4
            Dim F As Font
            Dim DefaultBrush As SolidBrush

            Dim DrawThisRow As Boolean = False
            Dim GradientBrush As LinearGradientBrush
            Dim ColorBlender As ColorBlend

            Dim TextDraw As SizeF
            Dim BreakSubItems As Integer

            DefaultBrush = New SolidBrush(_ListView.ForeColor)

            Dim DrawThisColumn As Boolean()
            Dim ColumnIndex As Integer

            F = New Font(_ListView.Font, FontStyle.Bold)

            Dim DisplayColumns As ColumnHeader() = GetDisplayColumns()

            ReDim DrawThisColumn(DisplayColumns.Length - 1)
            ReDim Indexes(DisplayColumns.Length - 1)
            ReDim Widths(DisplayColumns.Length - 1)

            _GridPoints.Clear()
            _GridWidths.Clear()
            _SelectionPoints.Clear()
            _DrawnCells.Clear()

            ' The selection colours come from the active caption colour at alpha 200 for the
            ' outline and alpha 125 for the fill.
            Dim SiteBorder As Color = Color.FromArgb(200, SystemColors.ActiveCaption.R, SystemColors.ActiveCaption.G, SystemColors.ActiveCaption.B)
            Dim SiteInterior As Color = Color.FromArgb(125, SiteBorder.R, SiteBorder.G, SiteBorder.B)
            ColorBlender = New ColorBlend(4)
            ' All four stops use the same colour, so the selection fill is uniform even though it
            ' is painted with a gradient brush.
            ColorBlender.Colors = New Color() {SiteInterior, SiteInterior, SiteInterior, SiteInterior}
            ColorBlender.Positions = New Single() {0.0F, 0.15F, 0.85F, 1.0F}

            Dim BorderPen As Pen = New Pen(SiteBorder)

            ' Body clipping area: 1 pixel inside the 4-pixel border and header, minus any visible
            ' scroll bar and the pinned column. For example, Width 300 with only the vertical bar
            ' shown gives a width of 290 minus SCROLL_BAR_WIDTH.
            x = 5
            y = _HeaderHeight + 1
            w = Me.Width - 8 - 2

            h = Me.Height - _HeaderHeight - 4 - 2

            If _VScrollbar.Visible Then
                w -= SCROLL_BAR_WIDTH
            End If

            If _HScrollbar.Visible Then
                h -= SCROLL_BAR_WIDTH
            End If

            If Me._FirstColumnSpecial AndAlso DisplayColumns.Length > 0 Then
                x += DisplayColumns(0).Width
                w -= DisplayColumns(0).Width
            End If

            Dim CellClippingBounds As New Rectangle(x, y, w, h)

            Dim StringDraw As SizeF
            StringDraw = Canvas.MeasureString("TEXT", _ListView.Font)

            TextOffset = (_RowHeight - StringDraw.Height) / 2.0F

            Dim i As Integer

            For i = 0 To DisplayColumns.Length - 1
                DrawThisColumn(i) = False

                ' The pinned column is drawn by DrawFirstColumn, but its width still advances
                ' XCoord so the following columns land after it.
                If i = 0 AndAlso Me._FirstColumnSpecial Then
                    XCoord += DisplayColumns(i).Width
                    Continue For
                End If

                ' A column is drawn only if it overlaps the clipping area horizontally.
                If XCoord < CellClippingBounds.Right AndAlso XCoord + DisplayColumns(i).Width > CellClippingBounds.Left Then

                    DrawThisColumn(i) = True

                    ' The text span is the column inset by _CellPadding on both sides; DrawGrid's
                    ' lines add the padding back.
                    Indexes(i) = XCoord + _CellPadding
                    Widths(i) = DisplayColumns(i).Width - (2 * _CellPadding)

                    ' The last column is widened to reach 4 pixels from the right edge when the
                    ' columns end short of it.
                    If i = DisplayColumns.Length - 1 AndAlso XCoord + DisplayColumns(i).Width < Me.Width - 4 Then
                        Widths(i) = Me.Width - 4 - XCoord - (_CellPadding * 2)  'This makes sure the right edge always has a good outline
                    End If

                End If

                XCoord += DisplayColumns(i).Width
            Next

            ' Same scrolled start as in DrawFirstColumn, so the pinned column and the body rows
            ' line up.
            y = _HeaderHeight - (_VScrollbar.Value * _RowHeight)
            If _VScrollbar.Value > 0 Then
                _VScrollbar.Value = _VScrollbar.Value
            End If

            h = _RowHeight

            Dim Item As ThemedListViewItem

            For Each Item In _Items

                ' A row is skipped while its bottom edge is still above the header. With header
                ' 24, row 20 and scroll 3, rows 0 and 1 are skipped, and row 2 (bottom exactly at
                ' 24) passes but is clipped away.
                DrawThisRow = ((y + _RowHeight) >= _HeaderHeight)

                If DrawThisRow Then
                    ' The first row starting below the control ends the loop, since every later
                    ' row is lower still.
                    If y > Me.Height Then
                        Exit For
                    Else

                        ' The selection frame spans the whole clipping width rather than single
                        ' cells, inset 3 pixels at the top and bottom of the row.
                        If Item.Selected Then
                            Canvas.SetClip(CellClippingBounds)

                            x = CellClippingBounds.X
                            w = CellClippingBounds.Width - 1

                            ' The brush is built per row because its gradient end points depend on
                            ' the row's y.
                            GradientBrush = New LinearGradientBrush(New Point(0, y + 3), New Point(0, y + _RowHeight - 5), SiteBorder, SiteInterior)
                            GradientBrush.InterpolationColors = ColorBlender
                            Canvas.FillRectangle(GradientBrush, New Rectangle(x, y + 3, w, h - 5))
                            GradientBrush.Dispose()

                            ' The outline's four sides are drawn separately at y + 3 and y + h - 3
                            ' around the fill.
                            Canvas.DrawLine(BorderPen, x, y + 3, x, y + h - 3)
                            Canvas.DrawLine(BorderPen, x, y + 3, x + w, y + 3)
                            Canvas.DrawLine(BorderPen, x + w, y + 3, x + w, y + h - 3)
                            Canvas.DrawLine(BorderPen, x + w, y + h - 3, x, y + h - 3)
                        Else
                            DefaultBrush.Color = _ListView.ForeColor
                        End If

                        ' An exception in a cell, such as an item with fewer sub-items than there
                        ' are columns, skips only that cell. Its grid point may already be
                        ' recorded when the text lookup throws.
                        For i = 0 To DisplayColumns.Length - 1
                            Try
                                If DrawThisColumn(i) Then

                                    x = Indexes(i)
                                    w = Widths(i)

                                    CellBounds = New Rectangle(x, y, w, h)
                                    ' Intersecting with the clipping area keeps text out of the
                                    ' border, header, scroll bars and pinned column.
                                    CellBounds.Intersect(CellClippingBounds)

                                    Canvas.SetClip(CellBounds)

                                    ' Each drawn cell records the bottom line of its row across
                                    ' the column's full width (the padded text span plus padding
                                    ' on both sides); DrawGrid draws these as horizontal
                                    ' separators.
                                    _GridPoints.Add(New Point(x - _CellPadding, y + _RowHeight))
                                    _GridWidths.Add(w + (2 * _CellPadding))

                                    ' The last displayed column's grid line is shortened by the
                                    ' scroll bar width, but kept above the 2 pixels that
                                    ' CreateHorizontalSep needs.
                                    If _VScrollbar.Visible AndAlso DisplayColumns(i).DisplayIndex = DisplayColumns.Length - 1 Then
                                        _GridWidths(_GridWidths.Count - 1) = Math.Max(3, _GridWidths(_GridWidths.Count - 1) - _
                                         ThemedListView.SCROLL_BAR_WIDTH)
                                    End If

                                    ' Position follows display order, but the text is looked up by
                                    ' the column's Index, so reordered columns still show the
                                    ' matching sub-item.
                                    Canvas.DrawString(Item.SubItems(DisplayColumns(i).Index).Text, _ListView.Font, DefaultBrush, x + _LeftCellPadding, y + TextOffset)

                                    ' The same clipped CellBounds is stored, so DrawExtras sees
                                    ' exactly the visible part of each cell.
                                    _DrawnCells.Add(CellBounds, Item, DisplayColumns(i).Index)

                                End If

                            Catch ex As Exception
                            End Try
                        Next
                    End If
                End If

                y += _RowHeight

            Next
            Canvas.ResetClip()
            DefaultBrush.Dispose()
            F.Dispose()
            BorderPen.Dispose()

        End Sub

        ''' <summary>
        ''' Overridable hook called after the frame reaches the screen, with the screen Graphics and
        ''' the cells painted in this pass; the base does nothing.
        ''' </summary>
        Protected Overridable Sub DrawExtras(ByVal Canvas As Graphics, ByVal DrawnCells As ThemedListViewDrawnCellCollection)
        End Sub
#End Region

#Region " Grid Drawing "

        ''' <summary>
        ''' Draws the horizontal separators DrawBody recorded, then one vertical separator per
        ''' column boundary reaching down to the lowest recorded row line, all clipped to the body
        ''' area outside the pinned column.
        ''' </summary>
        Protected Sub DrawGrid(ByVal Canvas As Graphics)
            'Just draws a grid over the top to make it look all nice & pretty :)

            Dim dict As New Dictionary(Of Integer, Bitmap)
            Dim y As Integer = 0
            Dim gridHeight As Integer

            Dim gridShadow As Bitmap

            Dim startx, starty As Integer

            startx = 5
            starty = _HeaderHeight + 1

            Dim clipWidth As Integer = Me.Width - 8 - 2
            Dim clipHeight As Integer = Me.Height - _HeaderHeight - 4 - 2

            ' The pinned column draws its own separators in DrawFirstColumn, so the grid's clip
            ' excludes it.
            If _FirstColumnSpecial Then
                startx += Me.GetDisplayColumns()(0).Width
                clipWidth -= Me.GetDisplayColumns()(0).Width
            End If

            Canvas.SetClip(New Rectangle(startx, starty, clipWidth, clipHeight))

            Dim w As Integer

            ' Separator bitmaps are cached by width, so most cells reuse one bitmap; the cached
            ' bitmaps are disposed at the end.
            For i As Integer = 0 To _GridPoints.Count - 1
                w = _GridWidths(i)
                If Not dict.ContainsKey(w) Then dict.Add(w, CreateHorizontalSep(w))
                Canvas.DrawImage(dict(w), _GridPoints(i))

                ' Tracks the lowest row line drawn, which sets how far the vertical separators
                ' reach.
                If _GridPoints(i).Y > y Then
                    y = _GridPoints(i).Y
                End If
            Next

            y -= _HeaderHeight

            ' With no recorded grid points y stays 0 and becomes negative after subtracting the
            ' header height.
            If y < 0 Then Exit Sub      'It hasn't rendered any since y = 0, so we don't need to draw the grid
            ' The vertical separators never reach past the bottom border.
            If y > Me.Height - _HeaderHeight - 4 Then y = Me.Height - _HeaderHeight - 4

            gridShadow = CreateVerticalSep(y)
            starty = _HeaderHeight
            startx = (-_HScrollbar.Value) + 4
            ' Each vertical separator marks a column's left edge, computed from the scrolled start
            ' plus the widths of the earlier display columns.
            For Each Column As ColumnHeader In Me.GetDisplayColumns()
                With Column
                    ' The first display column has no line at its left edge; with pinning, the
                    ' second column is skipped too, because its left edge is the pinned column's
                    ' boundary.
                    If .DisplayIndex <> 0 Then
                        If Not (.DisplayIndex = 1 AndAlso _FirstColumnSpecial) Then
                            Canvas.DrawImage(gridShadow, New Point(startx, starty))
                        End If
                    End If
                    startx += .Width
                End With
            Next

            Canvas.ResetClip()
            For Each Sep As Bitmap In dict.Values
                Sep.Dispose()
            Next
            gridShadow.Dispose()

        End Sub

        ''' <summary>
        ''' Builds a 1-pixel-high separator that fades light, dark, light along its length, with the
        ''' first and last pixels left transparent. SepWidth must be at least 3: at 2 the gradient's
        ''' start and end points coincide.
        ''' </summary>
        Protected Function CreateHorizontalSep(ByVal SepWidth As Integer) As Bitmap

            Dim Separator As New Bitmap(SepWidth, 1)
            Dim GDIPlus As Graphics = Graphics.FromImage(Separator)

            ' The gradient's end points match the filled span, from pixel 1 to SepWidth - 1, so
            ' the dark midpoint falls in the middle of the visible line.
            Dim CellGrad As New LinearGradientBrush(New Point(1, 0), New Point(SepWidth - 1, 0), _GridLight, _GridDark)
            Dim ShadowGrad As New ColorBlend(3)

            ShadowGrad.Colors = New Color() {_GridLight, _GridDark, _GridLight}
            ShadowGrad.Positions = New Single() {0.0F, 0.5F, 1.0F}

            CellGrad.InterpolationColors = ShadowGrad

            GDIPlus.FillRectangle(CellGrad, New Rectangle(1, 0, SepWidth - 2, 1))
            CellGrad.Dispose()
            GDIPlus.Dispose()

            Return Separator

        End Function

        ''' <summary>
        ''' Vertical counterpart of CreateHorizontalSep: 1 pixel wide, fading light, dark, light
        ''' from top to bottom, with the end pixels left transparent.
        ''' </summary>
        Protected Function CreateVerticalSep(ByVal SepHeight As Integer) As Bitmap

            Dim Separator As New Bitmap(1, SepHeight)
            Dim GDIPlus As Graphics = Graphics.FromImage(Separator)

            Dim CellGrad As New LinearGradientBrush(New Point(0, 1), New Point(0, SepHeight - 1), _GridLight, _GridDark)

            Dim ShadowGrad As New ColorBlend(3)

            ShadowGrad.Colors = New Color() {_GridLight, _GridDark, _GridLight}
            ShadowGrad.Positions = New Single() {0.0F, 0.5F, 1.0F}

            CellGrad.InterpolationColors = ShadowGrad

            ' Filling from row 1 for SepHeight - 2 pixels leaves the first and last pixels
            ' transparent.
            GDIPlus.FillRectangle(CellGrad, New Rectangle(0, 1, 1, SepHeight - 2))

            Return Separator

        End Function

#End Region

#Region " Rendering Columns "

        ''' <summary>
        ''' Paints one header cell: an opaque base fill, a translucent vertical caption-colour
        ''' gradient over it, a 1-pixel outline, and a lighter inner line along the top and left.
        ''' </summary>
        Protected Sub RenderColumnHeader(ByVal Canvas As Graphics, ByVal Bounds As Rectangle)
            Dim ColorBlender As New ColorBlend(4)
            ' The stops fade from mostly opaque active caption at the top to nearly transparent at
            ' the bottom, so the GradientInactiveCaption base fill shows through more toward the
            ' bottom.
            ColorBlender.Colors = New Color() {Color.FromArgb(200, SystemColors.ActiveCaption), _
                                                 Color.FromArgb(128, SystemColors.ActiveCaption), _
                                                 SystemColors.GradientActiveCaption, _
                                                 Color.FromArgb(60, SystemColors.GradientInactiveCaption)}
            ColorBlender.Positions = New Single() {0.0F, 0.2F, 0.8F, 1.0F}

            Dim CellGradientBackgroundPath As New GraphicsPath

            CellGradientBackgroundPath.AddRectangle(Bounds)
            ' The white end colours are placeholders; InterpolationColors replaces them with the
            ' four stops above.
            Dim CellGradientBrush As New LinearGradientBrush(Bounds, Color.White, Color.White, LinearGradientMode.Vertical)
            CellGradientBrush.InterpolationColors = ColorBlender

            With Canvas
                .FillRectangle(SystemBrushes.GradientInactiveCaption, Bounds)
                .FillRectangle(CellGradientBrush, Bounds)

                ' The left line runs to Bounds.Bottom, one pixel lower than the other outline
                ' lines, which stop at Bottom - 1.
                .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Left, Bounds.Bottom)

                .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Right - 1, Bounds.Top)
                .DrawLine(SystemPens.ActiveCaption, Bounds.Right - 1, Bounds.Top, Bounds.Right - 1, Bounds.Bottom - 1)
                .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Bottom - 1, Bounds.Right - 1, Bounds.Bottom - 1)

                ' The inner highlight one pixel inside the top and left outline gives a raised
                ' look.
                .DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Left + 1, Bounds.Bottom - 2)
                .DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Right - 2, Bounds.Top + 1)
            End With

            CellGradientBackgroundPath.Dispose()
            CellGradientBrush.Dispose()

        End Sub

#End Region

#Region " Main Positioning and Sizing Functions "

        ' Main Functions

        Protected Sub SetScroll()

            ' Decides which scroll bars are needed and lays them out inside the border. Vertical
            ' units are rows and horizontal units are pixels. Properties are written only when
            ' they differ, because this runs at the start of every paint.
            Dim vcanscroll As Integer = GetScrollableHeight()
            Dim vvisible As Integer = GetVisibleHeight()
            ' Vertical scrolling is needed when there are more items than whole rows fit.
            Dim vneedsscroll As Boolean = vcanscroll > vvisible

            Dim hcanscroll As Integer = GetScrollableWidth()
            Dim hvisible As Integer = GetVisibleWidth()
            Dim hneedsscroll As Boolean = hcanscroll > hvisible

            ' Maximum is the last row index and LargeChange one row less than a page. A scroll
            ' bar's reachable Value is Maximum - LargeChange + 1, so 20 items and 9 visible rows
            ' give Maximum 19, LargeChange 8 and a top row of at most 12.
            If vneedsscroll Then

                ' Determine values
                Dim vmax As Integer = vcanscroll - 1
                Dim vleft As Integer = Me.Width - 4 - SCROLL_BAR_WIDTH
                Dim vtop As Integer = _HeaderHeight
                Dim vheight As Integer = Me.Height - 4 - _HeaderHeight
                ' When both bars show, the vertical bar stops above the horizontal one, leaving
                ' the corner square DrawBottomCorner fills.
                If hneedsscroll Then vheight -= ThemedListView.SCROLL_BAR_WIDTH
                Dim vwidth As Integer = ThemedListView.SCROLL_BAR_WIDTH
                Dim vlargechange As Integer = Math.Max(0, vvisible - 1)

                ' Set values that differ
                If _VScrollbar.Maximum <> vmax Then _VScrollbar.Maximum = vmax
                If _VScrollbar.Left <> vleft Then _VScrollbar.Left = vleft
                If _VScrollbar.Top <> vtop Then _VScrollbar.Top = _HeaderHeight
                If _VScrollbar.Height <> vheight Then _VScrollbar.Height = vheight
                If _VScrollbar.Width <> vwidth Then _VScrollbar.Width = vwidth
                If _VScrollbar.LargeChange <> vlargechange Then _VScrollbar.LargeChange = vlargechange

                ' Set visible
                If _VScrollbar.Visible = False Then _VScrollbar.Visible = True

            Else
                ' Hiding a bar also resets its Value to 0, because the drawing code subtracts the
                ' value even when the bar is hidden.
                If _VScrollbar.Visible Then
                    _VScrollbar.Visible = False
                    _VScrollbar.Value = 0
                End If
            End If

            ' Horizontal Maximum is derived from the total column width, adjusted by the 4-pixel
            ' border and the vertical bar's width, and LargeChange is one full visible width. The
            ' bar spans the body width minus the vertical bar when that bar is shown.
            If hneedsscroll Then

                ' Determine values
                Dim hmax As Integer = hcanscroll - 4 - 1 + ThemedListView.SCROLL_BAR_WIDTH
                Dim hleft As Integer = 4
                Dim htop As Integer = Me.Height - 4 - ThemedListView.SCROLL_BAR_WIDTH
                Dim hheight As Integer = ThemedListView.SCROLL_BAR_WIDTH
                Dim hwidth As Integer = Me.Width - 8
                If vneedsscroll Then hwidth -= ThemedListView.SCROLL_BAR_WIDTH
                Dim hlargechange As Integer = hvisible

                ' Set values that differ
                If _HScrollbar.Maximum <> hmax Then _HScrollbar.Maximum = hmax
                If _HScrollbar.Left <> hleft Then _HScrollbar.Left = hleft
                If _HScrollbar.Top <> htop Then _HScrollbar.Top = htop
                If _HScrollbar.Height <> hheight Then _HScrollbar.Height = hheight
                If _HScrollbar.Width <> hwidth Then _HScrollbar.Width = hwidth
                If _HScrollbar.LargeChange <> hlargechange Then _HScrollbar.LargeChange = hlargechange

                ' Set visible
                If _HScrollbar.Visible = False Then _HScrollbar.Visible = True

            Else
                If _HScrollbar.Visible Then
                    _HScrollbar.Visible = False
                    _HScrollbar.Value = 0
                End If
            End If

        End Sub

        ''' <summary>
        ''' Hit-tests the header band for a column's right edge, within 2 pixels either side,
        ''' counting the 4-pixel border offset, and switches the cursor to VSplit while over one.
        ''' Example without pinning at scroll 0 with widths 100 and 150: edges at 104 and 254, so x
        ''' from 102 to 106 grabs column 0.
        ''' </summary>
        Protected Sub ParseMouseOverColumnHeader(ByVal e As MouseEventArgs)
            'Call only when not in selection mode

            Dim i As Integer
            Dim j As Integer
            Dim cursorxpos As Integer
            Dim primaryColumn As Integer

            'set index's to columns
            Dim Indexes As ColumnHeader() = GetDisplayColumns()

            ' Cleared on every move, so the flag and cursor reflect only the current position.
            _MouseOverColumnHeader = False

            If e.Y <= _HeaderHeight Then

                ' The pinned column's edge is tested without the horizontal scroll offset because
                ' it never scrolls.
                If _FirstColumnSpecial Then

                    cursorxpos = Indexes(0).Width

                    If e.X <= cursorxpos + 4 + 2 AndAlso e.X >= cursorxpos + 4 - 2 Then
                        'mouse is at resize position for primary column
                        _MouseOverColumnHeader = True
                        ' i has not been assigned at this point, so it is still 0 and column 0 is
                        ' recorded as grabbed.
                        _ColumnGrabbed = i
                    Else
                        ' The remaining columns start after the pinned width, shifted by the
                        ' scroll offset, and are searched from index 1.
                        cursorxpos = (-_HScrollbar.Value) + Indexes(0).Width
                        primaryColumn = 1
                    End If
                Else
                    primaryColumn = 0
                    cursorxpos = -_HScrollbar.Value
                End If

                If (_MouseOverColumnHeader = False) Then
                    For i = primaryColumn To Indexes.Length - 1
                        cursorxpos += Indexes(i).Width

                        ' The first matching edge in display order wins; _ColumnGrabbed holds a
                        ' display position, not a ColumnHeader.Index.
                        If e.X <= cursorxpos + 4 + 2 AndAlso e.X >= cursorxpos + 4 - 2 Then
                            'mouse is at the resize position
                            _MouseOverColumnHeader = True
                            _ColumnGrabbed = i
                            Exit For
                        End If
                    Next
                End If

            End If

            If _MouseOverColumnHeader Then
                Me.Cursor = Cursors.VSplit
            Else
                Me.Cursor = Cursors.Default
            End If

        End Sub
        ''' <summary>
        ''' Toggles the selection of the row under the mouse and repaints. Clicks on the header band
        ''' or below the last item change nothing.
        ''' </summary>
        Protected Sub SelectRow(ByVal e As MouseEventArgs)
            Dim topPositionPrimaryColumn As Integer = 0
            Dim bottomPositionPrimaryColumn As Integer = 0
            Dim yPosInPixels As Integer = 0
            Dim mousePointSubRow As Integer = 0
            Dim rowBreakUp As Integer = 0
            Dim startingRowOffset As Integer
            Dim SelectPosition As Integer
            Dim subrowType As Integer
            Dim subrowHeight As Integer
            Dim itemHeight As Integer
            Dim indexcount As Integer = 0
            Dim i As Integer = 0
            Dim Index As Integer = 0
            Dim mainRow As Integer = 0
            Dim rowbreak As Integer
            Dim selectedYCoord As Integer
            Dim SortItem As Integer
            Dim HasPrimaryKey As Boolean = False
            Dim IsMainRow As Boolean = False
            Dim stepback As Integer

            Index = 0
            'Locates the item index consistent with the column layout.
            'Take the y position and minus the start of the header, divide by rowheight and then add it to the scroll bar value
            indexcount = Math.Floor((((e.Y) - _HeaderHeight) / _RowHeight) + _VScrollbar.Value)
            ' Example: header 24, row 20, scroll 3 and e.Y = 65 give 41 / 20 = 2.05, plus 3 is
            ' 5.05, which floors to row 5.
            Index = indexcount

            ' The header test also rules out the negative indexes the formula gives for clicks
            ' above the header line.
            If Index >= _Items.Count OrElse e.Y <= _HeaderHeight Then
                IsMainRow = False
            Else
                IsMainRow = True
            End If

            If IsMainRow Then
                _Items(Index).Selected = Not _Items(Index).Selected
            End If

            ' The control repaints even when no row changed.
            Me.Invalidate()

        End Sub

        ''' <summary>
        ''' Repaints only when the thumb actually moved, since drawing reads the value directly from
        ''' the bar.
        ''' </summary>
        Protected Sub _VScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles _VScrollbar.Scroll
            If e.OldValue <> e.NewValue Then Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Same rule for horizontal scrolling.
        ''' </summary>
        Protected Sub _HScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles _HScrollbar.Scroll
            If e.OldValue <> e.NewValue Then Me.Invalidate()
        End Sub

#End Region

#Region "Events"

        ''' <summary>
        ''' Mouse-move events that repeat the previous position are ignored; otherwise it refreshes
        ''' header-edge detection and, while a header edge is being dragged, updates the drag
        ''' through ParseMouseMovingColumn.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)

            ' Static locals in an instance method keep the last position per control instance
            ' across calls; -1 ensures the first event is always handled.
            Static LastMouseX As Integer = -1
            Static LastMouseY As Integer = -1

            If Not e.X = LastMouseX OrElse Not e.Y = LastMouseY Then

                ' Determine if the mouse is over any column header.
                Me.ParseMouseOverColumnHeader(e)

                If _MouseDownOverColumnHeader Then
                    Me.ParseMouseMovingColumn(e)
                End If

                LastMouseX = e.X
                LastMouseY = e.Y
            End If

        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseUp(e)

            ' Releasing the button ends a column resize drag, clearing both header flags and
            ' restoring the default cursor.
            If _MouseDownOverColumnHeader Then
                'Currently changing a column's width
                _MouseDownOverColumnHeader = False
                _MouseOverColumnHeader = False
                Me.Cursor = Cursors.Default
            End If

        End Sub

#End Region

    End Class


End Namespace
