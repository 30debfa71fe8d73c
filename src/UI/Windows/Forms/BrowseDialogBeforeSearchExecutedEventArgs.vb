Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Data

Namespace UI.Windows.Forms
	''' <summary>
	''' Carries the dialog, business object and query information as given at construction. The
	''' properties have no setters, so handlers cannot swap these references.
	''' </summary>
	Public Class BrowseDialogBeforeSearchExecutedEventArgs
		Inherits EventArgs
		Dim _BrowseInstance As BrowseDialog
		Dim _BusinessObjectForQuery As BusinessLayer
		Dim _QueryInfo As QueryInformation
		Public Sub New(
									Browse As BrowseDialog,
									ByVal businessObject As BusinessLayer,
									ByVal queryInfo As QueryInformation)

			_BrowseInstance = Browse
			_BusinessObjectForQuery = businessObject
			_QueryInfo = queryInfo

		End Sub
		''' <summary>
		''' Gets the instance of the browse dialog
		''' </summary>
		Public ReadOnly Property BrowseInstance As BrowseDialog
			Get
				Return _BrowseInstance
			End Get
		End Property
		''' <summary>
		''' Gets the current business object loaded in the browse dialog
		''' </summary>
		Public ReadOnly Property BusinessObjectForQuery As BusinessLayer
			Get
				Return _BusinessObjectForQuery
			End Get
		End Property
		''' <summary>
		''' gets the query information applied to the query
		''' </summary>
		Public ReadOnly Property QueryInfo As QueryInformation
			Get
				Return _QueryInfo
			End Get
		End Property
	End Class
End Namespace
