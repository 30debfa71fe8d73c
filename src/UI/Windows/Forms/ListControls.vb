' Supplies a data-bound list box and the shared routine that fills list controls from an
' enumeration or from a business object method. The list box holds its binding, population and
' sorting settings, and when Requery runs outside the designer it hands itself to
' ListControl.PopulateCombo. PopulateCombo detaches the control's data bindings and builds a
' DataTable with display, dropdown and value columns from the chosen source. It then passes the
' table back through IListDataSource.SetDataSource and reattaches the bindings. A business method
' whose parameters the caller did not supply gets them from handlers of the ListPopulating event,
' and InitializeObject requeries the list when PopulateOnLoad is Populate.
#Region " Option Statements "

Option Strict On
Option Explicit On
Option Infer On

#End Region

#Region " Imports "

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Tools

#End Region

Namespace UI.Windows.Forms

    <DefaultEvent("ListPopulating")>
    <ToolboxBitmap(GetType(System.Windows.Forms.ListBox))>
    Partial Public Class ListBox
        Inherits System.Windows.Forms.ListBox
        Implements IBusinessBindable
        Implements IListControl
        Implements IPopulateOnFormLoad

#Region " Private Fields "

        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        ''' <summary>
        ''' Defaults to SelectedValue, so a bound field follows the value member of the chosen row
        ''' rather than its display text.
        ''' </summary>
        Private _BindingProperty As String = "SelectedValue"
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        ''' <summary>
        ''' The default OnPropertyChanged is repeated in ShouldSerializeBindingUpdateMode and
        ''' ResetBindingUpdateMode, so all three must change together.
        ''' </summary>
        Private _BindingUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged
        Private _PopulationEnumName As String = ""
        ''' <summary>
        ''' With None, PopulateCombo matches neither population case and leaves the items as they
        ''' are, though it still saves and restores the bindings.
        ''' </summary>
        Private _PopulationType As ListPopulationType = ListPopulationType.None
        Private _PopulationDataSourceSettings As ListPopulationSettings = Nothing
        Private _Binding() As System.Windows.Forms.Binding
        Private _SortDirection As SortOrder = SortOrder.Ascending
        ''' <summary>
        ''' With SortDirection at Ascending, a new list sorts ascending by display text; the Sorted
        ''' setter keeps this field and the base property in step.
        ''' </summary>
        Private _Sorted As Boolean = True
        ''' <summary>
        ''' Starts as the same value ResetTopMostItem restores, which is the value
        ''' ShouldSerializeTopMostItem treats as not worth saving.
        ''' </summary>
        Private _TopMostItem As New TopMostListItem("", "")
        ''' <summary>
        ''' An empty array rather than Nothing, so the Length test in ShouldSerializeEnumItemsToOmit
        ''' never meets a null reference on a new control.
        ''' </summary>
        Private _EnumItemsToOmit() As String = {}
        Private _EnumSeparatePascalCase As Boolean = False
        Private _EnumTreatNumberAsCap As Boolean = False
        Private _EnumSeparateOccurences As Integer = 0
        ''' <summary>
        ''' Picks the type of the value column in both population paths: Int32, Int64 or String, and
        ''' Object for any other setting.
        ''' </summary>
        Private _ValueMemeberDataType As ListValueMemberDataType = ListValueMemberDataType.Object
        ''' <summary>
        ''' Filled either by the setter at run time or, in the designer, lazily by the getter from
        ''' the designer host.
        ''' </summary>
        Private _ParentContainer As IContainerControl
        Private _InitializationPriority As Integer = 25

        ''' <summary>
        ''' Default Populate makes InitializeObject call Requery; ShouldSerializePopulateOnLoad and
        ''' ResetPopulateOnLoad share this default.
        ''' </summary>
        Private _PopulateOnLoad As PopulateOnLoadOptions = PopulateOnLoadOptions.Populate

#End Region

