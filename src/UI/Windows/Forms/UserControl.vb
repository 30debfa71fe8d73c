Option Strict On
Option Explicit On
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.Business
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms

''' <summary>
''' Base class for all user controls.  This class is responsible for 
''' managing the auto Refresh and parent form loading event.  Any class
''' derived from this must also abide by these rules.  UserControl classes
''' must call the RaiseParentFormLoadingEvent when the ParentForm event is raised
''' (explicitly or in a base class).  
''' </summary>
<VelmeNex.StrataFrame.Extensibility.HideFromExtensibility()> _
Partial Public Class UserControl : Inherits System.Windows.Forms.UserControl : Implements IInitOnFormLoad, IPreInitOnFormLoad, IContainerControl, ISupportInitialize, INestedInitOnFormLoad

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Declarations "

    ''' <summary>
    ''' The designer serializes this collection's contents, so the instance created here receives
    ''' the items.
    ''' </summary>
    Private _BOTranslations As BusinessObjectTranslationCollection = New BusinessObjectTranslationCollection
    Private _BusinessObjects As New List(Of BusinessLayerBase)
    Private _IgnoreObjectInitializationOrders As Boolean = False
    Private _IsInitialized As Boolean = False
    Private _ObjectsToInit As New List(Of IInitOnFormLoad)

    Private _ParentContainer As IContainerControl
    Private _PreInitObjects As New List(Of IPreInitOnFormLoad)
    Private _TranslationObject As System.Windows.Forms.ContainerControl = Nothing
    Private _areFormLoadObjectsExplicitlyCalled As Boolean
    ''' <summary>
    ''' This must stay equal to the DefaultValue attribute, or the designer serializes the default.
    ''' </summary>
    Private _initObjectsToContainerNotForm As Boolean = False

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns/assigns a boolean value that determines whether parent-container-level objects should be
    ''' initialized to the parent form or the parent container.  If the value is true, the object's addobject
    ''' method is called when the parent container has been specified.  Classes can override the behavior of the
    ''' parent container by in different circumstances over-riding this property.  A good example of this would
    ''' be a DataGridView control that can expand outside of the boundaries of the parent control.  In order to 
    ''' allow other objects in a container to initialize to the parent form, the parent container would not initialize
    ''' the object.
    ''' </summary>
    <System.ComponentModel.DefaultValue(False), System.ComponentModel.Category("StrataFrame: Framework")> _
    Public Property InitObjectsToContainerNotForm() As Boolean
        Get
            Return _initObjectsToContainerNotForm
        End Get
        Set(ByVal value As Boolean)
            _initObjectsToContainerNotForm = value
        End Set
    End Property

    ''' <summary>
    ''' Derived controls override this to False to skip translation at initialization and
    ''' untranslation at dispose.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property AutoManageBOTranslations() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A collection of business object translations
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Framework"), _
    System.ComponentModel.Description("A collection of business object translations."), _
    System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property BOTranslations() As BusinessObjectTranslationCollection
        Get
            Return _BOTranslations
        End Get
        Set(ByVal Value As BusinessObjectTranslationCollection)
            _BOTranslations = Value
        End Set
    End Property

    ''' <summary>
    ''' The parent container for any objects added to it.  Container objects (usually IInitOnFormLoad objects)
    ''' attach themselves to a parent container when they are added the container control within the UI.
    ''' </summary>
    Public Property ParentContainer() As IContainerControl Implements IContainerControl.ParentContainer, IInitOnFormLoad.ParentContainer
        Get
            Try
                ' In the designer the container is taken from the root component being designed.
                ' The result is cached, so the lookup repeats only while it stays Nothing.
                ' Exceptions are swallowed and the cached value is returned.
                If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
                    Dim host As IDesignerHost = _
                        CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
                    If Not host Is Nothing Then
                        ' GetInterfaces also returns inherited interfaces, so a root that derives
                        ' from a container type matches here too.
                        If Array.IndexOf(host.RootComponent.GetType.GetInterfaces(), GetType(IContainerControl)) > -1 Then
                            ' the rootcomponent is a parent container control or a base class of a parent container control
                            If host.RootComponent Is Me Then
                                ' we are a base class...
                                _ParentContainer = Nothing
                            Else
                                _ParentContainer = CType(host.RootComponent, IContainerControl)
                            End If
                        Else
                            ' this is not a parent container class... so we set our parent
                            ' container to nothing
                            _ParentContainer = Nothing
                        End If
                    End If
                End If
            Catch ex As Exception
                ' just catch the exception....
            End Try
            Return _ParentContainer
        End Get
        Set(ByVal value As IContainerControl)
            ' Objects already collected are forwarded first, then this control registers itself
            ' with the container.
            _ParentContainer = value
            AddPreInitObjectsToParent()
            If _ParentContainer IsNot Nothing Then
                _ParentContainer.AddObjectToPreInitOnLoad(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' By default all BOTranslations use the ParentForm proeprty of the user control.  If the business objects to
    ''' be translated reside on a container control other than the ParentForm, set this property.  This property
    ''' assumes that the BOs that were assigned in the BOTranslations will exist within this container.
    ''' </summary>
    ''' <value>The container control containing all your controls</value>
    ''' <returns>The container control that will be used to translate the BOs declared in BOTranslations</returns>
    <System.ComponentModel.Category("StrataFrame: Framework"), _
    System.ComponentModel.Description("By default all BOTranslations use the ParentForm proeprty of the user control.  If the business objects to be translated reside on a container control other than the ParentForm, set this property.  This property assumes that the BOs that were assigned in the BOTranslations will exist within this container.")> _
    Public Property TranslationObject() As System.Windows.Forms.ContainerControl
        Get
            Return _TranslationObject
        End Get
        Set(ByVal Value As System.Windows.Forms.ContainerControl)
            _TranslationObject = Value
        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub AddObjectsToParentForm()
        ' With no target nothing is forwarded. InitializeObject has already set its flag by then,
        ' so this is not retried.
        Dim pFormCommunicator As IContainerControl = ParentTarget
        If Not pFormCommunicator Is Nothing Then
            For Each FormInitObject As IInitOnFormLoad In _ObjectsToInit
                pFormCommunicator.AddObjectToInitOnLoad(FormInitObject)
            Next
            ' Every entry must be a BusinessLayer, or this loop throws.
            For Each BusTierObject As BusinessLayer In _BusinessObjects
                pFormCommunicator.AddBusinessObject(BusTierObject)
            Next
        End If
    End Sub

    Private Sub AddPreInitObjectsToParent()
        Dim pFormCommunicator As IContainerControl = ParentTarget
        If Not pFormCommunicator Is Nothing Then
            For Each PreInitObject As IPreInitOnFormLoad In _PreInitObjects
                ' Pre-init objects are forwarded only while a parent form exists, even when the
                ' target is the parent container.
                If Not MyBase.ParentForm Is Nothing Then
                    pFormCommunicator.AddObjectToPreInitOnLoad(PreInitObject)
                End If
            Next
        End If
    End Sub

    Private Sub TranslateBusinessObjects()

        If Me.AutoManageBOTranslations Then
            ' TranslationObject takes precedence over ParentForm.
            If Not Me._TranslationObject Is Nothing Then
                BusinessObjectTranslator.TranslateBusinessObjects(Me._BOTranslations, Me._TranslationObject, Me)
            Else
                BusinessObjectTranslator.TranslateBusinessObjects(Me._BOTranslations, MyBase.ParentForm, Me)
            End If
        End If
    End Sub

    Public Sub ExplicitInitializeFormLoadObjects() Implements INestedInitOnFormLoad.ExplicitInitializeFormLoadObjects
        If Not _areFormLoadObjectsExplicitlyCalled Then
            ' Both lists are sorted with the same comparer.
            Dim l As New LoadPriorityComparer
            _PreInitObjects.Sort(l)

            ' Pre-init objects run before ordinary ones. Each must also implement IInitOnFormLoad,
            ' or the cast throws. Each one gets ParentFormLoading before InitializeObject.
            For Each c In _PreInitObjects
                c.RaiseParentFormLoadingEvent()
                c.InitializeObject()
            Next

            _ObjectsToInit.Sort(l)

            ' An InitializeObject call that adds to _ObjectsToInit during this loop throws,
            ' because a List cannot change while it is being enumerated.
            For Each c In _ObjectsToInit
                c.RaiseParentFormLoadingEvent()
                c.InitializeObject()
            Next
            ' The flag is set only after both loops finish. If an initializer throws, a later call
            ' starts again from the first object.
            _areFormLoadObjectsExplicitlyCalled = True
        End If


    End Sub

    Public Sub AddObjectToInitOnLoad(ByVal ObjectToInit As IInitOnFormLoad) Implements IContainerControl.AddObjectToInitOnLoad
        ' While orders are ignored, nothing is collected, so explicit initialization skips these
        ' objects. Removal honors the same flag, so an object added before the flag was set stays
        ' in the list.
        If Not _IgnoreObjectInitializationOrders Then
            _ObjectsToInit.Add(ObjectToInit)
        End If
    End Sub

    Public Sub AddBusinessObject(ByVal BusinessObject As BusinessLayerBase) Implements IContainerControl.AddBusinessObject
        _BusinessObjects.Add(BusinessObject)
    End Sub

    Public Sub AddObjectToPreInitOnLoad(ByVal ObjectToPreInit As IPreInitOnFormLoad) Implements IContainerControl.AddObjectToPreInitOnLoad
        _PreInitObjects.Add(ObjectToPreInit)
    End Sub

    Public Sub RemoveBusinessObject(ByVal BusinessObject As BusinessLayerBase) Implements IContainerControl.RemoveBusinessObject
        _BusinessObjects.Remove(BusinessObject)
    End Sub

    Public Sub RemoveObjectFromInitOnFormLoad(ByVal ObjectToRemove As IInitOnFormLoad) Implements IContainerControl.RemoveObjectFromInitOnFormLoad
        If Not _IgnoreObjectInitializationOrders Then
            _ObjectsToInit.Remove(ObjectToRemove)
        End If
    End Sub

    Public Sub SetIgnoreObjectInitOrder(ByVal ignoreInitialzationOrders As Boolean) Implements IContainerControl.SetIgnoreObjectInitOrder
        _IgnoreObjectInitializationOrders = ignoreInitialzationOrders
    End Sub

    Protected Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
        Get
            ' The priority is always 0 and assignments are discarded.
            Return 0
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Protected Overridable Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
        ' The guard keeps translation and forwarding to a single run, even if both the form and an
        ' explicit call initialize this control. Translation happens before objects are forwarded.
        If Not _IsInitialized Then
            _IsInitialized = True
            TranslateBusinessObjects()
            AddObjectsToParentForm()
        End If
    End Sub

    Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

    Protected Overridable Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
        RaiseEvent ParentFormLoading()
    End Sub

    ''' <summary>
    ''' The designer finds ShouldSerialize and Reset methods by name. TranslationObject is written
    ''' only when it is set.
    ''' </summary>
    Private Function ShouldSerializeTranslationObject() As Boolean

        Return Not Me._TranslationObject Is Nothing

    End Function

    Private Sub ResetTranslationObject()
        Me._TranslationObject = Nothing
    End Sub

    ''' <summary>
    ''' Targets indirectly within the container hierarchy depending on the 
    ''' InitObjectsToContainerNotForm property
    ''' </summary>
    Private ReadOnly Property ParentTarget() As IContainerControl
        Get
            ' If the chosen target is not an IContainerControl, Nothing is returned and callers
            ' forward nothing.
            If Me._initObjectsToContainerNotForm Then
                Return Me.ParentContainer
            Else
                Return TryCast(MyBase.ParentForm, IContainerControl)
            End If
        End Get
    End Property

#End Region

#Region " Used Solely for the Design purpose "

    Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        'do nothing
    End Sub

    ''' <summary>
    ''' Designer code calls EndInit after all properties are assigned, so the target reflects
    ''' InitObjectsToContainerNotForm as set in the designer.
    ''' </summary>
    Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        'add preinit objects here
        AddPreInitObjectsToParent()
    End Sub

#End Region

End Class

End Namespace
