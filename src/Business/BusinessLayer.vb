Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Reflection
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace Business

    ''' <summary>
    ''' The part of a business object that the bound controls know: the list of controls that show
    ''' its fields.
    ''' </summary>
    Public MustInherit Class BusinessLayerBase
        Inherits Component

        Public MustOverride Sub AddToListOfBoundControls(ByVal control As Object)
        Public MustOverride Sub RemoveFromListOfBoundControls(ByVal control As Object)
    End Class

    Public NotInheritable Class BusinessBasics
        Private Sub New()
        End Sub

        ''' <summary>
        ''' In the designer, a bound control without a business object takes the primary business
        ''' object of the form being designed.
        ''' </summary>
        Public Shared Sub DefaultBusinessObjectToFormPrimary(ByVal designMode As Boolean, ByRef businessObject As BusinessLayer, ByVal host As IDesignerHost)
            If designMode AndAlso businessObject Is Nothing AndAlso host IsNot Nothing AndAlso TypeOf host.RootComponent Is BaseForm Then
                businessObject = DirectCast(host.RootComponent, BaseForm).PrimaryBusinessObject
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A rule that the current row of a business object breaks.
    ''' </summary>
    Public Class BrokenRule
        Public Sub New(ByVal fieldName As String, ByVal description As String)
            Me.FieldName = fieldName
            Me.Description = description
        End Sub
        Public ReadOnly Property FieldName As String
        Public ReadOnly Property Description As String
        ''' <summary>
        ''' The web control whose posted value did not convert; such a rule stays until that
        ''' control posts a valid value.
        ''' </summary>
        Friend Property InvalidValueOf As String
    End Class

    ''' <summary>
    ''' A business object: the rows of one table in CurrentDataTable, a current row with
    ''' navigation, editing state, rules, and the controls bound to its fields. Subclasses declare
    ''' the table, its fields and their property descriptors.
    ''' </summary>
    Partial Public Class BusinessLayer
        Inherits BusinessLayerBase
        Implements ICustomTypeDescriptor, IInitOnFormLoad