#Region " Public Events "

        ''' <summary>
        ''' Raised only by PopulateComboFromBusinessObject, and only when the configured method
        ''' takes parameters and the caller supplied too few; handlers fill e.Parameters before the
        ''' method is invoked.
        ''' </summary>
        Public Event ListPopulating(ByVal e As ListPopulatingEventArgs) Implements IListControl.ListPopulating

#End Region

#Region " Protected Events "

        ''' <summary>
        ''' VB lets only the declaring class raise its event, so the shared ListControl code raises
        ''' it through this interface member.
        ''' </summary>
        Friend Sub RaiseListPopulatingEvent(ByVal e As ListPopulatingEventArgs) Implements IListControl.RaiseListPopulatingEvent

            RaiseEvent ListPopulating(e)

        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' True only when the mode differs from OnPropertyChanged, the value the field starts with
        ''' and the Reset method restores.
        ''' </summary>
        Private Function IBusinessBindable_ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode

            Return (_BindingUpdateMode <> DataSourceUpdateMode.OnPropertyChanged)

        End Function

        Private Sub IBusinessBindable_ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode

            _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged

        End Sub

        ''' <summary>
        ''' A top-most item is saved only when it is not empty, matching the empty item set by
        ''' ResetTopMostItem.
        ''' </summary>
        Private Function IListControl_ShouldSerializeTopMostItem() As Boolean Implements IListControl.ShouldSerializeTopMostItem

            Return (Not (_TopMostItem.IsEmpty()))

        End Function

        Private Sub IListControl_ResetTopMostItem() Implements IListControl.ResetTopMostItem

            _TopMostItem = New TopMostListItem("", "")

        End Sub

        ''' <summary>
        ''' Only a non-ascending direction is saved, since Ascending is both the initial and the
        ''' reset value.
        ''' </summary>
        Private Function IListControl_ShouldSerializeSortDirection() As Boolean Implements IListControl.ShouldSerializeSortDirection

            Return (_SortDirection <> SortOrder.Ascending)

        End Function

        Private Sub IListControlResetSortDirection() Implements IListControl.ResetSortDirection

            _SortDirection = SortOrder.Ascending

        End Sub

        ''' <summary>
        ''' None is the initial and reset value, so only a chosen population type is saved.
        ''' </summary>
        Private Function IListControl_ShouldSerializePopulationType() As Boolean Implements IListControl.ShouldSerializePopulationType

            Return (_PopulationType <> ListPopulationType.None)

        End Function

        Private Sub IListControl_ResetPopulationType() Implements IListControl.ResetPopulationType

            _PopulationType = ListPopulationType.None

        End Sub

        ''' <summary>
        ''' An empty omit list is the default and needs no saving; Reset puts back a fresh empty
        ''' array.
        ''' </summary>
        Private Function IListControl_ShouldSerializeEnumItemsToOmit() As Boolean Implements IListControl.ShouldSerializeEnumItemsToOmit

            Return (_EnumItemsToOmit.Length > 0)

        End Function

        Private Sub IListControl_ResetEnumItemsToOmit() Implements IListControl.ResetEnumItemsToOmit

            _EnumItemsToOmit = {}

        End Sub

        ''' <summary>
        ''' Read when PopulateCombo builds the value column, so a change takes effect only at the
        ''' next Requery.
        ''' </summary>
        Public Property ValueMemberDataType() As ListValueMemberDataType Implements IListControl.ValueMemberDataType
            Get
                Return _ValueMemeberDataType
            End Get
            Set(ByVal value As ListValueMemberDataType)
                _ValueMemeberDataType = value
            End Set
        End Property

        ''' <summary>
        ''' Passed unchanged, with the other Enum settings, to Common.BuildDataTableFromEnum.
        ''' </summary>
        Public Property EnumSeparateOccurences() As Integer Implements IListControl.EnumSeparateOccurences
            Get
                Return _EnumSeparateOccurences
            End Get
            Set(ByVal value As Integer)
                _EnumSeparateOccurences = value
            End Set
        End Property

        Public Property EnumTreatNumberAsCap() As Boolean Implements IListControl.EnumTreatNumberAsCap
            Get
                Return _EnumTreatNumberAsCap
            End Get
            Set(ByVal value As Boolean)
                _EnumTreatNumberAsCap = value
            End Set
        End Property

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Exposed as DataSourceUpdateMode but implements the interface's BindingUpdateMode; both
        ''' names read and write the same field.
        ''' </summary>
        <Description("Determines how the data source will be updated from the interaction with the control."), Category("StrataFrame: Framework")>
        Public Property DataSourceUpdateMode() As DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(ByVal value As DataSourceUpdateMode)
                _BindingUpdateMode = value
            End Set
        End Property

        ''' <summary>
        ''' The array is stored by reference, so changing its elements later also changes what the
        ''' next enum population omits.
        ''' </summary>
        Public Property EnumItemsToOmit() As String() Implements IListControl.EnumItemsToOmit
            Get
                Return _EnumItemsToOmit
            End Get
            Set(ByVal value() As String)
                _EnumItemsToOmit = value
            End Set
        End Property

        Public Property EnumSeparatePascalCase() As Boolean Implements IListControl.EnumSeparatePascalCase
            Get
                Return _EnumSeparatePascalCase
            End Get
            Set(ByVal value As Boolean)
                _EnumSeparatePascalCase = value
            End Set
        End Property

        ''' <summary>
        ''' A non-empty item becomes the first row after sorting, so it stays first whatever the
        ''' sort direction.
        ''' </summary>
        Public Property TopMostItem() As TopMostListItem Implements IListControl.TopMostItem
            Get
                Return _TopMostItem
            End Get
            Set(ByVal value As TopMostListItem)
                _TopMostItem = value
            End Set
        End Property

        Public Property SortDirection() As SortOrder Implements IListControl.SortDirection
            Get
                Return _SortDirection
            End Get
            Set(ByVal value As SortOrder)
                ' The stored direction is used by the next population even when the immediate
                ' re-sort below is skipped.
                _SortDirection = value

                ' Re-sorts right away only at run time, when Sorted is True and the current data
                ' source is a DataView.
                If Not DesignMode AndAlso _Sorted AndAlso TryCast(DataSource, DataView) IsNot Nothing Then

                    Select Case value

                        Case SortOrder.Ascending

                            ' The DisplayMember string becomes the sort expression, so it must
                            ' name a column of that view.
                            CType(DataSource, DataView).Sort = DisplayMember

                        Case SortOrder.Descending

                            CType(DataSource, DataView).Sort = DisplayMember & " DESC"

                        Case SortOrder.None

                            ' An empty sort expression returns the view to the table's own row
                            ' order.
                            CType(DataSource, DataView).Sort = ""

                    End Select

                End If

            End Set
        End Property

        ''' <summary>
        ''' Overloads hides the base Sorted; setting both keeps the base list and the field used by
        ''' the population code in agreement.
        ''' </summary>
        Public Overloads Property Sorted() As Boolean Implements IListControl.Sorted
            Get
                Return _Sorted
            End Get
            Set(ByVal value As Boolean)

                MyBase.Sorted = value
                _Sorted = value

            End Set
        End Property

        ''' <summary>
        ''' When Nothing, business-object population leaves the list unchanged.
        ''' </summary>
        Public Property PopulationDataSourceSettings() As ListPopulationSettings Implements IListControl.PopulationDataSourceSettings
            Get
                Return _PopulationDataSourceSettings
            End Get
            Set(ByVal value As ListPopulationSettings)
                _PopulationDataSourceSettings = value
            End Set
        End Property

        Public Property PopulationType() As ListPopulationType Implements IListControl.PopulationType
            Get
                Return _PopulationType
            End Get
            Set(ByVal value As ListPopulationType)
                _PopulationType = value
            End Set
        End Property

        Public Property PopulationEnumName() As String Implements IListControl.PopulationEnumName
            Get
                Return _PopulationEnumName
            End Get
            Set(ByVal value As String)
                _PopulationEnumName = value
            End Set
        End Property

        Public Property BindingField() As String Implements IBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal value As String)
                _BindingField = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as BusinessLayerBase for the interface, while the backing field holds a
        ''' BusinessLayer.
        ''' </summary>
        Public Property BusinessObject() As BusinessLayerBase Implements IBusinessBindable.BusinessObject
            Get
                Return _BusinessObject
            End Get
            Set(ByVal value As BusinessLayerBase)

                ' Setting Nothing or another object removes this control from the current object's
                ' list of bound controls. Registration happens only at run time, so the designer
                ' never adds controls to a business object.
                If _BusinessObject IsNot Nothing AndAlso value IsNot _BusinessObject Then
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
                End If

                If Not DesignMode AndAlso value IsNot Nothing Then
                    value.AddToListOfBoundControls(Me)
                End If

                ' The cast narrows the value to BusinessLayer, the type the backing field is
                ' declared with.
                _BusinessObject = CType(value, BusinessLayer)

            End Set
        End Property
        ''' <summary>
        ''' Declared next to its property rather than with the other private fields.
        ''' </summary>
        Private _BusinessObject As BusinessLayer

        Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal value As String)
                _BindingProperty = value
            End Set
        End Property

        <Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object."), Category("StrataFrame: Framework"), DefaultValue(False)>
        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal value As Boolean)
                _IgnoreManageUIReadOnlyState = value
            End Set
        End Property

        Public Property BindingFormat() As String Implements IBusinessBindable.BindingFormat
            Get
                Return _BindingFormat
            End Get
            Set(ByVal value As String)
                _BindingFormat = value
            End Set
        End Property

        ''' <summary>
        ''' Maps editability onto Enabled, so a binding that is not editable disables the whole
        ''' list.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
            Get
                Return Enabled
            End Get
            Set(ByVal value As Boolean)
                Enabled = value
            End Set
        End Property

