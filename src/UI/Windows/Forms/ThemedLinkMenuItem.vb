' Describes one entry of a themed link menu and a collection that holds such entries, including
' nested sub-links. Each item stores its caption, image, glyph, key, group key, enabled and
' visible flags, and layout state. Setters that change how the item looks ask the owning
' ThemedLinkMenu to repaint through Invalidate whenever a parent is attached. Enabled and Visible
' also raise PropertyChanged, but only when the value actually changes. The collection finds items
' by key without regard to case, and it can enable, disable, hide or show items that share a group
' key, walking down through sub-links recursively.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design

Namespace UI.Windows.Forms

	Public Class ThemedLinkMenuItem
		Implements INotifyPropertyChanged
		''' <summary>
		''' Category names that group these properties in the designer's property grid.
		''' </summary>
		Private Const LI_SETTINGS As String = "StrataFrame: Item Settings"
		Private Const LI_SUB As String = "StrataFrame: Sub Items"
		Private _Key As String = ""
		Private _Title As String = ""
		''' <summary>
		''' Starts at the enumeration's zero value; the Enabled setter moves it to and from
		''' Disabled.
		''' </summary>
		Private _State As LinkMenuItemState = 0
		Private _Bounds As Rectangle
		Private _ItemImage As Image = Nothing
		Private _ItemType As New LinkMenuItemType
		Private _IsSubItem As Boolean = False
		Private _SubLinks As New ThemedLinkMenuItemCollection
		Private _Enabled As Boolean = True
		''' <summary>
		''' Owning menu; it stays Nothing until code in this assembly assigns it, and every repaint
		''' request in this class is skipped while it is Nothing.
		''' </summary>
		Private _Parent As ThemedLinkMenu
		Private _Visible As Boolean = True
		Private _PanelManagerPageName As String = ""
		Private _GroupKey As String = ""
		Private _RightGlyph As ThemedLinkMenuGlyph = Nothing

		''' <summary>
		''' Only Enabled and Visible call this, and only when their value really changes.
		''' </summary>
		Private Sub OnPropertyChanged(propertyName As String)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End Sub

		<Description("The enabled state of the menu item."),
		Category(LI_SETTINGS),
		DefaultValue(True)>
		Public Property Enabled As Boolean
			Get
				Return _Enabled
			End Get
			Set(value As Boolean)
				If _Enabled <> value Then
					_Enabled = value
					' Disabling forces the state to Disabled; re-enabling restores Normal only if
					' the state is still Disabled, so any other state set in between is kept.
					' Example: setting Enabled to False and then True moves the state from Normal
					' to Disabled and back to Normal.
					If value = False Then _State = LinkMenuItemState.Disabled Else If _State = LinkMenuItemState.Disabled Then _State = LinkMenuItemState.Normal
					If Me._Parent IsNot Nothing Then Me._Parent.Invalidate()
					OnPropertyChanged("Enabled")
				End If
			End Set
		End Property

		<Description("The name of the panel manager page that will be activated"),
		 Category(LI_SETTINGS),
		DefaultValue("")>
		Public Property PanelManagerPageName As String
			Get
				Return _PanelManagerPageName
			End Get
			Set(value As String)
				' Stored only; no repaint or change notification follows.
				_PanelManagerPageName = value
			End Set
		End Property

		''' <summary>
		''' Content serialization makes the designer write out the items inside the collection
		''' rather than assigning a new collection object.
		''' </summary>
		<Description("Allows sub-items to be rendered underneath a link item."),
		Category(LI_SUB),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
		Public Property SubLinks As ThemedLinkMenuItemCollection
			Get
				Return _SubLinks
			End Get
			Set(value As ThemedLinkMenuItemCollection)
				' Replacing the whole collection triggers a repaint; adding or removing items
				' inside it does not.
				_SubLinks = value
				If Me._Parent IsNot Nothing Then Me._Parent.Invalidate()
			End Set
		End Property

		''' <summary>
		''' The designer finds this ShouldSerialize/Reset pair by naming convention: ItemType is
		''' written to designer code only when it differs from Nothing, and Reset returns it to
		''' Nothing.
		''' </summary>
		Private Function ShouldSerializeItemType() As Boolean
			Return (_ItemType = Nothing) = False
		End Function
		Private Sub ResetItemType()
			_ItemType = Nothing
		End Sub
		<Description("Determines how the item will be interpretted and rendered."),
		Category(LI_SETTINGS)>
		Public Property ItemType As LinkMenuItemType
			Get
				Return _ItemType
			End Get
			Set(value As LinkMenuItemType)
				_ItemType = value
				If Me._Parent IsNot Nothing Then Me._Parent.Invalidate()
			End Set
		End Property
		''' <summary>
		''' Read-only alias of Key, hidden from the property grid.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property Name As String
			Get
				Return _Key
			End Get
		End Property

		''' <summary>
		''' ItemImage is serialized only when an image is set, and Reset clears it.
		''' </summary>
		Private Function ShouldSerializeItemImage() As Boolean
			Return ItemImage Is Nothing = False
		End Function
		Private Sub ResetItemImage()
			_ItemImage = Nothing
		End Sub
		<Description("The image that will be rendered on the item."),
		Category(LI_SETTINGS)>
		Public Property ItemImage As Image
			Get
				Return _ItemImage
			End Get
			Set(value As Image)
				_ItemImage = value
				If Me._Parent IsNot Nothing Then Me._Parent.Invalidate()
			End Set
		End Property
		<Description("A unique identifier for the link menu item."),
		Category(LI_SETTINGS),
		DefaultValue("")>
		Public Property Key As String
			Get
				Return _Key
			End Get
			Set(value As String)
				' Uniqueness is not checked here; the collection's string lookups return the first
				' match, ignoring case.
				_Key = value
			End Set
		End Property
		<Description("A key that allows multiple menu items to be associated with a single key.  This allows multiple items to be enabled, disabled, or have the visibility set in a single line of code."),
		Category(LI_SETTINGS),
		DefaultValue("")>
		Public Property GroupKey As String
			Get
				Return _GroupKey
			End Get
			Set(value As String)
				' SetByGroupKey matches this value without regard to case.
				_GroupKey = value
			End Set
		End Property

		<Description("The text that will be displayed as the link item caption."),
		Category(LI_SETTINGS)>
		Public Property Title As String
			Get
				Return _Title
			End Get
			Set(value As String)
				_Title = value
				If Me._Parent IsNot Nothing Then Me._Parent.Invalidate()
			End Set
		End Property
		<Description("Determines the type of glyph that will be rendered on the right of the menu item."),
		DefaultValue(GetType(ThemedLinkMenuGlyph), "None"),
		Category(LI_SETTINGS)>
		Public Property RightGlyph As ThemedLinkMenuGlyph
			Get
				Return _RightGlyph
			End Get
			Set(value As ThemedLinkMenuGlyph)
				' Stored without a repaint request or change notification.
				_RightGlyph = value
			End Set
		End Property
		<Description("The visible state of the menu item."),
		Category(LI_SETTINGS),
		DefaultValue(True)>
		Public Property Visible As Boolean
			Get
				Return _Visible
			End Get
			Set(value As Boolean)
				If _Visible <> value Then
					_Visible = value
					' Listeners are notified before the repaint request, the reverse of the order
					' used in Enabled.
					OnPropertyChanged("Visible")
					If Me._Parent IsNot Nothing Then Me._Parent.Invalidate()
				End If
			End Set
		End Property

		''' <summary>
		''' Hidden from the grid and never written to designer code; only code in this assembly can
		''' attach an item to a menu.
		''' </summary>
		<Browsable(False)>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public Property Parent As ThemedLinkMenu
			Get
				Return _Parent
			End Get
			Friend Set(value As ThemedLinkMenu)
				_Parent = value
			End Set
		End Property
		''' <summary>
		''' Set only from inside this assembly and excluded from designer serialization.
		''' </summary>
		<Browsable(False)>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public Property IsSubItem() As Boolean
			Get
				Return _IsSubItem
			End Get
			Friend Set(value As Boolean)
				_IsSubItem = value
			End Set
		End Property
		''' <summary>
		''' Runtime state and layout rectangle: publicly settable but excluded from designer
		''' serialization, and changing them requests no repaint.
		''' </summary>
		<Browsable(False)>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public Property State As LinkMenuItemState
			Get
				Return _State
			End Get
			Set(value As LinkMenuItemState)
				_State = value
			End Set
		End Property
		<Browsable(False)>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public Property Bounds As Rectangle
			Get
				Return _Bounds
			End Get
			Set(value As Rectangle)
				_Bounds = value
			End Set
		End Property

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	End Class
	''' <summary>
	''' Typed list of menu items built on CollectionBase; most members pass straight through to
	''' InnerList.
	''' </summary>
	Public Class ThemedLinkMenuItemCollection
		Inherits CollectionBase

		Public Function Add(Item As ThemedLinkMenuItem) As Integer
			Return (MyBase.InnerList.Add(Item))
		End Function

		Public Sub Remove(Item As ThemedLinkMenuItem)
			MyBase.InnerList.Remove(Item)
		End Sub
		Public Sub RemoveAt(index As Integer)
			MyBase.InnerList.RemoveAt(index)
		End Sub
		Public Function IndexOf(Item As ThemedLinkMenuItem) As Int32
			Return (MyBase.InnerList.IndexOf(Item))
		End Function
		Public Sub Insert(index As Integer, value As ThemedLinkMenuItem)
			MyBase.InnerList.Insert(index, value)
		End Sub
		Public Function Contains(Item As ThemedLinkMenuItem) As Boolean
			Return (MyBase.InnerList.Contains(Item))
		End Function
		''' <summary>
		''' This check ignores case, like the string indexer below. An item whose Key is Nothing
		''' throws when it is reached.
		''' </summary>
		Public Function Contains(Key As String) As Boolean
			Dim search As IEnumerator
			Dim found As Boolean = False
			search = MyBase.InnerList.GetEnumerator()
			While search.MoveNext
				found = (CType(search.Current, ThemedLinkMenuItem)).Key.Equals(Key, StringComparison.OrdinalIgnoreCase)
				If found = True Then Exit While
			End While
			Return (found)
		End Function

		Default Public Overloads Property Item(Index As Int32) As ThemedLinkMenuItem
			Get
				Return (CType(MyBase.InnerList.Item(Index), ThemedLinkMenuItem))
			End Get
			Set(Value As ThemedLinkMenuItem)
				MyBase.InnerList.Item(Index) = Value
			End Set
		End Property
		''' <summary>
		''' Returns the first item whose Key matches ignoring case, or Nothing when none does.
		''' Example: with keys Home and home, looking up HOME returns the item keyed Home.
		''' </summary>
		Default Public Overloads Property Item(ByVal Key As String) As ThemedLinkMenuItem
			Get
				Dim search As IEnumerator
				Dim match As ThemedLinkMenuItem = Nothing
				search = MyBase.InnerList.GetEnumerator()
				Dim current As ThemedLinkMenuItem
				While search.MoveNext
					current = CType(search.Current, ThemedLinkMenuItem)
					If current.Key.Equals(Key, StringComparison.OrdinalIgnoreCase) = True Then
						match = current
						Exit While
					End If
				End While
				Return (match)
			End Get
			Set(value As ThemedLinkMenuItem)
				Dim search As IEnumerator
				' Starts at -1 and is incremented before each test, so it holds the index of the
				' matching item; if nothing matches, the assignment is silently dropped.
				Dim position As Int32 = -1
				Dim found As Boolean = False
				search = MyBase.InnerList.GetEnumerator()
				Dim current As ThemedLinkMenuItem
				While search.MoveNext
					current = CType(search.Current, ThemedLinkMenuItem)
					position += 1
					If current.Key.Equals(Key, StringComparison.OrdinalIgnoreCase) = True Then
						found = True
						Exit While
					End If
				End While
				If found = True Then MyBase.InnerList.Item(position) = value
			End Set
		End Property
		Public Sub AddRange(ByVal Items As ThemedLinkMenuItem())
			MyBase.InnerList.AddRange(Items)
		End Sub
		Public Function GetValues() As ThemedLinkMenuItem()
			' The upper bound is Count - 1, so an empty collection yields a zero-length array.
			Dim values As ThemedLinkMenuItem() = New ThemedLinkMenuItem(MyBase.InnerList.Count - 1) {}
			MyBase.InnerList.CopyTo(0, values, 0, MyBase.InnerList.Count)
			Return (values)
		End Function
		''' <summary>
		''' CollectionBase calls OnInsert only for inserts made through List; Add, Insert and
		''' AddRange here write to InnerList and bypass it.
		''' </summary>
		Protected Overrides Sub OnInsert(index As Integer, value As Object)
			MyBase.OnInsert(index, value)
		End Sub
		Public Function ToArray() As ThemedLinkMenuItem()
			' make a list that we will hold arranged ThemedLinkMenuItem references
			Dim iList As New List(Of ThemedLinkMenuItem)
			' iterate the ThemedLinkMenuItem collection in their current order and 
			' add the references to the arrangedList in the order we passed the collection
			Dim itm As ThemedLinkMenuItem
			' Walks List, the IList view over the same items, so the order matches GetValues.
			For Each itm In List
				iList.Add(itm)
			Next
			' return the list
			Return iList.ToArray
		End Function
		Public Overloads Sub Clear()
			MyBase.InnerList.Clear()
		End Sub
		''' <summary>
		''' Applies one action to each item whose GroupKey matches ignoring case. It goes through
		''' the Enabled and Visible setters, so the repaint and PropertyChanged rules follow. An
		''' action not listed in the Select Case is ignored.
		''' </summary>
		Public Sub SetByGroupKey(ByVal GroupKey As String, Action As ThemedLinkMenuItemGroupAction)
			Dim itm As IEnumerator
			itm = MyBase.InnerList.GetEnumerator()
			Dim item As ThemedLinkMenuItem
			While itm.MoveNext
				item = CType(itm.Current, ThemedLinkMenuItem)
				If item.GroupKey.Equals(GroupKey, StringComparison.OrdinalIgnoreCase) = True Then
					Select Case Action
						Case ThemedLinkMenuItemGroupAction.Enable : item.Enabled = True
						Case ThemedLinkMenuItemGroupAction.Disable : item.Enabled = False
						Case ThemedLinkMenuItemGroupAction.Hide : item.Visible = False
						Case ThemedLinkMenuItemGroupAction.Show : item.Visible = True
					End Select
				End If
				' Recurses into every item's sub-links whether or not the item itself matched.
				' Example: a parent with group key Admin and its child with ADMIN are both
				' disabled, and a matching child under a non-matching parent is still reached.
				If item.SubLinks.Count > 0 Then item.SubLinks.SetByGroupKey(GroupKey, Action)
			End While
		End Sub
	End Class
End Namespace
