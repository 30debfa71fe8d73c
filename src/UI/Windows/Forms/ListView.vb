' Extends the Windows Forms list view so it fills itself from a business object and keeps Add,
' Edit and Delete controls enabled according to the selection and the user's permissions. It can
' also perform those three actions against a bound business object. A requery creates a fresh
' business object by reflection from PopulationDataSourceSettings and fills it through a named
' method. Each row then becomes an item whose Tag holds the row's key, with RowPopulating and
' RowPopulated raised around each item. Clicks on the Add, Edit and Delete components are hooked
' through reflection and routed to the child-record routines, which can show a ChildForm dialog
' and requery afterwards. Selection changes can move the bound business object to the selected
' key, and a timer-driven reselect undoes the change when the current row's rules are broken.
Imports System.ComponentModel

Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.Security
Imports VelmeNex.StrataFrame.Tools

Namespace UI.Windows.Forms
''' <summary>
''' DefaultEvent makes RowPopulating the event the designer wires up on a double-click, and the
''' toolbox icon is borrowed from the base list view.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.ListView)), DefaultEvent("RowPopulating")> Public Class ListView
    Inherits Global.System.Windows.Forms.ListView
    Implements IPopulateOnFormLoad

#Region "Region: Variable definitions"

    Dim _AutoInvertSortOrder As Boolean = True
    Dim _AutoNavigateToSelectedRecord As Boolean = False
    Dim _AutoColumnSort As Boolean = False
    Dim _AutoSnapshotBusinessObject As Boolean = True
    Dim _AutoSnapshotKey As String = ""
    Dim _AddObject As Component
    Dim _AddObjectSecurityKey As String = ""
    Dim _BusinessObject As BusinessLayer
    Dim _ChildForm As ChildFormDialog
    Dim _DefaultSortColumn As Integer = 0
    Dim _DefaultSortDirection As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending
    Dim _DeleteMarkOnly As Boolean = True
    Dim _DeleteMessageKey As String = ""
    Dim _DeleteObject As Component
    Dim _DeleteObjectSecurityKey As String = ""
    Dim _EditObject As Component
    Dim _EditObjectSecurityKey As String = ""
    Dim _HandleAddAction As Boolean = True
    Dim _HandleDeleteAction As Boolean = True
    Dim _HandleEditAction As Boolean = True
    ''' <summary>
    ''' Re-entrancy guard for OnSelectedIndexChanged. It stays True while a rejected selection waits
    ''' for the timer-driven reselect, so further changes are ignored until
    ''' SelectAfterBrokenRulesThread clears it.
    ''' </summary>
    Dim _InIndexChange As Boolean = False
    ''' <summary>
    ''' Index of the last selection accepted while rules checking was on. It is -1 until one is
    ''' recorded, and the reselect restores it only when it still falls within Items.
    ''' </summary>
    Dim _LastIndex As Integer = -1
    Dim _PerformEditActionOnDoubleClick As Boolean = True
    ''' <summary>
    ''' When Nothing, PopulateListView leaves the items unchanged but still raises AfterRequery and
    ''' refreshes the enabled states.
    ''' </summary>
    Dim _PopulationDataSourceSettings As ListViewPopulationSettings = Nothing
    ''' <summary>
    ''' True while SelectAfterBrokenRulesThread rewrites the selection, so OnSelectedIndexChanged
    ''' skips navigation and rule checks for those programmatic changes.
    ''' </summary>
    Dim _Reselecting As Boolean = False
    ''' <summary>
    ''' A one-shot timer is created for each rejected selection; its callback stops and disposes it
    ''' before reselecting.
    ''' </summary>
    Dim _ReselectIndexTimer As Threading.Timer
    ''' <summary>
    ''' Nothing until OnCreateControl builds it. While it is Nothing, AutoColumnSort and
    ''' OnColumnClick leave the item sorter untouched.
    ''' </summary>
    Dim _Sorter As ListViewColumnSorter
    Dim _VerifyRulesBeforeAutoNavigate As Boolean = False

#End Region 

#Region "Region: Delegates"

    ''' <summary>
    ''' These delegates let the AfterRequery event and the reselect be marshalled to the UI thread
    ''' through Control.Invoke.
    ''' </summary>
    Public Delegate Sub AfterRequery_Delegate()
    Public Delegate Sub ReselectAfterBrokenRules()

#End Region

#Region "Region: Events to raise"

    ''' <summary>
    ''' Raised at the end of every PopulateListView call, and always on the UI thread.
    ''' </summary>
    Event AfterRequery()
    ''' <summary>
    ''' Handlers can set CancelAction, AddRecordHandled and ChildFormParameters, which the Add and
    ''' Edit flows read after the event returns.
    ''' </summary>
    Event BeforeChildFormExecuted(ByVal sender As Object, ByVal e As ListViewBeforeChildExecuteEventArgs)

    Event ChildFormResults(ByVal sender As Object, ByVal e As ListViewChildFormResultsEventArgs)
    ''' <summary>
    ''' Raised only when the fill method declares parameters and the caller supplied fewer values
    ''' than it needs.
    ''' </summary>
    Event ListPopulating(ByVal e As ListPopulatingEventArgs)

    ''' <summary>
    ''' Raised once per row before the item's texts are set. Handlers may change colors, font,
    ''' images, group and the display values of BusinessObject-type columns.
    ''' </summary>
    Event RowPopulating(ByVal e As RowPopulatingEventArgs)
    ''' <summary>
    ''' Raised once the item is fully built, but before it is added to Items.
    ''' </summary>
    Event RowPopulated(ByVal sender As Object, ByVal e As RowPopulatedEventArgs)

#End Region 

#Region "Region: OnEvent procedures"

    Private Overloads Sub InvokeAfterRequery()
        RaiseEvent AfterRequery()
    End Sub

    Private Sub OnBeforeChildFormExecuted(e As ListViewBeforeChildExecuteEventArgs)
        RaiseEvent BeforeChildFormExecuted(Me, e)
    End Sub

    Private Sub OnChildFormResults(ByVal e As ListViewChildFormResultsEventArgs)
        RaiseEvent ChildFormResults(Me, e)
    End Sub

#End Region

#Region "Region: RaiseEvent procedures"

    ''' <summary>
    ''' Invoke blocks until the handlers have run on the UI thread, so AfterRequery is safe to
    ''' handle even when a requery starts on another thread.
    ''' </summary>
    Private Sub RaiseAfterRequeryEvent()
        If MyBase.InvokeRequired = True Then
            MyBase.Invoke(New AfterRequery_Delegate(AddressOf InvokeAfterRequery))
        Else
            Me.InvokeAfterRequery()
        End If
    End Sub

#End Region 