#End Region

#Region " IListControl Methods "

        ''' <summary>
        ''' Passes an empty parameter array, so a business method that needs parameters gets them
        ''' from ListPopulating handlers.
        ''' </summary>
        Public Overloads Sub Requery()

            PopulateList(New Object() {})

        End Sub

        ''' <summary>
        ''' Example: the method needs two parameters and Requery(5) passes one; since 1 &lt; 2, the
        ''' event is raised and the 5 is not used.
        ''' </summary>
        Public Overloads Sub Requery(ByVal ParamArray Parameters() As Object)

            PopulateList(Parameters)

        End Sub

        Private Sub PopulateList(ByVal ParamArray Parameters() As Object) Implements IListControl.PopulateList

            ' Nothing is populated in the designer, so design time never creates business objects
            ' or invokes their methods.
            If DesignMode Then Exit Sub
            ListControl.PopulateCombo(Me, Parameters)

        End Sub

#End Region

#Region " ShouldSerialize Methods "

        ''' <summary>
        ''' The designer finds this private ShouldSerialize and Reset pair by name for
        ''' PopulateOnLoad; both use Populate as the default.
        ''' </summary>
        Private Function ShouldSerializePopulateOnLoad() As Boolean

            Return (_PopulateOnLoad <> PopulateOnLoadOptions.Populate)

        End Function

        Private Sub ResetPopulateOnLoad()

            _PopulateOnLoad = PopulateOnLoadOptions.Populate

        End Sub

