Namespace UI.Windows.Forms


    ''' <summary>
    ''' A ListViewItem whose Selected setter notifies its owning collection. It refuses selection
    ''' when that collection allows none.
    ''' </summary>
    Public Class ThemedListViewItem
        Inherits System.Windows.Forms.ListViewItem

#Region " Private Member(s) "

        Private _ParentList As ThemedListViewItemCollection

#End Region 'Private Member(s)

#Region " Constructor(s)/Destructor "

        Public Sub New(ByVal Text As String)

            MyBase.New(Text)

        End Sub

#End Region 'Constructor(s)/Destructor

#Region " Public Properties "

        ''' <summary>
        ''' Add on ThemedListViewItemCollection sets this. It stays Nothing while the item has no
        ''' owning collection.
        ''' </summary>
        Friend Property ParentList() As ThemedListViewItemCollection
            Get
                Return _ParentList
            End Get
            Set(ByVal Value As ThemedListViewItemCollection)
                _ParentList = Value
            End Set
        End Property

        ''' <summary>
        ''' This shadows the base property rather than overriding it. The checks run only when the
        ''' item is reached through a ThemedListViewItem reference; code holding a plain
        ''' ListViewItem sets the base property directly.
        ''' </summary>
        Public Shadows Property Selected() As Boolean
            Get
                Return MyBase.Selected
            End Get
            Set(ByVal Value As Boolean)

                ' This parses as (Value = MyBase.Selected) = True. Assigning the current state
                ' returns without raising SelectionChanged.
                If Value = MyBase.Selected = True Then

                    Exit Property

                End If

                'here we want to prevent selection of this item if the parent list container is set
                'to allow for no selection.
                'We DON'T check if the parent list is nothing here because
                'at design-time, this can be the case.  For a more complete coverage of the selection checking,
                'look at this.HandleSelectionChanged method, which handles the last line of defense when selecting
                'an item in the containing list.
                If Not _ParentList Is Nothing Then
                    If _ParentList.SelectionType = ListViewItemSelectionType.None Then
                        Exit Property
                    End If
                End If

                ' This assignment comes before the event below, so handlers that read Selected
                ' see the new value.
                MyBase.Selected = Value

                'since selection state has changed, notify parent list of this
                Raise_SelectionChanged()

            End Set
        End Property

#End Region 'Public Properites

#Region " Events "

        ''' <summary>
        ''' Only the owning collection subscribes to this event. Shadows hides any base member with
        ''' the same name.
        ''' </summary>
        Friend Shadows Event SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

        Private Sub Raise_SelectionChanged()
            RaiseEvent SelectionChanged(Me, New EventArgs)
        End Sub

#End Region 'events

    End Class


    ''' <summary>
    ''' Keeps its own list of themed items and listens to each item's SelectionChanged.
    ''' CollectionChanged is raised on the thread of the sync object.
    ''' </summary>
    Public Class ThemedListViewItemCollection
        Implements IList(Of ThemedListViewItem)

#Region " Private member(s) "

        Private _SyncObject As System.ComponentModel.ISynchronizeInvoke
        Private _InnerList As New List(Of ThemedListViewItem)
        Private _SelectedItems As New List(Of ThemedListViewItem)
        Private _SelectedIndicies As New List(Of Integer)
        Private _SelectionType As ListViewItemSelectionType

#End Region 'Private member(s)

#Region " Constructor(s)/Destructor "

        ''' <summary>
        ''' SyncObject must not be Nothing, because every change notification reads its
        ''' InvokeRequired.
        ''' </summary>
        Friend Sub New(ByVal SyncObject As System.ComponentModel.ISynchronizeInvoke)
            _SyncObject = SyncObject
        End Sub


#End Region 'Constructor(s)/Destructor

#Region " Public Methods "

        Public Sub Add(ByVal Text As String)

            'Add the text to the collection
            Add(New ThemedListViewItem(Text))

        End Sub

        Public Sub Add(ByVal Item As ThemedListViewItem) Implements System.Collections.Generic.ICollection(Of ThemedListViewItem).Add

            'add handlers for new item
            AddHandlers(Item)

            'set parent
            Item.ParentList = Me

            'add item
            _InnerList.Add(Item)

            'notify we have changed
            Raise_CollectionChanged()

        End Sub

        ''' <summary>
        ''' Items keep their array order, and one CollectionChanged covers the whole batch, even for
        ''' an empty array. A Nothing array throws before anything is added.
        ''' </summary>
        Public Sub AddRange(ByVal Items() As ThemedListViewItem)

            AddHandlers(Items)
            For Each Item As ThemedListViewItem In Items
                Item.ParentList = Me
            Next
            _InnerList.AddRange(Items)
            Raise_CollectionChanged()

        End Sub

        Public Function Contains(ByVal Item As ThemedListViewItem) As Boolean Implements System.Collections.Generic.ICollection(Of ThemedListViewItem).Contains
            Return _InnerList.Contains(Item)
        End Function

        Public Function Remove(ByVal Item As ThemedListViewItem) As Boolean Implements System.Collections.Generic.ICollection(Of ThemedListViewItem).Remove

            Dim Removed As Boolean

            ' List.Remove drops only the first occurrence of an item that was added twice.
            Removed = _InnerList.Remove(Item)

            'If the item was successfully removed,
            'notify of collection change and remove
            'change handlers from the removed item
            If Removed = True Then
                ' This runs only when something was removed. A missing item just returns False.
                Raise_CollectionChanged()
                RemoveHandlers(Item)
            End If

            Return Removed

        End Function

        Public Function ToArray() As ThemedListViewItem()

            Return _InnerList.ToArray

        End Function

        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of ThemedListViewItem).Clear

            'remove handlers from any items that we may have
            RemoveAllHandlers()

            'Clear the collection
            _InnerList.Clear()

            'notify of collection change
            Raise_CollectionChanged()

        End Sub

        ''' <summary>
        ''' An index equal to Count appends. A larger or negative index throws before anything is
        ''' raised or attached.
        ''' </summary>
        Public Sub Insert(ByVal Index As Integer, ByVal Item As ThemedListViewItem) Implements System.Collections.Generic.IList(Of ThemedListViewItem).Insert

            'add item
            _InnerList.Insert(Index, Item)

            'notify we have changed
            Raise_CollectionChanged()

            'add handlers for item
            AddHandlers(Item)

            'set parent
            Item.ParentList = Me

        End Sub

        ''' <summary>
        ''' The list is indexed first, so a bad index throws ArgumentOutOfRangeException before any
        ''' handler is detached.
        ''' </summary>
        Public Sub RemoveAt(ByVal Index As Integer) Implements System.Collections.Generic.IList(Of ThemedListViewItem).RemoveAt

            'remove handlers for item
            RemoveHandlers(_InnerList(Index))

            'remove item
            _InnerList.RemoveAt(Index)

            'notify we have changed
            Raise_CollectionChanged()

        End Sub

        Public Sub CopyTo(ByVal Array() As ThemedListViewItem, ByVal ArrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of ThemedListViewItem).CopyTo
            _InnerList.CopyTo(Array, ArrayIndex)
        End Sub

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return _InnerList.GetEnumerator()
        End Function

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ThemedListViewItem) Implements System.Collections.Generic.IEnumerable(Of ThemedListViewItem).GetEnumerator
            Return _InnerList.GetEnumerator
        End Function


        Public Function IndexOf(ByVal Item As ThemedListViewItem) As Integer Implements System.Collections.Generic.IList(Of ThemedListViewItem).IndexOf
            Return _InnerList.IndexOf(Item)
        End Function

        ''' <summary>
        ''' Both parameters are ignored. Listeners simply redraw in insertion order.
        ''' </summary>
        Friend Sub Sort(ByVal ColumnIndex As Integer, ByVal Direction As System.Windows.Forms.SortOrder)

            'notify of collection change
            'dont need to actually sort this collection as we will always display in the order in which items were added.
            Raise_CollectionChanged()

        End Sub

