Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace UI.Windows.Forms
	''' <summary>
	''' Provides a helper class for help with text selection
	''' </summary>
	Public Class TextSelectionCollection
		Inherits CollectionBase
		Implements IDisposable
		Private _FullText As String = ""
		Private _FullTextWidth As Integer = 0
		Private _DC As IDeviceContext
		Private _Font As Font
		Private _Size As Size
		Private _Format As TextFormatFlags
		Private _SelectionStart As Integer = 0
		Private _SelectionStop As Integer = 0

		''' <summary>
		''' Creates a new instance of the collection
		''' </summary>
		Public Sub New(DC As IDeviceContext, TextFont As Font, Text As String, AreaSize As Size, Format As TextFormatFlags, SelectionStart As Integer, SelectionStop As Integer)
			MyBase.New()
			_DC = DC
			_Font = TextFont
			_Size = AreaSize
			_Format = Format
			_SelectionStart = SelectionStart
			_SelectionStop = SelectionStop
			_FullText = Text
			' The whole string is measured once as the reference width for trimming the parts.
			_FullTextWidth = TextRenderer.MeasureText(_DC, _FullText, _Font, _Size, _Format).Width
			BuildSelectionParts()
		End Sub
		''' <summary>
		''' Creates a new instance of the collection that breaks apart all characters.
		''' </summary>
		Public Sub New(DC As IDeviceContext, TextFont As Font, Text As String, AreaSize As Size, Format As TextFormatFlags)
			MyBase.New()
			_DC = DC
			_Font = TextFont
			_Size = AreaSize
			_Format = Format
			_FullText = Text
			_FullTextWidth = TextRenderer.MeasureText(_DC, _FullText, _Font, _Size, _Format).Width
			BuildPartsForAllCharacters()
		End Sub

		''' <summary>
		''' Gets the full text that was used to populate the collection
		''' </summary>
		Public ReadOnly Property FullText As String
			Get
				Return _FullText
			End Get
		End Property
		''' <summary>
		''' Gets the full width of the text, in pixels, that was used to populate the collection
		''' </summary>
		Public ReadOnly Property FullTextWidth As Integer
			Get
				Return _FullTextWidth
			End Get
		End Property

		''' <summary>
		''' Adds an item to the collection
		''' </summary>
		Public Function Add(Item As TextSelectionItem) As Integer
			' Any width already set on the item is overwritten by the measured width.
			Item.Width = TextRenderer.MeasureText(_DC, Item.Text, _Font, _Size, _Format).Width
			Return (MyBase.InnerList.Add(Item))
		End Function

		''' <summary>
		''' Gets the item at the specified index of the collection
		''' </summary>
		Default Public Overloads ReadOnly Property Item(Index As Int32) As TextSelectionItem
			Get
				Return (CType(MyBase.InnerList.Item(Index), TextSelectionItem))
			End Get
		End Property
		''' <summary>
		''' Removes the item from the collection
		''' </summary>
		Public Sub Remove(Item As TextSelectionItem)
			MyBase.InnerList.Remove(Item)
		End Sub
		''' <summary>
		''' Builds the collection by determining the parts to sub-divide the text into
		''' </summary>
		Private Sub BuildSelectionParts()
			Dim totalWidth As Integer = 0
			Dim itm As IEnumerator
			Dim item As TextSelectionItem
			Dim reduceWidth As Integer = 0
			' Example for "Hello World". Start 0, stop 5 gives "Hello" selected and " World"
			' plain. Start 6, stop 11 gives "Hello " plain and "World" selected. Start 2, stop 5
			' gives "He", "llo", " World".
			If _SelectionStop - _SelectionStart = FullText.Length Then
				' Here start equals stop only when the text is empty, so empty text yields one
				' unselected part.
				If _SelectionStop = _SelectionStart Then
					Add(New TextSelectionItem(FullText, False))
				Else
					Add(New TextSelectionItem(FullText, True))
				End If
			Else If _SelectionStart = 0 Then
				Add(New TextSelectionItem(FullText.Substring(_SelectionStart, _SelectionStop), True))
				Add(New TextSelectionItem(FullText.Substring(_SelectionStop), False))
			Else If _SelectionStop = FullText.Length Then
				Add(New TextSelectionItem(FullText.Substring(0, _SelectionStart), False))
				Add(New TextSelectionItem(FullText.Substring(_SelectionStart), True))
			Else If _SelectionStop = _SelectionStart Then
				Add(New TextSelectionItem(FullText, False))
			Else
				Add(New TextSelectionItem(FullText.Substring(0, _SelectionStart), False))
				Add(New TextSelectionItem(FullText.Substring(_SelectionStart, _SelectionStop - _SelectionStart), True))
				Add(New TextSelectionItem(FullText.Substring(_SelectionStop), False))
			End If

			' add up the text part widths
			itm = MyBase.InnerList.GetEnumerator()
			While itm.MoveNext
				item = CType(itm.Current, TextSelectionItem)
				totalWidth += item.Width
			End While

			' if the total width is greater than the full text width we will
			' remove some width from the parts
			If totalWidth > FullTextWidth AndAlso Count > 1 Then
				reduceWidth = CInt((totalWidth - FullTextWidth) / (Count - 1))
				Dim i As Integer
				For i = 0 To Count - 2
					Me.Item(i).Width -= reduceWidth
				Next
			End If

		End Sub
		''' <summary>
		''' Builds the collection by determining the parts by the character 
		''' </summary>
		Private Sub BuildPartsForAllCharacters()
			Dim totalWidth As Integer = 0
			Dim itm As IEnumerator
			Dim item As TextSelectionItem
			Dim reduceWidth As Integer = 0
			Dim index As Integer
			Dim chr As Char
			For Each chr In _FullText
				Add(New TextSelectionItem(CStr(chr), False))
			Next

			' add up the text part widths
			itm = MyBase.InnerList.GetEnumerator()
			While itm.MoveNext
				item = CType(itm.Current, TextSelectionItem)
				totalWidth += item.Width
			End While

			' if the total width is greater than the full text width we will
			' remove some width from the parts
			If totalWidth > FullTextWidth AndAlso Count > 1 Then
				reduceWidth = CInt((totalWidth - FullTextWidth) / (Count - 1))
				For index = 0 To Me.Count - 2
					Me.Item(index).Width -= reduceWidth
				Next
			End If

		End Sub
#Region " IDisposable Support "
		' To detect redundant calls
		Private disposedValue As Boolean = False

		' IDisposable
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' Clearing the list releases the part references. Repeat calls do nothing.
			If Not Me.disposedValue Then
				If disposing Then
					MyBase.InnerList.Clear()
				End If
			End If
			Me.disposedValue = True
		End Sub

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

	End Class
	''' <summary>
	''' A wrapper class for a piece of text used in the selection collection
	''' </summary>
	Public Class TextSelectionItem
		Dim _Text As String = ""
		Dim _Selected As Boolean = False
		Dim _Width As Integer = 0

		Public Sub New()

		End Sub
		Public Sub New(ItemText As String, IsTextSelected As Boolean)
			_Text = ItemText
			_Selected = IsTextSelected
		End Sub

		Public Property Text As String
			Get
				Return _Text
			End Get
			Set(value As String)
				_Text = value
			End Set
		End Property

		Public Property Selected As Boolean
			Get
				Return _Selected
			End Get
			Set(value As Boolean)
				_Selected = value
			End Set
		End Property

		Public Property Width As Integer
			Get
				Return _Width
			End Get
			Friend Set(value As Integer)
				_Width = value
			End Set
		End Property

	End Class
End Namespace
