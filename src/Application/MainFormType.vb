' Keeps an indexable list of entries, each pairing a form Type with its own ArrayList of
' initialization arguments. Every Add overload ends in the one taking a MainFormType, which
' appends to the base collection's inner list; the single-Type overload passes an empty argument
' list.
Imports System
Imports System.Collections

Namespace Application

	Public Class MainFormTypeCollection
		Inherits CollectionBase

		Public Sub New()

		End Sub

		Public Sub Add(ByVal FormType As Type)
			'Pass to overload
			Add(FormType, New ArrayList)
		End Sub

		Public Sub Add(ByVal FormType As Type, ByVal InitArgs As ArrayList)
			Dim FormTypeItem As MainFormType

			FormTypeItem = New MainFormType
			FormTypeItem.FormType = FormType
			' Elements are copied into the entry's own list, so items added to InitArgs afterwards
			' do not reach the entry.
			FormTypeItem.FormInitArgs.AddRange(InitArgs)

			Add(FormTypeItem)

		End Sub

		Public Sub Add(ByVal FormTypeItem As MainFormType)
			InnerList.Add(FormTypeItem)
		End Sub

		Public Sub Remove(ByVal FormTypeItem As MainFormType)
			InnerList.Remove(FormTypeItem)
		End Sub

		Default Public Property Item(ByVal Index As Integer) As MainFormType
			Get
				Return CType(InnerList(Index), MainFormType)
			End Get
			Set(ByVal Value As MainFormType)
				InnerList(Index) = Value
			End Set
		End Property

	End Class

	Public Class MainFormType

#Region "Attributes"
		Private _FormType As Type
		Private _FormInitArgs As New ArrayList
#End Region

		Public Property FormType() As Type
			Get
				Return _FormType
			End Get
			Set(ByVal Value As Type)
				_FormType = Value
			End Set
		End Property

		Public ReadOnly Property FormInitArgs() As ArrayList
			Get
				Return _FormInitArgs
			End Get
		End Property

	End Class

End Namespace