#End Region

#Region " Public Properties "

        <Description("Determines how the population of the list will be handled during the form initialization."), Category("StrataFrame: Item Population")>
        Public Property PopulateOnLoad() As PopulateOnLoadOptions Implements IPopulateOnFormLoad.PopulateOnLoad
            Get
                Return _PopulateOnLoad
            End Get
            Set(ByVal value As PopulateOnLoadOptions)
                _PopulateOnLoad = value
            End Set
        End Property

#End Region

#Region " IInitOnFormLoad Implementation "

        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get

                ' Any exception during the designer lookup is swallowed, and the getter returns
                ' whatever the field holds, possibly Nothing.
                Try

                    ' Resolves only in the designer and only while the field is empty; at run time
                    ' the getter returns what the setter stored.
                    If _ParentContainer Is Nothing AndAlso DesignMode Then

                        Dim designerHost As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

                        If designerHost IsNot Nothing Then

                            ' IndexOf returns -1 when the root component's interfaces do not
                            ' include IContainerControl; the warning is skipped when the root is
                            ' this list box itself.
                            If Array.IndexOf(designerHost.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) <= -1 AndAlso designerHost.RootComponent IsNot Me Then

                                MsgBox("The object that the business object has been dropped on must implement " & ControlChars.NewLine &
                                       "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.", MsgBoxStyle.Exclamation, "Invalid StrataFrame Container")
                                _ParentContainer = Nothing

                            ElseIf designerHost.RootComponent Is Me Then

                                _ParentContainer = Nothing

                            Else

                                _ParentContainer = CType(designerHost.RootComponent, IContainerControl)

                            End If

                        End If

                    End If

                Catch ex As Exception
                End Try

                Return _ParentContainer

            End Get
            Set(ByVal value As IContainerControl)

                ' Registers with the container only at run time and only for a non-Nothing value;
                ' nothing here removes the control from a previous container.
                If Not DesignMode AndAlso value IsNot Nothing Then value.AddObjectToInitOnLoad(Me)

                _ParentContainer = value

            End Set
        End Property

        Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal value As Integer)
                _InitializationPriority = value
            End Set
        End Property

        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent

            RaiseEvent ParentFormLoading()

        End Sub

        ''' <summary>
        ''' Calls the parameterless Requery, so a parameterized business method gets its values from
        ''' ListPopulating handlers.
        ''' </summary>
        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            If _PopulateOnLoad = PopulateOnLoadOptions.Populate Then Requery()
        End Sub

