Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace UI.Windows.Forms
#Region " TabPageCollection "

  ''' <summary>
  ''' Contains the collection of <see cref="TabPage" /> items displayed within the
  ''' control.
  ''' </summary>
  ''' <remarks>
  ''' TabControls that use extended tab pages will use this collection internally.  The collection 
  ''' wraps the given inner collection that was passed to the SetInnerList method.
  ''' </remarks>
  <Editor("VelmeNex.StrataFrame.Extensibility.TabCollectionEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> _
  Public Class TabPageCollection
    Inherits System.Collections.CollectionBase
    ''' <summary>
    ''' This is the TabControl's own collection. Each change made through MyBase.List is mirrored
    ''' here by the On*Complete overrides, which rely on both lists having the same order and
    ''' indexes.
    ''' </summary>
    Private _InnerList As System.Windows.Forms.TabControl.TabPageCollection
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''   Initializes a new instance of the TabPageCollection class.
    ''' </summary>
    ''' <remarks>
    '''   The InternalCollection is the primary collection that holds the TabPage objects.  Since TabControl manages
    '''   the children automatically, scrolls the items in the collection contained in TabControl, adding and reordering
    '''   items in this collection will be done in both collections.
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Public Sub New(ByVal InternalCollection As System.Windows.Forms.TabControl.TabPageCollection)
      ' Existing pages are not copied, so the base list starts empty until SetInnerList or Add
      ' fills it.
      _InnerList = InternalCollection
    End Sub

    ''' <value>Gets or sets the TabPage in the collection at the specified index.</value>
    Default Public Property Item(ByVal Index As Integer) As TabPage
      Get
        ' Reads the base list, not _InnerList. The two stay in step only through the hooks below.
        Return CType(MyBase.List.Item(Index), TabPage)
      End Get
      Set(ByVal Value As TabPage)
        ' Assigning through List runs OnValidate, where Nothing throws ArgumentNullException. It
        ' then runs OnSetComplete, which replaces the same index in the TabControl.
        MyBase.List.Item(Index) = Value
      End Set
    End Property
    ''' <value>Gets or sets a specific item in the collection.</value>
    Default Public Property Item(ByVal TabName As String) As TabPage
      Get
        Dim ItemFound As TabPage = Nothing
        For Each TmpItem As TabPage In MyBase.List
          If (TmpItem.Name.Equals(TabName, StringComparison.OrdinalIgnoreCase)) Then
            ItemFound = TmpItem
            Exit For
          End If
        Next
        ' Returns Nothing when no page name matches.
        Return ItemFound
      End Get
      Set(ByVal Value As TabPage)
        Dim Index As Integer
        Dim ItemWasFound As Boolean = False
        For Index = 0 To MyBase.List.Count - 1
          If CType(MyBase.List.Item(Index), TabPage).Name.Equals(TabName, StringComparison.OrdinalIgnoreCase) Then
            ItemWasFound = True
            Exit For
          End If
        Next
        ' An unknown name is ignored without error.
        If ItemWasFound Then
          MyBase.List.Item(Index) = Value
        End If
      End Set
    End Property

    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''   Handles the clearing of the collection.
    ''' </summary>
    ''' <remarks>
    ''' All TabPage items in the collection are removed from the primary collection (held within the TabControl).
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Protected Overrides Sub OnClearComplete()
      ' CollectionBase.Clear calls this after the base list is emptied. Any exception from
      ' clearing the TabControl's collection is discarded.
      Try
        _InnerList.Clear()
      Catch ex As Exception
      End Try
    End Sub
    ''' -------------------------------------------------------------------------
    ''' <param name="index">The index of the page added or removed.</param>
    ''' <param name="value">The page added or removed.</param>
    ''' -------------------------------------------------------------------------
    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
      ' Runs only after the base insert succeeded, using the same index in the TabControl's
      ' collection.
      _InnerList.Insert(index, CType(value, TabPage))
    End Sub
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
      ' Removes by position, not by page, so both lists must hold the same page at that index.
      _InnerList.RemoveAt(index)
    End Sub

    Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
      _InnerList.Item(index) = CType(newValue, TabPage)
    End Sub

    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''   Adds a TabPage object to the collection.
    ''' </summary>
    ''' <value>The Page to add to the collection.</value>
    ''' <remarks>
    ''' Adding a TabPage object to the collection will cause the item to also be added to the inner collection held within the TabControl.
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Public Overloads Sub Add(ByVal Item As TabPage)
      ' Must go through List rather than InnerList so OnValidate and OnInsertComplete run and the
      ' page is also added to the TabControl.
      MyBase.List.Add(Item)
    End Sub
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''   Adds a range of TabPage objects to the collection.
    ''' </summary>
    ''' -------------------------------------------------------------------------
    Public Overloads Sub AddRange(ByVal Items As TabPage())
      For Each Page As TabPage In Items
        Me.Add(Page)
      Next
    End Sub
    ''' -------------------------------------------------------------------------
    ''' <summary>Returns a cloned copy of this object.</summary>   
    ''' -------------------------------------------------------------------------
    Public Shadows Function Clone(ByVal Owner As System.Windows.Forms.TabControl) As TabPageCollection
      ' The copy wraps a fresh TabPageCollection for Owner, so each cloned page added below lands
      ' in Owner's tabs.
      Dim targetCollection As New TabPageCollection(New System.Windows.Forms.TabControl.TabPageCollection(Owner))

      ' Iterates the TabControl's collection, not the base list.
      For Each Page As TabPage In Me._InnerList
        targetCollection.Add(Page.Clone)
      Next

      Clone = targetCollection
    End Function
    ''' -------------------------------------------------------------------------
    ''' <summary>Indicates whether the tab page is in the collection.</summary>   
    ''' -------------------------------------------------------------------------
    Public Shadows Function Contains(ByVal Item As TabPage) As Boolean
      Return MyBase.List.Contains(Item)
    End Function
    ''' -------------------------------------------------------------------------
    ''' <summary>Copies the collection to a one-dimensional array starting at 
    ''' a specific index in the aray.</summary>   
    ''' -------------------------------------------------------------------------
    Public Shadows Sub CopyTo(ByVal array As TabPage(), ByVal arrayIndex As Integer)
      ' Copies from the base list. The array must have room from arrayIndex onward.
      MyBase.List.CopyTo(array, arrayIndex)
    End Sub
    ''' -------------------------------------------------------------------------
    ''' <summary>Returns a reference to the values of the collection as an array.</summary>   
    ''' -------------------------------------------------------------------------
    Public Function GetValues() As TabPage()
      Return Me.ToArray
    End Function
    ''' -------------------------------------------------------------------------
    ''' <summary>Returns the index of the specific tab page in the collection.</summary>   
    ''' -------------------------------------------------------------------------
    Public Shadows Function IndexOf(ByVal Item As TabPage) As Integer
      Return MyBase.List.IndexOf(Item)
    End Function
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''   Inserts a TabPage object into the collection at the specified location.
    ''' </summary>   
    ''' <remarks>
    '''   Inserting a TabPage object into the collection will cause the item to also be inserted into the inner collection held within the TabControl.
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Public Shadows Sub Insert(ByVal index As Integer, ByVal value As TabPage)
      List.Insert(index, value)
    End Sub
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''   Removes a TabPage object from the collection.
    ''' </summary>   
    ''' <remarks>
    ''' Removing a TabPage object from the collection will cause the item to also be removed from the inner collection held within the TabControl.
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Public Shadows Sub Remove(ByVal Item As TabPage)
      List.Remove(Item)
    End Sub
    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the inner collection from the given control.
    ''' </summary>
    ''' <param name="TabCollection">The tab collection that contains the inner list.</param>
    ''' <remarks>
    ''' The inner list is the collection kept within the base TabControl itself.  This makes sure the inner
    ''' wrapped collection stays current with the contents held within the base TabControl.
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Public Sub SetInnerList(ByVal TabCollection As System.Windows.Forms.TabControl.TabPageCollection)
      _InnerList = TabCollection
      ' Uses InnerList so no hooks run. Going through List would insert each page back into the
      ' TabControl collection it came from.
      MyBase.InnerList.Clear()
      For Each Page As TabPage In _InnerList
        MyBase.InnerList.Add(Page)
      Next
    End Sub
    ''' -------------------------------------------------------------------------
    ''' <summary>Converts the collection to an array of controls.</summary>   
    ''' -------------------------------------------------------------------------
    Public Overloads Function ToArray() As TabPage()
      Dim TempList As New List(Of TabPage)
      ' Reads the TabControl side, so ToArray and GetValues reflect the TabControl, while the
      ' indexers, IndexOf and Contains reflect the base list.
      For Each Item As TabPage In Me._InnerList
        TempList.Add(Item)
      Next
      Return TempList.ToArray
    End Function
  End Class

#End Region
End Namespace
