' Replaces the standard Tab, Shift+Tab and optional Enter navigation with an order held as a
' Double per control, set through the TabOrder extender property. SetTabOrder adds, re-sorts or
' removes entries in _References and _SortedList. It also hooks each registered control's key
' events, so HandleKeyDown can move focus through GetNextFocusableControl or
' GetPreviousFocusableControl and SelectControl. Running past either end raises
' TabOrderStopReached or TabOrderStartReached, and if nobody cancels, navigation wraps around. A
' control implementing ITabOrderControllerExtender holds a child controller whose end events this
' parent cancels and turns into a move past the host control, so nested controllers chain into one
' sequence.
Namespace UI.Windows.Forms

	''' <summary>
	''' Enables customized tab order based on ITabOrderControllerExtender objects.
	''' </summary>
	<System.ComponentModel.ProvideProperty("TabOrder", GetType(System.Windows.Forms.Control))> _
	Public Class TabOrderController
		Inherits System.ComponentModel.Component
		Implements System.ComponentModel.IExtenderProvider
		''' <summary>
		''' Maps each nested controller to the control that hosts it, so an end event raised by the
		''' child can be traced back to where this controller should resume. A child controller can
		''' be registered for only one host, since Dictionary.Add throws on a repeated key.
		''' </summary>
		Private _ChildControllers As New Dictionary(Of TabOrderController, System.Windows.Forms.Control)
		Private _ComboType As Type = GetType(System.Windows.Forms.ComboBox)
		Private _EnterAdvances As Boolean = False
		''' <summary>
		''' Holds the same TabOrderReference objects as _References, re-sorted ascending by
		''' _TabOrder after every add or change, so index position is the navigation order.
		''' </summary>
		Private _SortedList As New List(Of TabOrderReference)
		Private _TextboxType As Type = GetType(System.Windows.Forms.TextBox)

		Private Class TabOrderReference
			Implements IComparable(Of TabOrderReference)

			Public _ControlReference As System.Windows.Forms.Control
			''' <summary>
			''' Mutable field that AddToTabSequence updates in place, after which it re-sorts
			''' _SortedList; any change here must be followed by a sort.
			''' </summary>
			Public _TabOrder As Double

			Public Sub New(ByVal ctrlRef As System.Windows.Forms.Control, ByVal tabOrder As Double)
				_ControlReference = ctrlRef
				_TabOrder = tabOrder
			End Sub

#Region "IComparable Implementation"
			''' <summary>
			''' Orders solely by _TabOrder, so two entries with equal values compare as equal, and
			''' List.Sort does not keep their previous relative order.
			''' </summary>
			Public Function CompareTo(ByVal other As TabOrderReference) As System.Int32 Implements IComparable(Of TabOrderReference).CompareTo
				Return _TabOrder.CompareTo(other._TabOrder)
			End Function