#Region "Region: Serialization procedures"

    ''' <summary>
    ''' The designer finds these private ShouldSerialize and Reset pairs by name. They make the
    ''' component references and settings persist only when set, and Reset clears them back to
    ''' Nothing.
    ''' </summary>
    Private Function ShouldSerializeChildForm() As Boolean
        Return (_ChildForm IsNot Nothing)
    End Function

    Private Sub ResetChildForm()
        _ChildForm = Nothing
    End Sub

    Private Function ShouldSerializeDeleteObject() As Boolean
        Return (_DeleteObject IsNot Nothing)
    End Function

    Private Sub ResetDeleteObject()
        _DeleteObject = Nothing
    End Sub

    Private Function ShouldSerializeEditObject() As Boolean
        Return (_EditObject IsNot Nothing)
    End Function

    Private Sub ResetEditObject()
        _EditObject = Nothing
    End Sub

    Private Function ShouldSerializeAddObject() As Boolean
        Return (_AddObject IsNot Nothing)
    End Function

    Private Sub ResetAddObject()
        _AddObject = Nothing
    End Sub

    Private Function ShouldSerializeBusinessObject() As Boolean
        Return (_BusinessObject IsNot Nothing)
    End Function

    Private Sub ResetBusinessObject()
        _BusinessObject = Nothing
    End Sub

    ''' <summary>
    ''' The Reset values define the defaults the designer restores: full-row select on, selection
    ''' kept visible, single select and Details view. The matching ShouldSerialize methods write a
    ''' value only when it differs from these.
    ''' </summary>
    Private Sub ResetFullRowSelect()
        MyBase.FullRowSelect = True
    End Sub

    Private Sub ResetHideSelection()
        MyBase.HideSelection = False
    End Sub

    Private Sub ResetMultiSelect()
        MyBase.MultiSelect = False
    End Sub

    Private Sub ResetPopulationDataSourceSettings()
        _PopulationDataSourceSettings = Nothing
    End Sub

    Private Sub ResetView()
        MyBase.View = System.Windows.Forms.View.Details
    End Sub

    ''' <summary>
    ''' Returns True only when full-row select is off, because on is treated as the default.
    ''' </summary>
    Private Function ShouldSerializeFullRowSelect() As Boolean
        Return MyBase.FullRowSelect = False
    End Function

    Private Function ShouldSerializeHideSelection() As Boolean
        Return MyBase.HideSelection
    End Function

    Private Function ShouldSerializeMultiSelect() As Boolean
        Return MyBase.MultiSelect
    End Function

    Private Function ShouldSerializePopulationDataSourceSettings() As Boolean
        Return (_PopulationDataSourceSettings IsNot Nothing)
    End Function

    Private Function ShouldSerializeView() As Boolean
        Return (MyBase.View <> System.Windows.Forms.View.Details)
    End Function

#End Region

#Region "Region: Property: procedures"

    <Category("StrataFrame: Sorting"), Description("When using AutoColumnSorting, determines if the sort direction will be automatically changed if the same column is clicked once already selected.  For example, swap from Ascending to Descending and vice versa."), DefaultValue(True)> Public Property AutoInvertSortOrder() As Boolean
        Get
            Return Me._AutoInvertSortOrder
        End Get
        Set(ByVal Value As Boolean)
            Me._AutoInvertSortOrder = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("When True, the SaveCurrentDataTableToSnapshot will be automatically executed on an Add or Edit.  This will only be done if the Add and/or Edit actions are being handled by the ListView."), DefaultValue(True)> Public Property AutoSnapshotBusinessObject() As Boolean
        Get
            Return Me._AutoSnapshotBusinessObject
        End Get
        Set(ByVal Value As Boolean)
            Me._AutoSnapshotBusinessObject = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("The key that will be used when the snapshot is taken of the BusinessObject.  This will only be used if the AudoSnapshotBusinessObject property is set to True and the Add or Edit action is being automatically handled by the ListView. "), DefaultValue("")> Public Property AutoSnapshotKey() As String
        Get
            Return Me._AutoSnapshotKey
        End Get
        Set(ByVal Value As String)
            Me._AutoSnapshotKey = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("The object that will implement the logic to add a new record to the child list.  By setting a control to this object, the enabled state will be managed by the ListView.")> Public Property AddObject() As Component
        Get
            Return Me._AddObject
        End Get
        Set(ByVal Value As Component)
            ' The handler is detached from the old component before the swap, so a replaced button
            ' no longer triggers actions and a reassigned one is not hooked twice. Hooks are never
            ' attached at design time.
            If MyBase.DesignMode = False AndAlso Me._AddObject IsNot Nothing Then
                Me.RemoveClickEventHandler(Me._AddObject)
            End If
            Me._AddObject = Value
            If MyBase.DesignMode = False AndAlso Me._AddObject IsNot Nothing Then
                Me.AddClickEventHandler(Me._AddObject)
            End If
        End Set
    End Property

    <Category("StrataFrame: Security"), Description("The permission key used to determine whether the current user has permission to add new records through this child ListView AddObject reference."), DefaultValue(""), Editor("VelmeNex.StrataFrame.Extensibility.SecurityKeyTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> Public Property AddObjectSecurityKey() As String
        Get
            Return Me._AddObjectSecurityKey
        End Get
        Set(ByVal Value As String)
            Me._AddObjectSecurityKey = Value
        End Set
    End Property

    <Category("StrataFrame: Sorting"), Description("Determines if the list view will allow the sorting of the ListView by clicking the column headers.  The HeaderStyle must be set to Clickable in order for this to allow the end-user to change the sort at runtime."), DefaultValue(False)> Public Property AutoColumnSort() As Boolean
        Get
            Return Me._AutoColumnSort
        End Get
        Set(ByVal Value As Boolean)
            Me._AutoColumnSort = Value
            ' Before OnCreateControl builds the sorter, this only stores the flag; OnCreateControl
            ' applies it later.
            If Not MyBase.DesignMode AndAlso Not Me._Sorter Is Nothing Then
                If Me._AutoColumnSort = True Then
                    MyBase.ListViewItemSorter = Me._Sorter
                Else
                    MyBase.ListViewItemSorter = Nothing
                End If
            End If
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("When True, the list will automatically navigate to the selected records within the list on the BO.  Note: This requires that the value stored in the Tag property is the primary key of the row."), DefaultValue(False)> Public Property AutoNavigateToSelectedRecord() As Boolean
        Get
            Return Me._AutoNavigateToSelectedRecord
        End Get
        Set(ByVal Value As Boolean)
            Me._AutoNavigateToSelectedRecord = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("The instance of the business object that will navigated or automated by the ListView.")> Public Property BusinessObject() As BusinessLayer
        Get
            Return Me._BusinessObject
        End Get
        Set(ByVal Value As BusinessLayer)
            ' Handlers are removed from the previous business object first so its events no longer
            ' reach this list. New hooks are added only at run time, detected through the license
            ' usage mode rather than DesignMode.
            Me.RemoveBusinessObjectHandlers()
            Me._BusinessObject = Value
            If Value IsNot Nothing AndAlso _
              ComponentModel.LicenseManager.UsageMode = ComponentModel.LicenseUsageMode.Runtime Then
                Me.AddBusinessObjectHandlers()
            End If
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("When set, and the Add and edit objects have been setup, the child form dialog will be automatically managed by the ListView when the Add or Edit buttons are clicked.")> Public Property ChildForm() As ChildFormDialog
        Get
            Return Me._ChildForm
        End Get
        Set(ByVal Value As ChildFormDialog)
            Me._ChildForm = Value
        End Set
    End Property

    <Category("StrataFrame: Sorting"), Description("The default column that will be sorted when using the AutoColumn sorting."), DefaultValue(0)> Public Property DefaultSortColumn() As Integer
        Get
            Return Me._DefaultSortColumn
        End Get
        Set(ByVal Value As Integer)
            Me._DefaultSortColumn = Value
        End Set
    End Property

    <Category("StrataFrame: Sorting"), Description("The default sort direction applied when using AutoColumnSorting."), DefaultValue(GetType(System.Windows.Forms.SortOrder), "Ascending")> Public Property DefaultSortDirection() As System.Windows.Forms.SortOrder
        Get
            Return Me._DefaultSortDirection
        End Get
        Set(ByVal Value As System.Windows.Forms.SortOrder)
            Me._DefaultSortDirection = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("When True and the delete action is handled by the ListView, then the record will only be marked as deleted.  However, If set to False and the delete action is handled by the ListView, then the record will be removed from the server."), DefaultValue(True)> Public Property DeleteMarkOnly() As Boolean
        Get
            Return Me._DeleteMarkOnly
        End Get
        Set(ByVal Value As Boolean)
            Me._DeleteMarkOnly = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("When set, this localization message will be displayed to the end-user prior to deleting the record.  This is expected to return a value of Yes or No.  All other return values will be ignored.  This will not override the forms AutoShowDeleteConfirmation setting.  If the AutoShowDeleteConfirmation property is set to True on the form, then you will receive 2 deletion confirmations.  If neither are set, you will receive no warning messages."), DefaultValue("")> Public Property DeleteMessageKey() As String
        Get
            Return Me._DeleteMessageKey
        End Get
        Set(ByVal Value As String)
            Me._DeleteMessageKey = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("The object that will implement the logic to delete a record from the child list.  By setting a control to this object, the enabled state will be managed by the ListView.")> Public Property DeleteObject() As Component
        Get
            Return Me._DeleteObject
        End Get
        Set(ByVal Value As Component)
            If MyBase.DesignMode = False AndAlso Me._DeleteObject IsNot Nothing Then
                Me.RemoveClickEventHandler(Me._DeleteObject)
            End If
            Me._DeleteObject = Value
            If MyBase.DesignMode = False AndAlso Me._DeleteObject IsNot Nothing Then
                Me.AddClickEventHandler(Me._DeleteObject)
            End If
        End Set
    End Property

    <Category("StrataFrame: Security"), Description("The permission key used to determine whether the current user has permission to delete records through this child ListView DeleteObject reference."), DefaultValue(""), Editor("VelmeNex.StrataFrame.Extensibility.SecurityKeyTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> Public Property DeleteObjectSecurityKey() As String
        Get
            Return Me._DeleteObjectSecurityKey
        End Get
        Set(ByVal Value As String)
            Me._DeleteObjectSecurityKey = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("The object that will implement the logic to edit a record from the child list.  By setting a control to this object, the enabled state will be managed by the ListView.")> Public Property EditObject() As Component
        Get
            Return Me._EditObject
        End Get
        Set(ByVal Value As Component)
            If MyBase.DesignMode = False AndAlso Me._EditObject IsNot Nothing Then
                Me.RemoveClickEventHandler(Me._EditObject)
            End If
            Me._EditObject = Value
            If MyBase.DesignMode = False AndAlso Me._EditObject IsNot Nothing Then
                Me.AddClickEventHandler(Me._EditObject)
            End If
        End Set
    End Property

    <Category("StrataFrame: Security"), Description("The permission key used to determine whether the current user has permission to edit records through this child ListView EditObject reference."), DefaultValue(""), Editor("VelmeNex.StrataFrame.Extensibility.SecurityKeyTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(System.Drawing.Design.UITypeEditor))> Public Property EditObjectSecurityKey() As String
        Get
            Return Me._EditObjectSecurityKey
        End Get
        Set(ByVal Value As String)
            Me._EditObjectSecurityKey = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("Determines if the Add logic will be automatically handled by the ListView when the AddObject is clicked.  If a child form is attached then it will also show the child form after adding a new record to the BusinessObject.  If False, then all Add logic will be handled by the developer.  This property does not affect the enabled states being controlled by the ListView."), DefaultValue(True)> Public Property HandleAddAction() As Boolean
        Get
            Return Me._HandleAddAction
        End Get
        Set(ByVal Value As Boolean)
            Me._HandleAddAction = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("Determines if the Delete logic will be automatically handled by the ListView when the DeleteObject is clicked.  If the DeleteMessageKey has been set, then a message will be displayed to the end-user and if Yes is click the record will be deleted from the business object.  The developer must call the Save() on the BO before changes are commited to the server.  If False, then all Delete logic will be handled by the developer.  This property does not affect the enabled states being controlled by the ListView."), DefaultValue(True)> Public Property HandleDeleteAction() As Boolean
        Get
            Return Me._HandleDeleteAction
        End Get
        Set(ByVal Value As Boolean)
            Me._HandleDeleteAction = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("Determines if the Edit logic will be automatically handled by the ListView when the EditObject is clicked.  If a child form is attached then it will also show the child form after placing the BusinessObject in Edit mode.  If False, then all Edit logic will be handled by the developer.  This property does not affect the enabled states being controlled by the ListView."), DefaultValue(True)> Public Property HandleEditAction() As Boolean
        Get
            Return Me._HandleEditAction
        End Get
        Set(ByVal Value As Boolean)
            Me._HandleEditAction = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("When True, and the HandleEditAction property is set to True as well, the EditAction will be performed when a list item is double-clicked."), DefaultValue(True)> Public Property PerformEditActionOnDoubleClick() As Boolean
        Get
            Return Me._PerformEditActionOnDoubleClick
        End Get
        Set(ByVal Value As Boolean)
            Me._PerformEditActionOnDoubleClick = Value
        End Set
    End Property

    <Category("StrataFrame: User Interface Automation"), Description("When True and the AutoNavigateToSelectedRecord property is set to True, Then the rules will be checked on the BusinessObject prior to navigation.  If there are broken rules, then the navigation will not take place and the index will be restored."), DefaultValue(False)> Public Property VerifyRulesBeforeAutoNavigate() As Boolean
        Get
            Return Me._VerifyRulesBeforeAutoNavigate
        End Get
        Set(ByVal Value As Boolean)
            Me._VerifyRulesBeforeAutoNavigate = Value
        End Set
    End Property

    <Category("StrataFrame: Item Population"), Description("Data source settings used when the population type is BusinessObject.  Determines how the list will be populated using a business object.")> Public Property PopulationDataSourceSettings() As ListViewPopulationSettings
        Get
            Return Me._PopulationDataSourceSettings
        End Get
        Set(ByVal Value As ListViewPopulationSettings)
            Me._PopulationDataSourceSettings = Value
        End Set
    End Property

#End Region 

#Region "Region: Property: mask procedures, prevent exposure of these members in the control."

    ''' <summary>
    ''' Re-declared so the designer applies this class's ShouldSerialize and Reset methods to the
    ''' property; the getter and setter only forward to the base control.
    ''' </summary>
    Public Shadows Property FullRowSelect As Boolean
        Get
            Return MyBase.FullRowSelect
        End Get
        Set(ByVal Value As Boolean)
            MyBase.FullRowSelect = Value
        End Set
    End Property

    Public Shadows Property HideSelection As Boolean
        Get
            Return MyBase.HideSelection
        End Get
        Set(ByVal Value As Boolean)
            MyBase.HideSelection = Value
        End Set
    End Property

    Public Shadows Property MultiSelect As Boolean
        Get
            Return MyBase.MultiSelect
        End Get
        Set(ByVal Value As Boolean)
            MyBase.MultiSelect = Value
        End Set
    End Property

    Public Shadows Property View As System.Windows.Forms.View
        Get
            Return MyBase.View
        End Get
        Set(ByVal Value As System.Windows.Forms.View)
            MyBase.View = Value
        End Set
    End Property

#End Region 

#Region "Region: Method: procedures"

    ''' <summary>
    ''' Detaches the sorter so the base list stops sorting as items change. RestoreSorting later
    ''' puts the same _Sorter back.
    ''' </summary>
    Public Sub PauseSorting()
        MyBase.ListViewItemSorter = Nothing
    End Sub

    ''' <summary>
    ''' Passes an empty array, so a fill method with parameters always gets its values from
    ''' ListPopulating handlers.
    ''' </summary>
    Public Overloads Sub Requery()
        Me.Requery(New Object() {})
    End Sub

    Public Overloads Sub Requery(ByVal ParamArray Parameters() As Object)
        ' Does nothing in the designer, so no business object is created or filled there.
        If MyBase.DesignMode = False Then
            Me.PopulateListView(Parameters)
        End If
    End Sub

    ''' <summary>
    ''' If _Sorter is still Nothing, because the control has not been created yet, this clears the
    ''' item sorter instead of restoring one.
    ''' </summary>
    Public Sub RestoreSorting(ByVal performSort As Boolean)
        MyBase.ListViewItemSorter = Me._Sorter
        If performSort = True Then
            MyBase.Sort()
        End If
    End Sub

    ''' <summary>
    ''' Replaces _Sorter with a new sorter for the given direction and column and attaches it even
    ''' when AutoColumnSort is False. Later column clicks then act on this new sorter.
    ''' </summary>
    Public Shadows Sub Sort(ByVal direction As System.Windows.Forms.SortOrder, ByVal column As Integer)
        Me._Sorter = New ListViewColumnSorter(direction, column)
        MyBase.ListViewItemSorter = Me._Sorter
        MyBase.Sort()
    End Sub

#End Region 

#Region "Region: Private procedures"

    ''' <summary>
    ''' Parent navigation refreshes the enabled states, since Add depends on the parent having rows.
    ''' AfterSave rewrites item tags whose keys changed during the save. The handlers attach to
    ''' whichever parent is set at the moment this runs.
    ''' </summary>
    Private Sub AddBusinessObjectHandlers()
        If Me._BusinessObject IsNot Nothing AndAlso _
         Me._BusinessObject.ParentBusinessObject IsNot Nothing Then
            AddHandler Me._BusinessObject.ParentBusinessObject.Navigated, AddressOf HandleParentNavigated
        End If
        If Me._BusinessObject IsNot Nothing Then
            AddHandler Me._BusinessObject.AfterSave, AddressOf HandleAfterSave
        End If
    End Sub

    ''' <summary>
    ''' Click is hooked by reflection, so any component exposing a Click event can serve as the Add,
    ''' Edit or Delete object. A component without one makes GetEvent return Nothing, and the
    ''' failure is rethrown with a plain message.
    ''' </summary>
    Private Sub AddClickEventHandler(ByVal sourceObject As Component)
        Try
            sourceObject.GetType.GetEvent("Click").AddEventHandler(sourceObject, New EventHandler(AddressOf Me.HandleObjectClick))
        Catch ex As Exception
            Throw New Exception("The specified add/edit/delete object does not have a Click event.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Snapshots the table first so the caller can roll back to the AutoSnapshotKey state, then
    ''' lets BeforeChildFormExecuted decide what runs. StopAction skips both the Add and the dialog,
    ''' AddRecordHandled skips only the Add, and any CancelAction other than None skips the dialog.
    ''' Example: CancelAction None with AddRecordHandled True shows the dialog on the handler's own
    ''' new row.
    ''' </summary>
    Private Sub AddNewChildRecord()
        If Me._BusinessObject IsNot Nothing Then
            If Me._AutoSnapshotBusinessObject = True Then
                Me._BusinessObject.SaveCurrentDataTableToSnapshot(Me._AutoSnapshotKey)
            End If

            Dim BeforeChildFormExecutedArgs As New ListViewBeforeChildExecuteEventArgs(ListViewChildFormAction.Add)
            Me.OnBeforeChildFormExecuted(BeforeChildFormExecutedArgs)
            If BeforeChildFormExecutedArgs.CancelAction <> ListViewCancelChildFormExecutionAction.StopAction AndAlso _
              BeforeChildFormExecutedArgs.AddRecordHandled = False Then
                Me._BusinessObject.Add()
            End If

            If BeforeChildFormExecutedArgs.CancelAction = ListViewCancelChildFormExecutionAction.None Then
                If Me._ChildForm IsNot Nothing Then
                    Dim ChildFormResultsArgs As ListViewChildFormResultsEventArgs
                    ' Parameters reach the dialog only when a handler added at least one.
                    If BeforeChildFormExecutedArgs.ChildFormParameters.Count = 0 Then
                        ChildFormResultsArgs = New ListViewChildFormResultsEventArgs(ListViewChildFormAction.Add, Me._ChildForm.ShowDialog())
                    Else
                        ChildFormResultsArgs = New ListViewChildFormResultsEventArgs(ListViewChildFormAction.Add, Me._ChildForm.ShowDialog(BeforeChildFormExecutedArgs.ChildFormParameters.ToArray()))
                    End If

                    ' ChildFormResults handlers decide through Requery whether the list is
                    ' reloaded.
                    Me.OnChildFormResults(ChildFormResultsArgs)
                    If ChildFormResultsArgs.Requery = True Then
                        Dim SelectIndexAfterRequeryData As Boolean = True
                        Dim CurrentKeyValue As Object = Nothing

                        ' The key is read before the requery so the same record can be reselected
                        ' in the rebuilt list. If the current row cannot be read, the reselect is
                        ' skipped.
                        Try
                            CurrentKeyValue = Me._BusinessObject.CurrentRow(Me._BusinessObject.PrimaryKeyField)
                        Catch ex As Exception
                            SelectIndexAfterRequeryData = False
                        End Try

                        Me.Requery()
                        If SelectIndexAfterRequeryData = True Then
                            Me.SelectIndexByPrimaryKey(CurrentKeyValue)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Positions the business object on the first selected item's key, asks for confirmation when a
    ''' message key is set, deletes the row and rebuilds the list. Row checking on navigation is
    ''' turned off so a row with broken rules does not block the move. The Finally restores the
    ''' caller's setting on every exit, including the early Exit Sub and any exception.
    ''' </summary>
    Private Sub DeleteChildRecord()
        If Me._BusinessObject IsNot Nothing Then
            Dim CheckBORowBeforeNavigate As Boolean = Me._BusinessObject.CheckCurrentRowBeforeNavigate
            Try
                Me._BusinessObject.CheckCurrentRowBeforeNavigate = False
                If Me._BusinessObject.NavigateToPrimaryKey(New Object() {Me.SelectedItems.Item(0).Tag}) = True Then
                    Dim Result As MessageFunctionType
                    ' A blank or whitespace key means no prompt; any answer other than Yes cancels
                    ' the delete.
                    If Me._DeleteMessageKey.Trim.Length > 0 Then
                        Result = MessageForm.ShowMessageByKey(Me._DeleteMessageKey)
                        If Result <> MessageFunctionType.Yes Then
                            Exit Sub
                        End If
                    End If
                    ' DeleteMarkOnly decides whether the row is only marked or removed from the
                    ' server; Requery then rebuilds the items from a freshly filled object.
                    Me._BusinessObject.DeleteCurrentRow(Me._DeleteMarkOnly)
                    Me.Requery()
                Else
                    ' A key missing from the business object usually means ValueMember does not
                    ' name its primary key field, which is why the message quotes both values.
                    Throw New UIException("The item could not be deleted because the primary key [" & Me.SelectedItems.Item(0).Tag.ToString & "] could not be found in the business object.  Ensure that ValueMember of the PopulationDataSourceSettings is set properly.  [" & Me.PopulationDataSourceSettings.ValueMember & "] should be the primary key field of the business object.")
                End If
            Finally
                Me._BusinessObject.CheckCurrentRowBeforeNavigate = CheckBORowBeforeNavigate
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as adding, except that StopAction skips navigating to the selected key
    ''' and calling Edit. There is no handled flag here, so any other CancelAction still navigates
    ''' and enters edit mode.
    ''' </summary>
    Private Sub EditChildRecord()
        If Me._BusinessObject IsNot Nothing Then
            If Me._AutoSnapshotBusinessObject = True Then
                Me._BusinessObject.SaveCurrentDataTableToSnapshot(Me._AutoSnapshotKey)
            End If

            Dim BeforeChildFormExecutedArgs As New ListViewBeforeChildExecuteEventArgs(ListViewChildFormAction.Edit)
            Me.OnBeforeChildFormExecuted(BeforeChildFormExecutedArgs)
            If BeforeChildFormExecutedArgs.CancelAction <> ListViewCancelChildFormExecutionAction.StopAction Then
                Me._BusinessObject.NavigateToPrimaryKey(New Object() {Me.SelectedItems.Item(0).Tag})
                Me._BusinessObject.Edit()
            End If

            If BeforeChildFormExecutedArgs.CancelAction = ListViewCancelChildFormExecutionAction.None Then
                If Me._ChildForm IsNot Nothing Then
                    ' BeforeChildFormExecuted is raised a second time here with fresh arguments,
                    ' and only this second call's ChildFormParameters reach the dialog.
                    Dim CurrentBeforeChildFormExecutedArgs As New ListViewBeforeChildExecuteEventArgs(ListViewChildFormAction.Edit)
                    Me.OnBeforeChildFormExecuted(CurrentBeforeChildFormExecutedArgs)
                    Dim ChildFormResultsArgs As ListViewChildFormResultsEventArgs
                    If CurrentBeforeChildFormExecutedArgs.ChildFormParameters.Count = 0 Then
                        ChildFormResultsArgs = New ListViewChildFormResultsEventArgs(ListViewChildFormAction.Edit, Me._ChildForm.ShowDialog())
                    Else
                        ChildFormResultsArgs = New ListViewChildFormResultsEventArgs(ListViewChildFormAction.Edit, Me._ChildForm.ShowDialog(CurrentBeforeChildFormExecutedArgs.ChildFormParameters.ToArray()))
                    End If

                    Me.OnChildFormResults(ChildFormResultsArgs)
                    If ChildFormResultsArgs.Requery = True Then
                        Dim SelectIndexAfterRequeryData As Boolean = True
                        Dim CurrentKeyValue As Object = Nothing

                        Try
                            CurrentKeyValue = Me._BusinessObject.CurrentRow(Me._BusinessObject.PrimaryKeyField)
                        Catch ex As Exception
                            SelectIndexAfterRequeryData = False
                        End Try

                        Me.Requery()
                        If SelectIndexAfterRequeryData = True Then
                            Me.SelectIndexByPrimaryKey(CurrentKeyValue)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps item tags in step with keys the save replaced, so later navigation, deletion and
    ''' reselection by Tag still match.
    ''' </summary>
    Private Sub HandleAfterSave(ByVal e As VelmeNex.StrataFrame.Data.AfterSaveUndoEventArgs)
        Me.UpdateAnyChangedPrimaryKeys()
    End Sub

    ''' <summary>
    ''' Routes the click by reference identity to the matching action, and a sender matching none of
    ''' the three objects is ignored. The Handle flags only gate these actions and do not affect the
    ''' enabled states.
    ''' </summary>
    Private Sub HandleObjectClick(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Me._AddObject Then
            If Me._HandleAddAction = True Then
                Me.AddNewChildRecord()
            End If
        ElseIf sender Is Me._EditObject Then
            If Me._HandleEditAction = True Then
                Me.EditChildRecord()
            End If
        ElseIf sender Is Me._DeleteObject Then
            If Me._HandleDeleteAction = True Then
                Me.DeleteChildRecord()
            End If
        End If
    End Sub

    Private Sub HandleParentNavigated(ByVal e As NavigatedEventArgs)
        Me.UpdateObjectStates()
    End Sub

    ''' <summary>
    ''' A new delegate to the same method and target equals the one that was added, so removal works
    ''' without keeping the original. Any failure simply leaves the handler in place.
    ''' </summary>
    Private Sub RemoveClickEventHandler(ByVal sourceObject As Component)
        Try
            sourceObject.GetType.GetEvent("Click").RemoveEventHandler(sourceObject, New EventHandler(AddressOf Me.HandleObjectClick))
        Catch ex As Exception
            ''Nothing to do, we simply don't remove the handler
        End Try
    End Sub

    ''' <summary>
    ''' Clears and rebuilds all items from a newly filled business object, not from the bound
    ''' BusinessObject. BeginUpdate and SuspendLayout stop the control repainting for each item, and
    ''' the Finally ends them even when filling throws.
    ''' </summary>
    Private Sub PopulateListView(ByVal ParamArray Parameters() As Object)
        If Me._PopulationDataSourceSettings IsNot Nothing Then
            MyBase.SuspendLayout()
            MyBase.BeginUpdate()
            Try

            MyBase.Items.Clear()

            Dim CurrentBusinessObject As BusinessLayer = Me.GetFilledBusinessObject(Parameters)
            Dim I, XCount As Integer
            Dim Item As System.Windows.Forms.ListViewItem
            ' Using Count - 1 as the upper bound means an empty business object adds no items.
            ' MoveAbsolute positions the object on each row, because CreateListViewItem reads
            ' fields from the current row.
            XCount = CurrentBusinessObject.Count - 1
            For I = 0 To XCount
                CurrentBusinessObject.MoveAbsolute(I)
                Item = Me.CreateListViewItem(CurrentBusinessObject)
                ' Handlers see the finished item while it is not yet in the list.
                Me.OnRowPopulated(New RowPopulatedEventArgs(Item, CurrentBusinessObject))
                MyBase.Items.Add(Item)
            Next

            Finally
                MyBase.EndUpdate()
                MyBase.ResumeLayout()
            End Try
        End If

        ' Runs even without population settings, so AfterRequery handlers and the enabled states
        ' are refreshed on every requery.
        Me.RaiseAfterRequeryEvent()
        Me.UpdateObjectStates()
    End Sub

    ''' <summary>
    ''' Timer callback that runs on a thread-pool thread. The timer is stopped and disposed first so
    ''' it fires only once, and any failure there is ignored. The reselect is then marshalled to the
    ''' UI thread, the only thread allowed to touch the items.
    ''' </summary>
    Private Sub SelectAfterBrokenRules(ByVal state As Object)
        Try
            Me._ReselectIndexTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            Me._ReselectIndexTimer.Dispose()
        Catch ex As Exception
            'Nothing to do
        End Try

        If MyBase.InvokeRequired = True Then
            MyBase.Invoke(New ReselectAfterBrokenRules(AddressOf SelectAfterBrokenRulesThread))
        Else
            Me.SelectAfterBrokenRulesThread()
        End If
    End Sub

    ''' <summary>
    ''' Restores the last accepted selection after a rejected one. Setting _Reselecting keeps the
    ''' selection events raised by this rewrite from navigating or checking rules again.
    ''' </summary>
    Private Sub SelectAfterBrokenRulesThread()
        Me._InIndexChange = False
        Me._Reselecting = True

        ' Every selection is cleared first, since MultiSelect may be on.
        For Each Item As System.Windows.Forms.ListViewItem In MyBase.Items
            Item.Selected = False
        Next

        ' If the stored index is -1 or beyond the current item count, the list is left with
        ' nothing selected.
        If Me._LastIndex >= 0 AndAlso Me._LastIndex < MyBase.Items.Count Then
            'ensures that the If statement that checks for the indexchange is not triggered an additional time, it prevents the infinate loop.
            MyBase.Items(Me._LastIndex).Selected = True
            Me._InIndexChange = False
            ' Raised directly so the enabled states and base handlers see the restored selection.
            Me.OnSelectedIndexChanged(EventArgs.Empty)
        End If

        ' Both flags end up False so the next user change is processed normally.
        Me._Reselecting = False
        Me._InIndexChange = False
    End Sub

    ''' <summary>
    ''' Selects the first item whose Tag equals the key and scrolls it into view; with no match
    ''' nothing changes. Equals compares typed values, so for example a Long key does not match an
    ''' Integer Tag.
    ''' </summary>
    Private Sub SelectIndexByPrimaryKey(ByVal primaryKey As Object)
        For Each Item As System.Windows.Forms.ListViewItem In MyBase.Items
            If Item.Tag.Equals(primaryKey) = True Then
                Item.Selected = True
                MyBase.EnsureVisible((MyBase.Items.IndexOf(Item)))
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates the business object of the configured type and fills it by calling the configured method.
    ''' </summary>
    Private Function GetFilledBusinessObject(ByVal ParamArray Parameters() As Object) As BusinessLayer
        Dim I As Integer
        Dim FillMethod As System.Reflection.MethodInfo
        Dim ParameterTypes() As System.Type = New System.Type() {}
        Dim CurrentBusinessObject As BusinessLayer
        Dim MethodToExecuteSplitValue() As String
        Dim StringParams() As String
        Dim StringToMethod As String
        Dim ListArgs As ListPopulatingEventArgs = Nothing
        Try
            With Me._PopulationDataSourceSettings
                'Create the BusinessObject instance.
                CurrentBusinessObject = CType(Activator.CreateInstance(Common.GetTypeFromReferencedAssemblies(.BusinessObjectType)), BusinessLayer)

                ' MethodToExecute holds the method name, a semicolon, then comma-separated type
                ' names. For example, "FillByParent;System.Int32,System.String" names FillByParent
                ' with an Int32 and a String parameter. Without a semicolon the index below fails
                ' and the Catch wraps the error.
                MethodToExecuteSplitValue = .MethodToExecute.Split(";"c)
                ' RemoveEmptyEntries makes a value such as "Name;" mean a parameterless method,
                ' which keeps ParameterTypes empty.
                StringParams = MethodToExecuteSplitValue(1).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                StringToMethod = MethodToExecuteSplitValue(0)
                If StringParams.Length > 0 Then
                    ReDim ParameterTypes(StringParams.Length - 1)
                    ' ListArgs describes each expected parameter by its type so ListPopulating
                    ' handlers can supply the values.
                    ListArgs = New ListPopulatingEventArgs
                    For I = 0 To StringParams.Length - 1
                        ParameterTypes(I) = Common.GetTypeFromReferencedAssemblies(StringParams(I))
                        ListArgs.Parameters.Add(New ListParameterItem(ParameterTypes(I)))
                        ' The lookup result is recorded before this check. A missing type throws
                        ' here, and the Catch below wraps it with the business object type name.
                        If ParameterTypes(I) Is Nothing Then
                            Throw New UIException("Dynamically populating the ListView failed.  Type '" & StringParams(I) & "' could not be found.")
                        End If
                    Next
                End If

                ' The overload must match these parameter types exactly. If none matches, FillMethod
                ' is Nothing and Invoke fails inside the Try.
                FillMethod = CurrentBusinessObject.GetType.GetMethod(StringToMethod, ParameterTypes)
                ' Example: with one declared Int32, Requery(5) invokes the method with 5, while
                ' Requery() raises ListPopulating and uses the handlers' values.
                If StringParams.Length > 0 Then
                    'Pass the parameters along
                    If Parameters Is Nothing OrElse StringParams.Length > Parameters.Length Then
                        RaiseEvent ListPopulating(ListArgs)
                        FillMethod.Invoke(CurrentBusinessObject, ListArgs.ToValueArray())
                    Else
                        FillMethod.Invoke(CurrentBusinessObject, Parameters)
                    End If
                Else
                    FillMethod.Invoke(CurrentBusinessObject, New Object() {})
                End If
            End With
        Catch ex As Exception
            ' Every failure, including a failed type lookup, a malformed MethodToExecute or an
            ' exception inside the fill method, surfaces as this exception with the original as
            ' its inner exception.
            Throw New UIException("Dynamically populating the ListView failed.  Could not create and fill the business object of type '" & Me._PopulationDataSourceSettings.BusinessObjectType & "'", ex)

        End Try

        Return CurrentBusinessObject
    End Function

    ''' <summary>
    ''' Builds one item from the business object's current row. RowPopulatingEventArgs is seeded
    ''' with the row key, the item's default colors and font, and a value slot for each
    ''' BusinessObject-type column. RowPopulating handlers adjust these, and the item is then
    ''' grouped, each column is formatted and the chosen image is applied.
    ''' </summary>
    Private Function CreateListViewItem(ByVal BusinessObject As BusinessLayer) As System.Windows.Forms.ListViewItem
        Dim Row As RowPopulatingEventArgs
        Dim CurrentGroup As System.Windows.Forms.ListViewGroup = Nothing
        Dim CurrentItem As System.Windows.Forms.ListViewItem
        Dim Found As Boolean = False
        Dim GroupName As String = ""

        With Me._PopulationDataSourceSettings
            Dim I As Integer

            Dim ColumnInfo As ListViewPopulationColumn
            Dim ColumnValues As ListViewPopulationColumnValueCollection
            Dim ColumnValue As ListViewPopulationColumnValue
            Dim Othervalues() As Object


            'Process all columns that handle display formatting outside of the run-time settings
            ColumnValues = New ListViewPopulationColumnValueCollection()

            ' Each slot carries its column index so handler values line up with FormatColumns
            ' positions. String-type columns get no slot because they are formatted from the
            ' display fields further down.
            For I = 0 To .FormatColumns.Count - 1
                ColumnInfo = .FormatColumns.Item(I)
                If ColumnInfo.PopulationType = ListViewColumnPopulationType.BusinessObject Then
                    ColumnValue = New ListViewPopulationColumnValue(I)
                    ColumnValues.Add(ColumnValue)
                End If
            Next

            CurrentItem = New System.Windows.Forms.ListViewItem
            Row = New RowPopulatingEventArgs(BusinessObject.Item(.ValueMember), ColumnValues, BusinessObject)
            Row.RowForeColor = CurrentItem.ForeColor
            Row.RowBackColor = CurrentItem.BackColor
            Row.Font = CurrentItem.Font
            Row.StateImageIndex = CurrentItem.StateImageIndex
            RaiseEvent RowPopulating(Row)

            If Row.UseGroup = True AndAlso _
             Row.GroupHeaderText.Length > 0 Then
                Found = False
                ' The group name strips spaces, apostrophes, hyphens and double quotes, and
                ' matching ignores case. For example, headers "North-East" and "north east" both
                ' map to grpNorthEast and share one group.
                GroupName = "grp" & Row.GroupHeaderText.Replace(" ", "").Replace("'", "").Replace("-", "").Replace("""", "")
                For Each Group As System.Windows.Forms.ListViewGroup In MyBase.Groups
                    If Group.Name.Equals(GroupName, StringComparison.OrdinalIgnoreCase) = True Then
                        CurrentGroup = Group
                        Found = True
                        Exit For
                    End If
                Next

                ' A new group takes its header text and alignment from the first row that needs
                ' it; later rows in the same group do not change them.
                If Found = False Then
                    CurrentGroup = New System.Windows.Forms.ListViewGroup(Row.GroupHeaderText)
                    CurrentGroup.Name = GroupName
                    CurrentGroup.HeaderAlignment = Row.GroupHeaderAlignment
                    If MyBase.Groups.Contains(CurrentGroup) = False Then
                        MyBase.Groups.Add(CurrentGroup)
                    End If
                End If
            Else
                ' Without UseGroup, or with empty header text, the item stays ungrouped.
                CurrentGroup = Nothing
            End If


            'Find the rest of the values (that are not run-time generated
            ReDim Othervalues(.DisplayFieldNames.Count - 1)
            ' Values are read in DisplayFieldNames order, which is the order the composite format
            ' indexes refer to.
            For I = 0 To .DisplayFieldNames.Count - 1
                Othervalues(I) = BusinessObject.Item(.DisplayFieldNames.Item(I))
            Next

            'Format the display column row data
            With CurrentItem
                ' Tag holds the ValueMember value, which navigation, deletion, key updates and
                ' reselection all match against.
                .Tag = BusinessObject.Item(Me._PopulationDataSourceSettings.ValueMember)
                .ForeColor = Row.RowForeColor
                .BackColor = Row.RowBackColor
                .Font = Row.Font
                .StateImageIndex = Row.StateImageIndex
                ' A new item starts with one subitem, which is the item's own text, so this pads
                ' to one subitem per format column. Subitem 0 therefore becomes the item text; for
                ' example, three format columns add two empty subitems.
                Do While .SubItems.Count < Me._PopulationDataSourceSettings.FormatColumns.Count
                    .SubItems.Add("")
                Loop

                For I = 0 To Me._PopulationDataSourceSettings.FormatColumns.Count - 1
                    ColumnInfo = Me._PopulationDataSourceSettings.FormatColumns.Item(I)
                    If ColumnInfo.PopulationType = ListViewColumnPopulationType.String Then
                        ' String columns apply their composite format to all display values. For
                        ' example, "{1}, {0}" over first and last name shows "Last, First".
                        .SubItems.Item(I).Text = String.Format(ColumnInfo.FormatString, Othervalues)
                    Else
                        ' Other columns show whatever DisplayValue the handlers left in the slot
                        ' for this column index.
                        .SubItems.Item(I).Text = Row.Values.ItemByColumnIndex(I).DisplayValue
                    End If
                Next

                ' When neither a key nor an index is chosen, the item keeps its default image.
                If Row.ImageKeyOrIndex = ListViewImageKeyOrIndex.UseKey Then
                    .ImageKey = Row.ImageKey
                ElseIf Row.ImageKeyOrIndex = ListViewImageKeyOrIndex.UseIndex Then
                    .ImageIndex = Row.ImageIndex
                End If

                If CurrentGroup IsNot Nothing Then
                    .Group = CurrentGroup
                End If
            End With
        End With


        Return CurrentItem
    End Function

    ''' <summary>
    ''' A blank or whitespace key grants access without consulting security. Otherwise only an Allow
    ''' action counts, and any other action denies.
    ''' </summary>
    Private Function HasPermission(ByVal permission As String) As Boolean
        Dim Access As Boolean = True
        If permission.Trim.Length > 0 Then
            Access = SecurityBasics.CurrentUser.GetPermission(permission).Action = PermissionAction.Allow
        End If
        Return Access
    End Function

    ''' <summary>
    ''' Mirrors AddBusinessObjectHandlers against the business object being replaced, ignoring any
    ''' error.
    ''' </summary>
    Private Sub RemoveBusinessObjectHandlers()
        Try
            If Me._BusinessObject IsNot Nothing AndAlso _
             Me._BusinessObject.ParentBusinessObject IsNot Nothing Then
                RemoveHandler Me._BusinessObject.ParentBusinessObject.Navigated, AddressOf HandleParentNavigated
            End If
            If Me._BusinessObject IsNot Nothing Then
                RemoveHandler Me._BusinessObject.AfterSave, AddressOf HandleAfterSave
            End If
        Catch ex As Exception
            'Nothing to do, business object may be removed before the ListView is destroyed.
        End Try
    End Sub

    ''' <summary>
    ''' Enabled is set by reflection so any component type can be managed; one without a writable
    ''' Enabled property is skipped.
    ''' </summary>
    Private Sub SetObjectEnabledState(ByVal sourceObject As Object, ByVal enabledState As Boolean)
        Try
            sourceObject.GetType.GetProperty("Enabled").SetValue(sourceObject, enabledState, Nothing)
        Catch ex As Exception
            ''Nothing to do, we simply don't set the property
        End Try
    End Sub

    ''' <summary>
    ''' Each item's Tag is looked up in the business object's pre-save to post-save key map and
    ''' replaced when found, so navigation by Tag still finds the saved row.
    ''' </summary>
    Private Sub UpdateAnyChangedPrimaryKeys()
        'Update the primary key tag value if a temporary GUID key
        For Each Item As System.Windows.Forms.ListViewItem In MyBase.Items
            If Me._BusinessObject.PrimaryKeyPostPreSaveValues.ContainsPrePkValue(Item.Tag) = True Then
                Item.Tag = Me._BusinessObject.PrimaryKeyPostPreSaveValues.GetPostValue(Item.Tag)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Edit and Delete need both a selected item and permission. Add needs permission and, when the
    ''' business object has a parent, at least one parent row. Example: a parent with zero rows
    ''' disables Add even for a user allowed to add.
    ''' </summary>
    Private Sub UpdateObjectStates()
        Dim Selected As Boolean = (MyBase.SelectedItems.Count > 0)
        Dim AddAccess As Boolean = HasPermission(Me._AddObjectSecurityKey)


        'Check to see if either Add link exists and there is nothing in the parent BO
        If Me._BusinessObject IsNot Nothing AndAlso _
         Me._BusinessObject.ParentBusinessObject IsNot Nothing Then
            'Only do this check if the add access exists.    
            If AddAccess = True Then
                AddAccess = (Me._BusinessObject.ParentBusinessObject.Count > 0)
            End If
        End If

        If Me._AddObject IsNot Nothing Then
            Me.SetObjectEnabledState(Me._AddObject, AddAccess)
        End If
        If Me._EditObject IsNot Nothing Then
            Me.SetObjectEnabledState(Me._EditObject, Selected AndAlso Me.HasPermission(Me._EditObjectSecurityKey))
        End If
        If Me._DeleteObject IsNot Nothing Then
            Me.SetObjectEnabledState(Me._DeleteObject, Selected AndAlso Me.HasPermission(Me._DeleteObjectSecurityKey))
        End If
    End Sub

#End Region


#Region "Region: Overrides: procedures"

    ''' <summary>
    ''' Base handlers run first. The sorter then receives the default direction and the clicked
    ''' column; whether repeated clicks invert the order is left to the sorter, which
    ''' OnCreateControl configured with AutoInvertSortOrder.
    ''' </summary>
    Protected Overrides Sub OnColumnClick(ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        MyBase.OnColumnClick(e)

        If Me._AutoColumnSort = True AndAlso _
         Not Me._Sorter Is Nothing Then
            Me._Sorter.SetSort(Me._DefaultSortDirection, e.Column())
            MyBase.Sort()
        End If

    End Sub

    ''' <summary>
    ''' The sorter is built here from the default column and direction, so values set before the
    ''' control is created take effect. AutoInvertSortOrder is copied only once, so later changes to
    ''' that property do not reach this sorter.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        Me._Sorter = New ListViewColumnSorter(Me._DefaultSortDirection, Me._DefaultSortColumn)
        Me._Sorter.ListAutoInvertSortOrder = Me._AutoInvertSortOrder
        If Me._AutoColumnSort = True Then
            MyBase.ListViewItemSorter = Me._Sorter
        End If
    End Sub

    ''' <summary>
    ''' Runs the edit flow directly, so it needs no EditObject. It does require a selection,
    ''' HandleEditAction and edit permission.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)

        If Me._PerformEditActionOnDoubleClick = True AndAlso _
          Me._HandleEditAction = True AndAlso _
          MyBase.SelectedItems.Count > 0 AndAlso _
          Me.HasPermission(Me._EditObjectSecurityKey) = True Then
            Me.EditChildRecord()
        End If
    End Sub

    ''' <summary>
    ''' Moves the bound business object to the selected item's key when AutoNavigateToSelectedRecord
    ''' is on. With VerifyRulesBeforeAutoNavigate, a current row with broken rules blocks the move:
    ''' the guard stays set and a one-shot timer restores the previous selection 150 ms later,
    ''' outside this handler.
    ''' </summary>
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        Dim CheckBORow As Boolean = True
        ' _InIndexChange drops re-entrant calls, such as those raised while the selection is being
        ' rewritten.
        If Me._InIndexChange = False Then
            Me._InIndexChange = True
            MyBase.OnSelectedIndexChanged(e)
            ' During a reselect only the base event and the enabled-state refresh run.
            If Me._Reselecting = False Then
                If MyBase.SelectedItems.Count > 0 AndAlso _
                   Me._AutoNavigateToSelectedRecord = True AndAlso _
                   Me._BusinessObject IsNot Nothing Then

                    If Me._VerifyRulesBeforeAutoNavigate = True AndAlso Me._BusinessObject.CheckRulesOnRow(True) = False Then
                        CheckBORow = False
                        Me._ReselectIndexTimer = New Threading.Timer(AddressOf Me.SelectAfterBrokenRules, Nothing, 150, Threading.Timeout.Infinite)
                    Else
                        Me._BusinessObject.NavigateToPrimaryKey(New Object() {MyBase.SelectedItems.Item(0).Tag})
                    End If
                ElseIf MyBase.SelectedItems.Count = 0 AndAlso _
                 Me._AutoNavigateToSelectedRecord = True AndAlso _
                 Me._BusinessObject IsNot Nothing AndAlso _
                 Me._VerifyRulesBeforeAutoNavigate = True AndAlso _
                 Me._BusinessObject.CheckRulesOnRow(True) = False Then
                    ' Clearing the selection is also rejected when the current row breaks its
                    ' rules, so the timer restores the last accepted item.
                    CheckBORow = False
                    Me._ReselectIndexTimer = New Threading.Timer(AddressOf Me.SelectAfterBrokenRules, Nothing, 150, Threading.Timeout.Infinite)
                End If

                ' _LastIndex is recorded only when rules checking is on and the selection was
                ' accepted; this is the index the reselect restores.
                If Me._VerifyRulesBeforeAutoNavigate = True Then
                    If CheckBORow = True AndAlso MyBase.SelectedItems.Count <> 0 Then
                        Me._LastIndex = MyBase.SelectedIndices(0)
                    End If
                End If
            End If

            Me.UpdateObjectStates()

            ' After a rejection the guard stays set, so selection changes made before the timer
            ' fires are ignored.
            If CheckBORow = True AndAlso Me._Reselecting = False Then
                Me._InIndexChange = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overridable so derived lists can act on each finished item before it is added.
    ''' </summary>
    Protected Overridable Sub OnRowPopulated(ByVal e As RowPopulatedEventArgs)
        RaiseEvent RowPopulated(Me, e)
    End Sub

#End Region 

#Region "Region: IPopulateOnFormLoad"

    ''' <summary>
    ''' UseFormSetting is the default, which makes InitializeObject perform the initial requery.
    ''' </summary>
    Dim _PopulateOnLoad As PopulateOnLoadOptions = PopulateOnLoadOptions.UseFormSetting

    Private Function ShouldSerializePopulateOnLoad() As Boolean
        Return (Me._PopulateOnLoad <> PopulateOnLoadOptions.UseFormSetting)
    End Function
    Private Sub ResetPopulateOnLoad()
        Me._PopulateOnLoad = PopulateOnLoadOptions.UseFormSetting
    End Sub

    ''' <summary>
    ''' Only UseFormSetting makes InitializeObject requery; any other value skips the load-time
    ''' population in this class.
    ''' </summary>
    <Category("StrataFrame: Item Population"), Description("Determines how the population of the list will be handled during the form initialization.")> Public Property PopulateOnLoad() As PopulateOnLoadOptions Implements IPopulateOnFormLoad.PopulateOnLoad
        Get
            Return Me._PopulateOnLoad
        End Get
        Set(value As PopulateOnLoadOptions)
            Me._PopulateOnLoad = value
        End Set
    End Property

#End Region

#Region "Region: IInitOnFormLoad code"

#Region " ParentContainer"

    ''' <summary>
    ''' At design time, when no container is stored, it is taken from the designer host's root
    ''' component if that root implements IContainerControl and is not this control itself. Lookup
    ''' errors are swallowed, so Nothing may be returned.
    ''' </summary>
    <Browsable(False)>
    Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
        Get
            Try
                If Me._ParentContainer Is Nothing AndAlso Me.DesignMode = True Then
                    'Try to get the root designer host and see what we get back.  It should be a From derived class, typically within a development project.
                    'This only gets done in DesignMode.
                    Dim DesignerHost As System.ComponentModel.Design.IDesignerHost
                    Dim RootComponent As IContainerControl
                    'The next line will error on the VelmeNex controls unless they implement IWindowTarget
                    DesignerHost = CType(Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
                    If DesignerHost IsNot Nothing Then
                        If Array.IndexOf(DesignerHost.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) > -1 Then
                            If Not DesignerHost.RootComponent Is Me Then
                                'This should prevent completely the ability to recurse
                                'while in DesignMode and checking for the parent container
                                'when the control being designed is actually a Form.
                                RootComponent = CType(DesignerHost.RootComponent, IContainerControl)
                                Me._ParentContainer = RootComponent
                            Else
                                Me._ParentContainer = Nothing
                            End If
                        Else
                            Me._ParentContainer = Nothing
                        End If
                    End If
                End If
            Catch ex As Exception
                'Nothing to do
            End Try

            Return Me._ParentContainer
        End Get
        Set(value As IContainerControl)
            ' At run time, setting a container registers this list for that container's load-time
            ' initialization; at design time only the reference is stored.
            If Not Me.DesignMode AndAlso value IsNot Nothing Then
                value.AddObjectToInitOnLoad(Me)
            End If
            Me._ParentContainer = value
        End Set
    End Property
    Private _ParentContainer As IContainerControl

#End Region

#Region " InitializationPriority"
    ''' <summary>
    ''' Defaults to 100 and is only stored and returned here.
    ''' </summary>
    Dim _InitializationPriority As Integer = 100
    Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
        Get
            Return Me._InitializationPriority
        End Get
        Set(value As Integer)
            Me._InitializationPriority = value
        End Set
    End Property
#End Region

#Region " ParentFormLoading"

    Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading
    ''' <summary>
    ''' Lets the container raise ParentFormLoading on this control during its load sequence.
    ''' </summary>
    Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
        RaiseEvent ParentFormLoading()
    End Sub

#End Region

    ''' <summary>
    ''' Called by the container during form initialization, and performs the first population when
    ''' PopulateOnLoad defers to the form setting.
    ''' </summary>
    Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject

        If Me.PopulateOnLoad = PopulateOnLoadOptions.UseFormSetting Then 'Do the default initialization.
            Me.Requery()
        End If

    End Sub 'End InitializeObject
#End Region

End Class
End Namespace