#End Region 'Public Members

#Region " Private Methods "

        Private Sub ChangeSelectionType(ByVal Type As ListViewItemSelectionType)

        End Sub

        ''' <summary>
        ''' Built from each item's Selected flag at call time, not from _SelectedIndicies. If items
        ''' 1 and 3 of five are selected, the result is {1, 3}; with none selected it is an empty
        ''' array.
        ''' </summary>
        Private Function GetSelectedIndicies() As Integer()
            Dim Indicies As New List(Of Integer)

            For i As Integer = 0 To _InnerList.Count - 1
                If _InnerList(i).Selected = True Then
                    Indicies.Add(i)
                End If
            Next

            Return Indicies.ToArray
        End Function

        Private Sub AddHandlers(ByVal Item As ThemedListViewItem)

            AddHandler Item.SelectionChanged, AddressOf HandleSelectionChanged

        End Sub

        Private Sub AddHandlers(ByVal Items() As ThemedListViewItem)

            For Each Item As ThemedListViewItem In Items
                AddHandlers(Item)
            Next

        End Sub

        Private Sub RemoveHandlers(ByVal Item As ThemedListViewItem)

            RemoveHandler Item.SelectionChanged, AddressOf HandleSelectionChanged

        End Sub

        Private Sub RemoveAllHandlers()

            For Each Item As ThemedListViewItem In _InnerList
                RemoveHandlers(Item)
            Next

        End Sub

        Private Sub ClearSelections()

            For Each li As ThemedListViewItem In _InnerList
                li.Selected = False
            Next

        End Sub

        Private Sub SelectItem(ByVal Item As ThemedListViewItem)
            ' The position is recorded at this moment. Later inserts or removals do not update it.
            _SelectedIndicies.Add(_InnerList.IndexOf(Item))
            _SelectedItems.Add(Item)
        End Sub

        Private Sub UnselectItem(ByVal Item As ThemedListViewItem)
            SyncLock _SelectedIndicies
                ' IndexOf gives -1 for an item no longer in the list. Remove takes out only the
                ' first matching entry and does nothing when none matches.
                _SelectedIndicies.Remove(_InnerList.IndexOf(Item))
            End SyncLock
            SyncLock _SelectedItems
                _SelectedItems.Remove(Item)
            End SyncLock
        End Sub

#End Region 'Private methods

#Region " Public Properties "

#Region " Property Get shims "

        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of ThemedListViewItem).IsReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The setter detaches the old item's handlers, attaches the new item's handlers and sets
        ''' its ParentList, without raising CollectionChanged.
        ''' </summary>
        Default Public Property Item(ByVal Index As Integer) As ThemedListViewItem Implements System.Collections.Generic.IList(Of ThemedListViewItem).Item
            Get
                Return _InnerList(Index)
            End Get
            Set(ByVal Value As ThemedListViewItem)
                RemoveHandlers(_InnerList(Index))
                _InnerList(Index) = Value
                AddHandlers(Value)
                Value.ParentList = Me
            End Set
        End Property

        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of ThemedListViewItem).Count
            Get
                Return _InnerList.Count
            End Get
        End Property

#End Region 'Property Get shims

        Public ReadOnly Property SelectedIndices() As Integer()
            Get
                Return GetSelectedIndicies()
            End Get
        End Property

        Friend Property SelectionType() As ListViewItemSelectionType
            Get
                Return _SelectionType
            End Get
            Set(ByVal Value As ListViewItemSelectionType)
                _SelectionType = Value
            End Set
        End Property

#End Region 'Public Properites

#Region " Event Handlers "

        Private Sub HandleSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

            Dim li As ThemedListViewItem

            li = CType(sender, ThemedListViewItem)

            ' Multi keeps no record of selected items. None relies on the item's setter refusing
            ' the change.
            Select Case _SelectionType

                Case ListViewItemSelectionType.None

                    'do nothing as "Selected" property should not have let the control get into this state.

                Case ListViewItemSelectionType.Single

                    '
                    ' Deselect all items EXCEPT the calling sender (item)
                    ' if an item shouldn't be selected if it hasn't been already at this point.
                    '
                    If li.Selected = False Then

                        'item has become unselected, let's remove him from our list of selected items
                        UnselectItem(li)

                    Else

                        'check to see if the item is already part of this collection
                        If _SelectedItems.Contains(li) = True Then
                            'the item already belongs to this list, so no further action is taken.
                            Exit Sub
                        End If

                        'item has become selected, so add him to our list of selected items
                        SelectItem(li)

                    End If


                Case ListViewItemSelectionType.Multi

                    '
                    ' Simply allow the item to become selected.
                    '

                Case ListViewItemSelectionType.DisabledItemsOnly

                    '
                    ' Deselect all items INCLUDING the calling sender (item)
                    ' if the calling item is enabled.
                    '
                    If li.Selected = True Then

                        ' DisabledItemsOnly tracks at most one item. The first one to select is
                        ' recorded; a different sender clears all selections and is recorded
                        ' instead.
                        If _SelectedItems.Count = 0 Then

                            'there are no items currently selected, so go ahead and select this item.
                            SelectItem(li)

                        ElseIf sender IsNot _SelectedItems(0) Then

                            'at this point, we have disabled item imposter trying to select!
                            'deselect all others and select him instead...
                            ClearSelections()

                            ' ClearSelections sets Selected to False on every item. For each item
                            ' currently selected, that re-enters this handler before the call
                            ' returns.
                            SelectItem(li)

                        End If

                    Else

                        'item is being unselected
                        'let's remove him from our list of selected items
                        UnselectItem(li)

                    End If

            End Select

        End Sub

#End Region 'Event Handlers

#Region " Events and Delegates"

        Friend Event CollectionChanged()
        Private Delegate Sub CollectionChanged_Delegate()

        Private Sub Invoke_CollectionChanged()
            RaiseEvent CollectionChanged()
        End Sub

        Private Sub Raise_CollectionChanged()

            ' Invoke blocks the calling thread until the sync object's thread has run the
            ' handlers. Listeners therefore always run on that thread.
            If _SyncObject.InvokeRequired Then

                ' The empty argument array matches the parameterless delegate.
                _SyncObject.Invoke(New CollectionChanged_Delegate(AddressOf Invoke_CollectionChanged), New Object() {})

            Else

                Invoke_CollectionChanged()

            End If

        End Sub

#End Region 'Events and Delegates

    End Class

End Namespace
