Imports System
Imports System.Collections
Imports System.Collections.ObjectModel

Namespace Application

	''' <summary>
	''' Forms is created empty and cannot be replaced, so handlers list main forms by adding to it.
	''' </summary>
	Public Class InitializingApplicationEventArgs
		Inherits EventArgs
#Region "Attributes"
		Private _Forms As New MainFormTypeCollection
#End Region

#Region "Properties"
		Public ReadOnly Property Forms() As MainFormTypeCollection
			Get
				Return _Forms
			End Get
		End Property
#End Region
	End Class

	''' <summary>
	''' Only this assembly creates these. FormType and FormInitArgs read through to the item passed
	''' in, so arguments added here land in that item's own list.
	''' </summary>
	Public Class ShowLoginAndInitFormEventArgs
		Inherits EventArgs
#Region "Attributes"
		Private _FormIndex As Integer = 0
		''' <summary>
		''' The main form is shown unless a handler sets this to False.
		''' </summary>
		Private _ShowMainForm As Boolean = True
		Private _MainFormType As MainFormType
#End Region

		Friend Sub New(ByVal FormTypeItem As MainFormType, ByVal MainFormIndex As Integer)
			_MainFormType = FormTypeItem
			_FormIndex = MainFormIndex
		End Sub

#Region "Properties"
		Public ReadOnly Property FormIndex() As Integer
			Get
				Return _FormIndex
			End Get
		End Property
		''' <summary>
		''' True if the main form should be shown, after login and pre-processing, false if not.
		''' </summary>
		Public Property ShowMainForm() As Boolean
			Get
				Return _ShowMainForm
			End Get
			Set(ByVal Value As Boolean)
				_ShowMainForm = Value
			End Set
		End Property

		Public ReadOnly Property FormType() As Type
			Get
				Return _MainFormType.FormType
			End Get
		End Property

		''' <summary>
		''' Gets the collection where startup initialization arguments are stored. This collection will be used to
		''' initialize the main form in the application.
		''' </summary>
		Public ReadOnly Property FormInitArgs() As ArrayList
			Get
				Return _MainFormType.FormInitArgs
			End Get
		End Property

#End Region
	End Class
	''' <summary>
	''' Arguments used to control the showing of application gateways or main forms
	''' </summary>
	Public Class ShowGatewayEventArgs
		Inherits EventArgs
#Region "Attributes"
		''' <summary>
		''' By default the application keeps running and the gateway is not reopened after the main
		''' form closes.
		''' </summary>
		Private _ExitApplication As Boolean = False
		Private _ShowGatewayAfterMainFormClose As Boolean = False
		''' <summary>
		''' Zero selects the first tab; no range check is made here.
		''' </summary>
		Private _FormIndexToShow As Integer = 0
#End Region
#Region "Properties"
		''' <summary>
		''' True if the application should be closed, false if not.
		''' </summary>
		''' <remarks>If this property is set to true, the application gateway forms will not be shown</remarks>
		Public Property ExitApplication() As Boolean
			Get
				Return _ExitApplication
			End Get
			Set(ByVal Value As Boolean)
				_ExitApplication = Value
			End Set
		End Property
		''' <summary>
		''' True if the application gateway should be shown after the main form, false if not.
		''' </summary>
		Public Property ShowGatewayAfterMainFormClose() As Boolean
			Get
				Return _ShowGatewayAfterMainFormClose
			End Get
			Set(ByVal Value As Boolean)
				_ShowGatewayAfterMainFormClose = Value
			End Set
		End Property
		''' <summary>
		''' Allows setting of the form index for the application gateway tab that should be shown when the
		''' application gateway is opened.
		''' </summary>
		''' <remarks>On the ApplicationGateway, the index of the ApplicationGatewayTab to display</remarks>
		Public Property FormIndexToShow() As Integer
			Get
				Return _FormIndexToShow
			End Get
			Set(ByVal Value As Integer)
				_FormIndexToShow = Value
			End Set
		End Property
#End Region
	End Class
End Namespace
