Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The framework's form: it holds business objects, runs the form-load initialization of the
    ''' objects placed on it (in priority order, pre-init objects first), and adds, edits,
    ''' deletes, undoes and navigates its business objects.
    ''' </summary>
    Public Class BaseForm
        Inherits Form
        Implements IContainerControl

        Public Event FormEditingStateChanged(ByVal e As EditingStateChangedEventArgs)
        Public Event FormNavigated(ByVal e As NavigatedEventArgs)

        Private ReadOnly _BusinessObjects As New List(Of BusinessLayerBase)
        Private ReadOnly _ObjectsToInit As New List(Of IInitOnFormLoad)
        Private ReadOnly _PreInitObjects As New List(Of IPreInitOnFormLoad)
        Private _IgnoreObjectInitOrder As Boolean = False
        Private _PrimaryBusinessObject As BusinessLayer

        ''' <summary>
        ''' True for a form opened as a child (through ChildFormDialog) of another form.
        ''' </summary>
        <Browsable(False)>
        Public Property IsChildForm As Boolean

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property BusinessObjects As List(Of BusinessLayerBase)
            Get
                Return _BusinessObjects
            End Get
        End Property

        ''' <summary>
        ''' The business object that the form's Add, Edit, Delete and navigation work on.
        ''' </summary>
        Public Property PrimaryBusinessObject As BusinessLayer
            Get
                Return _PrimaryBusinessObject
            End Get
            Set(ByVal value As BusinessLayer)
                _PrimaryBusinessObject = value
                If value IsNot Nothing AndAlso Not _BusinessObjects.Contains(value) Then AddBusinessObject(value)
            End Set
        End Property

#Region " Business Objects "

        Public Sub AddBusinessObject(ByVal BusinessObject As BusinessLayerBase) Implements IContainerControl.AddBusinessObject
            AddBusinessObject(BusinessObject, True)
        End Sub

        ''' <summary>
        ''' Adds a business object whose editing state and navigation the form reports; with
        ''' initializeOnLoad it is also initialized when the form loads.
        ''' </summary>
        Public Overridable Sub AddBusinessObject(ByVal BusinessObject As BusinessLayerBase, ByVal initializeOnLoad As Boolean)
            If _BusinessObjects.Contains(BusinessObject) Then Return
            _BusinessObjects.Add(BusinessObject)
            Dim Bo As BusinessLayer = TryCast(BusinessObject, BusinessLayer)
            If Bo Is Nothing Then Return
            AddHandler Bo.EditingStateChanged, AddressOf BusinessObject_EditingStateChanged
            AddHandler Bo.Navigated, AddressOf BusinessObject_Navigated
            If initializeOnLoad AndAlso Not _ObjectsToInit.Contains(Bo) Then AddObjectToInitOnLoad(Bo)
        End Sub

        Public Sub RemoveBusinessObject(ByVal BusinessObject As BusinessLayerBase) Implements IContainerControl.RemoveBusinessObject
            RemoveBusinessObject(BusinessObject, True)
        End Sub

        Public Overridable Sub RemoveBusinessObject(ByVal BusinessObject As BusinessLayerBase, ByVal removeFromInitOnLoad As Boolean)
            _BusinessObjects.Remove(BusinessObject)
            Dim Bo As BusinessLayer = TryCast(BusinessObject, BusinessLayer)
            If Bo Is Nothing Then Return
            RemoveHandler Bo.EditingStateChanged, AddressOf BusinessObject_EditingStateChanged
            RemoveHandler Bo.Navigated, AddressOf BusinessObject_Navigated
            If removeFromInitOnLoad Then RemoveObjectFromInitOnFormLoad(Bo)
        End Sub

        Private Sub BusinessObject_EditingStateChanged(ByVal e As EditingStateChangedEventArgs)
            RaiseEvent FormEditingStateChanged(e)
        End Sub

        Private Sub BusinessObject_Navigated(ByVal e As NavigatedEventArgs)
            RaiseEvent FormNavigated(e)
        End Sub

        Private Function PrimaryList() As List(Of BusinessLayer)
            Dim Result As New List(Of BusinessLayer)
            If _PrimaryBusinessObject IsNot Nothing Then Result.Add(_PrimaryBusinessObject)
            Return Result
        End Function

        Private Function AllBusinessLayers() As List(Of BusinessLayer)
            Return _BusinessObjects.OfType(Of BusinessLayer)().ToList()
        End Function

        Public Function GetListOfAddBOs() As List(Of BusinessLayer)
            Return PrimaryList()
        End Function

        Public Function GetListOfEditBOs() As List(Of BusinessLayer)
            Return PrimaryList()
        End Function

        Public Function GetListOfNavigateBOs() As List(Of BusinessLayer)
            Return PrimaryList()
        End Function

        Public Function GetListOfDeleteBOs() As List(Of BusinessLayer)
            Return AllBusinessLayers().Where(Function(b) b Is _PrimaryBusinessObject OrElse b.IncludeInFormDelete).ToList()
        End Function

        Public Function GetListOfSaveBOs() As List(Of BusinessLayer)
            Return AllBusinessLayers()
        End Function

        Public Function GetListOfUndoBOs() As List(Of BusinessLayer)
            Return AllBusinessLayers()
        End Function

#End Region

#Region " Form Actions "

        ''' <summary>
        ''' Adds a new record to the primary business object; focusFirstControl moves the focus
        ''' to the form's first control.
        ''' </summary>
        Public Sub Add(Optional ByVal focusFirstControl As Boolean = False)
            For Each Bo As BusinessLayer In GetListOfAddBOs()
                Bo.Add()
            Next
            If focusFirstControl Then SelectNextControl(Nothing, True, True, True, True)
        End Sub

        Public Sub Edit(Optional ByVal focusFirstControl As Boolean = False)
            For Each Bo As BusinessLayer In GetListOfEditBOs()
                Bo.Edit()
            Next
            If focusFirstControl Then SelectNextControl(Nothing, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Undoes the changes of every business object of the form.
        ''' </summary>
        Public Sub Undo()
            For Each Bo As BusinessLayer In GetListOfUndoBOs()
                Bo.Undo(BusinessUndoType.AllRows)
            Next
        End Sub

        ''' <summary>
        ''' Deletes the current record of the form's delete business objects once the user agrees
        ''' (ConfirmDelete); saveImmediately writes the deletion at once.
        ''' </summary>
        Public Function Delete(Optional ByVal showPrompt As Boolean = True, Optional ByVal saveImmediately As Boolean = False) As Boolean
            If Not ConfirmDelete(showPrompt) Then Return False
            For Each Bo As BusinessLayer In GetListOfDeleteBOs()
                If Bo.Count > 0 Then Bo.DeleteCurrentRow(Not saveImmediately)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Asks the user to confirm a deletion; a form without prompts returns True.
        ''' </summary>
        Protected Overridable Function ConfirmDelete(ByVal showPrompt As Boolean) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Checks the rules of every changed business object, then saves them; False when a rule
        ''' is broken or a save fails.
        ''' </summary>
        Public Function Save() As Boolean
            Dim Dirty As List(Of BusinessLayer) = GetListOfSaveBOs().Where(Function(b) b.IsDirty).ToList()
            For Each Bo As BusinessLayer In Dirty
                If Not Bo.CheckRulesOnRow(True) Then Return False
            Next
            For Each Bo As BusinessLayer In Dirty
                If Not Bo.Save() Then Return False
            Next
            Return True
        End Function

        Public Sub NavigateFirst()
            Navigate(BusinessNavigationDirection.First)
        End Sub

        Public Sub NavigatePrior()
            Navigate(BusinessNavigationDirection.Prior)
        End Sub

        Public Sub NavigateNext()
            Navigate(BusinessNavigationDirection.Next)
        End Sub

        Public Sub NavigateLast()
            Navigate(BusinessNavigationDirection.Last)
        End Sub

        Private Sub Navigate(ByVal direction As BusinessNavigationDirection)
            For Each Bo As BusinessLayer In GetListOfNavigateBOs()
                Bo.Navigate(direction)
            Next
        End Sub

#End Region

#Region " Form Load Initialization "

        Public Property ParentContainer As IContainerControl Implements IContainerControl.ParentContainer

        Public Sub AddObjectToInitOnLoad(ByVal ObjectToInit As IInitOnFormLoad) Implements IContainerControl.AddObjectToInitOnLoad
            If Not _IgnoreObjectInitOrder AndAlso Not _ObjectsToInit.Contains(ObjectToInit) Then _ObjectsToInit.Add(ObjectToInit)
        End Sub

        Public Sub AddObjectToPreInitOnLoad(ByVal ObjectToPreInit As IPreInitOnFormLoad) Implements IContainerControl.AddObjectToPreInitOnLoad
            _PreInitObjects.Add(ObjectToPreInit)
        End Sub

        Public Sub RemoveObjectFromInitOnFormLoad(ByVal ObjectToRemove As IInitOnFormLoad) Implements IContainerControl.RemoveObjectFromInitOnFormLoad
            If Not _IgnoreObjectInitOrder Then _ObjectsToInit.Remove(ObjectToRemove)
        End Sub

        Public Sub SetIgnoreObjectInitOrder(ByVal ignoreInitialzationOrders As Boolean) Implements IContainerControl.SetIgnoreObjectInitOrder
            _IgnoreObjectInitOrder = ignoreInitialzationOrders
        End Sub

        ''' <summary>
        ''' Initializes the collected objects (pre-init objects first, each list lowest priority
        ''' first) before the Load handlers run. Objects that register during this pass are
        ''' initialized in the same pass.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            If Not DesignMode Then InitializeFormLoadObjects()
            MyBase.OnLoad(e)
        End Sub

        Private Sub InitializeFormLoadObjects()
            Dim Comparer As New LoadPriorityComparer
            Dim PreInit As List(Of IPreInitOnFormLoad) = _PreInitObjects.ToList()
            _PreInitObjects.Clear()
            PreInit.Sort(Comparer)
            For Each Item As IInitOnFormLoad In PreInit
                Item.RaiseParentFormLoadingEvent()
                Item.InitializeObject()
            Next
            Do While _ObjectsToInit.Count > 0
                Dim Items As List(Of IInitOnFormLoad) = _ObjectsToInit.ToList()
                _ObjectsToInit.Clear()
                Items.Sort(Comparer)
                For Each Item As IInitOnFormLoad In Items
                    Item.RaiseParentFormLoadingEvent()
                    Item.InitializeObject()
                Next
            Loop
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' A BaseForm that asks before deleting and reports broken rules in an alert and beside the
    ''' bound controls.
    ''' </summary>
    Public Class StandardForm
        Inherits BaseForm

        Private ReadOnly _ErrorProvider As New ErrorProvider

        Public Sub New()
            _ErrorProvider.ContainerControl = Me
            AddHandler FormNavigated, Sub(e) _ErrorProvider.Clear()
            AddHandler FormEditingStateChanged, Sub(e) If e.EditingState = BusinessEditingState.None Then _ErrorProvider.Clear()
        End Sub

        Public Property AutoShowDeleteConfirmation As Boolean = True
        Public Property AutoShowSaveChangesMessage As Boolean = True
        Public Property BrokenRulesAlertTitle As String = "Broken Rules"
        Public Property BrokenRulesAlertTitleKey As String = ""
        Public Property BrokenRulesAlertText As String = "The record could not be saved because it breaks {0} rule(s)."
        Public Property BrokenRulesAlertTextKey As String = ""

        Public Property ErrorProviderBlinkStyle As ErrorBlinkStyle
            Get
                Return _ErrorProvider.BlinkStyle
            End Get
            Set(ByVal value As ErrorBlinkStyle)
                _ErrorProvider.BlinkStyle = value
            End Set
        End Property

        Public Property ErrorProviderIconAlignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight

        Public Overrides Sub AddBusinessObject(ByVal BusinessObject As BusinessLayerBase, ByVal initializeOnLoad As Boolean)
            Dim Bo As BusinessLayer = TryCast(BusinessObject, BusinessLayer)
            If Bo IsNot Nothing AndAlso Not BusinessObjects.Contains(Bo) Then
                AddHandler Bo.BusinessRulesChecked, AddressOf BusinessObject_BusinessRulesChecked
                AddHandler Bo.RowCollisionFound, AddressOf BusinessObject_RowCollisionFound
            End If
            MyBase.AddBusinessObject(BusinessObject, initializeOnLoad)
        End Sub

        Public Overrides Sub RemoveBusinessObject(ByVal BusinessObject As BusinessLayerBase, ByVal removeFromInitOnLoad As Boolean)
            Dim Bo As BusinessLayer = TryCast(BusinessObject, BusinessLayer)
            If Bo IsNot Nothing Then
                RemoveHandler Bo.BusinessRulesChecked, AddressOf BusinessObject_BusinessRulesChecked
                RemoveHandler Bo.RowCollisionFound, AddressOf BusinessObject_RowCollisionFound
            End If
            MyBase.RemoveBusinessObject(BusinessObject, removeFromInitOnLoad)
        End Sub

        ''' <summary>
        ''' Marks the controls bound to the broken fields and, when a rule is broken, shows the
        ''' broken-rules alert.
        ''' </summary>
        Private Sub BusinessObject_BusinessRulesChecked(ByVal e As BusinessRulesCheckedEventArgs)
            _ErrorProvider.Clear()
            For Each Bo As BusinessLayer In BusinessObjects.OfType(Of BusinessLayer)()
                ShowBrokenRules(Bo)
            Next
            If e.CountOfBrokenRulesTotal > 0 AndAlso Not HandlesBusinessRulesChecked() Then
                Messaging.InfoBox.ErrorBox(Localization.RetrieveTextValue(BrokenRulesAlertTitleKey, BrokenRulesAlertTitle), String.Format(Localization.RetrieveTextValue(BrokenRulesAlertTextKey, BrokenRulesAlertText), e.CountOfBrokenRulesTotal), Me)
            End If
        End Sub

        ''' <summary>
        ''' True for a form class that declares its own BusinessRulesChecked handler (such as the
        ''' connection wizards): it shows its own alert, so the form does not show a second one.
        ''' </summary>
        Private Function HandlesBusinessRulesChecked() As Boolean
            Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
            Return Me.GetType().GetMethods(Flags).Any(Function(m) m.DeclaringType IsNot GetType(BaseForm) AndAlso GetType(BaseForm).IsAssignableFrom(m.DeclaringType) AndAlso
                                                          m.GetParameters().Length = 1 AndAlso m.GetParameters()(0).ParameterType Is GetType(BusinessRulesCheckedEventArgs))
        End Function

        ''' <summary>
        ''' Lets the user choose, field by field, between the local and the server value of a row
        ''' that another user changed.
        ''' </summary>
        Private Sub BusinessObject_RowCollisionFound(ByVal e As Data.RowCollisionEventArgs)
            Using Dialog As New SoftCollisionDialog
                Dialog.Collision = e.Collision
                e.Resolved = Dialog.ShowDialog(Me) = DialogResult.OK
            End Using
        End Sub

        ''' <summary>
        ''' Asks the user to confirm the deletion when the caller asks for a prompt or
        ''' AutoShowDeleteConfirmation is True.
        ''' </summary>
        Protected Overrides Function ConfirmDelete(ByVal showPrompt As Boolean) As Boolean
            If Not showPrompt AndAlso Not AutoShowDeleteConfirmation Then Return True
            Dim Question As New Messaging.MessageItem With {
                .Title = Localization.RetrieveTextValue("UI_DeleteRecordTitle", "Delete Record"),
                .Text = Localization.RetrieveTextValue("UI_DeleteRecordText", "Are you sure you want to delete this record?"),
                .MessageFunctionality = Messaging.MessageFunction.YesNo,
                .MessageIcon = Messaging.MessagingIcon.Question}
            Return Messaging.MessageForm.ShowMessage(Question, Me) = Messaging.MessageFunctionType.Yes
        End Function

        ''' <summary>
        ''' Shows the broken rules of the business object's current row beside the controls bound
        ''' to the broken fields.
        ''' </summary>
        Protected Sub ShowBrokenRules(ByVal businessObject As BusinessLayer)
            For Each Rule As BrokenRule In businessObject.BrokenRules
                For Each Bound As Control In FindBoundControls(Me, businessObject, Rule.FieldName)
                    _ErrorProvider.SetIconAlignment(Bound, ErrorProviderIconAlignment)
                    _ErrorProvider.SetError(Bound, Rule.Description)
                Next
            Next
        End Sub

        ''' <summary>
        ''' The error text shown beside a control, empty when its field breaks no rule.
        ''' </summary>
        Public Function GetBrokenRuleText(ByVal control As Control) As String
            Return _ErrorProvider.GetError(control)
        End Function

        Private Shared Iterator Function FindBoundControls(ByVal parent As Control, ByVal businessObject As BusinessLayer, ByVal fieldName As String) As IEnumerable(Of Control)
            For Each Child As Control In parent.Controls
                Dim Bindable As IBusinessBindable = TryCast(Child, IBusinessBindable)
                If Bindable IsNot Nothing AndAlso Bindable.BusinessObject Is businessObject AndAlso String.Equals(Bindable.BindingField, fieldName, StringComparison.OrdinalIgnoreCase) Then Yield Child
                For Each Nested As Control In FindBoundControls(Child, businessObject, fieldName)
                    Yield Nested
                Next
            Next
        End Function

    End Class

    Public Class BusinessObjectTranslationItem
        Public Property SourceBusinessObject As String = ""
        Public Property DestinationBusinessObject As String = ""
    End Class

    ''' <summary>
    ''' The business objects of a parent container that replace those of a child (by field name).
    ''' </summary>
    Public Class BusinessObjectTranslationCollection
        Inherits System.Collections.ObjectModel.Collection(Of BusinessObjectTranslationItem)
    End Class

    ''' <summary>
    ''' Marks a business object field property that the designer's field editors list.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class BusinessFieldDisplayInEditorAttribute
        Inherits Attribute
    End Class

End Namespace
