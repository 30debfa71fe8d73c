' Keeps an ordered list of panel manager pages, reachable by position or by a case-insensitive
' page name. Add, Insert, Remove, AddRange and Clear work on InnerList directly and never check
' names, so duplicate names are allowed. Name lookups return Nothing when no page matches, and
' name assignments then do nothing. Clone fills a new collection with each page's own Clone
' result.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace UI.Windows.Forms
#Region " PanelMangerPageCollection "

  <Editor("VelmeNex.StrataFrame.Extensibility.PanelManagerCollectionEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))>
  Public Class PanelManagerPageCollection
    Inherits System.Collections.CollectionBase
    Public Sub New()
      MyBase.New()
    End Sub
    Public Function Add(ByVal Item As PanelManagerPage) As Integer
      Return Me.InnerList.Add(Item)
    End Function
    Public Sub Remove(ByVal Item As PanelManagerPage)
      Me.InnerList.Remove(Item)
    End Sub
    Public Sub RemoveAt(index As Integer)
      Me.InnerList.RemoveAt(index)
    End Sub
    Public Function IndexOf(Item As PanelManagerPage) As Integer
      Return Me.InnerList.IndexOf(Item)
    End Function
    Public Sub Insert(index As Integer, value As PanelManagerPage)
      Me.InnerList.Insert(index, value)
    End Sub
    Public Function Contains(Item As PanelManagerPage) As Boolean
      Return Me.InnerList.Contains(Item)
    End Function
    Public Function Contains(ByVal PageName As String) As Boolean
      Dim Found As Boolean = False
      For Each TmpItem As PanelManagerPage In Me.InnerList
        ' This comparison ignores case, like the name indexer, so Contains("page1") is
        ' True whenever Item("page1") finds "Page1".
        Found = TmpItem.Name.Equals(PageName, StringComparison.OrdinalIgnoreCase)
        If Found Then Exit For
      Next
      Return Found
    End Function
    Default Public Property Item(ByVal Index As Integer) As PanelManagerPage
      Get
        Return CType(Me.InnerList.Item(Index), PanelManagerPage)
      End Get
      Set(ByVal Value As PanelManagerPage)
        Me.InnerList.Item(Index) = Value
      End Set
    End Property
    Default Public Property Item(ByVal PageName As String) As PanelManagerPage
      Get
        Dim ItemFound As PanelManagerPage
        ItemFound = Nothing
        For Each TmpItem As PanelManagerPage In Me.InnerList
          If (TmpItem.Name.Equals(PageName, StringComparison.OrdinalIgnoreCase)) Then
            ItemFound = TmpItem
            Exit For
          End If
        Next
        ' Returns Nothing rather than throwing when no name matches, so callers must check the
        ' result. With duplicate names, the first page wins.
        Return ItemFound
      End Get
      Set(ByVal Value As PanelManagerPage)
        Dim ItemIndex As Integer
        ' Starting at -1 and adding 1 before each test makes ItemIndex the position of the page
        ' being tested, so the first page is tested at 0.
        ItemIndex = -1
        Dim ItemWasFound As Boolean = False
        For Each TmpItem As PanelManagerPage In Me.InnerList
          ItemIndex = ItemIndex + 1
          If (TmpItem.Name.Equals(PageName, StringComparison.OrdinalIgnoreCase)) Then
            ItemWasFound = True
            Exit For
          End If
        Next
        ' An unknown name leaves the collection unchanged and raises no error.
        If ItemWasFound Then
          Me.InnerList.Item(ItemIndex) = Value
        End If
      End Set
    End Property
    Public Sub AddRange(ByVal Items As PanelManagerPage())
      Me.InnerList.AddRange(Items)
    End Sub
    Public Function GetValues() As PanelManagerPage()
      Const FixedOffset As Integer = 0
      ' The array has exactly Count slots. For example, 3 pages give 3 slots.
      Dim VariableControls((Me.InnerList.Count + FixedOffset) - 1) As PanelManagerPage
      ' For an empty collection the declared upper bound is -1, which gives a zero-length array,
      ' and CopyTo with a count of 0 copies nothing.
      Me.InnerList.CopyTo(0, VariableControls, 0, Me.InnerList.Count)
      Return VariableControls
    End Function
    Protected Overrides Sub OnInsert(index As Integer, value As Object)
      ' Only inserts made through the List view reach this hook, because Add, Insert and AddRange
      ' write to InnerList directly.
      MyBase.OnInsert(index, value)
    End Sub
    Public Overloads Function ToArray() As PanelManagerPage()
      Dim TempList As New List(Of PanelManagerPage)
      For Each Item As PanelManagerPage In Me.List
        TempList.Add(Item)
      Next
      Return TempList.ToArray
    End Function
    Public Overloads Sub Clear()
      ' Clears InnerList directly, so CollectionBase's OnClear and OnClearComplete hooks are not
      ' called by this Clear.
      Me.InnerList.Clear()
    End Sub
    Public Shadows Function Clone() As PanelManagerPageCollection
      Dim targetCollection As New PanelManagerPageCollection
      For Each Item As PanelManagerPage In Me.InnerList
        ' Each page supplies its own copy through Clone, and Add stores it without checks, so
        ' duplicate names carry over.
        targetCollection.Add(Item.Clone())
      Next
      Clone = targetCollection
    End Function
  End Class

#End Region
End Namespace