#Region " Events "

        Public Event SetDefaultValues()
        Public Event CheckRulesOnCurrentRow(ByVal e As CheckRulesEventArgs)
        Public Event BusinessRulesChecked(ByVal e As BusinessRulesCheckedEventArgs)
        Public Event Navigated(ByVal e As NavigatedEventArgs)
        Public Event EditingStateChanged(ByVal e As EditingStateChangedEventArgs)
        Public Event IsDirtyChanged(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading

#End Region

#Region " Fields "

        Private _CurrentDataTable As DataTable
        Private _View As DataView
        Private _RowIndex As Integer = -1
        Private _EditingState As BusinessEditingState = BusinessEditingState.None
        Private _IsDirty As Boolean = False
        Private _NextTemporaryKey As Integer = -1
        Private _IgnoreDisposeCount As Integer = 0
        Private _RequiredFields As New RequiredFieldsCollection
        Private _ParentContainer As IContainerControl
        Private ReadOnly _BoundControls As New List(Of Object)
        Private _Properties As PropertyDescriptorCollection
        Private ReadOnly _CopiedBoundControls As New List(Of Object)
        Private ReadOnly _BrokenRules As New Dictionary(Of DataRow, List(Of BrokenRule))
        Private ReadOnly _PushedEvents As New Stack(Of List(Of KeyValuePair(Of FieldInfo, [Delegate])))

#End Region

#Region " Table Declaration (overridden by each business object) "

        Public Overridable Property ParentRelationship As IBusinessParentRelationship
        Public Overridable Property RequiredFields As RequiredFieldsCollection
            Get
                Return _RequiredFields
            End Get
            Set(ByVal value As RequiredFieldsCollection)
                _RequiredFields = value
            End Set
        End Property

        Protected Overridable ReadOnly Property AllFieldNames As String
            Get
                Return "*"
            End Get
        End Property

        Public Overridable ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property PrimaryKeyFields As String()
            Get
                Return New String() {}
            End Get
        End Property

        Public Overridable ReadOnly Property TableName As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property TableSchema As String
            Get
                Return ""
            End Get
        End Property

        Protected Overridable Function CreateTableSchema() As DataColumn()
            Return New DataColumn() {}
        End Function

        Public Overridable ReadOnly Property AllFieldsList As List(Of String)
            Get
                Return New List(Of String)
            End Get
        End Property

        Public Overridable ReadOnly Property FieldDbTypes As Dictionary(Of String, DbType)
            Get
                Return New Dictionary(Of String, DbType)
            End Get
        End Property

        Public Overridable ReadOnly Property FieldEnums As BusinessLayerFieldEnumDictionary
            Get
                Return New BusinessLayerFieldEnumDictionary(0)
            End Get
        End Property

        Public Overridable ReadOnly Property FieldLengths As Dictionary(Of String, Integer)
            Get
                Return New Dictionary(Of String, Integer)
            End Get
        End Property

        Public Overridable ReadOnly Property FieldNativeDbTypes As Dictionary(Of String, Integer)
            Get
                Return New Dictionary(Of String, Integer)
            End Get
        End Property

        Public Overridable ReadOnly Property FieldPermissionKeys As Dictionary(Of String, String)
            Get
                Return New Dictionary(Of String, String)
            End Get
        End Property

        Public Overridable Function GetFieldEnumType() As Type
            Return Nothing
        End Function

        Public Overridable Function GetFieldSecurityEventArgsType() As Type
            Return GetType(CheckFieldSecurityEventArgs)
        End Function

        Protected Overridable Sub RaiseCheckFieldSecurityEvent(ByVal e As CheckFieldSecurityEventArgs)
        End Sub

        Protected Overridable Function CreateNewFieldSecurityEventArgs(ByVal Field As System.Enum, ByVal CustomField As String, ByVal PermissionKey As String, ByVal Perm As Security.PermissionInfo) As CheckFieldSecurityEventArgsBase
            Return New CheckFieldSecurityEventArgs(Field, CustomField, PermissionKey)
        End Function

        Protected Overridable Sub OnCheckFieldSecurity(ByVal e As CheckFieldSecurityEventArgsBase)
        End Sub

        Protected Overridable ReadOnly Property AreCustomDescriptorsEvaluated As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property PropertyDescriptors As PropertyDescriptorDictionary
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The first primary key field.
        ''' </summary>
        Public ReadOnly Property PrimaryKeyField As String
            Get
                Return If(PrimaryKeyFields.Length > 0, PrimaryKeyFields(0), "")
            End Get
        End Property

#End Region

#Region " Settings "

        Public Property PrimaryKeyIsAutoIncremented As Boolean = True
        Public Property CheckCurrentRowBeforeNavigate As Boolean = True
        Public Property IncludeInFormDelete As Boolean = False
        Public Property UpdateConcurrencyType As ConcurrencyTypeOptions = ConcurrencyTypeOptions.CheckForChanged
        Public Property DeleteConcurrencyType As ConcurrencyTypeOptions = ConcurrencyTypeOptions.NoneSpecified
        Public Property SynchronizingObject As ISynchronizeInvoke
        Public Property ParentBusinessObject As BusinessLayer

#End Region

#Region " Data "

        ''' <summary>
        ''' The rows of the business object; made from CreateTableSchema on first use.
        ''' </summary>
        Public ReadOnly Property CurrentDataTable As DataTable
            Get
                If _CurrentDataTable Is Nothing Then
                    _CurrentDataTable = New DataTable(TableName)
                    _CurrentDataTable.Columns.AddRange(CreateTableSchema())
                    AddHandler _CurrentDataTable.ColumnChanged, AddressOf DataChanged
                    AddHandler _CurrentDataTable.ColumnChanged, AddressOf CurrentRowColumnChanged
                    AddHandler _CurrentDataTable.RowChanged, AddressOf DataChanged
                    AddHandler _CurrentDataTable.RowDeleted, AddressOf DataChanged
                    AddHandler _CurrentDataTable.TableCleared, AddressOf DataChanged
                    _View = New DataView(_CurrentDataTable)
                    AddHandler _View.ListChanged, AddressOf ViewListChanged
                End If
                Return _CurrentDataTable
            End Get
        End Property

        Private ReadOnly Property View As DataView
            Get
                If _View Is Nothing Then
                    Dim Table As DataTable = CurrentDataTable
                End If
                Return _View
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return View.Count
            End Get
        End Property

        Public ReadOnly Property CurrentRowIndex As Integer
            Get
                Return _RowIndex
            End Get
        End Property

        ''' <summary>
        ''' The current row, or Nothing when the business object shows no row.
        ''' </summary>
        Public ReadOnly Property CurrentRow As DataRow
            Get
                If _RowIndex < 0 OrElse _RowIndex >= View.Count Then Return Nothing
                Return View(_RowIndex).Row
            End Get
        End Property

        Default Public Property Item(ByVal fieldName As String) As Object
            Get
                Return CurrentRow(fieldName)
            End Get
            Set(ByVal value As Object)
                CurrentRow(fieldName) = value
            End Set
        End Property

        ''' <summary>
        ''' A row filter over CurrentDataTable; the current row stays when it passes the filter,
        ''' else the first row becomes current.
        ''' </summary>
        Public Property Filter As String
            Get
                Return View.RowFilter
            End Get
            Set(ByVal value As String)
                Dim Row As DataRow = CurrentRow
                View.RowFilter = value
                MoveToRow(Row)
            End Set
        End Property

        Public Property Sort As String
            Get
                Return View.Sort
            End Get
            Set(ByVal value As String)
                Dim Row As DataRow = CurrentRow
                View.Sort = value
                MoveToRow(Row)
            End Set
        End Property

        Public ReadOnly Property IsDirty As Boolean
            Get
                Return ChangedRows().Any()
            End Get
        End Property

        ''' <summary>
        ''' The added, modified and deleted rows.
        ''' </summary>
        Private Function ChangedRows() As IEnumerable(Of DataRow)
            Return CurrentDataTable.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Unchanged)
        End Function

        Private Sub DataChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim Dirty As Boolean = IsDirty
            If Dirty <> _IsDirty Then
                _IsDirty = Dirty
                RaiseEvent IsDirtyChanged(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Fills CurrentDataTable with the rows of a DataTable or of another business object.
        ''' </summary>
        Public Sub CopyDataFrom(ByVal source As Object, ByVal cloneType As BusinessCloneDataType)
            Dim Rows As IEnumerable(Of DataRow)
            If TypeOf source Is BusinessLayer Then
                Dim Bo As BusinessLayer = DirectCast(source, BusinessLayer)
                If cloneType = BusinessCloneDataType.ClearAndFillFromDefaultView Then
                    Rows = Bo.View.Cast(Of DataRowView).Select(Function(r) r.Row).ToList()
                Else
                    Rows = Bo.CurrentDataTable.Rows.Cast(Of DataRow).ToList()
                End If
            Else
                Dim Table As DataTable = DirectCast(source, DataTable)
                If cloneType = BusinessCloneDataType.ClearAndFillFromDefaultView Then
                    Rows = Table.DefaultView.Cast(Of DataRowView).Select(Function(r) r.Row).ToList()
                Else
                    Rows = Table.Rows.Cast(Of DataRow).ToList()
                End If
            End If
            If cloneType <> BusinessCloneDataType.AppendDataToTable Then CurrentDataTable.Clear()
            For Each Row As DataRow In Rows
                CurrentDataTable.ImportRow(Row)
            Next
            _BrokenRules.Clear()
            MoveToRow(Nothing)
        End Sub

        Public Sub Clear()
            CurrentDataTable.Clear()
            _BrokenRules.Clear()
            MoveToRow(Nothing)
        End Sub

#End Region

#Region " Navigation "

        Public Function MoveFirst() As Boolean
            Return Navigate(BusinessNavigationDirection.First)
        End Function

        Public Function MovePrevious() As Boolean
            Return Navigate(BusinessNavigationDirection.Prior)
        End Function

        Public Function MoveNext() As Boolean
            Return Navigate(BusinessNavigationDirection.Next)
        End Function

        Public Function MoveLast() As Boolean
            Return Navigate(BusinessNavigationDirection.Last)
        End Function

        Public Function MoveAbsolute(ByVal index As Integer) As Boolean
            Return Navigate(BusinessNavigationDirection.Absolute, index)
        End Function

        ''' <summary>
        ''' Moves the current row; False when there is no such row, or when the current row must
        ''' be checked first (CheckCurrentRowBeforeNavigate) and breaks a rule.
        ''' </summary>
        Public Function Navigate(ByVal direction As BusinessNavigationDirection, Optional ByVal absoluteIndex As Integer = 0) As Boolean
            Dim Target As Integer
            Select Case direction
                Case BusinessNavigationDirection.First : Target = 0
                Case BusinessNavigationDirection.Prior : Target = _RowIndex - 1
                Case BusinessNavigationDirection.Next : Target = _RowIndex + 1
                Case BusinessNavigationDirection.Last : Target = Count - 1
                Case Else : Target = absoluteIndex
            End Select
            If Target < 0 OrElse Target >= Count Then Return False
            If CheckCurrentRowBeforeNavigate AndAlso CurrentRow IsNot Nothing AndAlso CurrentRow.RowState <> DataRowState.Unchanged AndAlso Not CheckRulesOnRow(True) Then Return False
            _RowIndex = Target
            Refresh()
            RaiseEvent Navigated(New NavigatedEventArgs(Me))
            Return True
        End Function

        Public Function NavigateToPrimaryKey(ByVal ParamArray pkValues() As Object) As Boolean
            Dim Index As Integer = IndexOfPrimaryKey(pkValues)
            Return Index >= 0 AndAlso Navigate(BusinessNavigationDirection.Absolute, Index)
        End Function

        ''' <summary>
        ''' Makes the row with the primary key current, without checking rules or raising Navigated.
        ''' </summary>
        Public Function SeekToPrimaryKey(ByVal ParamArray pkValues() As Object) As Boolean
            Dim Index As Integer = IndexOfPrimaryKey(pkValues)
            If Index < 0 Then Return False
            _RowIndex = Index
            Refresh()
            Return True
        End Function

        ''' <summary>
        ''' Makes the first row that matches the where clause current.
        ''' </summary>
        Public Function Seek(ByVal whereClause As String) As Boolean
            Dim Matches As DataRow() = CurrentDataTable.Select(whereClause)
            For Index As Integer = 0 To Count - 1
                If Array.IndexOf(Matches, View(Index).Row) >= 0 Then
                    _RowIndex = Index
                    Refresh()
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function IndexOfPrimaryKey(ByVal pkValues() As Object) As Integer
            Dim Fields As String() = PrimaryKeyFields
            For Index As Integer = 0 To Count - 1
                Dim Row As DataRow = View(Index).Row
                Dim Found As Boolean = Fields.Length = pkValues.Length AndAlso Fields.Length > 0
                For Field As Integer = 0 To Fields.Length - 1
                    If Not Found Then Exit For
                    Found = Object.Equals(Convert.ChangeType(pkValues(Field), Row.Table.Columns(Fields(Field)).DataType), Row(Fields(Field)))
                Next
                If Found Then Return Index
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Makes the row current (the first row when it is not in the view) and refreshes the
        ''' bound controls.
        ''' </summary>
        Private Sub MoveToRow(ByVal row As DataRow)
            _RowIndex = If(Count > 0, 0, -1)
            For Index As Integer = 0 To Count - 1
                If View(Index).Row Is row Then _RowIndex = Index
            Next
            Refresh()
        End Sub

        ''' <summary>
        ''' A row that a write moves in a sorted view: the current row stays current.
        ''' </summary>
        Private Sub ViewListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If e.ListChangedType <> ListChangedType.ItemMoved OrElse _RowIndex < 0 Then Return
            If e.OldIndex = _RowIndex Then
                _RowIndex = e.NewIndex
            ElseIf e.OldIndex < _RowIndex AndAlso e.NewIndex >= _RowIndex Then
                _RowIndex -= 1
            ElseIf e.OldIndex > _RowIndex AndAlso e.NewIndex <= _RowIndex Then
                _RowIndex += 1
            End If
        End Sub

#End Region

#Region " Editing "

        Public ReadOnly Property EditingState As BusinessEditingState
            Get
                Return _EditingState
            End Get
        End Property

        ''' <summary>
        ''' Sets the editing state: raises EditingStateChanged and enables or disables the bound
        ''' controls that follow it.
        ''' </summary>
        Public Property InternalEditingState As BusinessEditingState
            Get
                Return _EditingState
            End Get
            Set(ByVal value As BusinessEditingState)
                If value = _EditingState Then Return
                _EditingState = value
                SetBoundControlsEditable()
                RaiseEvent EditingStateChanged(New EditingStateChangedEventArgs(Me, value))
            End Set
        End Property

        ''' <summary>
        ''' Adds a new row with its default values, makes it current and enters the Add state.
        ''' </summary>
        Public Sub Add()
            NewRow()
            InternalEditingState = BusinessEditingState.Add
        End Sub

        ''' <summary>
        ''' Adds a row whose fields hold their type's empty value (and a temporary negative key
        ''' when the key is auto-incremented), makes it current and raises SetDefaultValues.
        ''' </summary>
        Public Sub NewRow()
            Dim Row As DataRow = CurrentDataTable.NewRow()
            For Each Column As DataColumn In CurrentDataTable.Columns
                If Row.IsNull(Column) Then Row(Column) = EmptyValue(Column.DataType)
            Next
            If PrimaryKeyIsAutoIncremented AndAlso PrimaryKeyFields.Length = 1 AndAlso CurrentDataTable.Columns.Contains(PrimaryKeyField) AndAlso IsNumeric(Row(PrimaryKeyField)) Then
                Row(PrimaryKeyField) = _NextTemporaryKey
                _NextTemporaryKey -= 1
            End If
            CurrentDataTable.Rows.Add(Row)
            If View.Sort = "" AndAlso View.RowFilter = "" Then _RowIndex = Count - 1 Else MoveToRow(Row)
            RaiseEvent SetDefaultValues()
            Refresh()
        End Sub

        Private Shared Function EmptyValue(ByVal type As Type) As Object
            If type Is GetType(String) Then Return ""
            If type Is GetType(Date) Then Return Date.Today
            If type Is GetType(Byte()) Then Return New Byte() {}
            If type.IsValueType Then Return Activator.CreateInstance(type)
            Return DBNull.Value
        End Function

        Public Sub Edit()
            If CurrentRow IsNot Nothing Then InternalEditingState = BusinessEditingState.Edit
        End Sub

        ''' <summary>
        ''' Throws away the changes of the current row (or of all rows) and leaves the editing state.
        ''' </summary>
        Public Sub Undo(Optional ByVal undoType As BusinessUndoType = BusinessUndoType.CurrentRowOnly)
            Dim Row As DataRow = CurrentRow
            If undoType = BusinessUndoType.AllRows Then
                CurrentDataTable.RejectChanges()
                _BrokenRules.Clear()
            ElseIf Row IsNot Nothing Then
                Row.RejectChanges()
                _BrokenRules.Remove(Row)
            End If
            DataChanged(Me, EventArgs.Empty)
            InternalEditingState = BusinessEditingState.None
            MoveToRow(If(Row IsNot Nothing AndAlso Row.RowState <> DataRowState.Detached, Row, Nothing))
        End Sub

        ''' <summary>
        ''' Deletes the current row (in the database too, unless only marked for the next Save); the
        ''' next row (or the last) becomes current.
        ''' </summary>
        Public Function DeleteCurrentRow(Optional ByVal onlyMarkForDeletion As Boolean = False) As Boolean
            Dim Row As DataRow = CurrentRow
            If Row Is Nothing Then Return False
            Dim Index As Integer = _RowIndex
            _BrokenRules.Remove(Row)
            Row.Delete()
            If Not onlyMarkForDeletion AndAlso Row.RowState = DataRowState.Deleted Then SaveRows(New List(Of DataRow) From {Row})
            _RowIndex = Math.Min(Index, Count - 1)
            InternalEditingState = BusinessEditingState.None
            Refresh()
            RaiseEvent Navigated(New NavigatedEventArgs(Me))
            Return True
        End Function

