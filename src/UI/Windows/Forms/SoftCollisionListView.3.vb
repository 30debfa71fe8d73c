' Shows the per-field differences of one row collision as a three-column list (field, local value,
' server value) and lets the user choose, per field, which side to keep. Assigning Collision
' rebuilds the rows and tags each item with its FieldCollision. A mouse click in the second or
' third column sets that field's AcceptServerData flag and invalidates the control. DrawExtras
' then reads the same flag to paint a checked radio and bold text in the chosen cell and an
' unchecked radio in the others.
Namespace UI.Windows.Forms

  <System.ComponentModel.ToolboxItem(False)> _
  Public Class SoftCollisionListView
    Inherits ThemedListView

#Region " Member Variables "

    Private _Collision As Data.RowCollision

#End Region

#Region " Methods "

    Public Sub New()
      MyBase.New()
      ' Reserves the strip at the left of each cell in which DrawExtras centres the radio glyph.
      Me.LeftCellPadding = 20
      With Me.Columns
        .Clear()
        .Add("", 140, HorizontalAlignment.Left)
        .Add("My Value", 140, HorizontalAlignment.Left)
        .Add("Server Value", 140, HorizontalAlignment.Left)
      End With
      Me.GridLines = True
      Me.FirstColumnSpecial = True
      Me.SelectionType = ListViewItemSelectionType.FullRow
    End Sub

    Protected Overloads Overrides Sub DrawExtras(ByVal Canvas As System.Drawing.Graphics, ByVal DrawnCells As ThemedListViewDrawnCellCollection)
      Dim IsReadOnly As Boolean
      Dim RadioGlyphSize As SizeF = RadioButtonRenderer.GetGlyphSize(Canvas, System.Windows.Forms.VisualStyles.RadioButtonState.CheckedNormal)
      ' Centres the glyph in the padding strip; for example, a 13-pixel glyph gives Floor((20 -
      ' 13) / 2) = 3.
      Dim RadioLeft As Integer = CInt(Math.Floor((Me.LeftCellPadding - RadioGlyphSize.Width) / 2))
      Dim RadioTop As Integer = CInt(Math.Floor((Me.RowHeight - RadioGlyphSize.Height) / 2))
      Dim TextTop As Integer
      Dim TextBrush As New SolidBrush(Me.ForeColor)
      Dim TextFont As New Font(Me.Font, FontStyle.Bold)
      ' Only the measured height is used, to centre the bold text vertically in the row.
      Dim StringSize As SizeF = Canvas.MeasureString("TEXT", TextFont)

      TextTop = CInt(Math.Floor((Me.RowHeight - StringSize.Height) / 2))

      Dim DrawnCell As ThemedListViewDrawnCell
      Dim DestX As Integer
      Dim DestY As Integer
      For Each DrawnCell In DrawnCells
        ' The cast relies on every item carrying a FieldCollision tag, as PopulateList sets it.
        ' The chosen cell is column 1 when local data is kept and column 2 when server data is
        ' accepted.
        If DrawnCell.SubItemIndex = 1 AndAlso Not CType(DrawnCell.Item.Tag, Data.FieldCollision).AcceptServerData Then
          IsReadOnly = True
        ElseIf DrawnCell.SubItemIndex = 2 AndAlso CType(DrawnCell.Item.Tag, Data.FieldCollision).AcceptServerData Then
          IsReadOnly = True
        Else
          IsReadOnly = False
        End If

        Canvas.SetClip(DrawnCell.Bounds)

        If IsReadOnly Then
          With DrawnCell.Bounds
            ' Blanks the chosen cell with a one-pixel inset at top and bottom, so grid lines stay
            ' visible, before the bold text is redrawn.
            Canvas.FillRectangle(Brushes.White, New Rectangle(.X, (.Y + 1), .Width, (.Height - 2)))
          End With
          DestX = DrawnCell.Location.X + RadioLeft
          DestY = DrawnCell.Location.Y + RadioTop
          RadioButtonRenderer.DrawRadioButton(Canvas, New Point(DestX, DestY), System.Windows.Forms.VisualStyles.RadioButtonState.CheckedNormal)
          ' Text starts after the padding strip so it doesn't overlap the radio.
          DestX = DrawnCell.Location.X + MyBase.LeftCellPadding
          DestY = DrawnCell.Location.Y + TextTop - 1
          Canvas.DrawString(DrawnCell.Item.SubItems(DrawnCell.SubItemIndex).Text, TextFont, TextBrush, DestX, DestY)
        Else
          DestX = DrawnCell.Location.X + RadioLeft
          DestY = DrawnCell.Location.Y + RadioTop
          RadioButtonRenderer.DrawRadioButton(Canvas, New Point(DestX, DestY), System.Windows.Forms.VisualStyles.RadioButtonState.UncheckedNormal)
        End If
      Next
      TextBrush.Dispose()
      TextFont.Dispose()
    End Sub

    ''' <summary>
    ''' The base handling runs before the click is mapped to a choice.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.OnMouseDown(e)
      Me.SelectItem(e)
    End Sub

    Private Sub SelectItem(ByVal e As System.Windows.Forms.MouseEventArgs)
      Dim Column As ColumnHeader
      Dim CurColumn As Integer = 0
      Dim CurWidth As Integer = 0
      Dim HitColumn As Boolean = False
      Dim HitColumnAllowed As Boolean = False
      Dim HitRow As Integer = 0

      ' Accumulates column widths to find the clicked column; with widths of 140, X = 150 lands in
      ' column 1 because 140 < 150 <= 280.
      For Each Column In Me.Columns
        CurWidth += Column.Width
        If e.X <= CurWidth Then
          HitColumn = (CurColumn = 1 OrElse CurColumn = 2)
          Exit For
        End If
        CurColumn += 1
      Next

      If HitColumn Then
        ' For example, a header of 20, a row height of 18, a scroll value of 3 and Y = 60 give
        ' Floor(40 / 18 + 3) = 5.
        HitRow = CInt(Math.Floor((e.Y - MyBase.HeaderHeight) / MyBase.RowHeight + MyBase.VScrollValue))
        ' Clicks on the header or below the last row change nothing.
        HitColumnAllowed = (HitRow < MyBase.Items.Count AndAlso e.Y > MyBase.HeaderHeight)
      End If

      If HitColumnAllowed Then
        If HitColumn Then
          With CType(MyBase.Items(HitRow).Tag, Data.FieldCollision)
            If CurColumn = 1 Then
              .AcceptServerData = False
            Else
              .AcceptServerData = True
            End If
          End With

          ' Redraw the list to reflect the change
          Me.Invalidate()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Requires _Collision to be set, and discards any previous rows first.
    ''' </summary>
    Private Sub PopulateList()
      Dim Field As Data.FieldCollision
      Dim Item As ThemedListViewItem

      Me.Items.Clear()
      For Each Field In Me._Collision.FieldCollisions
        Item = New ThemedListViewItem(Field.FieldDescription)
        Item.SubItems.Add(Field.LocalValue.ToString)
        Item.SubItems.Add(Field.ServerValue.ToString)
        Item.Tag = Field
        Me.Items.Add(Item)
      Next Field

      Me.SetScroll()
      Me.Invalidate()
    End Sub

#End Region

#Region " Properties "

    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> _
      Public Property Collision() As Data.RowCollision
      Get
        Return Me._Collision
      End Get
      Set(ByVal Value As Data.RowCollision)
        ' Every assignment rebuilds the list from the new collision.
        Me._Collision = Value
        Me.PopulateList()
      End Set
    End Property

#End Region

  End Class

End Namespace
