' A user control that gathers objects needing work at form load and hands them to a parent
' container or form, which drives their initialization. Pre-init objects are forwarded when
' ParentContainer is set and again at EndInit. Init objects and business objects are forwarded
' only when this control's own InitializeObject runs, right after its business object translations
' are remapped. InitObjectsToContainerNotForm picks which parent receives them.
' ExplicitInitializeFormLoadObjects instead runs the gathered objects here, once, with pre-init
' objects before init objects.
Imports System.ComponentModel

Namespace UI.Windows.Forms

	<VelmeNex.StrataFrame.Extensibility.HideFromExtensibility()> _
	Public Class UserControl
		Implements IContainerControl
		Implements VelmeNex.StrataFrame.UI.IPreInitOnFormLoad
		Implements System.ComponentModel.ISupportInitialize

		Public Sub New()
			MyBase.New()

			' The collection is created before InitializeComponent so designer code that fills
			' BOTranslations finds it already there.
			_BOTranslations = New BusinessObjectTranslationCollection

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
		End Sub

		''' <summary>
		''' When True, AddObjectToInitOnLoad and RemoveObjectFromInitOnFormLoad return without
		''' changing _ObjectsToInit; set through SetIgnoreObjectInitOrder.
		''' </summary>
		Private _IgnoreObjectInitializationOrders As Boolean = False
		Private _initObjectsToContainerNotForm As Boolean = False

		''' <summary>
		''' True sends forwarded objects to ParentContainer; False sends them to ParentForm, and
		''' only if that form implements IContainerControl.
		''' </summary>
		<DefaultValue(False), _
		 Category("StrataFrame: Framework")> _
		Public Property InitObjectsToContainerNotForm() As Boolean
			Get
				Return _initObjectsToContainerNotForm
			End Get
			Set(ByVal value As Boolean)
				_initObjectsToContainerNotForm = value
			End Set
		End Property

		Private _IsInitialized As Boolean = False

		Private _ObjectsToInit As List(Of IInitOnFormLoad) = New List(Of IInitOnFormLoad)
		''' <summary>
		''' Set once ExplicitInitializeFormLoadObjects has finished, so later calls return at once;
		''' nothing resets it.
		''' </summary>
		Private _areFormLoadObjectsExplicitlyCalled As Boolean
		Private _PreInitObjects As List(Of IPreInitOnFormLoad) = New List(Of IPreInitOnFormLoad)

		Private _BusinessObjects As List(Of Business.BusinessLayerBase) = New List(Of Business.BusinessLayerBase)

		<Browsable(False)> _
		Public Overridable ReadOnly Property AutoManageBOTranslations() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Content serialization makes the designer add items to the existing collection rather
		''' than assign a new one.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
		  Description("A collection of business object translations."), _
		  Category("StrataFrame: Framework")> _
		Public Property BOTranslations() As BusinessObjectTranslationCollection
			Get
				Return Me._BOTranslations
			End Get
			Set(ByVal Value As BusinessObjectTranslationCollection)
				Me._BOTranslations = Value
			End Set
		End Property

		Private _BOTranslations As BusinessObjectTranslationCollection

		Private _ParentContainer As IContainerControl

		Public Property ParentContainer() As IContainerControl Implements IParentContainer.ParentContainer
			Get
				Try
					' The getter only looks anything up at design time, and only while no parent
					' has been assigned.
					If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
						Dim host As System.ComponentModel.Design.IDesignerHost = _
							Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost))
						If Not (host Is Nothing) Then
							' A root that does not implement IContainerControl, or a root that is
							' this control itself, leaves the parent Nothing. Any other root
							' becomes the parent. Any exception is swallowed and the field is
							' returned unchanged.
							If Not (Array.IndexOf(host.RootComponent.GetType().GetInterfaces, _
									GetType(IContainerControl)) > -1) AndAlso _
										Not (host.RootComponent Is Me) Then
								'This occurs when the Parent designed container is not inherited from
								'the appropriare interface.  The intended use of the IParentContainer
								'interface is to abstraction identifying the parent container independant
								'of object inheritance of both container and components.  In this scenerio
								'it seems necessary to explicitly try to align given the lack of object
								'push functionality in the designer.
								_ParentContainer = Nothing

							ElseIf host.RootComponent Is Me Then
								'This occurs when the inheritance proeprty is not set appropriately
								_ParentContainer = Nothing

							Else
								_ParentContainer = CType(host.RootComponent, IContainerControl)

							End If
						End If
					End If
				Catch ex As Exception

				End Try

				Return _ParentContainer
			End Get
			Set(ByVal Value As IContainerControl)
				' Assigning first forwards this control's pre-init objects to ParentTarget. It
				' then registers the control itself with the new container, so the container will
				' pre-initialize it.
				_ParentContainer = Value

				AddPreInitObjectsToParent()
				If _ParentContainer IsNot Nothing Then
					_ParentContainer.AddObjectToPreInitOnLoad(Me)
				End If
			End Set
		End Property

		<Description("By default all BOTranslations use the ParentForm proeprty of the user control.  If the business objects to be translated reside on a container control other than the ParentForm, set this property.  This property assumes that the BOs that were assigned in the BOTranslations will exist within this container."), _
		Category("StrataFrame: Framework")> _
		Public Property TranslationObject() As ContainerControl
			Get
				Return _TranslationObject
			End Get
			Set(ByVal Value As ContainerControl)
				_TranslationObject = Value
			End Set
		End Property
		Private _TranslationObject As ContainerControl = Nothing

		''' <summary>
		''' Returns Nothing when no target applies, for example when ParentForm is Nothing or does
		''' not implement IContainerControl; callers then skip forwarding.
		''' </summary>
		Private ReadOnly Property ParentTarget() As IContainerControl
			Get
				If _initObjectsToContainerNotForm Then
					Return Me.ParentContainer
				Else
					Return TryCast(Me.ParentForm, IContainerControl)
				End If
			End Get
		End Property

		Private Sub AddObjectsToParentForm()
			Dim ParentTarget As IContainerControl = Me.ParentTarget
			' The parent's lists grow with each call, so this runs only once, through the guard in
			' InitializeObject.
			If Not (ParentTarget Is Nothing) Then
				'First add object to init
				For Each ObjectToInit As IInitOnFormLoad In _ObjectsToInit
					ParentTarget.AddObjectToInitOnLoad(ObjectToInit)
				Next

				For Each bizObject As Business.BusinessLayer In _BusinessObjects
					ParentTarget.AddBusinessObject(bizObject)
				Next
			End If
		End Sub

		Private Sub AddPreInitObjectsToParent()
			Dim ParentTarget As IContainerControl = Me.ParentTarget
			If Not (ParentTarget Is Nothing) Then
				For Each PreInitObject As IPreInitOnFormLoad In _PreInitObjects
					' Even when the target is ParentContainer, pre-init objects are forwarded only
					' once the control has a ParentForm.
					If Not (Me.ParentForm Is Nothing) Then
						ParentTarget.AddObjectToPreInitOnLoad(PreInitObject)
					End If
				Next
			End If
		End Sub

		Private Sub TranslateBusinessObjects()
			'Now we need to manage BOTranslations

			If AutoManageBOTranslations Then
				'If we are using a specific TranslationObject then
				'Remap the translations
				'Otherwise use the ParentForm to assign a default translation object
				If Not (_TranslationObject Is Nothing) Then
					'Remap the translations
					BusinessObjectTranslator.TranslateBusinessObjects(Me._BOTranslations, _
									Me._TranslationObject, Me)
				Else
					' With no TranslationObject set, translations are resolved against ParentForm.
					' AutoManageBOTranslations is always True here, so only an override can turn
					' translation off.
					BusinessObjectTranslator.TranslateBusinessObjects(Me._BOTranslations, _
															Me.ParentForm, Me)
				End If
			End If
		End Sub

		''' <summary>
		''' Runs locally what would otherwise be forwarded. Each list is sorted by
		''' LoadPriorityComparer, and each object raises ParentFormLoading before InitializeObject
		''' is called on it.
		''' </summary>
		Public Sub ExplicitInitializeFormLoadObjects()
			If Me._areFormLoadObjectsExplicitlyCalled Then Exit Sub

			Dim loadPriorityComparer As New LoadPriorityComparer

			Me._PreInitObjects.Sort(loadPriorityComparer)
			For Each obj As IPreInitOnFormLoad In Me._PreInitObjects
				' Each pre-init object must also implement IInitOnFormLoad, or this cast throws
				' InvalidCastException.
				CType(obj, IInitOnFormLoad).RaiseParentFormLoadingEvent()
				CType(obj, IInitOnFormLoad).InitializeObject()
			Next

			Me._ObjectsToInit.Sort(loadPriorityComparer)
			For Each Obj As IInitOnFormLoad In Me._ObjectsToInit
				Obj.RaiseParentFormLoadingEvent()
				Obj.InitializeObject()
			Next

			' The flag is set only after both loops finish. If an object throws, a later call runs
			' every object again from the start.
			Me._areFormLoadObjectsExplicitlyCalled = True
		End Sub

		Public Sub AddObjectToInitOnLoad(ByVal ObjectToInit As IInitOnFormLoad) _
				Implements IInitOnLoadParent.AddObjectToInitOnLoad
			' While init order is ignored, incoming objects are dropped rather than queued.
			If _IgnoreObjectInitializationOrders Then Exit Sub
			_ObjectsToInit.Add(ObjectToInit)
		End Sub

		Public Sub AddBusinessObject(ByVal BusinessObject As Business.BusinessLayerBase) Implements IBusinessObjectConsumer.AddBusinessObject
			_BusinessObjects.Add(BusinessObject)
		End Sub

		Public Sub AddObjectToPreInitOnLoad(ByVal ObjectToPreInit As IPreInitOnFormLoad) Implements IPreInitOnLoadParent.AddObjectToPreInitOnLoad
			_PreInitObjects.Add(ObjectToPreInit)
		End Sub

		Public Sub RemoveBusinessObject(ByVal BusinessObject As Business.BusinessLayerBase) Implements IBusinessObjectConsumer.RemoveBusinessObject
			_BusinessObjects.Remove(BusinessObject)
		End Sub

		Public Sub RemoveObjectFromInitOnFormLoad(ByVal ObjectToRemove As IInitOnFormLoad) Implements IInitOnLoadParent.RemoveObjectFromInitOnFormLoad
			If Me._IgnoreObjectInitializationOrders Then Exit Sub
			_ObjectsToInit.Remove(ObjectToRemove)
		End Sub

		Public Sub SetIgnoreObjectInitOrder(ByVal ignoreInitialzationOrders As Boolean) Implements IInitOnLoadParent.SetIgnoreObjectInitOrder
			_IgnoreObjectInitializationOrders = ignoreInitialzationOrders
		End Sub


		''' <summary>
		''' Priority is fixed at 0, and assigned values are discarded.
		''' </summary>
		Protected Property InitializationPriority() As Integer _
			Implements IInitOnFormLoad.InitializationPriority
			Get
				Return 0
			End Get
			Set(ByVal Value As Integer)

			End Set
		End Property

		Protected Overridable Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
			' The flag is set before any work, so a re-entrant or repeated call returns without
			' translating or forwarding a second time.
			If _IsInitialized Then Exit Sub

			_IsInitialized = True

			TranslateBusinessObjects()

			AddObjectsToParentForm()
		End Sub

		Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

		Protected Overridable Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
			RaiseEvent ParentFormLoading()
		End Sub

#Region "Property Serialization Functions"

		''' <summary>
		''' The designer writes TranslationObject only when one is set; ResetTranslationObject
		''' returns it to Nothing.
		''' </summary>
		Private Function ShouldSerializeTranslationObject() As Boolean
			Return _TranslationObject IsNot Nothing
		End Function

		Private Sub ResetTranslationObject()
			Me._TranslationObject = Nothing
		End Sub

#End Region

#Region "ISupportInitialize Implementation"


		Private Sub ISupportInitialize_BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit

		End Sub

		''' <summary>
		''' Runs after the designer has applied property values and added children, so pre-init
		''' objects registered during InitializeComponent reach the parent.
		''' </summary>
		Private Sub ISupportInitialize_EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
			Me.AddPreInitObjectsToParent()
		End Sub

#End Region


	End Class

End Namespace
