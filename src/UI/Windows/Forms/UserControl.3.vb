Imports System
Imports System.Collections.Generic
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Extensibility
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace UI.Windows.Forms

	''' <summary>
	''' This is the new base user control that StrataFrame uses.  This control provides most of the services associated with IInitOnFormLoad, automatic BO translations, and exposes
	''' the proeprty ParentForm for easy access.
	''' </summary>
	''' <remarks></remarks>
	<HideFromExtensibilityAttribute()> _
	Public Class UserControl
		Implements IContainerControl, IPreInitOnFormLoad, ComponentModel.ISupportInitialize

#Region "Declarations"

		''' <summary>
		''' List of BO translation objects.
		''' </summary>
		''' <remarks></remarks>
		Private _BOTranslations As New BusinessObjectTranslationCollection

		''' <summary>
		''' Must store it locally, cannot retrieve from the user control since it will throw exceptions during design.
		''' </summary>
		''' <remarks></remarks>
		Private _ParentContainer As IContainerControl

		''' <summary>
		''' List of bus obj's to associate to the parent container
		''' </summary>
		''' <remarks></remarks>
		Private _BusinessObjects As New System.Collections.Generic.List(Of Business.BusinessLayerBase)

		''' <summary>
		''' This is a property on the class designed to stop initialization ordering in any child class.  This is implemented 
		''' as it is a breaking change to remove the ability to order objects from the controls, however with the addition of business
		''' objects being
		''' added to the parent container when the BO for the control base is set, this needs to be eliminated in child classes.
		''' </summary>
		''' <remarks></remarks>
		Private _IgnoreObjectInitializationOrders As Boolean = False

		''' <summary>
		''' Indicates if this object has initialized itself yet or not.
		''' </summary>
		''' <remarks></remarks>
		Private _IsInitialized As Boolean = False

		''' <summary>
		''' A listing of child objects that need initialization when the EndInit event of the control occurs.  The parent
		''' container must pass this object back into the AddObjectToInitOnLoad method only.
		''' </summary>
		''' <remarks></remarks>
		Private _ObjectsToInit As New List(Of IInitOnFormLoad)

		''' <summary>
		''' A listing of child objects that need pre-initialization when the EndInit event of the control occurs.  The parent
		''' container must pass this object back into the AddObjectToInitOnLoad method only.
		''' </summary>
		''' <remarks></remarks>
		Private _PreInitObjects As New List(Of IPreInitOnFormLoad)

		''' <summary>
		''' This object is the container control that holds the business objects that serve as the parent instance for this control.
		''' Use this when the business object wrapped by the container control is a child object of another business object on the
		''' parent container.
		''' </summary>
		''' <remarks></remarks>
		Private _TranslationObject As ContainerControl = Nothing

        ''' <summary>
        ''' Indicates if the ParentContainer location is a container not the form itself.
        ''' </summary>
        ''' <remarks></remarks>
        Private _initObjectsToContainerNotForm As Boolean = False

        ''' <summary>
        ''' Indicates if the form load objects have already been initialized explicitly.
        ''' </summary>
        ''' <remarks></remarks>
        Private _areFormLoadObjectsExplicitlyCalled As Boolean

#End Region