#End Region

        ''' <summary>
        ''' The auto-property starts at the enum's zero value, OnPropertyChanged, so a new control
        ''' reports nothing to serialize.
        ''' </summary>
        Public Property ControlSourceUpdateMode() As ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode

        Private Sub ResetControlSourceUpdateMode()

            ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged

        End Sub

        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean

            Return (ControlSourceUpdateMode <> ControlUpdateMode.OnPropertyChanged)

        End Function

        ''' <summary>
        ''' BeginUpdate and EndUpdate keep the list from redrawing while its source is swapped.
        ''' </summary>
        Private Sub SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String) Implements IListDataSource.SetDataSource
            BeginUpdate()
            ' The old source and member names are cleared first, so names from the previous table
            ' are never checked against the new one.
            MyBase.DataSource = Nothing
            MyBase.DisplayMember = String.Empty
            MyBase.ValueMember = String.Empty
            ' The member names are set both before and after DataSource, so they end up holding
            ' the requested names whatever the DataSource assignment did to them.
            MyBase.DisplayMember = DisplayMember
            MyBase.ValueMember = ValueMember
            MyBase.DataSource = DataSource
            MyBase.DisplayMember = DisplayMember
            MyBase.ValueMember = ValueMember
            EndUpdate()
        End Sub

    End Class

    ''' <summary>
    ''' Shared routines that fill any control implementing IListControl and IListDataSource and
    ''' exposing parameterless BeginUpdate and EndUpdate methods.
    ''' </summary>
    Public Class ListControl

        Private Const DISPLAY As String = "display"
        Private Const VALUE As String = "value"
        Private Const DROPDOWN As String = "dropdown"

        ''' <summary>
        ''' Shared by all controls; it keeps each binding's original update mode from SaveBindings
        ''' until RestoreBindings removes the entry.
        ''' </summary>
        Private Shared ReadOnly _HeldUpdateModes As New Dictionary(Of System.Windows.Forms.Binding, DataSourceUpdateMode)

        ''' <summary>
        ''' The control must implement IListControl, or the cast below throws InvalidCastException;
        ''' Parameters goes only to business-object population.
        ''' </summary>
        Public Shared Sub PopulateCombo(ByVal lstControl As System.Windows.Forms.Control, ByVal ParamArray Parameters() As Object)

            Dim bindings() As Binding


            ' A control that is being disposed is left untouched, so no bindings are removed and
            ' no update is begun.
            If Not lstControl.Disposing Then

                lstControl.SuspendLayout()
                ' Reflection reaches BeginUpdate on any control type; a type without a
                ' parameterless BeginUpdate makes GetMethod return Nothing and Invoke fail.
                lstControl.GetType().GetMethod("BeginUpdate", New Type() {}).Invoke(lstControl, Nothing)
                ' Bindings are detached before the items change, so selection changes during
                ' population do not reach the bound data.
                bindings = SaveBindings(lstControl)
                Try

                Select Case CType(lstControl, IListControl).PopulationType

                    Case ListPopulationType.Enum

                        PopulateComboFromEnum(CType(lstControl, IListControl))

                    Case ListPopulationType.BusinessObjectMethod

                        PopulateComboFromBusinessObject(CType(lstControl, IListControl), Parameters)

                End Select

                Finally
                ' Runs even when population throws, so the bindings are always reattached and the
                ' update and layout suspensions are ended.
                RestoreBindings(lstControl, bindings)
                lstControl.ResumeLayout()
                lstControl.GetType().GetMethod("EndUpdate", New Type() {}).Invoke(lstControl, Nothing)
                End Try

            End If

        End Sub

#Region " Private Methods "

        ''' <summary>
        ''' Returns the detached bindings in their original order, or a zero-length array when the
        ''' control had none.
        ''' </summary>
        Private Shared Function SaveBindings(ByVal theControl As System.Windows.Forms.Control) As System.Windows.Forms.Binding()

            Dim _Bindings() As System.Windows.Forms.Binding

            If theControl.DataBindings.Count > 0 Then

                ReDim _Bindings(theControl.DataBindings.Count - 1)
                ' The bindings are copied out before Clear, because Clear empties the collection
                ' they are read from.
                theControl.DataBindings.CopyTo(_Bindings, 0)
                theControl.DataBindings.Clear()

                ' Mono leaves a removed binding attached to the control, where it would still
                ' write the passing SelectedValue changes into the bound field, so its update
                ' mode is held at Never until RestoreBindings puts it back.
                For Each binding As System.Windows.Forms.Binding In _Bindings
                    _HeldUpdateModes(binding) = binding.DataSourceUpdateMode
                    binding.DataSourceUpdateMode = DataSourceUpdateMode.Never
                Next

            Else

                ' ReDim to -1 gives a zero-length array rather than Nothing, so RestoreBindings
                ' can test Length safely.
                ReDim _Bindings(-1)

            End If

            Return _Bindings

        End Function

        ''' <summary>
        ''' Puts back the held update mode of each binding, adds it to the control again and reads
        ''' the field's value into the control.
        ''' </summary>
        Private Shared Sub RestoreBindings(ByVal lstControl As System.Windows.Forms.Control, ByVal Bindings() As System.Windows.Forms.Binding)

            If Bindings.Length > 0 Then

                For Each binding As System.Windows.Forms.Binding In Bindings

                    ' Guards against a binding with no held mode, so the dictionary lookup never
                    ' throws KeyNotFoundException.
                    If _HeldUpdateModes.ContainsKey(binding) Then
                        binding.DataSourceUpdateMode = _HeldUpdateModes(binding)
                        _HeldUpdateModes.Remove(binding)
                    End If

                    Try

                        lstControl.DataBindings.Add(binding)
                        ' Mono does not read a binding added back to its control, so the field's
                        ' value is read into the control here.
                        binding.ReadValue()

                    Catch

                        ' A binding that cannot be re-added is set to Never in both directions, so
                        ' it moves no values between field and control.
                        binding.DataSourceUpdateMode = DataSourceUpdateMode.Never
                        binding.ControlUpdateMode = ControlUpdateMode.Never

                    End Try

                Next

            End If

        End Sub

        ''' <summary>
        ''' Builds the list from records loaded by a business object method named in
        ''' PopulationDataSourceSettings.
        ''' </summary>
        Private Shared Sub PopulateComboFromBusinessObject(ByVal lstControl As IListControl,
                                                           ByVal Parameters() As Object)

            Dim businessObject As BusinessLayer
            Dim businessMethod As Reflection.MethodInfo
            Dim dataTable As New DataTable()
            Dim selectedRow As DataRow
            Dim displayValues() As Object
            Dim columnCount As Integer
            Dim methodParameters() As String
            Dim parameterTypes() As Type
            Dim population As ListPopulatingEventArgs = Nothing
            Dim methodToExecute As String = String.Empty
            Dim returnTable As DataTable

            With lstControl

                ' With no settings nothing is built, and the list keeps its current items.
                If .PopulationDataSourceSettings IsNot Nothing Then

                    ReDim parameterTypes(-1)

                    With .PopulationDataSourceSettings

                        'Build the datatable that will hold the values
                        ' we'll populate the listbox from the datatable,
                        ' when we're done.
                        dataTable.Columns.Add(DISPLAY, GetType(String))
                        ' The dropdown column is filled only when DropDownFormatString is not
                        ' blank; otherwise it stays DBNull.
                        dataTable.Columns.Add(DROPDOWN, GetType(String))

                        ' The value column's type follows ValueMemberDataType, so assigned values
                        ' are converted to Int32, Int64 or String, or kept as Object.
                        Select Case lstControl.ValueMemberDataType

                            Case ListValueMemberDataType.Int32

                                dataTable.Columns.Add(VALUE, GetType(Int32))

                            Case ListValueMemberDataType.Int64

                                dataTable.Columns.Add(VALUE, GetType(Int64))

                            Case ListValueMemberDataType.String

                                dataTable.Columns.Add(VALUE, GetType(String))

                            Case Else

                                dataTable.Columns.Add(VALUE, GetType(Object))

                        End Select

                        'size the display value array
                        ReDim displayValues(.DisplayFieldNames.Count - 1)

                        'get an instance of the business object
                        businessObject = CType(Activator.CreateInstance(Common.GetTypeFromReferencedAssemblies(.BusinessObjectType)), BusinessLayer)

                        'parse the method to call
                        methodParameters = (.MethodToExecute.Split(";"c)(1)).Split(CType(",", Char()), StringSplitOptions.RemoveEmptyEntries)
                        ' MethodToExecute must contain a semicolon:
                        ' "FillByGroup;System.Int32,System.String" yields method FillByGroup and
                        ' two type names; "FillAll;" yields no parameters.
                        methodToExecute = (.MethodToExecute.Split(";"c)(0))

                        'the method may be with or without any parameters.
                        ' If the method requires a parameter, we'll need to create a
                        ' ListPopulatingEventArgs object to hold the parameter values.
                        '  we will invoke the event depending on the paramterized method.
                        If methodParameters.Length > 0 Then

                            'We use e.Parameters to receive the values that our host passes
                            ' back to us.  We initialize our ListPopulationEventArgs here.
                            population = New ListPopulatingEventArgs()
                            ' When there are no parameters, parameterTypes stays zero-length, so
                            ' GetMethod finds the parameterless overload.
                            ReDim parameterTypes(methodParameters.Length - 1)

                            'size the types array and add a ListParameterItem object the ListPopulatingEventArgs
                            ' object.
                            For idx As Integer = 0 To methodParameters.Length - 1

                                ' Each type name is resolved from the referenced assemblies, and a
                                ' typed empty slot is added for handlers to fill.
                                parameterTypes(idx) = Common.GetTypeFromReferencedAssemblies(methodParameters(idx))
                                population.Parameters.Add(New ListParameterItem(parameterTypes(idx)))

                            Next

                        End If

                        'Get reference to the MethodInfo object, so we can
                        ' invoke it through reflection.
                        businessMethod = businessObject.[GetType]().GetMethod(methodToExecute, parameterTypes)

                        'Invoke with parameters or without parameters
                        If methodParameters.Length > 0 Then

                            'If method requires a parameter or more and the parameters array is null
                            ' or it's length is less than the number of parameters in the method
                            If Parameters Is Nothing OrElse methodParameters.Length > Parameters.Length Then

                                'First we fire the ListPopulating Event and
                                ' pass the the ListPopulatingEventArgs object.
                                lstControl.RaiseListPopulatingEvent(population)

                                'After the event has been handled by the host, we get the
                                ' return array, and pass it to the businessMethod.
                                businessMethod.Invoke(businessObject, population.ToValueArray())

                            Else

                                'If the parameter array holds at least as many values as
                                ' the method requires, then we invoke,
                                ' passing the parameter array straight to the method.
                                businessMethod.Invoke(businessObject, Parameters)

                            End If

                        Else

                            'parameterless method invoked with no parameters passed.
                            businessMethod.Invoke(businessObject, New Object() {})

                        End If

                        'The method was invoked.  Now loop through the returned records (if any)
                        ' and build the datasource for the combobox
                        If businessObject.MoveFirst Then

                            ' MoveFirst returned True, so the Do and Loop While pair visits every
                            ' record exactly once.
                            Do

                                selectedRow = dataTable.NewRow()

                                For columnCount = 0 To .DisplayFieldNames.Count - 1
                                    ' Field names are trimmed, so a list entry such as " Name"
                                    ' still reads the Name field.
                                    displayValues(columnCount) = businessObject(.DisplayFieldNames(columnCount).Trim())
                                Next

                                ' Example: FormatString "{0} - {1}" with field values "A1" and
                                ' "Widget" gives the display text "A1 - Widget".
                                selectedRow(DISPLAY) = String.Format(.FormatString, displayValues)
                                selectedRow(VALUE) = businessObject(.ValueMember)

                                'set the dropdown value
                                If .DropDownFormatString.Trim.Length > 0 Then
                                    ' The dropdown text uses the same field values as the display
                                    ' text but its own format string.
                                    selectedRow(DROPDOWN) = String.Format(.DropDownFormatString, displayValues)
                                End If

                                dataTable.Rows.Add(selectedRow)

                            Loop While (businessObject.MoveNext)

                        End If

                    End With

                    ' Outside the inner With, .Sorted and .SortDirection refer to the list
                    ' control, not to the population settings.
                    If .Sorted AndAlso .SortDirection <> SortOrder.None Then

                        If .SortDirection = SortOrder.Descending Then

                            ' The literal column name matches the DISPLAY constant.
                            dataTable.DefaultView.Sort = "display DESC"

                        Else

                            dataTable.DefaultView.Sort = DISPLAY

                        End If

                    End If

                    ' ToTable copies the rows in view order, so the sort is fixed before the
                    ' top-most row is inserted at index 0.
                    returnTable = dataTable.DefaultView.ToTable()

                    If Not .TopMostItem.IsEmpty() Then

                        selectedRow = returnTable.NewRow()
                        selectedRow(DISPLAY) = .TopMostItem.TopMostDescription
                        ' The top-most value is converted to the type of the business object's
                        ' ValueMember property before it is stored in the value column.
                        selectedRow(VALUE) = Data.ObjectConverter.ConvertValue(.TopMostItem.TopMostValue,
                                                                               businessObject.GetPropertyDescriptor(.PopulationDataSourceSettings.ValueMember).PropertyType)

                        If .PopulationDataSourceSettings.DropDownFormatString.Trim.Length > 0 Then

                            ' A blank top-most dropdown text falls back to the top-most
                            ' description.
                            If .TopMostItem.TopMostDropDown.Trim.Length = 0 Then

                                selectedRow(DROPDOWN) = .TopMostItem.TopMostDescription

                            Else

                                selectedRow(DROPDOWN) = .TopMostItem.TopMostDropDown

                            End If

                        End If

                        returnTable.Rows.InsertAt(selectedRow, 0)

                    End If

                    ' Only the display and value columns are named; the dropdown column stays in
                    ' the table for controls that read it.
                    CType(lstControl, IListDataSource).SetDataSource(returnTable, DISPLAY, VALUE)
                    ' Only the working table is disposed; returnTable is the new data source and
                    ' stays alive.
                    dataTable.Dispose()
                    businessObject.Dispose()

                End If

            End With

        End Sub

        ''' <summary>
        ''' Builds the list from an enumeration named in PopulationEnumName, using the control's
        ''' sort, omit and naming settings.
        ''' </summary>
        Private Shared Sub PopulateComboFromEnum(ByVal lstControl As IListControl)

            Dim enumType As Type = Nothing
            Dim valueDataType As Type

            With lstControl

                ' A blank name throws TypeLoadException, while a name that resolves to Nothing
                ' leaves the list unchanged.
                If .PopulationEnumName.Trim.Length <> 0 Then

                    'Get the enumeration type to populate from
                    enumType = Common.GetTypeFromReferencedAssemblies(.PopulationEnumName)

                    If enumType IsNot Nothing Then

                        ' Same mapping from ValueMemberDataType to a column type as in
                        ' business-object population.
                        Select Case lstControl.ValueMemberDataType

                            Case ListValueMemberDataType.Int32

                                valueDataType = GetType(Int32)

                            Case ListValueMemberDataType.Int64

                                valueDataType = GetType(Int64)

                            Case ListValueMemberDataType.String

                                valueDataType = GetType(String)

                            Case Else

                                valueDataType = GetType(Object)

                        End Select

                        'Populate the list control from the enumeration
                        If .TopMostItem.IsEmpty() Then

                            ' With no top-most item, the overload without a leading row is used,
                            ' and the list itself is the IListDataSource target.
                            Common.BuildDataTableFromEnum(enumType,
                                                          .SortDirection,
                                                          CType(lstControl, IListDataSource),
                                                          .EnumItemsToOmit,
                                                          .EnumSeparatePascalCase,
                                                          .EnumTreatNumberAsCap,
                                                          .EnumSeparateOccurences,
                                                          valueDataType)

                        Else

                            ' This overload also receives the top-most description and value.
                            Common.BuildDataTableFromEnum(enumType,
                                                          .SortDirection,
                                                          .TopMostItem.TopMostDescription,
                                                          .TopMostItem.TopMostValue,
                                                          CType(lstControl, IListDataSource),
                                                          .EnumItemsToOmit,
                                                          .EnumSeparatePascalCase,
                                                          .EnumTreatNumberAsCap,
                                                          .EnumSeparateOccurences,
                                                          valueDataType)

                        End If

                    End If

                Else

                    Throw New System.TypeLoadException("The type '" & .PopulationEnumName & "' could not be found in any assemblies referenced by the entry assembly.")

                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
