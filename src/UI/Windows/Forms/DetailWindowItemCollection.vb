Imports System.ComponentModel

Namespace UI.Windows.Forms
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  '''   Represents a collection of <see cref="DetailWindowItem" /> objects.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  <Editor("VelmeNex.StrataFrame.Extensibility.ThemedDetailWindowCollectionEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))>
  Public Class DetailWindowItemCollection
    Inherits System.Collections.CollectionBase
    ''' <summary>
    ''' Every mutator here works on InnerList, which skips CollectionBase's OnInsert, OnRemove and
    ''' OnSet hooks, so change notification is done by raising CollectionContentsChanged directly.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal Capacity As Integer)
      MyBase.New(Capacity)
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Gets or sets a specific item in the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Default Public Property Item(ByVal Index As Integer) As DetailWindowItem
      Get
        Return CType(Me.InnerList.Item(Index), DetailWindowItem)
      End Get
      Set(ByVal Value As DetailWindowItem)
        RemoveItemHandler(CType(Me.InnerList.Item(Index), DetailWindowItem))
        Me.InnerList.Item(Index) = Value
        AddItemHandler(Value)
        RaiseEvent CollectionContentsChanged()
      End Set
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Gets or sets a specific item in the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Default Public Property Item(ByVal Name As String) As DetailWindowItem
      Get
        Dim ItemFound As DetailWindowItem = Nothing
        For Each TmpItem As DetailWindowItem In Me.InnerList
          ' The match ignores case and the first match wins, so of two items whose names differ
          ' only in case, only the first can be reached by name. An item whose Name is Nothing
          ' throws here.
          If TmpItem.Name.Equals(Name, StringComparison.OrdinalIgnoreCase) Then
            ItemFound = TmpItem
            Exit For
          End If
        Next
        If ItemFound Is Nothing Then
          ' A missing name throws rather than returning Nothing, unlike the panel, progress and
          ' tab collections.
          Throw New IndexOutOfRangeException("The given item [" & Name & "] could not be found within the collection.")
        End If
        Return ItemFound
      End Get
      Set(ByVal Value As DetailWindowItem)
        Dim Index As Integer
        Dim ItemWasFound = False
        ' Exit For leaves Index on the match. When nothing matches, Index ends at Count, so
        ' ItemWasFound decides the outcome, not Index.
        For Index = 0 To Me.InnerList.Count - 1
          If CType(Me.InnerList.Item(Index), DetailWindowItem).Name.Equals(Name, StringComparison.OrdinalIgnoreCase) Then
            ItemWasFound = True
            Exit For
          End If
        Next
        If ItemWasFound Then
          ' The position is kept, and Value is stored even if its own Name differs from the name
          ' used to find the slot.
          RemoveItemHandler(CType(Me.InnerList.Item(Index), DetailWindowItem))
          Me.InnerList.Item(Index) = Value
          AddItemHandler(Value)
          RaiseEvent CollectionContentsChanged()
        Else
          Throw New IndexOutOfRangeException("The given item [" & Name & "] could not be found within the collection.")
        End If
      End Set
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Adds a new event handler to a DetailWindowItem object.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub AddItemHandler(Item As DetailWindowItem)
      ' From here on, the item's ContentsChanged holds a reference to this collection until
      ' RemoveItemHandler runs for it.
      AddHandler Item.ContentsChanged, AddressOf HandleItemContentChanged
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Builds a unique name for an item when it is added to the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function GetUniqueName() As String
      ' The suffix is the count before the item is stored. With 2 items, the next blank-named item
      ' becomes "DetailWindowItem2". If that name is taken, the suffix is raised until it is free.
      Return Tools.Common.GetUniqueName("DetailWindowItem", Me.InnerList.Count, Me.InnerList.Cast(Of DetailWindowItem).Select(Function(Item) Item.Name))
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Event handler that indicates the contents of the collection have changed.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub HandleItemContentChanged()
      ' Turns any item-level change into one collection-level event, so listeners need a single
      ' subscription.
      RaiseEvent CollectionContentsChanged()
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Removes the event handler from a DetailWindowItem object.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub RemoveItemHandler(Item As DetailWindowItem)
      RemoveHandler Item.ContentsChanged, AddressOf HandleItemContentChanged
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Adds a DetailWindowItem object to the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function Add(Item As DetailWindowItem) As Integer
      ' Empty or whitespace names get a generated name. This must come before InnerList.Add so the
      ' name uses the pre-add count. A Nothing Name throws here.
      If Item.Name.Trim.Length = 0 Then
        Item.Name = GetUniqueName()
      End If
      Dim NewIndex As Integer = Me.InnerList.Add(Item)
      AddItemHandler(Item)
      RaiseEvent CollectionContentsChanged()
      Return NewIndex
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Adds a range of <see cref="DetailWindowItem" /> objects to the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub AddRange(Items() As DetailWindowItem)
      ' Items are stored as given, so blank names stay blank, and one event is raised for the
      ' whole batch.
      Me.InnerList.AddRange(Items)
      For Each Item As DetailWindowItem In Items
        AddItemHandler(Item)
      Next
      RaiseEvent CollectionContentsChanged()
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Creates a copy of the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shadows Function Clone() As DetailWindowItemCollection
      Dim targetCollection As New DetailWindowItemCollection
      For Each Item As DetailWindowItem In Me.InnerList
        Dim NewItem As New DetailWindowItem
        ' Copies every public property of a fresh item by reflection, so new properties are
        ' included without changes here. Reference-typed values end up shared by the original and
        ' the copy.
        For Each PropertyItem As System.Reflection.PropertyInfo In NewItem.GetType.GetProperties()
          PropertyItem.SetValue(NewItem, Item.GetType.GetProperty(PropertyItem.Name).GetValue(Item, Nothing), Nothing)
        Next
        ' Going through Add hooks ContentsChanged on the copy and raises the event on the new
        ' collection, not on this one.
        targetCollection.Add(NewItem)
      Next
      Clone = targetCollection
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Indicates whether the DetailWindowItem object is in the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function Contains(Item As DetailWindowItem) As Boolean
      Return Me.InnerList.Contains(Item)
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Returns a reference to all the DetailWindowItem objects as
    '''   an array..
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetValues() As DetailWindowItem()
      Return ToArray()
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Returns the index to a specific DetailWindowItem object.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function IndexOf(Item As DetailWindowItem) As Integer
      Return Me.InnerList.IndexOf(Item)
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Converts the collection to an array..
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function ToArray() As DetailWindowItem()
      Dim TempList As New List(Of DetailWindowItem)
      ' The result is a new array, so changing it does not change the collection.
      For Each Item As DetailWindowItem In Me.List
        TempList.Add(Item)
      Next
      Return TempList.ToArray
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Inserts a DetailWindowItem object into the collection at a specific location.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub Insert(Index As Integer, Value As DetailWindowItem)
      If Value.Name.Trim.Length = 0 Then
        Value.Name = GetUniqueName()
      End If
      Me.InnerList.Insert(Index, Value)
      AddItemHandler(Value)
      RaiseEvent CollectionContentsChanged()
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Removes a DetailWindowItem object from the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub Remove(Item As DetailWindowItem)
      ' Removing an item that is not present leaves the list unchanged, but the event is still
      ' raised.
      Me.InnerList.Remove(Item)
      RemoveItemHandler(Item)
      RaiseEvent CollectionContentsChanged()
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Removes a DetailWindowItem object from a specific location in the collection.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub RemoveAt(Index As Integer)
      Dim RemovedItem As DetailWindowItem = CType(Me.InnerList.Item(Index), DetailWindowItem)
      Me.InnerList.RemoveAt(Index)
      RemoveItemHandler(RemovedItem)
      RaiseEvent CollectionContentsChanged()
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Removes the event handlers from all items before the collection is cleared.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Sub OnClear()
      For Each Item As DetailWindowItem In Me.InnerList
        RemoveItemHandler(Item)
      Next
    End Sub
    Public Event CollectionContentsChanged()
  End Class
End Namespace
