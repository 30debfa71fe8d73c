' Describes one step shown by a progress indicator control: a key used to find it, a title, a
' description, how it is drawn, and a run-time status. Designer attributes group the editable
' settings in one property-grid category and keep Status out of the grid and out of generated
' code. The companion collection stores items in order and finds them by position or by a
' case-insensitive Key. Key lookups return Nothing when no item matches, and key assignments then
' do nothing.
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace UI.Windows.Forms
#Region " ProgressIndicatorItem "
  Public Class ProgressIndicatorItem
    ''' <summary>
    ''' A shared category name makes Key, Title, Description and ItemType appear together in the
    ''' property grid.
    ''' </summary>
    Private Const PI_SETTINGS As String = "StrataFrame: Item Settings"
    Private _Key As String = ""
    Private _Title As String = ""
    ''' <summary>
    ''' Unlike Key and Title, this has no initializer, so Description is Nothing until it is set.
    ''' </summary>
    Private _Description As String
    Private _ItemType As ProgressIndicatorItemType = ProgressIndicatorItemType.AutoDetermine
    ''' <summary>
    ''' Every new item starts as Pending. Since Status is hidden and not serialized, any other
    ''' status exists only at run time.
    ''' </summary>
    Private _Status As ProgressIndicatorItemStatus = ProgressIndicatorItemStatus.Pending

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Status() As ProgressIndicatorItemStatus
      Get
        Return _Status
      End Get
      Set(ByVal Value As ProgressIndicatorItemStatus)
        _Status = Value
      End Set
    End Property
    <Category(PI_SETTINGS), Description("Determines how the item will be drawn within the control.")>
    Public Property ItemType() As ProgressIndicatorItemType
      Get
        Return _ItemType
      End Get
      Set(ByVal Value As ProgressIndicatorItemType)
        _ItemType = Value
      End Set
    End Property
    <Category(PI_SETTINGS), Description("A unique identifier for the progress indicator item.  This value may be used when setting the current progress specific to an item.")>
    Public Property Key() As String
      Get
        Return _Key
      End Get
      Set(ByVal Value As String)
        _Key = Value
      End Set
    End Property
    <Category(PI_SETTINGS), Description("The text that will be displayed as the title for the item.")>
    Public Property Title() As String
      Get
        Return _Title
      End Get
      Set(ByVal Value As String)
        _Title = Value
      End Set
    End Property
    <Category(PI_SETTINGS), Description("A detailed description that can be displayed for a detailed explanation of the progress indicator item.")>
    Public Property Description() As String
      Get
        Return _Description
      End Get
      Set(ByVal Value As String)
        _Description = Value
      End Set
    End Property
    ''' <summary>
    ''' The designer finds this through the ShouldSerialize naming pattern, so ItemType is written
    ''' to generated code only when it differs from AutoDetermine.
    ''' </summary>
    Private Function ShouldSerializeItemType() As Boolean
      Return (_ItemType <> ProgressIndicatorItemType.AutoDetermine)
    End Function

    ''' <summary>
    ''' The Reset naming pattern pairs this with ShouldSerializeItemType, so the property grid's
    ''' Reset command returns ItemType to AutoDetermine.
    ''' </summary>
    Private Sub ResetItemType()
      _ItemType = ProgressIndicatorItemType.AutoDetermine
    End Sub
  End Class

#End Region

#Region "ProgressIndicatorItemCollection"

  ''' <summary>
  ''' Instance collection of item objects
  ''' </summary>
  <Editor("VelmeNex.StrataFrame.Extensibility.ProgressIndicatorCollectionEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))>
  Public Class ProgressIndicatorItemCollection
    Inherits System.Collections.CollectionBase
    Public Sub New()
      MyBase.New()
    End Sub
    Public Function Add(ByVal Item As ProgressIndicatorItem) As Integer
      ' Stores the item without checking for a duplicate Key, so the key indexer and Contains(Key)
      ' then reach only the first of them.
      Return Me.InnerList.Add(Item)
    End Function
    Public Sub Remove(ByVal Item As ProgressIndicatorItem)
      Me.InnerList.Remove(Item)
    End Sub
    Public Sub RemoveAt(index As Integer)
      Me.InnerList.RemoveAt(index)
    End Sub
    Public Function IndexOf(Item As ProgressIndicatorItem) As Integer
      Return Me.InnerList.IndexOf(Item)
    End Function
    Public Sub Insert(index As Integer, value As ProgressIndicatorItem)
      Me.InnerList.Insert(index, value)
    End Sub
    Public Function Contains(Item As ProgressIndicatorItem) As Boolean
      Return Me.InnerList.Contains(Item)
    End Function
    Public Function Contains(ByVal Key As String) As Boolean
      Dim Found As Boolean = False
      For Each TmpItem As ProgressIndicatorItem In Me.InnerList
        ' This comparison ignores case, like the Key indexer. An item whose Key is Nothing throws here.
        Found = TmpItem.Key.Equals(Key, StringComparison.OrdinalIgnoreCase)
        If Found Then Exit For
      Next
      ' An empty collection returns False. A Key argument of Nothing never matches, because
      ' String.Equals returns False for a Nothing value.
      Return Found
    End Function
    Default Public Property Item(ByVal Index As Integer) As ProgressIndicatorItem
      Get
        Return CType(Me.InnerList.Item(Index), ProgressIndicatorItem)
      End Get
      Set(ByVal Value As ProgressIndicatorItem)
        Me.InnerList.Item(Index) = Value
      End Set
    End Property
    Default Public Property Item(ByVal Key As String) As ProgressIndicatorItem
      Get
        Dim ItemFound As ProgressIndicatorItem
        ItemFound = Nothing
        For Each TmpItem As ProgressIndicatorItem In Me.InnerList
          ' The lookup ignores case, like Contains(Key), and returns Nothing when absent.
          If (TmpItem.Key.Equals(Key, StringComparison.OrdinalIgnoreCase)) Then
            ItemFound = TmpItem
            Exit For
          End If
        Next
        Return ItemFound
      End Get
      Set(ByVal Value As ProgressIndicatorItem)
        Dim ItemIndex As Integer
        ItemIndex = -1
        Dim ItemWasFound As Boolean = False
        For Each TmpItem As ProgressIndicatorItem In Me.InnerList
          ' ItemIndex is raised before the test, so it equals the position of the item being
          ' compared. With items keyed A, B, C and Key "b", the loop stops at 1.
          ItemIndex = ItemIndex + 1
          If (TmpItem.Key.Equals(Key, StringComparison.OrdinalIgnoreCase)) Then
            ItemWasFound = True
            Exit For
          End If
        Next
        If ItemWasFound Then
          ' A Key with no match leaves the collection unchanged and raises no error.
          Me.InnerList.Item(ItemIndex) = Value
        End If
      End Set
    End Property
    Public Sub AddRange(ByVal Items As ProgressIndicatorItem())
      Me.InnerList.AddRange(Items)
    End Sub
    Public Function GetValues() As ProgressIndicatorItem()
      Const FixedOffset As Integer = 0
      ' Count slots, one per item. For example, 2 items give an array of length 2.
      Dim VariableControls((Me.InnerList.Count + FixedOffset) - 1) As ProgressIndicatorItem
      ' With no items the declared upper bound is -1, so an empty array is returned.
      Me.InnerList.CopyTo(0, VariableControls, 0, Me.InnerList.Count)
      Return VariableControls
    End Function
    Protected Overrides Sub OnInsert(index As Integer, value As Object)
      ' Only inserts made through the List view reach this hook, because Add, Insert and AddRange
      ' write to InnerList directly.
      MyBase.OnInsert(index, value)
    End Sub
    Public Overloads Function ToArray() As ProgressIndicatorItem()
      Dim TempList As New List(Of ProgressIndicatorItem)
      ' Copies the items in index order into a new array. The items themselves are not copied.
      For Each Item As ProgressIndicatorItem In Me.List
        TempList.Add(Item)
      Next
      Return TempList.ToArray
    End Function
    Public Overloads Sub Clear()
      ' Clears InnerList directly, so CollectionBase's OnClear and OnClearComplete hooks are not
      ' called by this Clear.
      Me.InnerList.Clear()
    End Sub
  End Class

#End Region
End Namespace
