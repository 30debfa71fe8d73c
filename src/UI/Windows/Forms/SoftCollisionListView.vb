Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles
Imports System.ComponentModel

Imports System.ComponentModel.Design

Imports VelmeNex.StrataFrame.Data

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Each row's Tag holds its FieldCollision. Column 1 is the local value and column 2 the server
    ''' value; AcceptServerData records which one is kept.
    ''' </summary>
    <System.ComponentModel.ToolboxItem(False)> _
    Public Class SoftCollisionListView
        Inherits ThemedListView

#Region " Fields "

        Private _Collision As RowCollision
#End Region

#Region " Constructor "

        Public Sub New()
            MyBase.New()

            'Initialize
            MyBase.LeftCellPadding = 20
            ' SelectItem and DrawExtras depend on this order: index 0 is the field name, 1 my
            ' value, 2 server value.
            MyBase.Columns.Clear()
            MyBase.Columns.Add("", 140, HorizontalAlignment.Left)
            MyBase.Columns.Add("My Value", 140, HorizontalAlignment.Left)
            MyBase.Columns.Add("Server Value", 140, HorizontalAlignment.Left)
            MyBase.GridLines = True
            MyBase.FirstColumnSpecial = True
            MyBase.SelectionType = ListViewItemSelectionType.FullRow

        End Sub

#End Region