#End Region
		End Class

		Public Event TabOrderStartReached As TabOrderStartReachedEventHandler

		Protected Sub OnTabOrderStartReached(ByVal e As TabOrderStartReachedEventArgs)
			RaiseEvent TabOrderStartReached(Me, e)
		End Sub
		Public Event TabOrderStopReached As TabOrderStopReachedEventHandler

		Protected Sub OnTabOrderStopReached(ByVal e As TabOrderStopReachedEventArgs)
			RaiseEvent TabOrderStopReached(Me, e)
		End Sub

		''' <summary>
		''' For an already registered control only the value changes and the list is re-sorted. A
		''' new control gets key handlers, child-controller wiring if it is an extender, and an
		''' entry in both collections.
		''' </summary>
		Private Sub AddToTabSequence(ByVal target As System.Windows.Forms.Control, ByVal value As Double)
			If _References.ContainsKey(target) Then
				_References(target)._TabOrder = value
				_SortedList.Sort()
			Else
				AddHandler target.PreviewKeyDown, AddressOf HandlePreviewKeyDown
				AddHandler target.KeyDown, AddressOf HandleKeyDown

				Dim extender As ITabOrderControllerExtender = TryCast(target, ITabOrderControllerExtender)

				If Not extender Is Nothing Then
					_ChildControllers.Add(extender.ChildController, target)

					AddHandler extender.ChildController.TabOrderStartReached, AddressOf HandleChildTabOrderStartReached
					AddHandler extender.ChildController.TabOrderStopReached, AddressOf HandleChildTabOrderStopReached
				End If

				Dim reference As New TabOrderReference(target, value)
				_References.Add(target, reference)
				_SortedList.Add(reference)
				_SortedList.Sort()
			End If
		End Sub

		''' <summary>
		''' Steps forward from ctrl through _SortedList, skipping disabled or hidden controls.
		''' Passing the end raises TabOrderStopReached: if cancelled it returns Nothing, otherwise
		''' pos is set to -1 so the next increment lands on index 0. Example with orders 1, 2, 3 and
		''' ctrl at 3: pos becomes 3, which equals Count, so the event fires and, if uncancelled,
		''' the search restarts at the control with order 1. Throws KeyNotFoundException if ctrl was
		''' never registered.
		''' </summary>
		Public Function GetNextFocusableControl(ByVal ctrl As System.Windows.Forms.Control) As System.Windows.Forms.Control
			Dim tabRef As TabOrderReference = _References(ctrl)
			Dim pos As Integer = _SortedList.IndexOf(tabRef)
			Dim nextRef As System.Windows.Forms.Control

			Do
				pos += 1

				If pos >= _SortedList.Count Then
					Dim e As New TabOrderStopReachedEventArgs

					OnTabOrderStopReached(e)

					If e.Cancel Then
						Return Nothing
					Else
						pos = -1
						Continue Do
					End If
				End If

				nextRef = _SortedList(pos)._ControlReference

				If nextRef.Enabled AndAlso nextRef.Visible Then
					Exit Do
				ElseIf ctrl Is nextRef Then
					Exit Do
				End If
			Loop

			Return nextRef
		End Function

		''' <summary>
		''' Mirrors GetNextFocusableControl walking backwards. On passing the start it raises
		''' TabOrderStartReached and, if uncancelled, sets pos to Count so the next decrement lands
		''' on the last entry.
		''' </summary>
		Public Function GetPreviousFocusableControl(ByVal ctrl As System.Windows.Forms.Control) As System.Windows.Forms.Control
			Dim tabRef As TabOrderReference = _References(ctrl)
			Dim pos As Integer = _SortedList.IndexOf(tabRef)
			Dim nextRef As System.Windows.Forms.Control

			Do
				pos -= 1

				If pos < 0 Then
					Dim e As New TabOrderStartReachedEventArgs

					OnTabOrderStartReached(e)

					If e.Cancel Then
						Return Nothing
					Else
						pos = _SortedList.Count
						Continue Do
					End If
				End If

				nextRef = _SortedList(pos)._ControlReference

				If nextRef.Enabled AndAlso nextRef.Visible Then
					Exit Do
				ElseIf ctrl Is nextRef Then
					Exit Do
				End If
			Loop

			Return nextRef
		End Function

		''' <summary>
		''' Raised when a nested controller passes its first control. Cancelling stops the child's
		''' own wrap-around, and focus moves instead to the control before the host in this
		''' controller's order, which may in turn raise this controller's own start event.
		''' </summary>
		Private Sub HandleChildTabOrderStartReached(ByVal sender As Object, ByVal e As TabOrderStartReachedEventArgs)
			e.Cancel = True

			Dim target As System.Windows.Forms.Control = _ChildControllers(CType(sender, TabOrderController))

			SelectPreviousControl(target)
		End Sub

		''' <summary>
		''' Counterpart for the end of the child's sequence: the child's wrap is cancelled and focus
		''' moves past the host control.
		''' </summary>
		Private Sub HandleChildTabOrderStopReached(ByVal sender As Object, ByVal e As TabOrderStopReachedEventArgs)
			e.Cancel = True

			Dim target As System.Windows.Forms.Control = _ChildControllers(CType(sender, TabOrderController))

			SelectNextControl(target)
		End Sub

		''' <summary>
		''' Only exact key combinations match, so Keys.Shift Or Keys.Tab is Shift+Tab while Ctrl+Tab
		''' falls through. Keys already handled or suppressed elsewhere are left alone, and a key is
		''' marked handled only when a move actually happened.
		''' </summary>
		Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
			Select Case e.KeyData
				Case Keys.Tab
					If Not e.Handled AndAlso Not e.SuppressKeyPress AndAlso SelectNextControl(TryCast(sender, System.Windows.Forms.Control)) Then
						e.SuppressKeyPress = True
						e.Handled = True
					End If
				Case Keys.Shift Or Keys.Tab
					If Not e.Handled AndAlso Not e.SuppressKeyPress AndAlso SelectPreviousControl(TryCast(sender, System.Windows.Forms.Control)) Then
						e.SuppressKeyPress = True
						e.Handled = True
					End If
				Case Keys.Enter
					' Enter is consumed only when EnterAdvances is set, so otherwise the control
					' keeps its own Enter behaviour.
					If Not e.Handled AndAlso Not e.SuppressKeyPress AndAlso _EnterAdvances AndAlso SelectNextControl(TryCast(sender, System.Windows.Forms.Control)) Then
						e.SuppressKeyPress = True
						e.Handled = True
					End If
			End Select
		End Sub

		Private Sub HandlePreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
			Select Case e.KeyData
				Case Keys.Tab, Keys.Shift Or Keys.Tab
					' Marking Tab as an input key keeps the form's own tab navigation from taking
					' it, so the key reaches KeyDown and HandleKeyDown.
					e.IsInputKey = True

					Dim tempCombo As ComboBox = TryCast(sender, ComboBox)

					' For a ComboBox or TextBox with autocomplete on, the move runs right here
					' with a fresh KeyEventArgs instead of waiting for KeyDown.
					If Not tempCombo Is Nothing AndAlso tempCombo.AutoCompleteMode <> AutoCompleteMode.None Then
						HandleKeyDown(sender, New KeyEventArgs(e.KeyData))
					End If

					Dim tempText As TextBox = TryCast(sender, TextBox)

					If Not tempText Is Nothing AndAlso tempText.AutoCompleteMode <> AutoCompleteMode.None Then
						HandleKeyDown(sender, New KeyEventArgs(e.KeyData))
					End If
			End Select
		End Sub

		''' <summary>
		''' Detaches every handler that AddToTabSequence attached and drops the child controller
		''' mapping; callers remove the entry from the collections themselves.
		''' </summary>
		Private Sub KillReference(ByVal tabRef As TabOrderReference)
			RemoveHandler tabRef._ControlReference.PreviewKeyDown, AddressOf HandlePreviewKeyDown
			RemoveHandler tabRef._ControlReference.KeyDown, AddressOf HandleKeyDown

			Dim extender As ITabOrderControllerExtender = TryCast(tabRef._ControlReference, ITabOrderControllerExtender)

			If Not extender Is Nothing Then
				RemoveHandler extender.ChildController.TabOrderStartReached, AddressOf HandleChildTabOrderStartReached
				RemoveHandler extender.ChildController.TabOrderStopReached, AddressOf HandleChildTabOrderStopReached

				_ChildControllers.Remove(extender.ChildController)
			End If

			tabRef._ControlReference = Nothing
		End Sub

		''' <summary>
		''' Unknown controls are ignored, so removing twice, or setting a negative order on an
		''' unregistered control, does nothing.
		''' </summary>
		Private Sub RemoveFromTabSequence(ByVal target As System.Windows.Forms.Control)
			If _References.ContainsKey(target) Then
				Dim tabRef As TabOrderReference = _References(target)

				_References.Remove(target)
				_SortedList.Remove(tabRef)

				KillReference(tabRef)
			End If
		End Sub

		''' <summary>
		''' An extender host is never focused itself. Moving forward enters its child controller's
		''' first control and moving backward enters its last, so nested sequences are entered from
		''' the matching end.
		''' </summary>
		Private Sub SelectControl(ByVal ctrl As System.Windows.Forms.Control, ByVal forward As Boolean)
			Dim extender As ITabOrderControllerExtender = TryCast(ctrl, ITabOrderControllerExtender)

			If extender IsNot Nothing Then
				If forward Then
					extender.ChildController.SelectFirstControl()
				Else
					extender.ChildController.SelectLastControl()
				End If
			Else
				ctrl.Focus()
			End If
		End Sub

		''' <summary>
		''' Takes index 0, the lowest tab order; when there are no entries nothing is selected.
		''' </summary>
		Private Sub SelectFirstControl()
			If _SortedList.Count > 0 Then
				SelectControl(_SortedList(0)._ControlReference, True)
			End If
		End Sub

		Private Sub SelectLastControl()
			If _SortedList.Count > 0 Then
				SelectControl(_SortedList(_SortedList.Count - 1)._ControlReference, False)
			End If
		End Sub

		''' <summary>
		''' Returns True only when some control was selected, which lets HandleKeyDown decide
		''' whether to consume the key; a cancelled end event yields Nothing and so False.
		''' </summary>
		Private Function SelectNextControl(ByVal currentCtrl As System.Windows.Forms.Control) As Boolean
			If currentCtrl Is Nothing Then
				Return False
			Else
				Dim ctrl As System.Windows.Forms.Control = GetNextFocusableControl(currentCtrl)

				If ctrl IsNot Nothing Then
					SelectControl(ctrl, True)

					Return True
				End If
			End If
			Return False
		End Function

		Private Function SelectPreviousControl(ByVal currentCtrl As System.Windows.Forms.Control) As Boolean
			If currentCtrl Is Nothing Then
				Return False
			Else
				Dim ctrl As System.Windows.Forms.Control = GetPreviousFocusableControl(currentCtrl)

				If ctrl IsNot Nothing Then
					SelectControl(ctrl, False)
					Return True
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Unhooks every registered control so none keeps delivering key events here. _References
		''' is then set to Nothing, so a second call skips the loop.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)

			If disposing Then
				If _References IsNot Nothing Then
					For Each tabRef As TabOrderReference In _References.Values
						KillReference(tabRef)
					Next
					_References = Nothing
				End If
			End If
		End Sub

#Region "Provider Implementation"
		''' <summary>
		''' Determines whether the target is able to be extended by this provider.
		''' </summary>
		''' <param name="target">The control to be considered for extension.</param>
		''' <returns>True if the control can be extended.  False otherwise.</returns>
		Public Function CanExtend(ByVal target As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
			' Forms are excluded; any other Control can receive the TabOrder property.
			If TypeOf target Is System.Windows.Forms.Form Then
				Return False
			Else
				Return TypeOf target Is System.Windows.Forms.Control
			End If
		End Function

		''' <summary>
		''' Lookup from control to its entry; every entry here also sits in _SortedList.
		''' </summary>
		Private _References As New Dictionary(Of System.Windows.Forms.Control, TabOrderReference)
		''' <summary>
		''' Returns the Tab Order of the specified object when using this extender provider.  Returns -1 if the object was not explicitly configured with a Tab Order.
		''' </summary>
		''' <param name="target">The target for which the tab order will be returned.</param>
		''' <returns>The tab order of the control.</returns>
		Public Function GetTabOrder(ByVal target As System.Windows.Forms.Control) As Double
			Dim tabRef As TabOrderReference = Nothing
			If _References.TryGetValue(target, tabRef) Then
				Return tabRef._TabOrder
			Else
				Return -1
			End If
		End Function
		''' <summary>
		''' Sets the Tab Order of the specified object.  To remove an object from the Tab List, specify -1.
		''' </summary>
		''' <param name="target">The target for which the tab order will be set.</param>
		''' <param name="value">The value to which the TabOrder will be set for that control.</param>
		Public Sub SetTabOrder(ByVal target As System.Windows.Forms.Control, ByVal value As Double)
			' Any negative value removes the control, not only -1, while zero and above add the
			' control or move it.
			If value < 0 Then
				RemoveFromTabSequence(target)
			Else
				AddToTabSequence(target, value)
			End If
		End Sub
#End Region


		''' <summary>
		''' Determines whether Enter advances to the next control.
		''' </summary>
		<System.ComponentModel.Description("Determines whether Enter advances to the next control.")> _
		<System.ComponentModel.DefaultValue(False)> _
		Public Property EnterAdvances() As Boolean
			Get
				Return _EnterAdvances
			End Get
			Set(ByVal value As Boolean)
				_EnterAdvances = value
			End Set
		End Property

	End Class

End Namespace
