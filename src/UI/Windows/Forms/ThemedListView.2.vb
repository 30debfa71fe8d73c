' Draws a themed list grid by hand on every paint, reading columns, font, fore color and the
' grid-lines flag from an inner ListView and reading rows from its own item collection. OnPaint
' first lays out the scrollbars with SetScroll, then paints the border, headers, cell background,
' optional frozen first column, body and grid into an off-screen bitmap, copies it to the screen
' and passes the recorded cell bounds to the overridable DrawExtras. DrawBody refills the shared
' grid-point, grid-width and drawn-cell lists that DrawGrid and DrawExtras read later in the same
' paint, so DrawBody must run before both. Mouse handlers detect hovering over a column divider,
' resize the grabbed column while the button is held, and otherwise toggle the clicked row's
' selection. Vertical scrolling counts whole rows and horizontal scrolling counts pixels.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles
Imports System.Collections.Generic
Imports VelmeNex.Generic.Math

Imports VelmeNex.StrataFrame.UI

Namespace UI.Windows.Forms
    <ToolboxBitmap(GetType(System.Windows.Forms.ListView)), ToolboxItem(False)> _
    Public Class ThemedListView
        Inherits UserControl

#Region "Private Fields"
        ''' <summary>
        ''' Source of Columns, Font, ForeColor and the GridLines flag; every drawing routine reads
        ''' these from here, and this control paints all of the visible output itself.
        ''' </summary>
        Private WithEvents _ListView As ListView = New ListView()
        ''' <summary>
        ''' Rows drawn by DrawBody and DrawFirstColumn; its Count is the vertical scroll range in
        ''' rows. It is constructed with a reference to this control.
        ''' </summary>
        Private _Items As ThemedListViewItemCollection = New ThemedListViewItemCollection(Me)

        ''' <summary>
        ''' Pixel height of the header band. Body rows start at this y, the vertical scrollbar's top
        ''' is placed here, and clicks at or above it count as header clicks.
        ''' </summary>
        Private _HeaderHeight As Integer = 22
        ''' <summary>
        ''' Pixel height of every row. Row positions in the drawing loops, the visible row count and
        ''' SelectRow's hit test all multiply or divide by it.
        ''' </summary>
        Private _RowHeight As Integer = 30

        ''' <summary>
        ''' Gap between cell text and the column edges: DrawBody narrows each cell by twice this,
        ''' and right-aligned header text sits this far from the column's right edge.
        ''' </summary>
        Private _CellPadding As Integer = 3

        'should use only as many colors as necessary
        Private _ShadowBrush As SolidBrush = New SolidBrush(Color.FromArgb(80, 0, 0, 0))

        ''' <summary>
        ''' Gradient end colors for the grid separators. Both are semi-transparent, so the lines
        ''' tint whatever lies beneath them; each separator fades light, dark, light along its
        ''' length.
        ''' </summary>
        Private _GridLight As Color = Color.FromArgb(100, 255, 255, 255)
        Private _GridDark As Color = Color.FromArgb(65, 0, 0, 0)

        ''' <summary>
        ''' Filled by DrawBody with the top-left of each visible cell's bottom separator, and read
        ''' in DrawGrid. Entry n here pairs with entry n of _GridWidths.
        ''' </summary>
        Private _GridPoints As List(Of Point) = New List(Of Point)()
        ''' <summary>
        ''' Pixel width of the separator for the grid point at the same index; DrawGrid caches one
        ''' separator bitmap per distinct width.
        ''' </summary>
        Private _GridWidths As List(Of Integer) = New List(Of Integer)()
        Private _SelectionPoints As List(Of Point) = New List(Of Point)()

        ''' <summary>
        ''' When True, display column 0 is frozen: DrawFirstColumn draws it at the left with a
        ''' gradient and shadowed text regardless of horizontal scroll, DrawBody skips it, and the
        ''' body's clip starts after it.
        ''' </summary>
        Private _FirstColumnSpecial As Boolean = False

        ''' <summary>
        ''' WithEvents so the Scroll handlers below can repaint. It is added to Controls in the
        ''' constructor and sized, placed and shown or hidden by SetScroll.
        ''' </summary>
        Private WithEvents _VScrollbar As VScrollBar = New VScrollBar()
        Private WithEvents _HScrollbar As HScrollBar = New HScrollBar()

        ''' <summary>
        ''' Extra x offset added to every body cell's text in DrawBody, settable only by derived
        ''' classes.
        ''' </summary>
        Private _LeftCellPadding As Integer = 0

        ''' <summary>
        ''' Cleared and refilled by each DrawBody with the clipped rectangle, item and column index
        ''' of every painted cell, then handed to DrawExtras.
        ''' </summary>
        Private _DrawnCells As ThemedListViewDrawnCellCollection = New ThemedListViewDrawnCellCollection()

        ''' <summary>
        ''' Set by ParseMouseOverColumnHeader when the pointer is within 2 px of a column divider;
        ''' OnMouseDown uses it to choose between resizing and row selection.
        ''' </summary>
        Private _MouseOverColumnHeader As Boolean = False
        ''' <summary>
        ''' True from a mouse-down on a divider until the next mouse-up; while it is set, each mouse
        ''' move resizes _ColumnGrabbed.
        ''' </summary>
        Private _MouseDownOverColumnHeader As Boolean = False
        ''' <summary>
        ''' Display-order index of the column whose right edge is the divider under the pointer.
        ''' </summary>
        Private _ColumnGrabbed As Integer
        ''' <summary>
        ''' Pointer position at the previous resize step; the x difference from it is applied to the
        ''' column width.
        ''' </summary>
        Private _OldMousePoint As Point
#End Region

#Region "Public Properties"
        Public ReadOnly Property Items() As ThemedListViewItemCollection
            Get
                Return _Items
            End Get
        End Property

        ''' <summary>
        ''' Content serialization makes the designer write the inner ListView's column entries
        ''' rather than treat the collection as one value.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Columns() As ListView.ColumnHeaderCollection
            Get
                Return _ListView.Columns
            End Get
        End Property

        ''' <summary>
        ''' Stored on the inner ListView; OnPaint, DrawFirstColumn and DrawBody read it there to
        ''' decide whether separators are drawn.
        ''' </summary>
        Public Property GridLines() As Boolean
            Get
                Return _ListView.GridLines
            End Get
            Set(ByVal value As Boolean)
                _ListView.GridLines = value
            End Set
        End Property

        Public Property FirstColumnSpecial() As Boolean
            Get
                Return _FirstColumnSpecial
            End Get
            Set(ByVal value As Boolean)
                _FirstColumnSpecial = value
            End Set
        End Property

        ''' <summary>
        ''' Callers must keep this positive, because GetVisibleHeight and SelectRow divide by it.
        ''' The setter does not invalidate, so a new height appears at the next paint.
        ''' </summary>
        Public Property RowHeight() As Integer
            Get
                Return _RowHeight
            End Get
            Set(ByVal value As Integer)
                _RowHeight = Value
            End Set
        End Property

        Public Property HeaderHeight() As Integer
            Get
                Return _HeaderHeight
            End Get
            Set(ByVal value As Integer)
                _HeaderHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Delegated to the item collection, which holds the selection rule.
        ''' </summary>
        Public Property SelectionType() As ListViewItemSelectionType
            Get
                Return _Items.SelectionType
            End Get
            Set(ByVal value As ListViewItemSelectionType)
                Items.SelectionType = value
            End Set
        End Property

        Protected Property LeftCellPadding() As Integer
            Get
                Return _LeftCellPadding
            End Get
            Set(ByVal value As Integer)
                _LeftCellPadding = value
            End Set
        End Property

        ''' <summary>
        ''' Row index of the topmost drawn row. Derived classes may set it; as with any WinForms
        ''' ScrollBar, a value outside Minimum..Maximum throws.
        ''' </summary>
        Protected Property VScrollValue() As Integer
            Get
                Return _VScrollbar.Value
            End Get
            Set(ByVal value As Integer)
                _VScrollbar.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Pixel offset by which the scrollable columns are shifted left.
        ''' </summary>
        Protected Property HScrollValue() As Integer
            Get
                Return _HScrollbar.Value
            End Get
            Set(ByVal value As Integer)
                _HScrollbar.Value = value
            End Set
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' The scrollbars become child controls so they receive input and paint themselves; their
        ''' geometry and visibility are set on every paint by SetScroll.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Controls.Add(_VScrollbar)
            Controls.Add(_HScrollbar)
            DoubleBuffered = True
        End Sub
#End Region

#Region "Drawing"
        ''' <summary>
        ''' Left empty because OnPaint copies a full-size bitmap to the client area; erasing first
        ''' would only add flicker.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            'do nothing
        End Sub

        ''' <summary>
        ''' Order matters: SetScroll runs first because the drawing reads scrollbar Visible and
        ''' Value, the white background precedes the frozen column and body, DrawBody precedes
        ''' DrawGrid because it fills the grid lists, and the corner square goes last.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            SyncLock Me
                ' A new control-sized bitmap is composed on each paint and disposed after it is
                ' copied, so partly drawn frames are never shown.
                Dim Buffer As Bitmap = New Bitmap(Width, Height)
                Dim Canvas As Graphics = Graphics.FromImage(Buffer)

                SetScroll()

                DrawBorder(Canvas)
                DrawColumnHeaders(Canvas)
                DrawCellsBackground(Canvas)
                If _FirstColumnSpecial Then
                    DrawFirstColumn(Canvas)
                End If
                DrawBody(Canvas)

                ' With no items DrawBody records no grid points, so the grid is skipped.
                If _ListView.GridLines AndAlso _Items.Count > 0 Then
                    DrawGrid(Canvas)
                End If

                ' The square between the two bars exists only when both are shown; painting it
                ' hides the body pixels left there.
                If _HScrollbar.Visible AndAlso _VScrollbar.Visible
                    DrawBottomCorner(Canvas)
                End If

                e.Graphics.DrawImage(Buffer, New Point(0, 0))
                Canvas.Dispose()
                Buffer.Dispose()

                ' Extras draw straight onto the screen Graphics after the buffer is copied, so
                ' they overlay the finished list.
                DrawExtras(e.Graphics, _DrawnCells)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Sums every column width in pixels to get the horizontal scroll range. Example: widths
        ''' 100, 150 and 80 give 330.
        ''' </summary>
        Protected Function GetScrollableWidth() As Integer
            Dim Width As Integer = 0

            Dim Col As ColumnHeader
            For Each Col In _ListView.Columns
                Width += Col.Width
            Next

            Return Width
        End Function

        ''' <summary>
        ''' Counts rows, not pixels, so SetScroll compares it with GetVisibleHeight's row count.
        ''' </summary>
        Protected Function GetScrollableHeight() As Integer
            Return _Items.Count
        End Function

        ''' <summary>
        ''' Counts the rows that fit under the header and the 4 px bottom border. CInt rounds, so a
        ''' partial row can count. Example: Height 200, header 22 and rows of 30 give 174 / 30 =
        ''' 5.8, so 6. The horizontal scrollbar is subtracted when the columns need it.
        ''' </summary>
        Protected Function GetVisibleHeight() As Integer
            Dim VisibleHeight As Integer = Me.Height - _HeaderHeight - 4
            If GetScrollableWidth() > GetVisibleWidth() Then VisibleHeight -= SCROLL_BAR_WIDTH
            Return CInt(VisibleHeight / _RowHeight)
        End Function

        ''' <summary>
        ''' Client width less the 4 px border on each side; the vertical bar is not subtracted here.
        ''' </summary>
        Protected Function GetVisibleWidth() As Integer
            Return Width - 8
        End Function

        ''' <summary>
        ''' Places each column at its DisplayIndex so drawing follows the user's column order. This
        ''' relies on DisplayIndex values running 0..Count-1 without gaps; with no columns the array
        ''' is empty.
        ''' </summary>
        Protected Function GetDisplayColumns() As ColumnHeader()
            Dim OrderedColumns(_ListView.Columns.Count - 1) As ColumnHeader

            Dim Col As ColumnHeader
            For Each Col In _ListView.Columns
                OrderedColumns(Col.DisplayIndex) = Col
            Next

            Return OrderedColumns
        End Function

        ''' <summary>
        ''' Fills the bar-sized square inside the bottom-right border where the two scrollbars meet.
        ''' </summary>
        Protected Sub DrawBottomCorner(ByVal Canvas As Graphics)
            Dim x As Integer = Me.Width - 4 - SCROLL_BAR_WIDTH
            Dim y As Integer = Me.Height - 4 - SCROLL_BAR_WIDTH
            Dim xwidth As Integer = SCROLL_BAR_WIDTH
            Dim yheight As Integer = SCROLL_BAR_WIDTH

            Dim DrawBounds As New Rectangle(x, y, xwidth, yheight)

            Canvas.FillRectangle(SystemBrushes.Control, DrawBounds)
        End Sub

        ''' <summary>
        ''' Two passes: the first computes a screen x and width for each display column that is at
        ''' least partly visible, and the second paints each header box and its shadowed caption.
        ''' Example, not frozen, scroll 0, width 300, columns 100 and 80: column 0 gets x 4 width
        ''' 100, widened left to x 0 width 104; column 1 is last, so it gets x 104 width 196, then x
        ''' 103 width 197.
        ''' </summary>
        Protected Sub DrawColumnHeaders(ByVal Canvas As Graphics)
            Dim SortedColumns(_ListView.Columns.Count - 1) As ColumnHeader

            Dim i As Integer
            Dim StartX As Integer = 0
            Dim x As Integer
            Dim xPositions() As Integer
            Dim widths() As Integer
            Dim showField() As Boolean
            Dim LeftShift As Boolean
            Dim y As Integer = 0
            Dim w As Integer = 0
            Dim h As Integer = _HeaderHeight
            Dim Brush As SolidBrush
            Dim DrawBounds As Rectangle
            Dim textDimensions As SizeF
            Dim textFont As Font
            Dim TextLeft, TextTop As Integer

            LeftShift = Not _FirstColumnSpecial
            x = 0

            If _ListView.Columns.Count > 0 Then
                SortedColumns = GetDisplayColumns()

                ' StartX is the on-screen x of the current column's left edge after horizontal
                ' scrolling.
                StartX = 0 - _HScrollbar.Value

                ReDim xPositions(SortedColumns.Length - 1)
                ReDim showField(SortedColumns.Length - 1)
                ReDim widths(SortedColumns.Length - 1)

                ' The frozen header sits at x 0 with its width plus the 4 px border and never
                ' scrolls; the scrollable headers start behind it.
                If _FirstColumnSpecial Then
                    showField(0) = True
                    xPositions(0) = 0
                    widths(0) = SortedColumns(0).Width + 4

                    i = 1
                    StartX = 0 - _HScrollbar.Value + SortedColumns(0).Width + 4
                    x = SortedColumns(0).Width + 4
                Else
                    i = 0
                    StartX = 0 - _HScrollbar.Value + 4
                    x = 4
                End If

                For i = i To SortedColumns.Length - 1
                    showField(i) = False

                    ' A column is drawn only if it starts left of the control's right edge and
                    ' ends right of x 0.
                    If StartX < Me.Width AndAlso (StartX + SortedColumns(i).Width) > 0 Then

                        showField(i) = True

                        ' The column runs past the right edge, so its width is cut to end there.
                        If StartX + SortedColumns(i).Width > Me.Width Then

                            xPositions(i) = StartX
                            widths(i) = Me.Width - StartX

                        Else

                            ' The column is partly hidden behind the border or the frozen header,
                            ' so it starts at x and loses the hidden part. Example: x 4, StartX
                            ' -20, width 100 gives x 4 and width 76.
                            If StartX < x Then
                                xPositions(i) = x
                                widths(i) = SortedColumns(i).Width - (x - StartX)
                            Else
                                ' The last column is stretched to the control's right edge so no
                                ' bare strip is left after it.
                                If i = SortedColumns.Length - 1 Then
                                    xPositions(i) = StartX
                                    widths(i) = Me.Width - StartX
                                Else
                                    xPositions(i) = StartX
                                    widths(i) = SortedColumns(i).Width
                                End If
                            End If

                        End If

                        ' The first drawn header is pulled 4 px left over the border inset; every
                        ' later one moves 1 px left so neighbouring outlines overlap into a single
                        ' line.
                        If LeftShift = True Then
                            xPositions(i) -= 4
                            widths(i) += 4
                            LeftShift = False
                        Else
                            xPositions(i) -= 1
                            widths(i) += 1
                        End If
                    End If

                    ' Advanced by the full column width even for hidden columns, so later
                    ' positions stay correct.
                    StartX += SortedColumns(i).Width
                Next

                ' Setup graphics
                _ShadowBrush.Dispose()
                ' Under the Metallic color scheme captions are black with a light shadow;
                ' otherwise they are white with a darker shadow. The shared shadow brush is
                ' disposed and replaced on every call.
                If VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                    Brush = New SolidBrush(Color.Black)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
                Else
                    Brush = New SolidBrush(Color.White)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(130, 0, 0, 0))
                End If

                ' Captions use a font one unit larger than the list font; it is disposed after the
                ' loop.
                textFont = New Font(_ListView.Font.FontFamily, _
                    _ListView.Font.Size + 1, FontStyle.Regular, _
                    _ListView.Font.Unit)

                For i = 0 To SortedColumns.Length - 1
                    If showField(i) = True Then

                        Dim Col2 As ColumnHeader
                        Col2 = SortedColumns(i)

                        x = xPositions(i)
                        w = widths(i)

                        DrawBounds = New Rectangle(x, y, w, h)

                        ' Any exception from RenderColumnHeader is ignored, so the caption is
                        ' still drawn.
                        Try
                            RenderColumnHeader(Canvas, DrawBounds)
                        Catch ex As Exception

                        End Try

                        textDimensions = Canvas.MeasureString(Col2.Text, textFont)

                        ' Alignment is measured against the column's full width and then offset by
                        ' DrawBounds.X. Example, centered: width 100 and text 40 wide give
                        ' TextLeft 30.
                        Select Case Col2.TextAlign
                            Case HorizontalAlignment.Center
                                TextLeft = CInt((Col2.Width - textDimensions.Width) / 2)
                            Case HorizontalAlignment.Left
                                TextLeft = 3
                            Case HorizontalAlignment.Right
                                TextLeft = CInt(Col2.Width - textDimensions.Width - _CellPadding)
                        End Select
                        TextLeft = TextLeft + DrawBounds.X
                        ' Centers the caption vertically within the header band.
                        TextTop = CInt((_HeaderHeight - textDimensions.Height) / 2) + DrawBounds.Y

                        ' The clip stops 5 px short of the right edge so long captions do not run
                        ' over the divider.
                        Canvas.Clip = New Region(New Rectangle(DrawBounds.X, DrawBounds.Y, DrawBounds.Width - 5, DrawBounds.Height))

                        ' The shadow is drawn first, 1 px down and right, and the caption is drawn
                        ' over it.
                        Canvas.DrawString(Col2.Text, textFont, _ShadowBrush, CType(TextLeft + 1, Single), CType(TextTop + 1, Single))
                        Canvas.DrawString(Col2.Text, textFont, Brush, CType(TextLeft, Single), CType(TextTop, Single))

                        Canvas.ResetClip()

                    End If
                Next
                Brush.Dispose()
                textFont.Dispose()
            Else

                ' With no columns, a single header box spans the whole width.
                x = 0
                y = 0
                w = Me.Width
                h = _HeaderHeight
                DrawBounds = New Rectangle(x, y, w, h)

                RenderColumnHeader(Canvas, DrawBounds)

            End If
        End Sub

        ''' <summary>
        ''' Only the left, right and bottom sides are drawn, each 4 px wide; the header band covers
        ''' the top.
        ''' </summary>
        Protected Sub DrawBorder(ByVal Canvas As Graphics)
            ' First we set up the CanvasArea
            Dim rect As New Rectangle(0, 0, Width, Height)

            ' Now we do the actual work
            DrawBorderSide(Canvas, rect, 4, BorderToDraw.Left)
            ' The right strip's inner line stops above the bottom strip; DrawBorderSide handles
            ' that offset.
            DrawBorderSide(Canvas, rect, 4, BorderToDraw.Right)
            DrawBorderSide(Canvas, rect, 4, BorderToDraw.Bottom)
        End Sub

        Protected Sub DrawCellsBackground(ByVal Canvas As Graphics)
            ' White fill inside the border below the header, which also covers the scrollbar areas
            ' before the body is drawn.
            Dim DrawBounds As Rectangle = New Rectangle(4, _HeaderHeight, Me.Width - 8, Me.Height - _HeaderHeight - 4)
            Canvas.FillRectangle(Brushes.White, DrawBounds)
        End Sub

        ''' <summary>
        ''' Paints the frozen column as a full-height gradient strip holding each item's first
        ''' subitem in shadowed text, scrolled vertically but not horizontally. Any exception
        ''' abandons the rest of the strip; the Finally block disposes the brushes inside its own
        ''' Try because either may still be Nothing.
        ''' </summary>
        Protected Sub DrawFirstColumn(ByVal Canvas As Graphics)
            Dim DrawBounds As Rectangle
            Dim item As ThemedListViewItem
            Dim itemHalf As SizeF
            Dim sep As Bitmap = Nothing
            Dim itemCenter As Integer

            Dim Brush As SolidBrush = Nothing
            Dim Gradient As LinearGradientBrush = Nothing
            Dim ColorBlend As ColorBlend
            Dim Col As ColumnHeader

            Dim itemFont As Font
            itemFont = _ListView.Font

            Dim textLeft As Integer
            Dim textTop As Integer
            Dim textWidth As Integer
            Dim textHeight As Integer

            Try
                ' Display column 0 is the frozen one.
                Col = GetDisplayColumns()(0)

                _ShadowBrush.Dispose()
                If VisualStyleInformation.ColorScheme.Equals("Metallic") Then
                    Brush = New SolidBrush(Color.Black)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
                Else
                    Brush = New SolidBrush(Color.White)
                    _ShadowBrush = New SolidBrush(Color.FromArgb(130, 0, 0, 0))
                End If

                ' Horizontal gradient across the column's width; its colors come from the blend
                ' assigned below, not from the two end colors given here.
                Gradient = New LinearGradientBrush(New Point(3, _HeaderHeight), New Point(4 + Col.Width, _HeaderHeight), Color.Black, Color.White)
                ColorBlend = New ColorBlend(4)
                ColorBlend.Colors = New Color() {Color.FromArgb(200, SystemColors.ActiveCaption), _
                    Color.FromArgb(128, SystemColors.ActiveCaption), _
                    SystemColors.GradientActiveCaption, _
                    Color.FromArgb(60, SystemColors.GradientInactiveCaption)}
                ColorBlend.Positions = New Single() {0.0F, 0.2F, 0.8F, 1.0F}
                Gradient.InterpolationColors = ColorBlend

                'semi-set
                textLeft = 4
                textTop = _HeaderHeight
                textWidth = Col.Width
                textHeight = Me.Height - _HeaderHeight - 4
                ' The strip stops above a visible horizontal bar.
                If _HScrollbar.Visible Then textHeight -= SCROLL_BAR_WIDTH
                DrawBounds = New Rectangle(textLeft, textTop, textWidth, textHeight)

                'background
                Canvas.FillRectangle(SystemBrushes.GradientInactiveCaption, DrawBounds)
                Canvas.FillRectangle(Gradient, DrawBounds)

                ' The clip leaves off the last _CellPadding pixels so text does not touch the
                ' body.
                Canvas.SetClip(New Rectangle(textLeft, textTop, textWidth - _CellPadding, textHeight))

                'set helpers
                itemHalf = Canvas.MeasureString("TEXT", itemFont)

                'start draw
                textLeft = 4 + _CellPadding
                ' "TEXT" is measured only to get the line height used to center text in a row.
                itemCenter = CInt((_RowHeight - itemHalf.Height) / 2)
                ' The first item's top is moved up by the scrolled rows. Example: header 22, rows
                ' 30, Value 3 give -68, so the first three rows fall above the clip.
                textTop = _HeaderHeight - (_VScrollbar.Value * _RowHeight)

                ' Every item is drawn; the clip hides those outside the strip.
                For Each item In _Items
                    Canvas.DrawString(item.SubItems(0).Text, itemFont, _ShadowBrush, CType(textLeft + 1, Single), CType(textTop + 1 + itemCenter, Single))
                    Canvas.DrawString(item.SubItems(0).Text, itemFont, Brush, CType(textLeft, Single), CType(textTop + itemCenter, Single))

                    If _ListView.GridLines Then
                        ' One separator bitmap, as wide as the column, is created on the first row
                        ' and reused for the rest.
                        If sep Is Nothing Then
                            sep = CreateHorizontalSep(textWidth)
                        End If

                        ' The separator sits on the row's bottom edge, starting at the strip's
                        ' left edge.
                        Canvas.DrawImage(sep, New Point(textLeft - _CellPadding, textTop + _RowHeight))
                    End If

                    textTop += _RowHeight
                Next

                Canvas.ResetClip()
            Catch ex As Exception

            Finally
                Try
                    Brush.Dispose()
                    Gradient.Dispose()
                Catch ex As Exception

                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Lays out the body's clip and the column positions, then draws each visible row:
        ''' selection box first, then each visible cell's text. As it goes it refills _GridPoints,
        ''' _GridWidths and _DrawnCells for DrawGrid and DrawExtras.
        ''' </summary>
        Protected Sub DrawBody(ByVal Canvas As Graphics)
            Dim ClippingBounds As Rectangle
            Dim TextBounds As Rectangle
            Dim textDimensions As SizeF
            Dim textYLeft As Integer
            Dim drawColumns() As ColumnHeader
            Dim i As Integer
            Dim showField() As Boolean
            Dim xPositions() As Integer
            Dim widths() As Integer
            Dim XPosition As Integer = 0 - _HScrollbar.Value + 4
            Dim Item As ThemedListViewItem
            Dim ForeBrush As SolidBrush = New SolidBrush(DirectCast(_ListView, System.Windows.Forms.ListView).ForeColor)

            drawColumns = GetDisplayColumns()

            ReDim showField(drawColumns.Length - 1)
            ReDim xPositions(drawColumns.Length - 1)
            ReDim widths(drawColumns.Length - 1)

            _GridPoints.Clear()
            _GridWidths.Clear()
            _SelectionPoints.Clear()

            _DrawnCells.Clear()

            Dim SelectionBrush As LinearGradientBrush
            Dim r_start, r_end As Color
            Dim ColorBlend As ColorBlend
            Dim SelectionPen As Pen
            Dim r, g, b As Integer
            Dim x, y, w, h As Integer
            ' Selection colors come from the system ActiveCaption color: alpha 200 for the outline
            ' and 125 for the fill. All four blend stops are r_end, so the fill is one flat color.
            r = SystemColors.ActiveCaption.R
            g = SystemColors.ActiveCaption.G
            b = SystemColors.ActiveCaption.B

            r_start = Color.FromArgb(200, r, g, b)
            r_end = Color.FromArgb(125, r, g, b)

            ColorBlend = New ColorBlend(4)
            ColorBlend.Colors = New Color() {r_end, _
                                             r_end, _
                                             r_end, _
                                             r_end}
            ColorBlend.Positions = New Single() {0.0F, 0.15F, 0.85F, 1.0F}
            SelectionPen = New Pen(r_start)

            ' The clip sits inside the border with a 1 px margin and excludes visible scrollbars
            ' and the frozen column. Example: Width 300, Height 200, header 22 and no bars give 5,
            ' 23, 290 by 172.
            x = 5
            y = _HeaderHeight + 1
            w = Me.Width - 8 - 2
            h = Me.Height - _HeaderHeight - 4 - 2
            If _VScrollbar.Visible Then w -= SCROLL_BAR_WIDTH
            If _HScrollbar.Visible Then h -= SCROLL_BAR_WIDTH
            If _FirstColumnSpecial Then
                x += drawColumns(0).Width
                w -= drawColumns(0).Width
            End If
            ClippingBounds = New Rectangle(x, y, w, h)

            textDimensions = Canvas.MeasureString("TEXT", _ListView.Font)
            textYLeft = CInt((_RowHeight - textDimensions.Height) / 2)

            ' The frozen column only advances XPosition. Other visible columns store x plus
            ' padding and width less twice the padding. Example: XPosition 4, width 100, padding 3
            ' give x 7 and width 94.
            For i = 0 To drawColumns.Length - 1
                showField(i) = False
                If i = 0 AndAlso _FirstColumnSpecial Then
                    XPosition += drawColumns(i).Width
                Else
                    If XPosition < ClippingBounds.Right AndAlso (XPosition + drawColumns(i).Width) > ClippingBounds.Left Then
                        showField(i) = True
                        xPositions(i) = XPosition + _CellPadding
                        widths(i) = drawColumns(i).Width - (2 * _CellPadding)

                        ' A last column that ends short of the right border is widened to reach
                        ' it, matching the header stretch.
                        If (i = drawColumns.Length - 1) AndAlso (XPosition + drawColumns(i).Width < Me.Width - 4) Then
                            widths(i) = Me.Width - 4 - XPosition - (_CellPadding * 2)
                        End If
                    End If

                    XPosition += drawColumns(i).Width
                End If
            Next

            ' Starting y for item 0, moved up by whole scrolled rows.
            y = _HeaderHeight - (_VScrollbar.Value * _RowHeight)

            h = _RowHeight

            For Each Item In _Items

                'Check to see if item is above header - if so don't draw it
                If y + _RowHeight < _HeaderHeight Then
                    y += _RowHeight
                    Continue For
                End If

                'Check to see if item is below bottom border
                If y > Me.Height Then
                    Exit For
                End If

                'Draw selection border
                If Item.Selected = True Then

                    ' The selection box spans the whole clip width, across all columns, and is
                    ' drawn before any cell text.
                    Canvas.SetClip(ClippingBounds)

                    x = ClippingBounds.X
                    w = ClippingBounds.Width - 1

                    ' The fill runs from y+3 to y+h-2 and the outline from y+3 to y+h-3, leaving a
                    ' gap between adjacent selected rows.
                    SelectionBrush = New LinearGradientBrush(New Point(0, y + 3), New Point(0, y + _RowHeight - 5), r_start, r_end)
                    SelectionBrush.InterpolationColors = ColorBlend
                    Canvas.FillRectangle(SelectionBrush, New Rectangle(x, y + 3, w, h - 5))
                    SelectionBrush.Dispose()

                    Canvas.DrawLine(SelectionPen, x, y + 3, x, y + h - 3)
                    Canvas.DrawLine(SelectionPen, x, y + 3, x + w, y + 3)
                    Canvas.DrawLine(SelectionPen, x + w, y + 3, x + w, y + h - 3)
                    Canvas.DrawLine(SelectionPen, x + w, y + h - 3, x, y + h - 3)

                Else
                    ForeBrush.Color = DirectCast(_ListView, System.Windows.Forms.ListView).ForeColor
                End If

                For i = 0 To drawColumns.Length - 1

                    Try
                        If showField(i) = True Then

                            x = xPositions(i)
                            w = widths(i)

                            TextBounds = New Rectangle(x, y, w, h)
                            ' Each cell's rectangle is cut to the body clip, so text and the
                            ' recorded cell never extend over the border, scrollbars or frozen
                            ' column.
                            TextBounds.Intersect(ClippingBounds)

                            Canvas.SetClip(TextBounds)

                            ' The separator point takes back the padding, so grid lines span the
                            ' full column width at the row's bottom edge.
                            _GridPoints.Add(New Point(x - _CellPadding, y + (_RowHeight)))
                            _GridWidths.Add(w + (2 * _CellPadding))

                            ' Shave off the last few pixels of the last column if..
                            ' ..scrollbar is visible AND..
                            ' ..this column is the last column, keeping the line above the 2
                            ' pixels that CreateHorizontalSep needs
                            If (_VScrollbar.Visible AndAlso drawColumns(i).DisplayIndex = drawColumns.Length - 1) Then
                                _GridWidths(_GridWidths.Count - 1) = Math.Max(3, _GridWidths(_GridWidths.Count - 1) - SCROLL_BAR_WIDTH)
                            End If

                            ' SubItems is indexed by the column's creation Index, not its display
                            ' position, so reordering columns moves their data with them.
                            Canvas.DrawString(Item.SubItems(drawColumns(i).Index).Text, _ListView.Font, ForeBrush, CType(x + _LeftCellPadding, Single), CType(y + textYLeft, Single))

                            ' Records the clipped cell for DrawExtras; only cells painted in this
                            ' pass appear in the list.
                            _DrawnCells.Add(TextBounds, Item, drawColumns(i).Index)
                        End If
                    Catch ex As Exception

                        ' item columncount > listview columncount?

                    End Try

                Next

                ' Advances to the next row position whether or not the row drew anything.
                y += _RowHeight
            Next

            Canvas.ResetClip()
            SelectionPen.Dispose()
            ForeBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Hook for derived classes, called at the end of each paint with the screen Graphics and
        ''' the cells painted this time. The base version draws nothing.
        ''' </summary>
        Protected Overridable Sub DrawExtras(ByVal Canvas As Graphics, ByVal DrawnCells As ThemedListViewDrawnCellCollection)
            'Do extra drawing here
        End Sub

        ''' <summary>
        ''' Draws one horizontal separator per recorded grid point, reusing one bitmap per distinct
        ''' width within this call and disposing them all afterwards. It then draws one vertical
        ''' separator per column edge, as tall as the lowest horizontal line.
        ''' </summary>
        Protected Sub DrawGrid(ByVal Canvas As Graphics)
            Dim i As Integer
            Dim col As ColumnHeader
            Dim ColumnWidthCache As New Dictionary(Of Integer, Bitmap)
            Dim VerticalSep As Bitmap
            Dim thisGridWidth As Integer

            Dim LastY As Integer = 0

            Dim x, y, w, h As Integer
            x = 5
            y = _HeaderHeight + 1
            w = Me.Width - 8 - 2
            h = Me.Height - _HeaderHeight - 4 - 2

            If _FirstColumnSpecial Then
                x += GetDisplayColumns()(0).Width
                w -= GetDisplayColumns()(0).Width
            End If

            ' Same clip rectangle as DrawBody, so lines stay inside the body and off the frozen
            ' column.
            Canvas.SetClip(New Rectangle(x, y, w, h))

            For i = 0 To _GridPoints.Count - 1

                thisGridWidth = _GridWidths(i)

                If ColumnWidthCache.ContainsKey(thisGridWidth) = False Then

                    'we need to generate one   
                    ColumnWidthCache.Add(thisGridWidth, CreateHorizontalSep(thisGridWidth))

                End If

                Canvas.DrawImage(ColumnWidthCache(thisGridWidth), _GridPoints(i))

                ' LastY ends at the lowest separator, which sets how far the vertical lines reach.
                If _GridPoints(i).Y > LastY Then
                    LastY = _GridPoints(i).Y
                End If

            Next

            For Each sepBitmap As Bitmap In ColumnWidthCache.Values
                sepBitmap.Dispose()
            Next

            'LastY currently stores the absolute location of the last 
            'horizontal gridline row, not the relative location.
            ' Subtract _HeaderHeight to get the relative Y location of LastY.
            LastY -= _HeaderHeight

            If LastY < 0 Then
                ' Oops.  No grid to draw.
                Exit Sub
            End If

            ' Limits vertical lines to the body height. Example: Height 200 and header 22 give at
            ' most 174.
            If LastY > Me.Height - _HeaderHeight - 4 Then
                LastY = Me.Height - _HeaderHeight - 4
            End If

            VerticalSep = CreateVerticalSep(LastY)

            ' The vertical lines start at the header's bottom edge; x follows the body's scrolled
            ' column positions.
            y = _HeaderHeight
            x = 0 - _HScrollbar.Value + 4

            ' A line is drawn at each column's left edge except display column 0, and, when the
            ' first column is frozen, except display column 1, whose left edge borders the frozen
            ' strip.
            For Each col In GetDisplayColumns()
                If col.DisplayIndex <> 0 Then

                    If col.DisplayIndex <> 1 OrElse _FirstColumnSpecial = False Then
                        Canvas.DrawImage(VerticalSep, New Point(x, y))
                    End If

                End If
                x += col.Width
            Next

            VerticalSep.Dispose()
            Canvas.ResetClip()
        End Sub

        ''' <summary>
        ''' Builds a 1 px tall separator whose first and last pixels stay transparent and whose
        ''' inside fades light, dark, light. SepWidth must be at least 3 so the inner fill has a
        ''' positive width, which is why DrawBody floors the last column's width at 3.
        ''' </summary>
        Protected Function CreateHorizontalSep(ByVal SepWidth As Integer) As Bitmap
            Dim BM As New Bitmap(SepWidth, 1)
            Dim Canvas As Graphics = Graphics.FromImage(BM)
            Dim LinGrad As New LinearGradientBrush( _
                New Point(1, 0), _
                New Point(SepWidth - 1, 0), _
                _GridLight, _GridDark)
            Dim ColorBlend As New ColorBlend(3)

            ColorBlend.Colors = New Color() {_GridLight, _GridDark, _GridLight}
            ColorBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
            LinGrad.InterpolationColors = ColorBlend

            Canvas.FillRectangle( _
                LinGrad, _
                New Rectangle(1, 0, SepWidth - 2, 1))

            LinGrad.Dispose()
            Canvas.Dispose()

            Return BM
        End Function

        ''' <summary>
        ''' Vertical form of CreateHorizontalSep: 1 px wide with the top and bottom pixels
        ''' transparent.
        ''' </summary>
        Protected Function CreateVerticalSep(ByVal SepHeight As Integer) As Bitmap
            Dim BM As New Bitmap(1, SepHeight)
            Dim Canvas As Graphics = Graphics.FromImage(BM)
            Dim LinGrad As New LinearGradientBrush( _
                New Point(0, 1), _
                New Point(0, SepHeight - 1), _
                _GridLight, _GridDark)
            Dim ColorBlend As New ColorBlend(3)

            ColorBlend.Colors = New Color() {_GridLight, _GridDark, _GridLight}
            ColorBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
            LinGrad.InterpolationColors = ColorBlend

            Canvas.FillRectangle( _
                LinGrad, _
                New Rectangle(0, 1, 1, SepHeight - 2))

            LinGrad.Dispose()
            Canvas.Dispose()

            Return BM
        End Function

        ''' <summary>
        ''' Paints one header box: a base fill, then a vertical four-stop gradient of caption
        ''' colors, an ActiveCaption outline, and a lighter inner line along the left and top edges.
        ''' </summary>
        Protected Sub RenderColumnHeader(ByVal Canvas As Graphics, ByVal Bounds As Rectangle)
            Dim gradColors As Color()
            Dim ColorBlend As ColorBlend
            Dim gradBrush As LinearGradientBrush

            With Canvas
                gradColors = New Color() { _
                    Color.FromArgb(200, SystemColors.ActiveCaption), _
                        Color.FromArgb(128, SystemColors.ActiveCaption), _
                        SystemColors.GradientActiveCaption, _
                        Color.FromArgb(60, SystemColors.GradientInactiveCaption)}

                ColorBlend = New ColorBlend(4)
                ColorBlend.Colors = gradColors
                ColorBlend.Positions = New Single() {0.0F, 0.2F, 0.8F, 1.0F}

                Dim path As New GraphicsPath()
                path.AddRectangle(Bounds)

                ' The two White end colors are replaced by the InterpolationColors blend.
                gradBrush = New LinearGradientBrush(Bounds, Color.White, Color.White, LinearGradientMode.Vertical)
                gradBrush.InterpolationColors = ColorBlend

                'background
                .FillRectangle(SystemBrushes.GradientInactiveCaption, Bounds)
                .FillRectangle(gradBrush, Bounds)

                'outside border
                .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Left, Bounds.Bottom)
                .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Top, Bounds.Right - 1, Bounds.Top)
                .DrawLine(SystemPens.ActiveCaption, Bounds.Right - 1, Bounds.Top, Bounds.Right - 1, Bounds.Bottom - 1)
                .DrawLine(SystemPens.ActiveCaption, Bounds.Left, Bounds.Bottom - 1, Bounds.Right - 1, Bounds.Bottom - 1)

                'inside white
                .DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Left + 1, Bounds.Bottom - 2)
                .DrawLine(SystemPens.GradientInactiveCaption, Bounds.Left + 1, Bounds.Top + 1, Bounds.Right - 2, Bounds.Top + 1)

                path.Dispose()
                gradBrush.Dispose()
            End With
        End Sub

        ''' <summary>
        ''' Fills one 4 px border strip with a light-to-dark caption gradient and draws a single
        ''' ActiveCaption line along it. For the bottom side it also adds small corner triangles so
        ''' the bottom strip meets the side strips at an angle.
        ''' </summary>
        Private Sub DrawBorderSide(ByVal Canvas As Graphics, _
                                   ByVal DrawBounds As Rectangle, _
                                   ByVal BorderWidth As Integer, _
                                   ByVal Border As BorderToDraw)

            Dim gPath As New GraphicsPath(FillMode.Winding)
            Dim drawRect As RectangleF
            Dim DrawBrush As LinearGradientBrush = Nothing

            ' Right edge of the bounds, used to place the bottom-right corner triangle.
            Dim lOffset As Integer = DrawBounds.Right
            Dim cLight As Color = SystemColors.GradientInactiveCaption
            Dim cDark As Color = SystemColors.ActiveCaption

            Select Case Border
                Case BorderToDraw.Bottom
                    drawRect = New Rectangle(DrawBounds.Left + BorderWidth, _
                                             DrawBounds.Bottom - BorderWidth, _
                                             DrawBounds.Width - BorderWidth * 2, _
                                             BorderWidth)

                    gPath.AddRectangle(drawRect)
                    gPath.AddLine(New PointF(DrawBounds.Left, DrawBounds.Bottom), _
                                  New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom))
                    gPath.AddLine(New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom), _
                                  New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom - BorderWidth))
                    gPath.AddLine(New PointF(DrawBounds.Left + BorderWidth, DrawBounds.Bottom - BorderWidth), _
                                  New PointF(DrawBounds.Left, DrawBounds.Bottom))
                    gPath.AddLine(New PointF(lOffset - BorderWidth, DrawBounds.Bottom), _
                                  New PointF(lOffset, DrawBounds.Bottom))
                    gPath.AddLine(New PointF(lOffset, DrawBounds.Bottom), _
                                  New PointF(lOffset - BorderWidth, DrawBounds.Bottom - BorderWidth))
                    gPath.AddLine(New PointF(lOffset - BorderWidth, DrawBounds.Bottom - BorderWidth), _
                                  New PointF(lOffset - BorderWidth, DrawBounds.Bottom))

                    DrawBrush = New LinearGradientBrush(drawRect, cLight, cDark, LinearGradientMode.Vertical)

                Case BorderToDraw.Left
                    drawRect = New Rectangle(DrawBounds.Left, _
                                             DrawBounds.Top, _
                                             BorderWidth, _
                                             DrawBounds.Height)

                    gPath.AddRectangle(drawRect)

                    DrawBrush = New LinearGradientBrush(drawRect, cLight, cDark, LinearGradientMode.Horizontal)

                Case BorderToDraw.Right
                    drawRect = New Rectangle(DrawBounds.Right - BorderWidth, _
                                             DrawBounds.Top, _
                                             BorderWidth, _
                                             DrawBounds.Height)

                    gPath.AddRectangle(drawRect)

                    DrawBrush = New LinearGradientBrush(drawRect, cLight, cDark, LinearGradientMode.Horizontal)

            End Select

            ' Only the three listed sides create a brush; any other value draws nothing.
            If DrawBrush IsNot Nothing Then
                Canvas.FillPath(DrawBrush, gPath)

                Select Case Border
                    Case BorderToDraw.Bottom
                        Canvas.DrawLine(SystemPens.ActiveCaption, _
                                        drawRect.Left, drawRect.Top, _
                                        drawRect.Right, drawRect.Top)

                    Case BorderToDraw.Left
                        Canvas.DrawLine(SystemPens.ActiveCaption, _
                                        drawRect.Left, drawRect.Top, _
                                        drawRect.Left, drawRect.Bottom - 1)

                    Case BorderToDraw.Right
                        ' The right side's line stops BorderWidth+1 px above the bottom so it does
                        ' not cross the bottom strip.
                        Canvas.DrawLine(SystemPens.ActiveCaption, _
                                        drawRect.Left, drawRect.Top, _
                                        drawRect.Left, drawRect.Bottom - BorderWidth - 1)

                End Select
                DrawBrush.Dispose()
            End If
            gPath.Dispose()
        End Sub

