' Records which list view item and subitem was drawn at which rectangle, and keeps those records
' in an indexed collection. The collection stores them in CollectionBase's InnerList, and only
' code in the same assembly can add or remove them.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms

    ''' <summary>
    ''' All three values are set only by the constructor, so a cell cannot change after it is
    ''' created.
    ''' </summary>
    Public Class ThemedListViewDrawnCell

#Region " Private member(s) "

        Private _Bounds As Rectangle
        Private _Item As ListViewItem
        Private _SubItemIndex As Integer

#End Region 'Private member(s)

#Region " Constructor(s)/Destructor "

        Public Sub New(ByVal Bounds As Rectangle, ByVal Item As ListViewItem, ByVal SubItemIndex As Integer)

            _Bounds = Bounds
            _Item = Item
            _SubItemIndex = SubItemIndex

        End Sub

#End Region 'Constructor(s)/Destructor

#Region " Public Properties "

        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return _Bounds
            End Get
        End Property

        ''' <summary>
        ''' Location, VisibleWidth and VisibleHeight all come from _Bounds; for example, bounds of
        ''' (10, 20, 100, 16) give a location of (10, 20), a width of 100 and a height of 16.
        ''' </summary>
        Public ReadOnly Property Location() As Point
            Get
                Return _Bounds.Location
            End Get
        End Property

        Public ReadOnly Property VisibleWidth() As Integer
            Get
                Return _Bounds.Width
            End Get
        End Property

        Public ReadOnly Property VisibleHeight() As Integer
            Get
                Return _Bounds.Height
            End Get
        End Property

        Public ReadOnly Property Item() As ListViewItem
            Get
                Return _Item
            End Get
        End Property

        Public ReadOnly Property SubItemIndex() As Integer
            Get
                Return _SubItemIndex
            End Get
        End Property

#End Region 'Public Properites

    End Class

    Public Class ThemedListViewDrawnCellCollection
        Inherits System.Collections.CollectionBase

#Region " Public Properties "

        Default Public Property Item(ByVal Index As Integer) As ThemedListViewDrawnCell
            Get
                ' The getter casts the stored entry, so it throws if a non-cell object was ever
                ' stored in the list.
                Return CType(InnerList.Item(Index), ThemedListViewDrawnCell)
            End Get
            Set(ByVal Value As ThemedListViewDrawnCell)
                InnerList.Item(Index) = Value
            End Set
        End Property

#End Region 'Public Properites

#Region " Public Methods "

        Friend Function Add(ByVal Item As ThemedListViewDrawnCell) As Integer

            ' Returns the zero-based index at which the cell was stored.
            Return InnerList.Add(Item)

        End Function

        Friend Function Add(ByVal Bounds As Rectangle, ByVal Item As ListViewItem, ByVal SubItemIndex As Integer) As Integer

            Dim NewCell As New ThemedListViewDrawnCell(Bounds, Item, SubItemIndex)

            Return InnerList.Add(NewCell)

        End Function

        Friend Sub Remove(ByVal Item As ThemedListViewDrawnCell)

            ' Matches by reference, because the cell type does not override Equals; if the cell is
            ' not in the list, nothing happens.
            InnerList.Remove(Item)

        End Sub

#End Region 'Public Methods

    End Class

End Namespace
