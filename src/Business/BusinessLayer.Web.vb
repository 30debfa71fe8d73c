Imports System.ComponentModel
Imports System.Globalization
Imports VelmeNex.StrataFrame.UI

Namespace Business

    ''' <summary>
    ''' The web side of the business object: copying fields to and from the bound controls of a
    ''' BasePage, and enumerating the rows for web data source controls.
    ''' </summary>
    Partial Public Class BusinessLayer

#Region " Web Binding "

        ''' <summary>
        ''' Shows the current row's field in the control through its own binding; marks the control
        ''' in error with the message of the latest broken rule on its field (or clears it) where
        ''' the control writes the field (a control that only shows it stays clear), and makes it
        ''' editable only while the object is adding or editing, unless the control ignores the
        ''' editing state.
        ''' </summary>
        Public Sub BindDataToWebControlPrimary(ByVal control As IWebBusinessBindable)
            BindDataToWebControl(control, control)
            Dim Rule As BrokenRule = Nothing
            If (control.BindingDirection And BindingDirections.UiToBo) <> 0 Then Rule = BrokenRules.LastOrDefault(Function(r) String.Equals(r.FieldName, control.BindingField, StringComparison.OrdinalIgnoreCase))
            control.InError = Rule IsNot Nothing
            control.ErrorMessage = If(Rule Is Nothing, "", Rule.Description)
            If Not control.IgnoreManageUIReadOnlyState Then control.BindingEditable = _EditingState <> BusinessEditingState.None
        End Sub

        ''' <summary>
        ''' Sets the control's BindingProperty to the current row's BindingField, formatted with
        ''' BindingFormat where the property takes text (a composite format such as "{0:C}", or a
        ''' format such as "d"). Without a current row the property takes its empty value.
        ''' </summary>
        Public Sub BindDataToWebControl(ByVal control As Object, ByVal binding As IWebBinding)
            Dim Target As PropertyDescriptor = ControlProperty(control, binding.BindingProperty)
            Target.SetValue(control, ToControlValue(WebFieldValue(binding.BindingField), binding.BindingFormat, Target.PropertyType))
            _ShownInWebControls(WebBindingKey(control, binding)) = Target.GetValue(control)
        End Sub

        ''' <summary>
        ''' Writes the control's BindingProperty into the current row's BindingField, converted to
        ''' the field's type. Nothing is written when the control still shows the value it was last
        ''' shown (or, never shown, the field's value): only a value that the user changed in it. A
        ''' text that does not convert to the field's type leaves the field as it is and adds a
        ''' broken rule on it, which stays until the control posts a valid value.
        ''' </summary>
        Public Sub BindDataFromWebControl(ByVal control As Object, ByVal binding As IWebBinding)
            If CurrentRow Is Nothing Then Return
            Dim Key As String = WebBindingKey(control, binding)
            BrokenRules.RemoveAll(Function(r) String.Equals(r.InvalidValueOf, Key))
            Dim Source As PropertyDescriptor = ControlProperty(control, binding.BindingProperty)
            Dim Shown As Object = Source.GetValue(control)
            Dim LastShown As Object = Nothing
            If Not _ShownInWebControls.TryGetValue(Key, LastShown) Then LastShown = ToControlValue(WebFieldValue(binding.BindingField), binding.BindingFormat, Source.PropertyType)
            If Object.Equals(Shown, LastShown) Then Return
            Dim Value As Object
            Try
                Value = FromControlValue(Shown, binding.BindingFormat, WebFieldType(binding.BindingField))
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
                AddBrokenRule(binding.BindingField, String.Format(Localization.RetrieveTextValue("BusinessLayer_InvalidValue", "'{0}' is not a valid value."), Shown))
                BrokenRules.Last().InvalidValueOf = Key
                Return
            End Try
            Dim Descriptor As PropertyDescriptor = GetPropertyDescriptor(binding.BindingField)
            If Value Is Nothing AndAlso CurrentDataTable.Columns.Contains(binding.BindingField) Then
                CurrentRow(binding.BindingField) = DBNull.Value
            ElseIf Descriptor IsNot Nothing Then
                Descriptor.SetValue(Me, Value)
            Else
                CurrentRow(binding.BindingField) = Value
            End If
        End Sub

        ''' <summary>
        ''' The value that each binding of a web control (by the control's UniqueID, the field and
        ''' the property) was last shown.
        ''' </summary>
        Private ReadOnly _ShownInWebControls As New Dictionary(Of String, Object)

        Private Shared Function WebBindingKey(ByVal control As Object, ByVal binding As IWebBinding) As String
            Return DirectCast(control, System.Web.UI.Control).UniqueID & "|" & binding.BindingField & "|" & binding.BindingProperty
        End Function

        Private Shared Function ControlProperty(ByVal control As Object, ByVal propertyName As String) As PropertyDescriptor
            Dim Found As PropertyDescriptor = TypeDescriptor.GetProperties(control).Find(propertyName, True)
            If Found Is Nothing Then Throw New UIException("The control has no property '" & propertyName & "' to bind.")
            Return Found
        End Function

        ''' <summary>
        ''' The field's value on the current row, through the object's property of that name where
        ''' it has one, else from the row's column; Nothing without a current row or for a null.
        ''' </summary>
        Private Function WebFieldValue(ByVal fieldName As String) As Object
            If CurrentRow Is Nothing Then Return Nothing
            Dim Descriptor As PropertyDescriptor = GetPropertyDescriptor(fieldName)
            Dim Value As Object
            If Descriptor IsNot Nothing Then
                Value = Descriptor.GetValue(Me)
            ElseIf CurrentDataTable.Columns.Contains(fieldName) Then
                Value = CurrentRow(fieldName)
            Else
                Throw New UIException("The business object '" & Me.GetType().Name & "' has no field '" & fieldName & "'.")
            End If
            Return If(IsDBNull(Value), Nothing, Value)
        End Function

        Private Function WebFieldType(ByVal fieldName As String) As Type
            Dim Descriptor As PropertyDescriptor = GetPropertyDescriptor(fieldName)
            Dim FieldType As Type = If(Descriptor IsNot Nothing, Descriptor.PropertyType, If(CurrentDataTable.Columns.Contains(fieldName), CurrentDataTable.Columns(fieldName).DataType, GetType(Object)))
            Return If(Nullable.GetUnderlyingType(FieldType), FieldType)
        End Function

        ''' <summary>
        ''' A field value as the control property of the type shows it.
        ''' </summary>
        Private Shared Function ToControlValue(ByVal value As Object, ByVal format As String, ByVal propertyType As Type) As Object
            If propertyType Is GetType(String) Then
                If value Is Nothing Then Return ""
                If String.IsNullOrEmpty(format) Then Return Convert.ToString(value, CultureInfo.CurrentCulture)
                If format.Contains("{") Then Return String.Format(CultureInfo.CurrentCulture, format, value)
                If TypeOf value Is IFormattable Then Return DirectCast(value, IFormattable).ToString(format, CultureInfo.CurrentCulture)
                Return value.ToString()
            End If
            If value Is Nothing Then Return If(propertyType.IsValueType, Activator.CreateInstance(propertyType), Nothing)
            If propertyType.IsInstanceOfType(value) Then Return value
            Return Convert.ChangeType(value, propertyType, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' A control's value as the field's type holds it; Nothing for an empty text in a field that
        ''' is not text. Numbers may carry group separators and currency signs, and a date is read
        ''' with the binding's format where it has one.
        ''' </summary>
        Private Shared Function FromControlValue(ByVal value As Object, ByVal format As String, ByVal fieldType As Type) As Object
            If value Is Nothing OrElse fieldType Is GetType(Object) OrElse fieldType.IsInstanceOfType(value) Then Return value
            Dim Text As String = Convert.ToString(value, CultureInfo.CurrentCulture).Trim()
            If Text.Length = 0 Then Return Nothing
            If fieldType.IsEnum Then Return [Enum].Parse(fieldType, Text, True)
            If fieldType Is GetType(Guid) Then Return New Guid(Text)
            If fieldType Is GetType(Date) Then
                If Not String.IsNullOrEmpty(format) AndAlso Not format.Contains("{") Then Return Date.ParseExact(Text, format, CultureInfo.CurrentCulture)
                Return Date.Parse(Text, CultureInfo.CurrentCulture)
            End If
            Select Case Type.GetTypeCode(fieldType)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return Convert.ChangeType(Decimal.Parse(Text, NumberStyles.Any, CultureInfo.CurrentCulture), fieldType, CultureInfo.CurrentCulture)
            End Select
            Return Convert.ChangeType(Text, fieldType, CultureInfo.CurrentCulture)
        End Function

#End Region

#Region " Web Data Sources "

        ''' <summary>
        ''' Makes the row with the primary key current, as SeekToPrimaryKey(values) does.
        ''' </summary>
        Public Function SeekToPrimaryKey(ByVal primaryKey As PrimaryKeyValue) As Boolean
            Return SeekToPrimaryKey(primaryKey.GetValues())
        End Function

        ''' <summary>
        ''' Deletes the current row as DeleteCurrentRow(onlyMarkForDeletion) does; with
        ''' keepEditingState the object stays in the editing state it was in (a grid row deleted
        ''' while the page edits the object).
        ''' </summary>
        Public Function DeleteCurrentRow(ByVal onlyMarkForDeletion As Boolean, ByVal keepEditingState As Boolean) As Boolean
            Dim State As BusinessEditingState = _EditingState
            Dim Deleted As Boolean = DeleteCurrentRow(onlyMarkForDeletion)
            If Deleted AndAlso keepEditingState AndAlso CurrentRow IsNot Nothing Then InternalEditingState = State
            Return Deleted
        End Function

        ''' <summary>
        ''' The rows in the object's sort and filter order, each as an item with the object's
        ''' properties (and a property per column) read from that row; reading an item leaves the
        ''' object's current row where it was.
        ''' </summary>
        ''' <param name="snapshotRows">True enumerates the rows as they stand when the enumeration
        ''' starts; False follows the object's view, so rows sorted or filtered in or out while it
        ''' runs move the enumeration.</param>
        ''' <param name="autoDisposeHandlersAndObjects">True releases the items handed out once the
        ''' enumeration has run to its end (or is disposed): they then read nothing and hold no
        ''' reference to the object.</param>
        Public Function GetEnumerable(ByVal snapshotRows As Boolean, ByVal autoDisposeHandlersAndObjects As Boolean) As IEnumerable
            Return New WebRowEnumerable(Me, snapshotRows, autoDisposeHandlersAndObjects)
        End Function

        ''' <summary>
        ''' Makes the row current for a read, without checks or events; False when the row is not
        ''' in the view.
        ''' </summary>
        Private Function PositionOnRow(ByVal row As DataRow) As Boolean
            If _RowIndex >= 0 AndAlso _RowIndex < View.Count AndAlso View(_RowIndex).Row Is row Then Return True
            For Index As Integer = 0 To View.Count - 1
                If View(Index).Row Is row Then
                    _RowIndex = Index
                    Return True
                End If
            Next
            Return False
        End Function

        Private Class WebRowEnumerable
            Implements IEnumerable

            Private ReadOnly _Owner As BusinessLayer
            Private ReadOnly _Snapshot As Boolean
            Private ReadOnly _AutoDispose As Boolean

            Public Sub New(ByVal owner As BusinessLayer, ByVal snapshot As Boolean, ByVal autoDispose As Boolean)
                _Owner = owner
                _Snapshot = snapshot
                _AutoDispose = autoDispose
            End Sub

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return New WebRowEnumerator(_Owner, _Snapshot, _AutoDispose)
            End Function
        End Class

        Private Class WebRowEnumerator
            Implements IEnumerator, IDisposable

            Private ReadOnly _Owner As BusinessLayer
            Private ReadOnly _Snapshot As Boolean
            Private ReadOnly _AutoDispose As Boolean
            Private ReadOnly _Items As New List(Of WebRowItem)
            Private _Properties As PropertyDescriptorCollection
            Private _Rows As List(Of DataRow)
            Private _Index As Integer = -1
            Private _Current As WebRowItem

            Public Sub New(ByVal owner As BusinessLayer, ByVal snapshot As Boolean, ByVal autoDispose As Boolean)
                _Owner = owner
                _Snapshot = snapshot
                _AutoDispose = autoDispose
            End Sub

            Public ReadOnly Property Current As Object Implements IEnumerator.Current
                Get
                    Return _Current
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                If _Snapshot AndAlso _Rows Is Nothing Then _Rows = _Owner.View.Cast(Of DataRowView).Select(Function(r) r.Row).ToList()
                If _Properties Is Nothing Then _Properties = WebRowItem.PropertiesOf(_Owner)
                _Index += 1
                Dim Count As Integer = If(_Snapshot, _Rows.Count, _Owner.View.Count)
                If _Index >= Count Then
                    _Current = Nothing
                    If _AutoDispose Then ReleaseItems()
                    Return False
                End If
                _Current = New WebRowItem(_Owner, If(_Snapshot, _Rows(_Index), _Owner.View(_Index).Row), _Properties)
                If _AutoDispose Then _Items.Add(_Current)
                Return True
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                _Rows = Nothing
                _Index = -1
                _Current = Nothing
            End Sub

            Private Sub ReleaseItems()
                For Each Item As WebRowItem In _Items
                    Item.Release()
                Next
                _Items.Clear()
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                If _AutoDispose Then ReleaseItems()
            End Sub
        End Class

        ''' <summary>
        ''' One row of a business object as a data item: its properties are the object's, read from
        ''' (and written to) this row.
        ''' </summary>
        Private Class WebRowItem
            Inherits CustomTypeDescriptor

            Private _Owner As BusinessLayer
            Private _Row As DataRow
            Private ReadOnly _Properties As PropertyDescriptorCollection

            Public Sub New(ByVal owner As BusinessLayer, ByVal row As DataRow, ByVal properties As PropertyDescriptorCollection)
                _Owner = owner
                _Row = row
                _Properties = properties
            End Sub

            Public Sub Release()
                _Owner = Nothing
                _Row = Nothing
            End Sub

            ''' <summary>
            ''' Runs the access with the object on this row, then puts its current row back.
            ''' </summary>
            Public Function OnRow(ByVal access As Func(Of BusinessLayer, Object)) As Object
                If _Owner Is Nothing Then Return Nothing
                Dim Saved As Integer = _Owner._RowIndex
                Try
                    If Not _Owner.PositionOnRow(_Row) Then Return Nothing
                    Return access(_Owner)
                Finally
                    _Owner._RowIndex = Saved
                End Try
            End Function

            Public Overrides Function GetProperties() As PropertyDescriptorCollection
                Return _Properties
            End Function

            ''' <summary>
            ''' The properties of the object's items: the object's own, and one per column that no
            ''' property of the object stands for.
            ''' </summary>
            Public Shared Function PropertiesOf(ByVal owner As BusinessLayer) As PropertyDescriptorCollection
                Dim Result As New List(Of PropertyDescriptor)
                For Each Descriptor As PropertyDescriptor In owner.GetProperties()
                    Result.Add(New WebRowPropertyDescriptor(Descriptor.Name, Descriptor.PropertyType, Descriptor.IsReadOnly,
                                                            Function(bo) Descriptor.GetValue(bo), Sub(bo, value) Descriptor.SetValue(bo, value)))
                Next
                For Each Column As DataColumn In owner.CurrentDataTable.Columns
                    Dim Name As String = Column.ColumnName
                    If Not Result.Any(Function(d) String.Equals(d.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
                        Result.Add(New WebRowPropertyDescriptor(Name, Column.DataType, Column.ReadOnly,
                                                                Function(bo) bo.CurrentRow(Name), Sub(bo, value) bo.CurrentRow(Name) = If(value, DBNull.Value)))
                    End If
                Next
                Return New PropertyDescriptorCollection(Result.ToArray())
            End Function

            Public Overrides Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection
                Return GetProperties()
            End Function

            Public Overrides Function GetClassName() As String
                Return If(_Owner Is Nothing, Nothing, _Owner.GetType().Name)
            End Function

            Public Overrides Function GetConverter() As TypeConverter
                Return Nothing
            End Function

            Public Overrides Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object
                Return Me
            End Function
        End Class

        Private Class WebRowPropertyDescriptor
            Inherits FieldPropertyDescriptor

            Private ReadOnly _Type As Type
            Private ReadOnly _ReadOnly As Boolean
            Private ReadOnly _Get As Func(Of BusinessLayer, Object)
            Private ReadOnly _Set As Action(Of BusinessLayer, Object)

            Public Sub New(ByVal name As String, ByVal type As Type, ByVal isReadOnly As Boolean, ByVal getter As Func(Of BusinessLayer, Object), ByVal setter As Action(Of BusinessLayer, Object))
                MyBase.New(name)
                _Type = type
                _ReadOnly = isReadOnly
                _Get = getter
                _Set = setter
            End Sub

            Public Overrides Function GetValue(ByVal component As Object) As Object
                Return DirectCast(component, WebRowItem).OnRow(_Get)
            End Function

            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                DirectCast(component, WebRowItem).OnRow(Function(bo)
                                                             _Set(bo, value)
                                                             Return Nothing
                                                         End Function)
            End Sub

            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return GetType(WebRowItem)
                End Get
            End Property

            Public Overrides ReadOnly Property IsReadOnly As Boolean
                Get
                    Return _ReadOnly
                End Get
            End Property

            Public Overrides ReadOnly Property PropertyType As Type
                Get
                    Return _Type
                End Get
            End Property
        End Class

#End Region

    End Class

End Namespace