#End Region

#Region " Rules "

        ''' <summary>
        ''' The rules that the current row breaks, as found by the last CheckRulesOnRow.
        ''' </summary>
        Public ReadOnly Property BrokenRules As List(Of BrokenRule)
            Get
                Dim Rules As List(Of BrokenRule) = Nothing
                If CurrentRow IsNot Nothing AndAlso _BrokenRules.TryGetValue(CurrentRow, Rules) Then Return Rules
                Return New List(Of BrokenRule)
            End Get
        End Property

        ''' <summary>
        ''' Checks the current row: every required field must hold a value, then the handlers of
        ''' CheckRulesOnCurrentRow add their broken rules; a posted value that did not convert stays
        ''' a broken rule. True when the row breaks no rule.
        ''' BusinessRulesChecked reports the counts when raiseCheckedEvent is True.
        ''' </summary>
        Public Function CheckRulesOnRow(Optional ByVal raiseCheckedEvent As Boolean = False) As Boolean
            Dim Row As DataRow = CurrentRow
            If Row Is Nothing Then Return True
            If _BrokenRules.ContainsKey(Row) Then _BrokenRules(Row).RemoveAll(Function(r) r.InvalidValueOf Is Nothing)
            For Each Required As RequiredField In RequiredFields
                Dim Value As Object = Row(Required.FieldName)
                If Value Is Nothing OrElse IsDBNull(Value) OrElse (TypeOf Value Is String AndAlso CStr(Value).Trim().Length = 0) Then
                    AddBrokenRuleByKey(Required.FieldName, "BusinessLayer_RequiredField")
                End If
            Next
            RaiseEvent CheckRulesOnCurrentRow(New CheckRulesEventArgs)
            Dim CurrentCount As Integer = BrokenRules.Count
            If raiseCheckedEvent Then
                Dim OtherCount As Integer = _BrokenRules.Where(Function(p) p.Key IsNot Row AndAlso p.Key.RowState <> DataRowState.Detached AndAlso p.Key.RowState <> DataRowState.Deleted).Sum(Function(p) p.Value.Count)
                RaiseEvent BusinessRulesChecked(New BusinessRulesCheckedEventArgs(CurrentCount, OtherCount))
            End If
            Return CurrentCount = 0
        End Function

        ''' <summary>
        ''' Records that the current row breaks a rule on the field (a field enum value or name).
        ''' </summary>
        Public Sub AddBrokenRule(ByVal field As Object, ByVal errorMessage As String)
            Dim Row As DataRow = CurrentRow
            If Row Is Nothing Then Return
            If Not _BrokenRules.ContainsKey(Row) Then _BrokenRules.Add(Row, New List(Of BrokenRule))
            _BrokenRules(Row).Add(New BrokenRule(field.ToString(), errorMessage))
        End Sub

        ''' <summary>
        ''' As AddBrokenRule, with the message looked up by its localization key.
        ''' </summary>
        Public Sub AddBrokenRuleByKey(ByVal field As Object, ByVal errorMessageKey As String)
            AddBrokenRule(field, Localization.RetrieveTextValue(errorMessageKey, If(errorMessageKey = "BusinessLayer_RequiredField", "This field is required.", errorMessageKey)))
        End Sub

#End Region

#Region " Bound Controls "

        Public Overrides Sub AddToListOfBoundControls(ByVal control As Object)
            If Not _BoundControls.Contains(control) Then _BoundControls.Add(control)
            BindControl(control)
        End Sub

        Public Overrides Sub RemoveFromListOfBoundControls(ByVal control As Object)
            _BoundControls.Remove(control)
            _CopiedBoundControls.Remove(control)
            UnbindControl(control)
        End Sub

        ''' <summary>
        ''' Binds the control's BindingProperty to its BindingField of this object (once the field
        ''' is known), and sets its editable state.
        ''' </summary>
        Private Sub BindControl(ByVal control As Object)
            Dim Bindable As IBusinessBindable = TryCast(control, IBusinessBindable)
            Dim Ctl As Control = TryCast(control, Control)
            If Bindable Is Nothing OrElse Ctl Is Nothing Then Return
            If Not String.IsNullOrEmpty(Bindable.BindingField) AndAlso FindBinding(Ctl) Is Nothing Then
                Dim NewBinding As New Binding(Bindable.BindingProperty, Me, Bindable.BindingField, True, Bindable.BindingUpdateMode)
                NewBinding.FormatString = Bindable.BindingFormat
                NewBinding.ControlUpdateMode = Bindable.ControlSourceUpdateMode
                ' A value that the binding pushes from the field into the control is no edit. (Mono's
                ' constructor drops formattingEnabled, without which it raises no BindingComplete.)
                NewBinding.FormattingEnabled = True
                AddHandler NewBinding.Format, Sub() _PushingInto = Ctl
                AddHandler NewBinding.BindingComplete, Sub(sender, e) If e.BindingCompleteContext = BindingCompleteContext.ControlUpdate Then _PushingInto = Nothing
                Ctl.DataBindings.Add(NewBinding)
                WatchBoundControl(control, True)
            End If
            ' The editable state is set once the control has its handle: by then its designer code
            ' has set all of its properties, IgnoreManageUIReadOnlyState among them.
            If Ctl.IsHandleCreated AndAlso Not Bindable.IgnoreManageUIReadOnlyState AndAlso Bindable.BindingEditable <> (_EditingState <> BusinessEditingState.None) Then Bindable.BindingEditable = _EditingState <> BusinessEditingState.None
        End Sub

        Private Sub UnbindControl(ByVal control As Object)
            Dim Ctl As Control = TryCast(control, Control)
            If Ctl Is Nothing Then Return
            WatchBoundControl(control, False)
            Dim Existing As Binding = FindBinding(Ctl)
            If Existing Is Nothing Then Return
            Ctl.DataBindings.Remove(Existing)
            ' Mono leaves a removed binding listening to the field's changes.
            Dim Field As CurrentRowFieldDescriptor = TryCast(GetPropertyDescriptor(Existing.BindingMemberInfo.BindingField), CurrentRowFieldDescriptor)
            If Field IsNot Nothing Then Field.RemoveValueChangedHandlersOf(Me, Existing)
        End Sub

        Private Function FindBinding(ByVal ctl As Control) As Binding
            For Each Existing As Binding In ctl.DataBindings
                If Existing.DataSource Is Me Then Return Existing
            Next
            Return Nothing
        End Function

        Private Sub SetBoundControlsEditable()
            For Each Control As Object In _BoundControls.ToArray()
                Dim Bindable As IBusinessBindable = TryCast(Control, IBusinessBindable)
                If Bindable IsNot Nothing AndAlso Not Bindable.IgnoreManageUIReadOnlyState Then Bindable.BindingEditable = _EditingState <> BusinessEditingState.None
            Next
        End Sub

        ''' <summary>
        ''' Shows the current row's values in every bound control (and in the standard bindings to
        ''' this object's fields), or in the one control given.
        ''' </summary>
        Public Sub Refresh(Optional ByVal control As Object = Nothing)
            If control Is Nothing Then
                _ReadingIntoControls = True
                Try
                    For Each Field As CurrentRowFieldDescriptor In GetProperties().OfType(Of CurrentRowFieldDescriptor)()
                        Field.RaiseValueChanged(Me)
                    Next
                Finally
                    _ReadingIntoControls = False
                End Try
            End If
            For Each Item As Object In If(control Is Nothing, _BoundControls.ToArray(), New Object() {control})
                BindControl(Item)
                Dim Ctl As Control = TryCast(Item, Control)
                Dim Existing As Binding = If(Ctl Is Nothing, Nothing, FindBinding(Ctl))
                _ReadingIntoControls = True
                Try
                    If Existing IsNot Nothing AndAlso Existing.IsBinding Then Existing.ReadValue()
                Finally
                    _ReadingIntoControls = False
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Binds the controls of another business object (a child form's) to this one, until
        ''' ClearAllCopiedBoundControls.
        ''' </summary>
        Public Sub CopyBoundControlsFrom(ByVal source As BusinessLayer)
            For Each Control As Object In source._BoundControls.ToArray()
                source.RemoveFromListOfBoundControls(Control)
                Dim Bindable As IBusinessBindable = TryCast(Control, IBusinessBindable)
                If Bindable IsNot Nothing Then Bindable.BusinessObject = Me Else AddToListOfBoundControls(Control)
                _CopiedBoundControls.Add(Control)
            Next
        End Sub

        Public Sub ClearAllCopiedBoundControls()
            For Each Control As Object In _CopiedBoundControls.ToArray()
                RemoveFromListOfBoundControls(Control)
            Next
        End Sub

        ''' <summary>
        ''' Adds the event handlers of another business object to this one's, until they are
        ''' popped again.
        ''' </summary>
        Public Sub PushEventsFrom(ByVal source As BusinessLayer)
            Dim Added As New List(Of KeyValuePair(Of FieldInfo, [Delegate]))
            Dim SourceType As Type = source.GetType()
            While SourceType IsNot Nothing AndAlso GetType(BusinessLayer).IsAssignableFrom(SourceType)
                If SourceType.IsAssignableFrom(Me.GetType()) Then
                    For Each Field As FieldInfo In SourceType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                        If GetType([Delegate]).IsAssignableFrom(Field.FieldType) AndAlso Field.Name.EndsWith("Event") Then
                            Dim Handlers As [Delegate] = CType(Field.GetValue(source), [Delegate])
                            ' The source's handlers of its own events (its Handles MyBase...) stay
                            ' behind: they would work on the source's rows, and this object has its own.
                            If Handlers IsNot Nothing Then Handlers = [Delegate].Combine(Handlers.GetInvocationList().Where(Function(h) h.Target IsNot source).ToArray())
                            If Handlers IsNot Nothing Then
                                Field.SetValue(Me, [Delegate].Combine(CType(Field.GetValue(Me), [Delegate]), Handlers))
                                Added.Add(New KeyValuePair(Of FieldInfo, [Delegate])(Field, Handlers))
                            End If
                        End If
                    Next
                End If
                SourceType = SourceType.BaseType
            End While
            _PushedEvents.Push(Added)
        End Sub

        Public Sub PopEvents()
            If _PushedEvents.Count = 0 Then Return
            For Each Pushed As KeyValuePair(Of FieldInfo, [Delegate]) In _PushedEvents.Pop()
                Pushed.Key.SetValue(Me, [Delegate].RemoveAll(CType(Pushed.Key.GetValue(Me), [Delegate]), Pushed.Value))
            Next
        End Sub

        Public Sub CopyEventHandlersFrom(ByVal source As BusinessLayer)
            PushEventsFrom(source)
        End Sub

        Public Sub ClearAllCopiedEventHandlers()
            While _PushedEvents.Count > 0
                PopEvents()
            End While
        End Sub

        ''' <summary>
        ''' The next Dispose is ignored: a parent's business object lent to a child form outlives it.
        ''' </summary>
        Public Sub IncrementIgnoreDispose()
            _IgnoreDisposeCount += 1
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If _IgnoreDisposeCount > 0 Then
                _IgnoreDisposeCount -= 1
                Return
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region " Form Load "

        ''' <summary>
        ''' The container (form or user control) that initializes this object when its form loads.
        ''' </summary>
        Public Property ParentContainer As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Return _ParentContainer
            End Get
            Set(ByVal value As IContainerControl)
                _ParentContainer = value
                If Not DesignMode AndAlso value IsNot Nothing Then
                    value.AddBusinessObject(Me)
                    value.AddObjectToInitOnLoad(Me)
                End If
            End Set
        End Property

        Public Property InitializationPriority As Integer Implements IInitOnFormLoad.InitializationPriority

        Public Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        Public Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            Refresh()
        End Sub

#End Region

#Region " Type Description (data binding) "

        Public Function GetPropertyDescriptor(ByVal fieldName As String) As PropertyDescriptor
            Return GetProperties().Find(fieldName, True)
        End Function

        ''' <summary>
        ''' The fields (through the subclass's descriptors) and the object's own properties, made
        ''' once so that a binding hears the value changes of the descriptor it holds. A field
        ''' reads as its type's empty value while there is no current row or it is null.
        ''' </summary>
        Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            If _Properties IsNot Nothing Then Return _Properties
            Dim Result As New List(Of PropertyDescriptor)
            If PropertyDescriptors IsNot Nothing Then
                For Each Descriptor As PropertyDescriptor In PropertyDescriptors.Values
                    Result.Add(New CurrentRowFieldDescriptor(Descriptor))
                Next
            End If
            For Each Descriptor As PropertyDescriptor In TypeDescriptor.GetProperties(Me, True)
                If Not Result.Any(Function(d) d.Name = Descriptor.Name) Then Result.Add(Descriptor)
            Next
            _Properties = New PropertyDescriptorCollection(Result.ToArray())
            Return _Properties
        End Function

        Private Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Return GetProperties()
        End Function

        Private Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        ''' <summary>
        ''' The object's own events and a "(field)Changed" event of each field, which is how a
        ''' standard binding under Mono hears of a value change.
        ''' </summary>
        Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Dim Events As List(Of EventDescriptor) = TypeDescriptor.GetEvents(Me, True).Cast(Of EventDescriptor)().ToList()
            For Each Field As CurrentRowFieldDescriptor In GetProperties().OfType(Of CurrentRowFieldDescriptor)()
                Events.Add(New FieldChangedEventDescriptor(Field))
            Next
            Return New EventDescriptorCollection(Events.ToArray())
        End Function

        Private Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return GetEvents()
        End Function

        Private Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            Return Me
        End Function

        ''' <summary>
        ''' A field descriptor that reads the empty value of the field's type where the business
        ''' object has no current row or the field is null, and writes only to a current row and
        ''' only a value other than the one the field holds.
        ''' </summary>
        Private Class CurrentRowFieldDescriptor
            Inherits FieldPropertyDescriptor

            Private ReadOnly _Inner As PropertyDescriptor

            Public Sub New(ByVal inner As PropertyDescriptor)
                MyBase.New(inner.Name)
                _Inner = inner
            End Sub

            Public Overrides Function GetValue(ByVal component As Object) As Object
                Dim Row As DataRow = DirectCast(component, BusinessLayer).CurrentRow
                If Row Is Nothing OrElse (Row.Table.Columns.Contains(Name) AndAlso Row.IsNull(Name)) Then
                    If PropertyType Is GetType(String) Then Return ""
                    Return If(PropertyType.IsValueType, Activator.CreateInstance(PropertyType), Nothing)
                End If
                Return _Inner.GetValue(component)
            End Function

            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                If DirectCast(component, BusinessLayer).CurrentRow Is Nothing Then Return
                ' A control that only shows the field (while the business object shows its values,
                ' or afterwards) writes back what it read: an unchanged row stays unchanged.
                If DirectCast(component, BusinessLayer)._ReadingIntoControls OrElse Object.Equals(GetValue(component), value) Then Return
                _Inner.SetValue(component, value)
                RaiseValueChanged(component)
            End Sub

            ''' <summary>
            ''' Tells the bindings to the field of its value; not the binding of a control that
            ''' writes the value itself, which shows it already.
            ''' </summary>
            Friend Sub RaiseValueChanged(ByVal component As Object)
                Dim Writing As Control = DirectCast(component, BusinessLayer)._WritingFromControl
                Dim Handlers As EventHandler = GetValueChangedHandler(component)
                If Handlers Is Nothing Then Return
                For Each Handler As EventHandler In Handlers.GetInvocationList()
                    Dim Target As Binding = TryCast(Handler.Target, Binding)
                    If Writing Is Nothing OrElse Target Is Nothing OrElse Target.Control IsNot Writing Then Handler(component, EventArgs.Empty)
                Next
            End Sub

            Friend Sub RemoveValueChangedHandlersOf(ByVal component As Object, ByVal target As Object)
                Dim Handlers As EventHandler = GetValueChangedHandler(component)
                If Handlers Is Nothing Then Return
                For Each Handler As EventHandler In Handlers.GetInvocationList()
                    If Handler.Target Is target Then RemoveValueChanged(component, Handler)
                Next
            End Sub

            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return _Inner.ComponentType
                End Get
            End Property

            Public Overrides ReadOnly Property IsReadOnly As Boolean
                Get
                    Return _Inner.IsReadOnly
                End Get
            End Property

            Public Overrides ReadOnly Property PropertyType As Type
                Get
                    Return _Inner.PropertyType
                End Get
            End Property
        End Class

        ''' <summary>
        ''' The "(field)Changed" event of a field: its handlers hear the field descriptor's value
        ''' changes.
        ''' </summary>
        Private Class FieldChangedEventDescriptor
            Inherits EventDescriptor

            Private ReadOnly _Field As PropertyDescriptor

            Public Sub New(ByVal field As PropertyDescriptor)
                MyBase.New(field.Name & "Changed", Nothing)
                _Field = field
            End Sub

            Public Overrides Sub AddEventHandler(ByVal component As Object, ByVal value As [Delegate])
                _Field.AddValueChanged(component, DirectCast(value, EventHandler))
            End Sub

            Public Overrides Sub RemoveEventHandler(ByVal component As Object, ByVal value As [Delegate])
                _Field.RemoveValueChanged(component, DirectCast(value, EventHandler))
            End Sub

            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return _Field.ComponentType
                End Get
            End Property

            Public Overrides ReadOnly Property EventType As Type
                Get
                    Return GetType(EventHandler)
                End Get
            End Property

            Public Overrides ReadOnly Property IsMulticast As Boolean
                Get
                    Return True
                End Get
            End Property
        End Class

#End Region

    End Class

End Namespace
