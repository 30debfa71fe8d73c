Option Strict On
Option Explicit On 

Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Extensibility
Imports System.ComponentModel

Namespace UI.Windows.Forms

	''' <summary>
	''' Base class for all browse information panels.
	''' </summary>
	''' <remarks></remarks>
	<System.ComponentModel.ToolboxItem(False), _
	  DefaultEvent("RowChanged"), _
	  HideFromExtensibilityAttribute()> _
	Public Class BrowseDialogInformationPanel
		Implements IBrowseDialogInformationPanel

#Region "Declarations"

		Public Event RowChanged(ByVal e As BrowseDialogRowChangedEventArgs)

		''' <summary>
		''' Delegate used to raise the RowChanged event on the control's thread.
		''' </summary>
		''' <remarks></remarks>
		Private Delegate Sub RowChanged_Delegate(ByVal e As BrowseDialogRowChangedEventArgs)

		''' <summary>
		''' The business object type to dispaly in this information panel.
		''' </summary>
		''' <remarks></remarks>
		Private _BusinessObjectType As String = ""

		''' <summary>
		''' The reference to the browse dialog control (hidden).
		''' </summary>
		''' <remarks></remarks>
		Private _BrowseDialogReference As BrowseDialog

		''' <summary>
		''' The reference to the active window for the browse dialog control so properties can be fetched easily.
		''' </summary>
		''' <remarks></remarks>
		Private _BrowseDialogWindowReference As BrowseDialogWindow

		''' <summary>
		''' Reference to the business object that this control is bound to.
		''' </summary>
		''' <remarks></remarks>
		Private _BusinessObject As BusinessLayer

#End Region

#Region "Event Definitions & Raising"

		''' <summary>
		''' Provides a mechanism for raising events from this control on the control's thread.
		''' </summary>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub InvokeRowChanged(ByVal e As BrowseDialogRowChangedEventArgs)
			RaiseEvent RowChanged(e)
		End Sub

        ''' <summary>
        ''' May be called from a worker thread. Invoke marshals the event onto the control's thread
        ''' and blocks until the handlers return. Before a handle exists, InvokeRequired reports
        ''' False and the event is raised on the calling thread.
        ''' </summary>
        Public Sub RaiseRowChangedEvent(ByVal e As BrowseDialogRowChangedEventArgs) Implements IBrowseDialogInformationPanel.RaiseRowChangedEvent
            If Me.InvokeRequired Then
                Me.Invoke(New RowChanged_Delegate(AddressOf Me.InvokeRowChanged), New Object() {e})
            Else
                Me.InvokeRowChanged(e)
            End If
        End Sub

#End Region

#Region "User Created Subs / Functions"

		Private Function ShouldSerializeBusinessObjectType() As Boolean
			' Blank or whitespace-only types are not written by the designer. A Nothing value
			' makes Trim throw here.
			Return (_BusinessObjectType.Trim.Length > 0)
		End Function

		Private Sub ResetBusinessObjectType()
			_BusinessObjectType = ""
		End Sub

#End Region

#Region "Public Properties"

		''' <summary>
		''' The business object type that this information panel will display
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property BusinessObjectType() As String Implements IBrowseDialogInformationPanel.BusinessObjectType
			Get
				Return _BusinessObjectType
			End Get
			Set(ByVal Value As String)
				_BusinessObjectType = Value
			End Set
		End Property

		''' <summary>
		''' Sets or returns a reference to the browse dialog object used to display this information panel.
		''' </summary>
		''' <remarks></remarks>
		<Browsable(False), _
		Description("A reference to the active browse dialog control."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property BrowseDialogReference() As BrowseDialog
			Get
				Return _BrowseDialogReference
			End Get
			Friend Set(ByVal Value As BrowseDialog)
				_BrowseDialogReference = Value
			End Set
		End Property

		''' <summary>
		''' This property references the browse dialog window that this control is used in.  Since the browse dialog
		''' window is the control that actually does all the work, instead of looking at a reference to the control
		''' and finding the window, we have implementors set the reference to the window here so the collaboritive
		''' paradigm doesnt have the back-and-forth impedance mismatch.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Browsable(False), _
		  DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		  Description("A reference to the active browse dialog window on which this control sits when created.")> _
		Public Property BrowseDialogWindowReference() As BrowseDialogWindow
			Get
				Return _BrowseDialogWindowReference
			End Get
			Friend Set(ByVal Value As BrowseDialogWindow)
				_BrowseDialogWindowReference = Value
			End Set
		End Property

		''' <summary>
		''' A reference to the business object that controls on this form will bind their properties to.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overloads Property BusinessObject() As BusinessLayer
			Get
				Return _BusinessObject
			End Get
			Set(ByVal Value As BusinessLayer)
				' Only stores the reference, so controls already filled on Load are not updated.
				_BusinessObject = Value
			End Set
		End Property

#End Region

#Region "Constructor"

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
		End Sub

#End Region

#Region "Public Methods"

		''' <summary>
		''' Provides a mechanism for associating the business object to the controls on the screen, since we're forcing
		''' all child classes to derive from IBusinessObjectBindable, we know that all children will be associatable with
		''' the business object represented here.
		''' </summary>
		''' <remarks></remarks>
		Private Sub AssociateBusinessObject(ByVal ParentControl As Control)
			Dim usingControl As Control
			For Each usingControl In ParentControl.Controls
				' The interface is looked up by name with case ignored. The CType below still
				' needs the control to implement IBusinessBindable itself.
				If Not usingControl.GetType().GetInterface("IBusinessBindable", True) Is Nothing Then
					Dim bindableControl As IBusinessBindable = CType(usingControl, IBusinessBindable)
					' Only controls with no business object and a non-blank BindingField are
					' filled. Controls already bound to another object keep it.
					If bindableControl.BusinessObject Is Nothing AndAlso bindableControl.BindingField.Trim.Length > 0 Then
						bindableControl.BusinessObject = _BusinessObject
					End If
					bindableControl = Nothing
				End If

				' Recurses into every child container, bound or not, so controls nested at any
				' depth are reached.
				If usingControl.Controls.Count > 0 Then
					AssociateBusinessObject(usingControl)
				End If
			Next
		End Sub

#End Region

#Region "Events"

		''' <summary>
		''' Binding happens only here, so BusinessObject must be set before the panel first loads.
		''' Assigning it later does not reach the controls.
		''' </summary>
		Private Sub BrowseDialogInformationPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
			'Take the business object and associate it to the parent controls on the form
			AssociateBusinessObject(Me)


		End Sub

#End Region
	End Class

End Namespace