#End Region

#Region "Scrollbar Logic"

        ''' <summary>
        ''' Vertical units are rows, horizontal units are pixels. The bar's top reachable Value is
        ''' Maximum - LargeChange + 1. For example, 20 items and 6 visible rows give Maximum 19 and
        ''' LargeChange 5, so the top Value is 15. The horizontal bar's need is decided from the
        ''' full visible width, the vertical bar's from the height left above a needed horizontal
        ''' bar. Properties are assigned only when they differ, since this runs on every paint.
        ''' </summary>
        Protected Sub SetScroll()
            Dim ScrollableHeight As Integer = GetScrollableHeight()
            Dim VisibleHeight As Integer = GetVisibleHeight()
            Dim ScrollableWidth As Integer = GetScrollableWidth()
            Dim VisibleWidth As Integer = GetVisibleWidth()
            ' Rows are compared with rows and pixels with pixels.
            Dim NeedVScroll As Boolean = ScrollableHeight > VisibleHeight
            Dim NeedHScroll As Boolean = ScrollableWidth > VisibleWidth

            'Vertical scrollbar location
            Dim newMaximum As Integer
            Dim newLeft As Integer
            Dim newTop As Integer
            Dim newHeight As Integer
            Dim newWidth As Integer
            Dim newLargeChange As Integer

            If NeedVScroll Then

                'Maximum (total # of rows in scrollbar - looks better with -1)
                newMaximum = ScrollableHeight - 1
                If _VScrollbar.Maximum <> newMaximum Then
                    _VScrollbar.Maximum = newMaximum
                End If

                'Left (right side of listview - 4 pixels to "inset" - width of scrollbar)
                newLeft = Width - 4 - SCROLL_BAR_WIDTH
                If _VScrollbar.Left <> newLeft Then
                    _VScrollbar.Left = newLeft
                End If

                'Top (height of header)
                newTop = _HeaderHeight
                If _VScrollbar.Top <> newTop Then
                    _VScrollbar.Top = _HeaderHeight
                End If

                'Height (height of listview - 4 for "inset" - height of header - scrollbar width if horizontal scrollbar needed)
                newHeight = Height - 4 - _HeaderHeight
                If NeedHScroll Then newHeight -= SCROLL_BAR_WIDTH
                If _VScrollbar.Height <> newHeight Then
                    _VScrollbar.Height = newHeight
                End If

                'Width (scrollbar width)
                newWidth = SCROLL_BAR_WIDTH
                If _VScrollbar.Width <> newWidth Then
                    _VScrollbar.Width = newWidth
                End If

                '(Total visible # of rows (-1))
                newLargeChange = VisibleHeight - 1
                If _VScrollbar.LargeChange <> newLargeChange Then
                    _VScrollbar.LargeChange = newLargeChange
                End If

                'Make scrollbar visible
                If _VScrollbar.Visible = False Then
                    _VScrollbar.Visible = True
                End If

            Else
                If _VScrollbar.Visible = True Then
                    _VScrollbar.Visible = False
                    ' Value goes back to 0 when the bar hides because drawing still subtracts
                    ' Value, and the content would otherwise stay scrolled with no way to scroll
                    ' back.
                    _VScrollbar.Value = 0
                End If
            End If

            'Horizontal scrollbar location
            Dim newHMaximum As Integer
            Dim newHLeft As Integer
            Dim newHTop As Integer
            Dim newHHeight As Integer
            Dim newHWidth As Integer
            Dim newHLargeChange As Integer

            If NeedHScroll Then
                'Maximum (width of all columns - 4 "inset" - 1 + scrollbar width)
                newHMaximum = ScrollableWidth - 4 - 1 + SCROLL_BAR_WIDTH
                If _HScrollbar.Maximum <> newHMaximum Then
                    _HScrollbar.Maximum = newHMaximum
                End If

                'left "inset" is 4
                newHLeft = 4
                If _HScrollbar.Left <> newHLeft Then
                    _HScrollbar.Left = newHLeft
                End If

                'top (height of listview - 4 for "inset" and scrollbar height)
                newHTop = Height - 4 - SCROLL_BAR_WIDTH
                If _HScrollbar.Top <> newHTop Then
                    _HScrollbar.Top = newHTop
                End If

                'scrollbar height
                newHHeight = SCROLL_BAR_WIDTH
                If _HScrollbar.Height <> newHHeight Then
                    _HScrollbar.Height = newHHeight
                End If

                'width is listview width - 8 for 4 pixels "inset" on each side
                newHWidth = Width - 8
                If NeedVScroll Then newHWidth -= SCROLL_BAR_WIDTH
                If _HScrollbar.Width <> newHWidth Then
                    _HScrollbar.Width = newHWidth
                End If

                'largechange (visible width)
                newHLargeChange = VisibleWidth
                If _HScrollbar.LargeChange <> newHLargeChange Then
                    _HScrollbar.LargeChange = newHLargeChange
                End If

                'set visibility 
                If _HScrollbar.Visible = False Then
                    _HScrollbar.Visible = True
                End If
            Else
                If _HScrollbar.Visible Then
                    _HScrollbar.Visible = False
                    ' As with the vertical bar, this resets the pixel offset so no columns stay
                    ' shifted off-screen.
                    _HScrollbar.Value = 0
                End If
            End If
        End Sub

#End Region

#Region "Mouse Handlers"

        ''' <summary>
        ''' Hit-tests a 5 px band, from 2 px before to 2 px after, around each column's right edge
        ''' at its running total plus the 4 px border. Example, not frozen, scroll 0, widths 100 and
        ''' 80: dividers at 104 and 184, so X from 102 to 106 grabs column 0. Runs on every mouse
        ''' move and sets the cursor.
        ''' </summary>
        Protected Sub ParseMouseOverColumnHeader(ByVal e As MouseEventArgs)
            Dim i, xLocation As Integer
            Dim displayColumns As ColumnHeader() = GetDisplayColumns()

            _MouseOverColumnHeader = False

            'only care if in header
            If e.Y <= _HeaderHeight Then

                'first column special?
                If _FirstColumnSpecial Then
                    'yes, start from first and add 4 to account for padding
                    xLocation = displayColumns(0).Width

                    ' The frozen column's divider ignores horizontal scroll; i is still 0 here, so
                    ' the frozen column is the one grabbed.
                    If e.X <= xLocation + 4 + 2 AndAlso e.X >= xLocation + 4 - 2 Then
                        _MouseOverColumnHeader = True
                        _ColumnGrabbed = i
                    Else
                        ' The scrollable columns start after the frozen width, shifted by the
                        ' scroll offset.
                        xLocation = 0 - _HScrollbar.Value + displayColumns(0).Width
                        i = 1
                    End If
                Else
                    'no, start from 0
                    i = 0
                    xLocation = 0 - _HScrollbar.Value
                End If

                If _MouseOverColumnHeader = False Then
                    'iterate each column
                    For i = i To displayColumns.Length - 1
                        'add to running total
                        xLocation += displayColumns(i).Width

                        'check here
                        If e.X <= xLocation + 4 + 2 AndAlso e.X >= xLocation + 4 - 2 Then
                            'yes, this column is being moused over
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
        ''' Changes the grabbed column's width by the pointer's x movement since the last step, with
        ''' a minimum of 10 px. Example: width 100, previous X 150, new X 140 give 90.
        ''' </summary>
        Protected Sub ParseMouseMovingColumn(ByVal e As MouseEventArgs)
            Dim Col As ColumnHeader = GetDisplayColumns()(_ColumnGrabbed)
            Dim Diff As Integer = e.X - _OldMousePoint.X
            Dim NewWidth As Integer = Col.Width + Diff
            _OldMousePoint = New Point(e.X, e.Y)

            If NewWidth < 10 Then
                NewWidth = 10
            End If

            Col.Width = NewWidth
            Invalidate()
        End Sub

        ''' <summary>
        ''' Converts the click's y below the header into a row index and adds the scrolled rows.
        ''' Example: header 22, rows 30, Value 2, Y 85 give floor(2.1 + 2) = 4. The hit row's
        ''' selection is toggled; clicks on the header or below the last item select nothing, but
        ''' the control is still repainted.
        ''' </summary>
        Protected Sub SelectRow(ByVal e As MouseEventArgs)
            Dim RowClicked = 0
            RowClicked = CInt(Math.Floor((e.Y - _HeaderHeight) / _RowHeight + _VScrollbar.Value))

            If RowClicked < _Items.Count AndAlso e.Y > _HeaderHeight Then
                _Items(RowClicked).Selected = Not _Items(RowClicked).Selected

            End If

            Invalidate()
        End Sub


        ''' <summary>
        ''' The choice uses the hover state from the last mouse move, so a press only starts a
        ''' resize if the pointer was already over a divider.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)

            If _MouseOverColumnHeader = False Then
                'row selection
                SelectRow(e)
            Else
                'column resizing
                _OldMousePoint = New Point(e.X, e.Y)
                _MouseDownOverColumnHeader = True

            End If
        End Sub

        ''' <summary>
        ''' Repaints only when the position actually changed, because drawing reads Value directly.
        ''' </summary>
        Protected Sub _VScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles _VScrollbar.Scroll
            If e.OldValue <> e.NewValue Then
                Invalidate()
            End If
        End Sub

        Protected Sub _HScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles _HScrollbar.Scroll
            If e.OldValue <> e.NewValue Then
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Static locals keep the last coordinates between calls, so repeated move events at the
        ''' same point do no work. Hover detection runs before the resize step on each real move.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)

            Static LastMouseX As Integer = -1
            Static LastMouseY As Integer = -1

            If e.X <> LastMouseX OrElse e.Y <> LastMouseY Then
                ParseMouseOverColumnHeader(e)

                If _MouseDownOverColumnHeader Then
                    ParseMouseMovingColumn(e)
                End If

                LastMouseX = e.X
                LastMouseY = e.Y
            End If

        End Sub

        ''' <summary>
        ''' Ends a resize and clears the hover flag and cursor; the next mouse move works out the
        ''' hover state again.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseUp(e)

            If _MouseDownOverColumnHeader Then
                _MouseDownOverColumnHeader = False
                _MouseOverColumnHeader = False
                Cursor = Cursors.Default
            End If
        End Sub

#End Region

    End Class
End Namespace
