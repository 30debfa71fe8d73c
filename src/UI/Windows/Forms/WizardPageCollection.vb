Imports System.ComponentModel

Namespace UI.Windows.Forms
	''' <summary>
	''' Pages are stored by reference in insertion order. The design-time editor is named by string
	''' and resolved only by the designer.
	''' </summary>
	<Editor("VelmeNex.StrataFrame.Extensibility.WizardPageCollectionEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))>
	Public Class WizardPageCollection
		Inherits CollectionBase

		''' <summary>
		''' Creates a new instance of the wizard page collection
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Adds the item to the collection
		''' </summary>
		Public Function Add(Item As WizardPage) As Integer
			Return (MyBase.InnerList.Add(Item))
		End Function
		''' <summary>
		''' Removes the item from the collection
		''' </summary>
		Public Sub Remove(Item As WizardPage)
			MyBase.InnerList.Remove(Item)
		End Sub
		''' <summary>
		''' Removes the item from the collection at the indicated position
		''' </summary>
		Public Sub RemoveAt(index As Integer)
			MyBase.InnerList.RemoveAt(index)
		End Sub
		''' <summary>
		''' returns the index of the specified item
		''' </summary>
		Public Function IndexOf(Item As WizardPage) As Int32
			Return (MyBase.InnerList.IndexOf(Item))
		End Function
		''' <summary>
		''' inserts the item into the collection
		''' </summary>
		Public Sub Insert(index As Integer, value As WizardPage)
			MyBase.InnerList.Insert(index, value)
		End Sub
		''' <summary>
		''' Determines if the collection contains the specified item
		''' </summary>
		Public Function Contains(Item As WizardPage) As Boolean
			Return (MyBase.InnerList.Contains(Item))
		End Function
		''' <summary>
		''' Determines if the collection contains an item with the associated key
		''' </summary>
		Public Function Contains(PageName As String) As Boolean
			Dim search As IEnumerator
			Dim found As Boolean = False
			search = MyBase.InnerList.GetEnumerator()
			While search.MoveNext
				found = (CType(search.Current, WizardPage)).Name.Equals(PageName, StringComparison.OrdinalIgnoreCase)
				If found = True Then Exit While
			End While
			Return (found)
		End Function

		''' <summary>
		''' Gets the item at the specified index
		''' </summary>
		Default Public Overloads Property Item(Index As Int32) As WizardPage
			Get
				Return (CType(MyBase.InnerList.Item(Index), WizardPage))
			End Get
			Set(Value As WizardPage)
				MyBase.InnerList.Item(Index) = Value
			End Set
		End Property
		''' <summary>
		''' gets the item at the specified key
		''' </summary>
		Default Public Overloads Property Item(ByVal PageName As String) As WizardPage
			Get
				Dim search As IEnumerator
				Dim match As WizardPage = Nothing
				search = MyBase.InnerList.GetEnumerator()
				Dim current As WizardPage
				While search.MoveNext
					current = CType(search.Current, WizardPage)
					If current.Name.Equals(PageName, StringComparison.OrdinalIgnoreCase) = True Then
						match = current
						Exit While
					End If
				End While
				Return (match)
			End Get
			Set(value As WizardPage)
				' The setter replaces the first page whose name matches. When no name matches,
				' nothing is added or changed.
				Dim search As IEnumerator
				Dim position As Int32 = -1
				Dim found As Boolean = False
				search = MyBase.InnerList.GetEnumerator()
				Dim current As WizardPage
				While search.MoveNext
					current = CType(search.Current, WizardPage)
					position += 1
					If current.Name.Equals(PageName, StringComparison.OrdinalIgnoreCase) = True Then
						found = True
						Exit While
					End If
				End While
				If found = True Then MyBase.InnerList.Item(position) = value
			End Set
		End Property
		''' <summary>
		''' Adds the list of items to the collection
		''' </summary>
		Public Sub AddRange(ByVal Items As WizardPage())
			MyBase.InnerList.AddRange(Items)
		End Sub
		''' <summary>
		''' Copies the collection items into an array and returns it to the request
		''' </summary>
		Public Function GetValues() As WizardPage()
			Dim values As WizardPage() = New WizardPage(MyBase.InnerList.Count - 1) {}
			MyBase.InnerList.CopyTo(0, values, 0, MyBase.InnerList.Count)
			Return (values)
		End Function
		Protected Overrides Sub OnInsert(index As Integer, value As Object)
			MyBase.OnInsert(index, value)
		End Sub
		''' <summary>
		''' Converts the collection into an array based on the indexing 
		''' </summary>
		Public Function ToArray() As WizardPage()
			' make a list that we will hold arranged WizardPage references
			Dim iList As New List(Of WizardPage)
			' iterate the WizardPage collection in their current order and 
			' add the references to the arrangedList in the order we passed the collection
			Dim itm As WizardPage
			' Going through List keeps the current page order.
			For Each itm In List
				iList.Add(itm)
			Next
			' return the list
			Return iList.ToArray
		End Function
		''' <summary>
		''' Clears the collection of all items
		''' </summary>
		Public Overloads Sub Clear()
			MyBase.InnerList.Clear()
		End Sub
		''' <summary>
		''' Clones the collection
		''' </summary>
		Public Function Clone() As WizardPageCollection
			Dim pgs As WizardPageCollection = New WizardPageCollection()
			Dim page As WizardPage
			Dim itm As IEnumerator
			itm = MyBase.InnerList.GetEnumerator()
			While itm.MoveNext
				page = CType(itm.Current, WizardPage)
				pgs.Add(page.Clone)
			End While
			Return pgs
		End Function
	End Class
End Namespace