#Region "Constructor"

		Public Sub New()
			MyBase.New()

			InitializeComponent()
		End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The location of the view where business objects are appended.  By default, the business objects are added to the containing form.
        ''' This is the default and typical behaviour, however there are special cases (hence this property) where controls need to attach to a container 
        ''' other than a form.  The sub controls MUST bind themselves to parent controls on the containing form even if this is set to a control
        ''' not the form.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("StrataFrame: Framework"), _
            DefaultValue(False)> _
        Public Property InitObjectsToContainerNotForm() As Boolean
            Get
                Return _initObjectsToContainerNotForm
            End Get
            Set(ByVal value As Boolean)
                _initObjectsToContainerNotForm = value
            End Set
        End Property

		''' <summary>
		''' This property allows a child control to determine if the automatic registration of BOs
		''' exactly from the BO Translations is done, or if the child does it manually with owner drawn
		''' controls or a dialog window or more complicated activity.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public Overridable ReadOnly Property AutoManageBOTranslations() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Represents a collection of BOs to list on the parent control.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Category("StrataFrame: Framework"), _
		Description("A collection of business object translations."), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Property BOTranslations() As BusinessObjectTranslationCollection
			Get
				Return _BOTranslations
			End Get
			Set(ByVal Value As BusinessObjectTranslationCollection)
				_BOTranslations = Value
			End Set
		End Property

		''' <summary>
		''' The parent form that BOs will be assigned to.  This is our type checking, this requires the passing of
		''' objects that support the IBusinessObjectContainer interface into this control.  This allows more versatility
		''' at how this guy is used.  It assumes that the fields that access the business objects that it is contains
		''' are public methods of that class.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overloads Property ParentContainer() As IContainerControl Implements IPreInitOnFormLoad.ParentContainer
         Get
            Try
               ' Only at design time, and only while nothing has been stored, does the getter
               ' consult the designer host. At run time it returns whatever the setter stored.
               If _ParentContainer Is Nothing AndAlso DesignMode Then
                  'Bulletproof our designer in case this return value is swapped out.                  
                  Dim mService As System.ComponentModel.Design.IDesignerHost = GetService(GetType(System.ComponentModel.Design.IDesignerHost))

                  If Not mService Is Nothing Then
                     ' The root component becomes the parent only when it implements
                     ' IContainerControl and is not this control, since a control cannot be its
                     ' own parent.
                     If Array.IndexOf(mService.RootComponent.GetType.GetInterfaces(), GetType(IContainerControl)) > -1 Then
                        If mService.RootComponent Is Me Then
                           _ParentContainer = Nothing
                        Else
                           _ParentContainer = CType(mService.RootComponent, IContainerControl)
                        End If
                     Else
                        If mService.RootComponent Is Me Then
                           'Do nothing, weve successfully prevent the Implementor from seperating the designer.
                           _ParentContainer = Nothing
                        Else
                           _ParentContainer = Nothing
                        End If
                     End If
                  End If
               End If
            Catch ex As Exception
               'Do nothing since the stupid designer wont let me bulletproof this with DesignMode
            End Try

            ' Any exception from the designer lookup is swallowed above, so the getter still
            ' returns the stored value, possibly Nothing.
            Return _ParentContainer
         End Get
         Set(ByVal Value As IContainerControl)
            ' The field is stored before the children are forwarded, because ParentTarget reads
            ' ParentContainer when InitObjectsToContainerNotForm is True.
            _ParentContainer = Value
            'Previously had ParentForm here, but this wasnt supported when the control loads energetically    
            'Exten boxes will report what user control was charged with populating another container.
            'So if this extension box uses UserControlB to populate items into the same form it is located on, then
            'UserControlB  will report that the form is the parent and it will need to set the ParentTarget variable accordingly.
            AddPreInitObjectsToParent()
            ' Registers this control with the assigned container itself, whatever
            ' InitObjectsToContainerNotForm says, while its queued children go to ParentTarget.
            ' The value must not be Nothing, because it is dereferenced here after being stored.
            _ParentContainer.AddObjectToPreInitOnLoad(Me)
         End Set
		End Property

		''' <summary>
		''' If the business objects in the translation representative of this control can be found directly
		''' upon the parent form on which this control is placed, then do nothing more.  However, if they 
		''' do not reside on the parent window's form, then they are nested a level the form should be
		''' provided here for the BO translation mechanism.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		<Category("StrataFrame: Framework"), _
		Description("By default all BOTranslations use the ParentForm proeprty of the user control.  If the business objects to be translated reside on a container control other than the ParentForm, set this property.  This property assumes that the BOs that were assigned in the BOTranslations will exist within this container.")> _
		Public Property TranslationObject() As ContainerControl
			Get
				Return _TranslationObject
			End Get
			Set(ByVal Value As ContainerControl)
				_TranslationObject = Value
			End Set
		End Property

#End Region

#Region "Functions & Subs"

		''' <summary>
		''' This method takes the array of BO's that were associated with this object and adds them
		''' to the parent form so UpdateServices etc will work out of the box.
		''' </summary>
		''' <remarks></remarks>
		Private Sub AddObjectsToParentForm()
            ' Nothing is forwarded when there is no target, for example when the parent form does
            ' not implement IContainerControl. The lists are kept either way.
            Dim ParentTarget As IContainerControl = Me.ParentTarget
            If Not ParentTarget Is Nothing Then
                'Initialize BOs
                For Each mInit As IInitOnFormLoad In _ObjectsToInit
                    ParentTarget.AddObjectToInitOnLoad(mInit)
                Next

                ' Each entry must be a BusinessLayer. The typed loop variable casts every item,
                ' and an item of another BusinessLayerBase type throws InvalidCastException.
                For Each mBO As Business.BusinessLayer In _BusinessObjects
                    ParentTarget.AddBusinessObject(mBO)
                Next
            End If
		End Sub

        ''' <summary>
        ''' Forwards the whole pre-init list on every call and never clears it. A call from EndInit
        ''' followed by a ParentContainer assignment therefore hands the same objects to the target
        ''' again.
        ''' </summary>
        Private Sub AddPreInitObjectsToParent()
            Dim ParentTarget As IContainerControl = Me.ParentTarget
            If Not ParentTarget Is Nothing Then
                'Initialize BOs
                For Each mInit As IPreInitOnFormLoad In _PreInitObjects
                    'Change made here, formschange requires ensuring that you dont add a null parent when the control binds to a new form
                    If Me.ParentForm IsNot Nothing Then
                        ParentTarget.AddObjectToPreInitOnLoad(mInit)
                    End If
                Next
            End If
        End Sub

		''' <summary>
		''' Checks to see if the BO Translations are managed, if they are this method will translate
		''' them to reflect the current state of the parent business object in the BO translations.
		''' </summary>
		''' <remarks></remarks>
		Private Sub TranslateBusinessObjects()
			' An override of AutoManageBOTranslations that returns False skips translation here
			' and untranslation on dispose.
			If AutoManageBOTranslations Then
				'CASE: if a parentform is specified...
				If Not _TranslationObject Is Nothing Then
					' A TranslationObject, when set, takes precedence over ParentForm as the
					' source of the business objects.
					BusinessObjectTranslator.TranslateBusinessObjects(_BOTranslations, _TranslationObject, Me)
				Else
					'CASE: if no parent form is specified
                    BusinessObjectTranslator.TranslateBusinessObjects(_BOTranslations, Me.ParentForm, Me)
				End If
			End If
		End Sub

		''' <summary>
		''' This member allows the pre and post initialize events to be called explicitly.  This is usually a case
		''' where this controls' parent container is NOT a form or an initialization settings needs to be changed.
		''' </summary>
		''' <remarks></remarks>
        Public Sub ExplicitInitializeFormLoadObjects()
            ' Runs once per control. The flag is set only after both loops finish, so an exception
            ' part way leaves it unset and a later call starts over from the first object.
            If Not _areFormLoadObjectsExplicitlyCalled Then
                'Ok, ready to initialize the objects.
                Dim myLoadPriorityComparer As New LoadPriorityComparer

                'First we sort our preinit objects
                _PreInitObjects.Sort(myLoadPriorityComparer)

                'now preinitialize the little buggers
                Dim preInit As IPreInitOnFormLoad
                ' Every pre-init object must also implement IInitOnFormLoad, because it is cast
                ' with DirectCast. Each one gets its loading event before InitializeObject.
                For Each preInit In _PreInitObjects
                    'send this guy the necessary initialization events
                    DirectCast(preInit, IInitOnFormLoad).RaiseParentFormLoadingEvent()
                    DirectCast(preInit, IInitOnFormLoad).InitializeObject()
                Next

                'sort again, to get the actual controls loaded
                _ObjectsToInit.Sort(myLoadPriorityComparer)

                ' Runs only after every pre-init object is done, so pre-init work always precedes
                ' normal initialization. Each group is ordered by LoadPriorityComparer.
                For Each explicitInitObj As IInitOnFormLoad In _ObjectsToInit
                    explicitInitObj.RaiseParentFormLoadingEvent()
                    explicitInitObj.InitializeObject()
                Next

                _areFormLoadObjectsExplicitlyCalled = True
            End If
        End Sub

		Public Sub AddObjectToInitOnLoad(ByVal ObjectToInit As IInitOnFormLoad) Implements IContainerControl.AddObjectToInitOnLoad
            ' While the ignore flag is set, registrations are dropped rather than queued. Clearing
            ' the flag later does not bring them back, so it must be set before children register.
            If _IgnoreObjectInitializationOrders = False Then
                _ObjectsToInit.Add(ObjectToInit)
            End If
		End Sub

		''' <summary>
		''' Duplicates are not filtered, so a business object added twice is forwarded to the parent
		''' twice.
		''' </summary>
		Public Sub AddBusinessObject(ByVal BusinessObject As BusinessLayerBase) Implements IContainerControl.AddBusinessObject
			_BusinessObjects.Add(BusinessObject)
		End Sub

        ''' <summary>
        ''' Unlike AddObjectToInitOnLoad, pre-init registrations ignore SetIgnoreObjectInitOrder.
        ''' </summary>
        Public Sub AddObjectToPreInitOnLoad(ByVal ObjectToPreInit As IPreInitOnFormLoad) Implements IContainerControl.AddObjectToPreInitOnLoad
            _PreInitObjects.Add(ObjectToPreInit)
        End Sub

		''' <summary>
		''' Removes only the first matching entry, and does nothing when the object is absent.
		''' </summary>
		Public Sub RemoveBusinessObject(ByVal BusinessObject As BusinessLayerBase)
			_BusinessObjects.Remove(BusinessObject)
		End Sub

		Public Sub RemoveObjectFromInitOnFormLoad(ByVal ObjectToRemove As IInitOnFormLoad)
            ' With the ignore flag set, removal is skipped as well.
            If _IgnoreObjectInitializationOrders = False Then
                _ObjectsToInit.Remove(ObjectToRemove)
            End If
		End Sub

		''' <summary>
		''' Allows disabling of the objectInit and business objects on form load.  This allows the child class really complete
		''' control of the child controls since they must handle attaching those child controls themselves.
		''' </summary>
		''' <param name="ignoreInitialzationOrders"></param>
		''' <remarks></remarks>
		Public Sub SetIgnoreObjectInitOrder(ByVal ignoreInitialzationOrders As Boolean)
			_IgnoreObjectInitializationOrders = ignoreInitialzationOrders
		End Sub

#End Region

#Region "IInitOnFormLoad Implementation"

        ''' <summary>
        ''' Sort of a place holder, since this class has no way of setting an initialization priority besides
        ''' the constructor, it will simply return 0 (NOTHING)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                ' Always 0, and the setter discards its value, so this control sorts alongside any
                ' other priority-0 objects.
                Return 0
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' This is probably the most critical method in this class.  This gets called when the control is loaded.
        ''' It proceeds to initialize the objects that were added to this controls object list.  This gets called
        ''' by the parent form when the form is initializing.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub InitializeObject() _
            Implements IInitOnFormLoad.InitializeObject
            ' The flag is set before any work, so a re-entrant call during translation returns at
            ' once. A failure below still leaves the control marked as initialized, and it is not
            ' retried.
            If _IsInitialized Then
                'We've already initialized this control, so just exit.  Do not call the child objects again.
                Return

            Else
                _IsInitialized = True
            End If

            'OK, we can now initialize this control to the parent form data
            TranslateBusinessObjects()

            'Say here all BOs have been translated and preInitialized to specific values. 
            'Bind them to the parent container.
            AddObjectsToParentForm()

        End Sub

        ''' <summary>
        ''' Strictly an implementation of the IInitOnFormLoad interface.  This allows the form loading event to
        ''' invoke both Pre- and Post-InitializeObject events.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

        Protected Overridable Sub RaiseParentFormLoadingEvent() _
            Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

#End Region

#Region "Shouldserialize / Reset calls"

		'Dont want to mess with serialization of this at the moment
		Private Function ShouldSerializeTranslationObject() As Boolean
			' The designer writes TranslationObject only when one is set.
			Return Not _TranslationObject Is Nothing
		End Function

		Private Sub ResetTranslationObject()
			_TranslationObject = Nothing
		End Sub

        Private ReadOnly Property ParentTarget() As IContainerControl
            Get
                If _initObjectsToContainerNotForm Then
                    Return Me.ParentContainer
                Else
                    ' TryCast yields Nothing, rather than throwing, when the form is missing or
                    ' does not implement IContainerControl. Callers treat Nothing as no target.
                    Return TryCast(Me.ParentForm, IContainerControl)
                End If
            End Get
        End Property

#End Region

#Region "ISupportInitialize Members"

		Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
			'Do nothing
		End Sub

        ''' <summary>
        ''' Runs once the designer has finished assigning properties, and forwards whatever pre-init
        ''' objects have been queued by then.
        ''' </summary>
        Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            AddPreInitObjectsToParent()
        End Sub

#End Region

    End Class

End Namespace
