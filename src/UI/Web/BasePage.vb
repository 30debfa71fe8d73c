' Keeps business objects in session state for a web page and moves values between them and the
' page's bindable controls. Before Load, every public page property whose type derives from
' BusinessLayer is filled from the session, or from a new instance cached there, and recorded by
' property name. The control tree is then walked to collect every bindable control, and on a
' postback their posted values are copied into the business objects. During PreRender the business
' objects' values are pushed back out to the same controls.
Imports System.Reflection
Imports System.Web.UI
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Rules
Imports VelmeNex.StrataFrame.Business
Imports System.Collections.Generic

Namespace UI.Web

	Public Class BasePage
		Inherits System.Web.UI.Page
		Implements IBasePage

#Region "Member variables"

		''' <summary>
		''' Rebuilt from the whole control tree by GetListOfControls; both binding passes iterate
		''' this list.
		''' </summary>
		Private _BoundControls As New List(Of IWebBusinessBindable)
		''' <summary>
		''' Keyed by page property name, which is also the session key and the name controls give in
		''' BusinessObjectName.
		''' </summary>
		Private _BusinessObjects As New Dictionary(Of String, BusinessLayer)
		''' <summary>
		''' Set on the first initialization so later calls, from PreLoad or from GetBusinessObject,
		''' do not reload from the session a second time.
		''' </summary>
		Private _BusinessObjectsInitialized As Boolean
		Private _CustomErrorClass As String = String.Empty
		Private _ErrorIcon As String = "/images/BrokenRule.png"
		Private _IconSize As New Size(16, 16)
		Private _RenderIEBrokenRuleDifferent As Boolean = True

#End Region

		Public Sub New()
			MyBase.New()
		End Sub

