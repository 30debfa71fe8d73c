' Exposes a business object held by a BasePage as an ASP.NET data source, so data-bound controls
' can select, page, sort, insert, update and delete its rows. The source control finds its
' business object by name through the hosting page and builds a fresh view each time one is
' requested, disposing the previous view. The view applies the requested sort, reports the total
' row count and returns a structure enumerator that skips to the start row and stops after the
' page size. Edits locate the row by its primary key values and then write the supplied field
' values into the business object.
Imports VelmeNex.StrataFrame.Business
Imports System.Web.UI
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Design
Imports System.ComponentModel.Design

Namespace UI.Web

	<System.Web.UI.ToolboxData("<{0}:WebBusinessBindingSource runat=server></{0}:WebBusinessBindingSource>"), _
	 DesignerAttribute("VelmeNex.StrataFrame.Extensibility.WebBusinessBindingSourceDesigner, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
	Public Class WebBusinessBindingSource
		Inherits System.Web.UI.DataSourceControl

#Region "Member variables"

		''' <summary>
		''' Passed to every new view and on to the business object's enumerable when rows are
		''' selected.
		''' </summary>
		Private _AutoDisposeHandlersAndObjects As Boolean = False
		Private _BusinessObjectName As String
		Private _DataView As WebBusinessBindingSourceView

#End Region

#Region "Properties"

		<Category("StrataFrame: Framework"), Description("When set to true, the handlers and objects will be automatically disposed.  Caution, though this is a better and cleaner process, certain web grids, such as DevExpress, excessively enumerate over the data source causing errors.  If the GridView is being used, then you will most definitely want to set this to true to clean things up."), DefaultValue(False)>
		Public Property AutoDisposeHandlersAndObjects As Boolean
			Get
				Return _AutoDisposeHandlersAndObjects
			End Get
			Set(ByVal value As Boolean)
				If _AutoDisposeHandlersAndObjects <> value Then
					_AutoDisposeHandlersAndObjects = value
				End If
			End Set
		End Property

		''' <summary>
		''' The name of the business object that this control is bound to.
		''' </summary>
		<Category("StrataFrame: Framework"), Description("The business object to which this control is bound."), DefaultValue(""), Editor("VelmeNex.StrataFrame.Extensibility.BusinessObjectNameTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.7.20520.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))>
		Public Property BusinessObjectName() As String
			Get
				Return Me._BusinessObjectName
			End Get
			Set(ByVal value As String)
				Me._BusinessObjectName = value
			End Set
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' The current view is disposed too, which in turn disposes its enumerator.
		''' </summary>
		Public Overrides Sub Dispose()
			MyBase.Dispose()
			If (_DataView IsNot Nothing) Then
				_DataView.Dispose()
				_DataView = Nothing
			End If
		End Sub

		''' <summary>
		''' Retrieves the view for this control.
		''' </summary>
		Protected Overrides Function GetView(ByVal viewName As String) As System.Web.UI.DataSourceView
			' Every request replaces the view, so the view always holds the business object the
			' page resolves at this moment.
			If (_DataView IsNot Nothing) Then
				_DataView.Dispose()
				_DataView = Nothing
			End If

			' GetBusinessObject throws unless the control sits on a BasePage.
			_DataView = New WebBusinessBindingSourceView(Me, viewName, GetBusinessObject, _AutoDisposeHandlersAndObjects)
			Return _DataView
		End Function

		''' <summary>
		''' Retrieves the view names for this control.
		''' </summary>
		Protected Overrides Function GetViewNames() As System.Collections.ICollection
			' Exactly one view, named after the business object.
			Return New String() {_BusinessObjectName}
		End Function

		Public Function GetBusinessObject() As VelmeNex.StrataFrame.Business.BusinessLayer
			Dim bp As BasePage = TryCast(Page, BasePage)
			If bp Is Nothing Then
				Throw New Exception("The WebBusinessBindingSource can only be used with a StrataFrame BasePage.")
			End If
			Return bp.GetBusinessObject(_BusinessObjectName)
		End Function

		Public ReadOnly Property DataView As WebBusinessBindingSourceView
			Get
				Return _DataView
			End Get
		End Property

		''' <summary>
		''' View state is always off and assignments are ignored, so this control keeps nothing
		''' between requests.
		''' </summary>
		Public Overrides Property EnableViewState As Boolean
			Get
				Return False
			End Get
			Set(value As Boolean)
			End Set
		End Property

#End Region

	End Class

	''' <summary>
	''' Performs the data operations for one business object. Paging and sorting happen in
	''' ExecuteSelect; edits seek to the row by key first.
	''' </summary>
	Public Class WebBusinessBindingSourceView
		Inherits System.Web.UI.DataSourceView
		Implements IDisposable

#Region "Member variables"

		''' <summary>
		''' Kept only to pass on to each new enumerator.
		''' </summary>
		Private _AutoDisposeHandlersAndObjects As Boolean = False
		Private _BusinessObject As BusinessLayer
		Private _CurrentEnumerator As WBBSEnumerator
		Private _Source As WebBusinessBindingSource

#Region "IDisposable Support"
		Private disposedValue As Boolean = False        ' To detect redundant calls

		' IDisposable
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' Only the enumerator is released here; the business object belongs to the page and is
			' left alone.
			If Not Me.disposedValue Then
				If disposing Then
					Try
						_CurrentEnumerator.Dispose()
						_CurrentEnumerator = Nothing
					Catch

					End Try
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

#End Region

		''' <summary>
		''' The business object is fixed for the lifetime of this view; a new one is obtained only
		''' through a new GetView call.
		''' </summary>
		Public Sub New(ByVal owner As WebBusinessBindingSource, ByVal name As String, ByVal bo As BusinessLayer, ByVal autoDisposeHandlersAndObjects As Boolean)
			MyBase.New(owner, name)
			_AutoDisposeHandlersAndObjects = autoDisposeHandlersAndObjects
			_BusinessObject = bo
			_Source = owner
		End Sub

#Region "Properties"

		''' <summary>
		''' All capabilities are reported as available, so bound grids enable editing, paging and
		''' sorting against this view.
		''' </summary>
		Public Overrides ReadOnly Property CanDelete() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanInsert() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanPage() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanRetrieveTotalRowCount() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanSort() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanUpdate() As Boolean
			Get
				Return True
			End Get
		End Property

		Public ReadOnly Property CurrentEnumerator As WBBSEnumerator
			Get
				Return _CurrentEnumerator
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Values are gathered in PrimaryKeyFields order, whatever order the dictionary holds. For
		''' example, with key fields {"OrderId","LineNo"} and keys {LineNo=2, OrderId=7}, the seek
		''' value is {7, 2}. A count mismatch, such as a single key for a two-field primary key,
		''' throws before any seek.
		''' </summary>
		Private Sub SeekToBoRecord(ByVal keys As IDictionary)
			If keys.Count = 0 OrElse keys.Count <> _BusinessObject.PrimaryKeyFields.Length Then
				Throw New InvalidOperationException("The DataKeyFields must be set to the PrimaryKeys of the business object.")
			End If

			Dim pks As New List(Of Object)(_BusinessObject.PrimaryKeyFields.Length)
			For Each k As String In _BusinessObject.PrimaryKeyFields
				pks.Add(keys.Item(k))
			Next

			If Not _BusinessObject.SeekToPrimaryKey(New PrimaryKeyValue(pks.ToArray)) Then
				Throw New Exception("The edited record could not be found within the business object.")
			End If
		End Sub

		Protected Overrides Function ExecuteDelete(ByVal keys As IDictionary, ByVal oldValues As IDictionary) As Integer
			SeekToBoRecord(keys)

			_BusinessObject.DeleteCurrentRow(True, True)

			' Raising DataSourceViewChanged tells bound controls to select their data again.
			OnDataSourceViewChanged(EventArgs.Empty)
		End Function

		Protected Overrides Function ExecuteInsert(ByVal values As IDictionary) As Integer
			' The sort is cleared while the new row is created and filled, then the saved
			' expression is restored so later selects keep the same order.
			Dim SavedSort As String = _BusinessObject.Sort
			_BusinessObject.Sort = String.Empty
			_BusinessObject.NewRow()
			For Each k As String In values.Keys
				_BusinessObject.Item(k) = values.Item(k)
			Next
			_BusinessObject.Sort = SavedSort
			OnDataSourceViewChanged(EventArgs.Empty)
		End Function

		Protected Overrides Function ExecuteSelect(ByVal arguments As System.Web.UI.DataSourceSelectArguments) As System.Collections.IEnumerable
			Dim pos As Integer = arguments.StartRowIndex
			Dim max As Integer = arguments.MaximumRows

			' Sort the business object
			arguments.TotalRowCount = _BusinessObject.Count
			' An empty SortExpression clears any previous sort.
			_BusinessObject.Sort = arguments.SortExpression

			' Create an enumerator
			Try
				_CurrentEnumerator.Dispose()
				_CurrentEnumerator = Nothing
			Catch
			End Try
			_CurrentEnumerator = New WBBSEnumerator(_BusinessObject, pos, max, _AutoDisposeHandlersAndObjects)

			Return _CurrentEnumerator
		End Function

		Protected Overrides Function ExecuteUpdate(ByVal keys As IDictionary, ByVal values As IDictionary, ByVal oldValues As IDictionary) As Integer
			SeekToBoRecord(keys)

			For Each k As String In values.Keys
				_BusinessObject.Item(k) = values.Item(k)
			Next

			OnDataSourceViewChanged(EventArgs.Empty)
		End Function

		''' <summary>
		''' The base Select calls ExecuteSelect and passes its result to the callback.
		''' </summary>
		Public Overrides Sub [Select](ByVal arguments As System.Web.UI.DataSourceSelectArguments, ByVal callback As System.Web.UI.DataSourceViewSelectCallback)
			MyBase.Select(arguments, callback)
			Return
		End Sub

#End Region

		''' <summary>
		''' Pages over the business object's enumerator. Because this is a structure, GetEnumerator
		''' returns a boxed copy: the counters are copied, but the wrapped enumerator is shared.
		''' </summary>
		Public Structure WBBSEnumerator
			Implements IEnumerator
			Implements IEnumerable
			Implements IDisposable

			Private _BusinessObjectEnumerator As IEnumerator
			Private _CurrentCount As Integer
			Private _MaxCount As Integer
			Private _StartIndex As Integer

			Public ReadOnly Property Current As Object Implements IEnumerator.Current
				Get
					Return _BusinessObjectEnumerator.Current
				End Get
			End Property

			Public Sub New(ByVal bo As BusinessLayer, ByVal start As Integer, ByVal count As Integer, ByVal autoDisposeHandlersAndObjects As Boolean)
				_BusinessObjectEnumerator = bo.GetEnumerable(True, autoDisposeHandlersAndObjects).GetEnumerator
				_CurrentCount = 0
				_MaxCount = count
				_StartIndex = start
			End Sub

			''' <summary>
			''' The first call skips StartIndex rows, then each call admits one row until MaxCount
			''' is reached. For example, with start 10 and max 5, the first call skips rows 0
			''' through 9 and lands on row 10. The fifth call lands on row 14, and the sixth returns
			''' False. A MaxCount of zero means no limit, and running out of rows while skipping
			''' returns False.
			''' </summary>
			Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
				' Move forward the required amount, if we're at the start
				If _CurrentCount = 0 Then
					For i As Integer = 0 To _StartIndex - 1
						If Not _BusinessObjectEnumerator.MoveNext Then
							Return False
						End If
					Next
				End If

				' Determine the maximum number of records
				If _MaxCount > 0 AndAlso _CurrentCount >= _MaxCount Then
					' No more records
					Return False
				End If

				_CurrentCount += 1
				Return _BusinessObjectEnumerator.MoveNext()
			End Function

			''' <summary>
			''' Zeroing the count makes the next MoveNext skip the start rows again; this relies on
			''' the wrapped enumerator supporting Reset.
			''' </summary>
			Public Sub Reset() Implements IEnumerator.Reset
				_CurrentCount = 0
				_BusinessObjectEnumerator.Reset()
			End Sub

			Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
				Return Me
			End Function

			Public Sub Dispose() Implements IDisposable.Dispose
			End Sub

		End Structure

	End Class

End Namespace
