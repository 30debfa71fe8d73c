' Shows the differing fields of one row collision as three columns, the field description, the
' local value and the server value, and lets the user choose for each field which value wins. Each
' item's Tag holds its FieldCollision. DrawExtras reads that object's AcceptServerData to draw a
' checked radio glyph and bold text in the chosen cell. A click in either value column sets the
' flag and repaints. Assigning Collision rebuilds the items.
Namespace UI.Windows.Forms
<System.ComponentModel.ToolboxItem(False)> _
Partial Public Class SoftCollisionListView
    Inherits ThemedListView

#Region " Declarations "

#End Region

#Region " Constructor "

    Public Sub New()

        ' Reserves 20 pixels at the left of each cell; DrawExtras centers the glyph in this space
        ' and starts the chosen cell's text after it.
        Me.LeftCellPadding = 20
        Me.Columns.Clear()
        Me.Columns.Add("", 140, HorizontalAlignment.Left)
        Me.Columns.Add("My Value", 140, HorizontalAlignment.Left)
        Me.Columns.Add("Server Value", 140, HorizontalAlignment.Left)
        Me.GridLines = True
        Me.FirstColumnSpecial = True
        Me.SelectionType = ListViewItemSelectionType.SingleCellSelect

    End Sub

#End Region

#Region " Draw Extras "

    ''' <summary>
    ''' Draws the radio glyphs over the cells the base class has already drawn, one per drawn cell.
    ''' </summary>
    Protected Overrides Sub DrawExtras(ByVal Canvas As System.Drawing.Graphics, _
                                         ByVal DrawnCells As ThemedListViewDrawnCellCollection)

        Dim Checked As Boolean

        Dim GlyphSize As SizeF = RadioButtonRenderer.GetGlyphSize(Canvas, _
                           VisualStyles.RadioButtonState.CheckedNormal)

        ' Centers the glyph in the padding: a 13-pixel glyph in 20 pixels gives floor(7/2) = 3; a
        ' 17-pixel row gives a top of floor(4/2) = 2.
        Dim GlyphLeft As Integer = CInt(Math.Floor((LeftCellPadding - GlyphSize.Width) / 2))
        Dim GlyphTop As Integer = CInt(Math.Floor((RowHeight - GlyphSize.Height) / 2))
        Dim MyBrush As New SolidBrush(Me.ForeColor)
        Dim MyFont As New Drawing.Font(Me.Font, Drawing.FontStyle.Bold)

        ' Only the height of the measured string is used, to center a line of bold text in the
        ' row.
        Dim TextSize As SizeF = Canvas.MeasureString("TEXT", MyFont)
        ' Despite its name, this is a vertical offset, added to Y below.
        Dim GlyphTextLeft As Integer = CInt(Math.Floor((RowHeight - TextSize.Height) / 2))

        For Each DrawnCell As ThemedListViewDrawnCell In DrawnCells

            ' Column 1 is the chosen cell when the local value is kept (AcceptServerData False);
            ' column 2 is chosen when the server value is kept.
            If DrawnCell.SubItemIndex = 1 Then

                If CType(DrawnCell.Item.Tag, Data.FieldCollision).AcceptServerData = False Then
                    Checked = True
                Else
                    Checked = False
                End If

            ElseIf DrawnCell.SubItemIndex = 2 Then

                If CType(DrawnCell.Item.Tag, Data.FieldCollision).AcceptServerData = True Then
                    Checked = True
                Else
                    Checked = False
                End If
            Else
                Checked = False
            End If

            ' Keeps the fill, glyph and text from spilling into neighboring cells.
            Canvas.SetClip(DrawnCell.Bounds)


            If Checked Then

                ' The white fill leaves one pixel at the top and bottom, so the row grid lines
                ' stay visible.
                Canvas.FillRectangle(System.Drawing.Brushes.White, _
                                     New Rectangle(DrawnCell.Bounds.X, _
                                                    DrawnCell.Bounds.Y + 1, _
                                                    DrawnCell.Bounds.Width, _
                                                    DrawnCell.Bounds.Height - 2))

                Dim X As Integer = DrawnCell.Location.X + GlyphLeft
                Dim Y As Integer = DrawnCell.Location.Y + GlyphTop

                RadioButtonRenderer.DrawRadioButton(Canvas, New Point(X, Y), VisualStyles.RadioButtonState.CheckedNormal)

                X = DrawnCell.Location.X + LeftCellPadding
                Y = DrawnCell.Location.Y + GlyphTextLeft - 1

                Canvas.DrawString(DrawnCell.Item.SubItems(DrawnCell.SubItemIndex).Text, MyFont, MyBrush, X, Y)

            Else

                ' Any drawn cell that is not chosen gets only an unchecked glyph; no text is drawn
                ' here.
                Dim X As Integer = DrawnCell.Location.X + GlyphLeft
                Dim Y As Integer = DrawnCell.Location.Y + GlyphTop

                RadioButtonRenderer.DrawRadioButton(Canvas, New Point(X, Y), VisualStyles.RadioButtonState.UncheckedNormal)

            End If

        Next

        MyFont.Dispose()
        MyBrush.Dispose()

    End Sub

#End Region

#Region " Handle Mouse Down "

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseDown(e)
        SelectItem(e)

    End Sub

#End Region

#Region " Select / Unselect Item "

    ''' <summary>
    ''' Finds the clicked column by summing header widths, then the clicked row, and stores the
    ''' choice on that row's FieldCollision.
    ''' </summary>
    Private Sub SelectItem(ByVal e As MouseEventArgs)

        Dim Index As Integer = 0
        Dim Header As ColumnHeader
        Dim CheckboxColumn As Boolean = False
        Dim TestX As Integer = 0
        Dim SelectedRowIndex As Integer = 0
        Dim RowClicked As Boolean = False

        For Each Header In Me.Columns
            TestX = TestX + Header.Width
            ' With 140-pixel columns, X = 200 passes 140 but not 280, so Index is 1. A click past
            ' the last column leaves CheckboxColumn False.
            If e.X <= TestX Then
                CheckboxColumn = (Index = 1 OrElse Index = 2)
                Exit For
            End If
            Index = Index + 1
        Next

        If CheckboxColumn = True Then

            ' Rows are counted from below the header and offset by the scroll position in rows:
            ' HeaderHeight 20, RowHeight 17, Y 60, VScrollValue 3 gives floor(40/17 + 3) = 5.
            SelectedRowIndex = CInt(Math.Floor(((e.Y - HeaderHeight) / RowHeight) + VScrollValue))

            ' Clicks on the header, or below the last item, change nothing.
            RowClicked = (SelectedRowIndex < Items.Count AndAlso _
                           e.Y > HeaderHeight)

        End If

        If RowClicked Then

            If CheckboxColumn Then

                ' Relies on PopulateList having put a FieldCollision in every item's Tag.
                Dim Collision As Data.FieldCollision = Items.Item(SelectedRowIndex).Tag

                If Index = 1 Then
                    Collision.AcceptServerData = False
                Else
                    Collision.AcceptServerData = True
                End If

                Collision = Nothing
                ' Repaints so DrawExtras moves the checked glyph to the new choice.
                Me.Invalidate()

            End If

        End If

    End Sub

#End Region

#Region " Populate List "

    Private Sub PopulateList()

        ' Each call rebuilds the list, with one item per field collision in collection order.
        Items.Clear()

        Dim NewItem As ThemedListViewItem
        Dim CollisionItem As Data.FieldCollision

        For Each CollisionItem In _Collision.FieldCollisions

            NewItem = New ThemedListViewItem(CollisionItem.FieldDescription)
            NewItem.SubItems.Add(CollisionItem.LocalValue.ToString)
            NewItem.SubItems.Add(CollisionItem.ServerValue.ToString)
            NewItem.Tag = CollisionItem

            Items.Add(NewItem)

        Next

        ' Scrolling is recalculated for the new item count before repainting.
        SetScroll()

        Invalidate()

    End Sub

#End Region

#Region " The Collision "

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Collision() As Data.RowCollision
        Get
            Return _Collision
        End Get
        Set(ByVal Value As Data.RowCollision)
            ' Every assignment rebuilds the list from the new collision's fields.
            _Collision = Value
            PopulateList()
        End Set
    End Property


#End Region

End Class
End Namespace