#Region "Events"

		''' <summary>
		''' Order matters: business objects must exist before controls are bound against them.
		''' Posted values are copied in only on postbacks, since a first request has nothing posted.
		''' PreLoad runs before Load, so page code in Load already sees the updated objects.
		''' </summary>
		Private Sub Page_PreLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreLoad
			InitializeBusinessObjects(GetBusinessObjectInfos)
			GetListOfControls()
			If IsPostBack Then
				BindBackControls(False)
			End If
		End Sub

		''' <summary>
		''' PreRender runs after postback event handlers, so controls show the business object state
		''' as those handlers left it.
		''' </summary>
		Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
			BindControls(False)
		End Sub

#End Region

#Region "Properties"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public ReadOnly Property BoundControls() As List(Of IWebBusinessBindable)
			Get
				Return _BoundControls
			End Get
		End Property

		''' <summary>
		''' Gets/Sets the cascasing style-sheet definition used to mark-up 
		''' controls with broken rules.
		''' </summary>
		Public Property CustomErrorClass() As String
			Get
				Return _CustomErrorClass
			End Get
			Set(ByVal value As String)
				_CustomErrorClass = value
			End Set
		End Property

		''' <summary>
		''' The path to the icon to be used when a broken rule is found. Relative to the root
		''' web directory.
		''' </summary>
		Public Property ErrorIcon() As String
			Get
				Return _ErrorIcon
			End Get
			Set(ByVal value As String)
				_ErrorIcon = value
			End Set
		End Property

		''' <summary>
		''' Gets/Sets whether or not to render the broken rule differently when the
		''' user is using Internet Explorer.  Each version of IE renders the border
		''' differently.
		''' </summary>
		Public Property RenderIEBrokenRuleDifferent() As Boolean
			Get
				Return _RenderIEBrokenRuleDifferent
			End Get
			Set(ByVal value As Boolean)
				_RenderIEBrokenRuleDifferent = value
			End Set
		End Property

		''' <summary>
		''' The size of the ErrorIcon
		''' </summary>
		Public Property IconSize() As Size
			Get
				Return _IconSize
			End Get
			Set(ByVal value As Size)
				_IconSize = value
			End Set
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Performs the initial bind of the controls on this page.
		''' </summary>
		Private Sub InitializeBusinessObjects(ByVal PropertyInfos() As PropertyInfo)
			' Runs once per page instance; the flag is set before the loop, so a failure part-way
			' leaves it set.
			If _BusinessObjectsInitialized Then Return
			_BusinessObjectsInitialized = True

			For Each pi As PropertyInfo In PropertyInfos
				Dim piName As String = pi.Name
				' The session key is only the property name, so any page exposing a property of
				' the same name gets the same cached instance.
				Dim oBusinessObject As BusinessLayer = CType(Session.Item(piName), BusinessLayer)
				If oBusinessObject Is Nothing Then
					' Create and cache
					oBusinessObject = CType(Activator.CreateInstance(pi.PropertyType), BusinessLayer)
					Session.Add(piName, oBusinessObject)
				End If

				' Add the business object to the dictionary list of all
				' business objects.
				If _BusinessObjects.ContainsKey(piName) Then
					_BusinessObjects.Item(piName) = oBusinessObject
				Else
					_BusinessObjects.Add(piName, oBusinessObject)
				End If

				' Set the value of the property to the newly resurrected
				' business object.
				pi.SetValue(Me, oBusinessObject, Nothing)

			Next

		End Sub

		''' <summary>
		''' IsSubclassOf excludes the base type itself, so a property declared exactly as
		''' BusinessLayer is not picked up; only derived types are.
		''' </summary>
		Private Function GetBusinessObjectInfos() As PropertyInfo()
			Dim pis As New List(Of PropertyInfo)
			For Each pi As PropertyInfo In Me.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
				If pi.PropertyType.IsSubclassOf(GetType(BusinessLayer)) Then
					pis.Add(pi)
				End If
			Next
			Return pis.ToArray
		End Function

		''' <summary>
		''' Pushes business object values into controls. A control's primary binding applies only
		''' when both BindingField and BusinessObjectName are set and its direction flags include
		''' BoToUi; each additional binding is checked on its own flags. Pass True to rescan the
		''' control tree first.
		''' </summary>
		Protected Sub BindControls(ByVal updateControlList As Boolean)
			Dim oCurControl As IWebBusinessBindable = Nothing
			Try
				' Get list of controls
				If updateControlList Then GetListOfControls()

				For Each oCurControl In _BoundControls
					Try
						' Check to see if the control is bound
						If oCurControl.BindingField.Length > 0 AndAlso oCurControl.BusinessObjectName.Length > 0 Then
							If (oCurControl.BindingDirection And BindingDirections.BoToUi) > 0 Then
								_BusinessObjects.Item(oCurControl.BusinessObjectName).BindDataToWebControlPrimary(oCurControl)
							End If
						End If

						' Bind additional controls.
						If oCurControl.HasAdditionalBindings Then
							For Each bi As IWebBinding In CType(oCurControl, IWebAdditionalBindings).AdditionalBindings
								If (bi.BindingDirection And BindingDirections.BoToUi) > 0 Then
									_BusinessObjects.Item(bi.BusinessObjectName).BindDataToWebControl(oCurControl, bi)
								End If
							Next
						End If

					Catch ex As Exception
						' Any failure is rethrown naming the control's ID, including a
						' BusinessObjectName with no matching page property, which makes the
						' dictionary lookup throw. Every collected bindable came from the control
						' tree, so the cast to Control holds.
						Throw New UI.UIException("An error occurred while binding data to the web control '" & CType(oCurControl, Control).ID & "'.", ex)
					End Try
				Next

			Finally
			End Try
		End Sub

		''' <summary>
		''' Mirror of BindControls for the UiToBo direction: posted control values are written into
		''' the named business objects. A control whose flags include both directions takes part in
		''' both passes.
		''' </summary>
		Protected Sub BindBackControls(ByVal updateControlList As Boolean)
			Dim oCurControl As IWebBusinessBindable = Nothing
			Try
				' Get list of controls
				If updateControlList Then GetListOfControls()

				For Each oCurControl In _BoundControls
					Try
						If oCurControl.BindingField.Length > 0 AndAlso oCurControl.BusinessObjectName.Length > 0 Then
							If (oCurControl.BindingDirection And BindingDirections.UiToBo) > 0 Then
								' The control is passed both as the source of the value and as its
								' own binding description.
								_BusinessObjects.Item(oCurControl.BusinessObjectName).BindDataFromWebControl(oCurControl, oCurControl)
							End If
						End If

						' Bind additional controls.
						If oCurControl.HasAdditionalBindings Then
							For Each bi As IWebBinding In CType(oCurControl, IWebAdditionalBindings).AdditionalBindings
								If (bi.BindingDirection And BindingDirections.UiToBo) > 0 Then
									_BusinessObjects.Item(bi.BusinessObjectName).BindDataFromWebControl(oCurControl, bi)
								End If
							Next
						End If
					Catch ex As Exception
						' Same wrapping as in BindControls, so a failed read-back also reports the
						' control's ID.
						Throw New UI.UIException("An error occurred while binding data to the web control '" & CType(oCurControl, Control).ID & "'.", ex)
					End Try
				Next

			Finally
			End Try
		End Sub

		''' <summary>
		''' Clearing first means controls added or removed since the last scan are picked up.
		''' </summary>
		Private Sub GetListOfControls()
			_BoundControls.Clear()
			For Each ctlCntrl As Control In Controls
				ParseChildControl(ctlCntrl)
			Next
		End Sub

		''' <summary>
		''' Depth-first and pre-order: a parent is listed before its children, and bindables nested
		''' inside other bindables are included.
		''' </summary>
		Private Sub ParseChildControl(ByVal ControlToParse As Control)
			Dim wbb As IWebBusinessBindable = TryCast(ControlToParse, IWebBusinessBindable)
			If wbb IsNot Nothing Then
				_BoundControls.Add(wbb)
			End If

			For Each ctlCntrl As Control In ControlToParse.Controls
				ParseChildControl(ctlCntrl)
			Next
		End Sub

#End Region

		''' <summary>
		''' Can be called before PreLoad, for example by a data source control. In that case the
		''' objects are initialized lazily and the lookup is retried once. The retry cannot recurse
		''' further because initialization sets the flag.
		''' </summary>
		Public Function GetBusinessObject(ByVal Name As String) As VelmeNex.StrataFrame.Business.BusinessLayer Implements IBasePage.GetBusinessObject
			Dim bo As BusinessLayer = Nothing
			If _BusinessObjects.TryGetValue(Name, bo) Then
				Return bo
			End If
			If Not _BusinessObjectsInitialized Then
				InitializeBusinessObjects(GetBusinessObjectInfos)
				Return GetBusinessObject(Name)
			End If
			Throw New InvalidOperationException("The business object '" & Name & "' could not be found on this page.  BusinessObjectsInitialized: " & _BusinessObjectsInitialized.ToString & " BusinessObjectsCount: " & _BusinessObjects.Count.ToString)
		End Function

		''' <summary>
		''' Works from reflection alone, so it needs neither initialization nor session access.
		''' </summary>
		Public Function GetBusinessObjectNames() As String() Implements IBasePage.GetBusinessObjectNames
			' Get list of this page's business object names.
			Dim Names As New List(Of String)
			For Each pi As PropertyInfo In GetBusinessObjectInfos()
				Names.Add(pi.Name)
			Next
			Return Names.ToArray
		End Function

	End Class

End Namespace