#Region " Overrides "

        Protected Overrides Sub DrawExtras(ByVal Canvas As Drawing.Graphics, ByVal DrawnCells As ThemedListViewDrawnCellCollection)

            'Determine the actual size of the radio check so we can center it
            Dim CheckSize As SizeF
            CheckSize = RadioButtonRenderer.GetGlyphSize(Canvas, _
                RadioButtonState.CheckedNormal)
            ' The radio is centered in the left padding. With padding 20 and a 13-pixel glyph,
            ' CheckX = Floor(7 / 2) = 3.
            Dim CheckX As Integer = Math.Floor((Me.LeftCellPadding - CheckSize.Width) / 2)
            Dim CheckY As Integer = Math.Floor((Me.RowHeight - CheckSize.Height) / 2)
            Dim CheckStandardState As RadioButtonState = RadioButtonState.UncheckedNormal
            Dim CheckSelectedState As RadioButtonState = RadioButtonState.CheckedNormal

            'Get a colored brush we'll need later
            Dim ForecolorBrush As SolidBrush = New SolidBrush(Me.ForeColor)

            'Get the text top offset so we can center the text vertically later
            Dim GenericFont = New Font(Me.Font, FontStyle.Bold)
            ' The height of a bold sample string gives the line height, which is used to center
            ' the text vertically.
            Dim GenericSize As SizeF = Canvas.MeasureString("TEXT", GenericFont)
            Dim TextY As Integer = Math.Floor((Me.RowHeight - GenericSize.Height) / 2)

            'Now iterate through each cell, because we're overriding the drawing of the radio checks
            Dim CurrentCell As ThemedListViewDrawnCell
            Dim IsChosenValue As Boolean
            For Each CurrentCell In DrawnCells

                'See if we have draw for this cell
                '-Skip the first column, since that's the property name
                '-If we're looking at the subitem for this server value and the value is being accepted, then draw
                '-If we're looking at the value for this local value and it isn't being accepted, then draw
                If CurrentCell.SubItemIndex = 1 AndAlso _
                        Not CType(CurrentCell.Item.Tag, FieldCollision).AcceptServerData Then
                    IsChosenValue = True
                ElseIf CurrentCell.SubItemIndex = 2 AndAlso _
                        CType(CurrentCell.Item.Tag, FieldCollision).AcceptServerData Then
                    IsChosenValue = True
                Else
                    IsChosenValue = False
                End If

                'Clip so we don't erase 1 pixel borders we've already drawn
                Canvas.SetClip(CurrentCell.Bounds)

                'Fill in the back
                If IsChosenValue Then
                    ' The fill is inset by one pixel at the top and bottom so the grid lines stay
                    ' visible.
                    Canvas.FillRectangle(Brushes.White, New Rectangle( _
                        CurrentCell.Bounds.X, CurrentCell.Bounds.Y + 1, _
                        CurrentCell.Bounds.Width, CurrentCell.Bounds.Height - 2))
                End If

                'Determine placement of the radio check
                Dim DrawX As Integer = CurrentCell.Location.X + CheckX
                Dim DrawY As Integer = CurrentCell.Location.Y + CheckY

                'Draw the radio check
                If IsChosenValue Then
                    RadioButtonRenderer.DrawRadioButton(Canvas, _
                        New Point(DrawX, DrawY), CheckSelectedState)
                Else
                    RadioButtonRenderer.DrawRadioButton(Canvas, _
                        New Point(DrawX, DrawY), CheckStandardState)
                End If

                'Draw the text
                If IsChosenValue Then
                    DrawX = CurrentCell.Location.X + LeftCellPadding
                    DrawY = CurrentCell.Location.Y + TextY - 1
                    Canvas.DrawString(CurrentCell.Item.SubItems(CurrentCell.SubItemIndex).Text, _
                        GenericFont, ForecolorBrush, DrawX, DrawY)
                End If

            Next

            ForecolorBrush.Dispose()
            GenericFont.Dispose()

        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

            MyBase.OnMouseDown(e)

            SelectItem(e)

        End Sub

        Private Sub SelectItem(ByVal e As MouseEventArgs)

            Dim ColumnIndex As Integer = 0
            Dim ColumnHeader As ColumnHeader
            Dim X As Integer = 0
            Dim ClickedOnResultingColumn As Boolean = False
            Dim ClickedOnResultingItem As Boolean = False
            Dim ItemIndex As Integer = 0

            'Get the mouse position and see if they clicked in a radio check cell
            X = 0
            ' Column edges add up from the control's left edge. With widths of 140, X up to 140 is
            ' column 0, up to 280 is column 1, and up to 420 is column 2. A click beyond the last
            ' edge matches no column.
            For Each ColumnHeader In Me.Columns()
                X += ColumnHeader.Width

                'Does the column match
                If e.X <= X Then
                    If ColumnIndex = 1 OrElse ColumnIndex = 2 Then
                        ClickedOnResultingColumn = True
                    Else
                        ClickedOnResultingColumn = False
                    End If

                    Exit For
                End If

                'Increment
                ColumnIndex += 1
            Next

            'Find the item they clicked
            If ClickedOnResultingColumn Then
                ' For example, with HeaderHeight 20, RowHeight 20, e.Y 65 and VScrollValue 3, the
                ' index is Floor(2.25 + 3) = 5.
                ItemIndex = Math.Floor(((e.Y - HeaderHeight) / RowHeight) + VScrollValue)
                ' A click on the header or below the last row picks nothing.
                If ItemIndex >= Items.Count OrElse e.Y <= HeaderHeight Then
                    ClickedOnResultingItem = False
                Else
                    ClickedOnResultingItem = True
                End If
            End If

            'If we got both hits, then we've got a resulting click
            If ClickedOnResultingColumn AndAlso ClickedOnResultingItem Then

                Dim ThisFieldCollision As FieldCollision = CType(Me.Items(ItemIndex).Tag, FieldCollision)
                ' The choice is written straight into the FieldCollision, so the caller's
                ' collision object holds the result.
                If ColumnIndex = 1 Then
                    ThisFieldCollision.AcceptServerData = False
                Else
                    ThisFieldCollision.AcceptServerData = True
                End If

                'No clip since designer may crash
                Me.Invalidate()
            End If

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' _Collision and each LocalValue and ServerValue must not be Nothing, because their
        ''' members are read directly.
        ''' </summary>
        Private Sub PopulateList()

            'Clear the items
            Me.Items.Clear()

            'Add Fields
            Dim CurrentItem As ThemedListViewItem
            Dim CurrentField As FieldCollision
            For Each CurrentField In Me._Collision.FieldCollisions
                CurrentItem = New ThemedListViewItem(CurrentField.FieldDescription)
                CurrentItem.SubItems.Add(CurrentField.LocalValue.ToString)
                CurrentItem.SubItems.Add(CurrentField.ServerValue.ToString)
                CurrentItem.Tag = CurrentField

                Me.Items.Add(CurrentItem)
            Next

            Me.SetScroll()

            Me.Invalidate()

        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Hidden from the designer and not serialized, so it must be set in code.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Collision() As RowCollision
            Get
                Return _Collision
            End Get
            Set(ByVal Value As RowCollision)

                Me._Collision = Value
                ' Each assignment rebuilds every row from the new collision, and the radio marks
                ' follow its current AcceptServerData values.
                Me.PopulateList()

            End Set
        End Property

#End Region

    End Class

End Namespace
