' Defines a column (name, pixel width, text alignment, separator flag) and an ordered list of
' columns that a designer dialog can edit. Columns are found by position or by a case-insensitive
' name, and Add or Insert give a blank-named column a generated "ColumnN" name before storing it.
' Every change goes straight to InnerList, so CollectionBase's OnInsert, OnRemove and OnSet hooks
' do not run. Clone builds new column objects, so the copy shares no column instances with the
' original.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Reflection

Namespace UI.Windows.Forms
#Region " MultiColumnItem "
  ''' <summary>
  '''   Represents a column definition in a MultiColumn control.
  ''' </summary>
  Public Class MultiColumnItem
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so the Trim check in Add and Insert and the
    ''' name indexer's Equals calls work on a new column. If Name is set to Nothing, those calls
    ''' throw NullReferenceException.
    ''' </summary>
    Private _Name As String = ""
    ''' <summary>
    ''' These initial values match the DefaultValue attributes below (60, Near, True). The designer
    ''' therefore treats an untouched column as default and leaves those properties out of generated
    ''' code.
    ''' </summary>
    Private _Width As Integer = 60
    Private _Alignment As System.Drawing.StringAlignment = StringAlignment.Near
    Private _ShowSeparator As Boolean = True
    Public Sub New()
    End Sub
    <Description("")>
    <DefaultValue(GetType(StringAlignment), "Near")>
    Public Property Alignment() As StringAlignment
      Get
        Return _Alignment
      End Get
      Set(ByVal Value As StringAlignment)
        _Alignment = Value
      End Set
    End Property
    Public Property Name() As String
      Get
        Return _Name
      End Get
      Set(ByVal Value As String)
        _Name = Value
      End Set
    End Property
    <Description("Determines if a separator will be shown to the right of the column.  This property is ignored for the last column.")>
    <DefaultValue(True)>
    Public Property ShowSeparator() As Boolean
      Get
        Return _ShowSeparator
      End Get
      Set(ByVal Value As Boolean)
        _ShowSeparator = Value
      End Set
    End Property
    <Description("The width of the column in pixels.  The last column will always automatically determine the remaining width regardless of this property.")>
    <DefaultValue(60)>
    Public Property Width() As Integer
      Get
        Return _Width
      End Get
      Set(ByVal Value As Integer)
        _Width = Value
      End Set
    End Property
  End Class

#Region "MultiColumnItemCollection"
  ' ***********************************************************************
  ' MultiColumnItemCollection is used by the Properties dialog to specify 
  ' the columns to be displayed for a given control
  ' ***********************************************************************
  Public Class MultiColumnItemCollection
    Inherits CollectionBase
    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal Capacity As Integer)
      MyBase.New(Capacity)
    End Sub
    ' ***********************************************************************
    ' ColumnItem Properties
    ' ***********************************************************************
    Default Public Property Item(ByVal Index As Integer) As MultiColumnItem
      Get
        Return CType(Me.InnerList.Item(Index), MultiColumnItem)
      End Get
      Set(ByVal Value As MultiColumnItem)
        ' Replaces the entry in place without naming it, so a blank Name stays blank here, unlike
        ' with Add and Insert.
        Me.InnerList.Item(Index) = Value
      End Set
    End Property
    Default Public Property Item(ByVal Name As String) As MultiColumnItem
      Get
        Dim ItemFound As MultiColumnItem = Nothing
        ' The first column whose name matches, ignoring case, wins, so with duplicates only the
        ' earliest can be reached by name. No match throws IndexOutOfRangeException rather than
        ' returning Nothing.
        For Each TmpItem As MultiColumnItem In Me.InnerList
          If TmpItem.Name.Equals(Name, StringComparison.OrdinalIgnoreCase) Then
            ItemFound = TmpItem
            Exit For
          End If
        Next
        If ItemFound Is Nothing Then
          Throw New IndexOutOfRangeException("The given item [" & Name & "] could not be found within the collection.")
        End If
        Return ItemFound
      End Get
      Set(ByVal Value As MultiColumnItem)
        Dim Index As Integer
        Dim ItemWasFound = False
        ' After Exit For, Index holds the matching position. With no match the loop ends with
        ' Index equal to Count (2 columns leave Index at 2), so ItemWasFound decides the outcome.
        For Index = 0 To Me.InnerList.Count - 1
          If CType(Me.InnerList.Item(Index), MultiColumnItem).Name.Equals(Name, StringComparison.OrdinalIgnoreCase) Then
            ItemWasFound = True
            Exit For
          End If
        Next
        If ItemWasFound Then
          Me.InnerList.Item(Index) = Value
        Else
          Throw New IndexOutOfRangeException("The given item [" & Name & "] could not be found within the collection.")
        End If
      End Set
    End Property
    ' ***********************************************************************
    ' Returns a unique name for a column item
    ' ***********************************************************************

    Private Function GetUniqueName() As String
      ' The suffix starts at the count before adding. With 3 columns, the next blank-named column
      ' becomes "Column3", or the next higher suffix whose name no existing column already uses.
      Return Tools.Common.GetUniqueName("Column", Me.InnerList.Count, Me.InnerList.Cast(Of MultiColumnItem).Select(Function(Item) Item.Name))
    End Function

    ' ***********************************************************************
    ' CollectionBase and custom methods
    ' ***********************************************************************
    Public Function Add(Item As MultiColumnItem) As Integer
      ' Only an empty or all-whitespace Name is replaced. A name such as " Col " is stored
      ' untrimmed.
      If Item.Name.Trim.Length = 0 Then
        Item.Name = GetUniqueName()
      End If
      Return Me.InnerList.Add(Item)
    End Function
    Public Sub AddRange(Items() As MultiColumnItem)
      ' Unlike Add, this stores items as given, so blank names are not replaced.
      Me.InnerList.AddRange(Items)
    End Sub
    Public Shadows Function Clone() As MultiColumnItemCollection
      Dim targetCollection As New MultiColumnItemCollection
      For Each Item As MultiColumnItem In Me.InnerList
        Dim NewItem As New MultiColumnItem
        ' Each public property of the new column is set from the same-named property of the
        ' source. This copies Name, Width, Alignment and ShowSeparator.
        For Each PropertyItem As System.Reflection.PropertyInfo In NewItem.GetType.GetProperties()
          PropertyItem.SetValue(NewItem, Item.GetType.GetProperty(PropertyItem.Name).GetValue(Item, Nothing), Nothing)
        Next
        ' Because this goes through Add, a source column with a blank Name gets a generated name
        ' in the copy, based on the copy's count so far.
        targetCollection.Add(NewItem)
      Next
      Clone = targetCollection
    End Function
    Public Function Contains(Item As MultiColumnItem) As Boolean
      Return Me.InnerList.Contains(Item)
    End Function
    Public Function GetValues() As MultiColumnItem()
      Return ToArray()
    End Function
    Public Function IndexOf(Item As MultiColumnItem) As Integer
      Return Me.InnerList.IndexOf(Item)
    End Function
    Public Function ToArray() As MultiColumnItem()
      Dim TempList As New List(Of MultiColumnItem)
      ' Walks the List view in index order into a new array. Later adds or removes do not change
      ' that array, though it holds the same column objects.
      For Each Item As MultiColumnItem In Me.List
        TempList.Add(Item)
      Next
      Return TempList.ToArray
    End Function
    Public Sub Insert(Index As Integer, Value As MultiColumnItem)
      ' The name is assigned before the insert. An out-of-range Index therefore makes
      ' ArrayList.Insert throw after Value.Name has already changed.
      If Value.Name.Trim.Length = 0 Then
        Value.Name = GetUniqueName()
      End If
      Me.InnerList.Insert(Index, Value)
    End Sub
    Public Sub Remove(Item As MultiColumnItem)
      Me.InnerList.Remove(Item)
    End Sub
    Public Sub RemoveAt(Index As Integer)
      Me.InnerList.RemoveAt(Index)
    End Sub
  End Class
#End Region
#End Region
End Namespace
