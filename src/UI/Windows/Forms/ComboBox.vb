' Extends the Windows Forms combo box so it can be bound to a business object, filled by a shared
' population routine, and drawn in several columns. Population runs through Requery, which passes
' any parameters to ListControl.PopulateCombo outside design mode, and
' IListDataSource.SetDataSource swaps the data source and both members inside one
' BeginUpdate/EndUpdate pair. At runtime, setting ParentContainer registers the control for
' form-load initialization, and InitializeObject then populates the list and sets the loaded flag
' that BindingEditable checks before it changes style and colour. When UseMultiColumns turns on
' owner drawing, the DrawItem handler splits each row's drop-down text on the separator characters
' and paints the pieces into the widths given by Columns.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI

Namespace UI.Windows.Forms
<ToolboxBitmap(GetType(System.Windows.Forms.ComboBox)), _
DefaultEvent("ListPopulating")> _
Partial Public Class ComboBox
    Inherits System.Windows.Forms.ComboBox
    Implements IBusinessBindable, IListControl, IInitializeBusinessObject, IPopulateOnFormLoad


#Region " Event Overrides "

    ''' <summary>
    ''' Raised only through RaiseListPopulatingEvent, so framework code that holds the control as an
    ''' IListControl can fire it without access to the event field.
    ''' </summary>
    Public Event ListPopulating As IListControl.ListPopulatingEventHandler Implements IListControl.ListPopulating

    ''' <summary>
    ''' Friend so code in the same assembly can raise ListPopulating directly on the concrete type.
    ''' </summary>
    Friend Sub RaiseListPopulatingEvent(ByVal e As ListPopulatingEventArgs)
        RaiseEvent ListPopulating(e)
    End Sub

    ''' <summary>
    ''' Explicit interface implementation that forwards to the Friend method, so both routes raise
    ''' the same event.
    ''' </summary>
    Private Sub IListControl_RaiseListPopulatingEvent(ByVal e As ListPopulatingEventArgs) Implements IListControl.RaiseListPopulatingEvent
        Me.RaiseListPopulatingEvent(e)
    End Sub

    ''' <summary>
    ''' Hidden from designer serialization so a design-time data source is never written into the
    ''' form's code; at runtime it reads and writes the base DataSource unchanged.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads Property DataSource() As Object
        Get
            Return MyBase.DataSource
        End Get
        Set(ByVal value As Object)
            MyBase.DataSource = value
        End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Framework Members "

    Private _AutoSelectFirstItemOnValidateForNoSelection As Boolean = False
    Private _BusinessObject As BusinessLayer
    Private _BindingField As String = ""
    Private _BindingFormat As String = ""
    ''' <summary>
    ''' Defaults to SelectedValue, so binding targets the selected value rather than the text unless
    ''' changed.
    ''' </summary>
    Private _BindingProperty As String = "SelectedValue"
    Private _IgnoreManageUIReadOnlyState As Boolean = False
    ''' <summary>
    ''' OnPropertyChanged is the default that ShouldSerializeDataSourceUpdateMode and
    ''' ResetDataSourceUpdateMode compare against.
    ''' </summary>
    Private _BindingUpdateMode As System.Windows.Forms.DataSourceUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    Private _PopulationEnumName As String = ""
    ''' <summary>
    ''' Read by the UseMultiColumns setter to pick the draw mode and by the draw routines to choose
    ''' between the fixed display and dropdown columns and the DisplayMember and DropDownMember
    ''' properties.
    ''' </summary>
    Private _PopulationType As ListPopulationType = ListPopulationType.Unknown
    Private _PopulationDataSourceSettings As ListPopulationSettings = Nothing
    Private _Binding As Binding()
    Private _SortDirection As SortOrder = SortOrder.Ascending
    ''' <summary>
    ''' Gates SortDirection: the DataView sort is applied only while this is True.
    ''' </summary>
    Private _Sorted As Boolean = True
    ''' <summary>
    ''' Starts with empty text and value; ShouldSerializeTopMostItem uses IsEmpty on it to decide
    ''' whether the designer writes it out.
    ''' </summary>
    Private _TopMostItem As New TopMostListItem("", "")
    Private _BusinessObjectEvaluated As Boolean = False
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so ShouldSerializeEnumItemsToOmit can read
    ''' Length directly.
    ''' </summary>
    Private _EnumItemsToOmit() As String = New String() {}
    Private _EnumSeparatePascalCase As Boolean = False
    ''' <summary>
    ''' Together with _OrgStyle, holds the colour and style that BindingEditable restores when the
    ''' control is enabled again.
    ''' </summary>
    Private _OrgBackColor As Color
    Private _OrgStyle As ComboBoxStyle
    ''' <summary>
    ''' Set only by InitializeObject; until then BindingEditable records the original style and
    ''' colour instead of changing them.
    ''' </summary>
    Private _Loaded As Boolean = False
    Private _EnumTreatNumberAsCap As Boolean = False
    Private _EnumSeparateOccurences As Integer = 0

    Private _UseMultiColumns As Boolean = False
    Private _DropDownMember As String = ""
    ''' <summary>
    ''' One entry per drop-down column; a row piece whose index is beyond this collection's count is
    ''' not drawn.
    ''' </summary>
    Private _Columns As New MultiColumnItemCollection()
    ''' <summary>
    ''' Used by DrawDropDownMultiColumn to split each row's drop-down text into column pieces.
    ''' </summary>
    Private _ColumnSeparator As String = "|"
    Private _PreventDropDown As Boolean = False
    Private _ValueMemeberDataType As ListValueMemberDataType = ListValueMemberDataType.UseValueMember
    Private _ParentContainer As IContainerControl
    ''' <summary>
    ''' Default of 25, exposed through IInitOnFormLoad.InitializationPriority.
    ''' </summary>
    Private _InitializationPriority As Integer = 25
    ''' <summary>
    ''' Yes is the default, so InitializeObject requeries on form load unless this is changed.
    ''' </summary>
    Private _PopulateOnLoad As PopulateOnLoadOptions = PopulateOnLoadOptions.Yes

#End Region

#Region " IListControl Members "

    <Category("StrataFrame: Framework"), _
    Description("When True, the control will automatically select the first list item (if one exists) on the validate if no value is selected."), _
    DefaultValue(False)> _
    Public Property AutoSelectFirstItemOnValidateForNoSelection() As Boolean
        Get
            Return _AutoSelectFirstItemOnValidateForNoSelection
        End Get
        Set(ByVal value As Boolean)
            _AutoSelectFirstItemOnValidateForNoSelection = value
        End Set
    End Property

    ' Column Separator Property for MultiColumn
    <Category("StrataFrame: Multi-Column"), _
    Description("The character or characters that will be used to distinguish " & _
                "between each column.  This property is only used if the " & _
                "UseMultiColumns property is set to True."), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), _
    DefaultValue("|")> _
    Public Property ColumnSeparator() As String
        Get
            Return _ColumnSeparator
        End Get
        Set(ByVal Value As String)
            ' Every character of the string acts as a separator on its own because the text is
            ' split on the character array, so "|;" splits "A|B;C" into three pieces and "||"
            ' splits "A||B" into "A", "" and "B".
            _ColumnSeparator = Value
        End Set
    End Property

    ' Drop Down Text Property for MultiColumn
    <Category("StrataFrame: Multi-Column"), _
    Description("This property is ONLY used when populating manually using " & _
                "a DataSource.  " & _
                "The DropDownMember is only used when the " & _
                "UseMultiColumns property is set to True.  Like the ValueMember " & _
                "and DisplayMember properties, this property extends the combo " & _
                "functionality by allowing a specific column within the  DataSource " & _
                "to be used for each of the drop-down items rather than the standad " & _
                "DisplayMemeber. This allows the combo to display one value when " & _
                "closed and another for the drop-down appearance for each row.  Enter " & _
                "the field name within the data source that will represent the drop-" & _
                "down item display text."), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), _
    DefaultValue("")> _
    Public Property DropDownMember() As String
        Get
            Return _DropDownMember
        End Get
        Set(ByVal Value As String)
            _DropDownMember = Value
        End Set
    End Property

    ' Columns Collection Property for MultiColumn
    <Category("StrataFrame: Multi-Column"), _
    Description("The columns and settings associated with each column " & _
                "when rendering multiple columns within the drop-down window."), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property Columns() As MultiColumnItemCollection
        Get
            ' The designer serializes this collection's contents rather than the reference, so the
            ' instance created with the field is the one usually filled.
            Return _Columns
        End Get
        Set(ByVal Value As MultiColumnItemCollection)
            _Columns = Value
        End Set
    End Property

    ' Multi-Column Property
    <Category("StrataFrame: Multi-Column"), _
    Description("Indicates that the drop down will use multiple columns."), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), _
    DefaultValue(False)> _
    Public Property UseMultiColumns() As Boolean
        Get
            Return _UseMultiColumns
        End Get
        Set(ByVal Value As Boolean)
            _UseMultiColumns = Value
            ' The draw mode is chosen from the population type current at the moment this is set,
            ' so PopulationType must already hold its final value; changing PopulationType later
            ' does not recompute the draw mode. Owner drawing is turned on only for Unknown and
            ' UseDisplayAndDropDown; every other type gets Normal drawing, which leaves the
            ' multi-column painter unused.
            If Not Me.DesignMode AndAlso _UseMultiColumns = True Then
                Select Case _PopulationType
                    Case ListPopulationType.Unknown, ListPopulationType.UseDisplayAndDropDown
                        MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
                    Case ListPopulationType.Enumeration
                        MyBase.DrawMode = System.Windows.Forms.DrawMode.Normal
                    Case Else
                        MyBase.DrawMode = System.Windows.Forms.DrawMode.Normal
                End Select
            End If
        End Set
    End Property

    Public Property EnumSeparateOccurences() As Integer Implements IListControl.EnumSeparateOccurences
        Get
            Return _EnumSeparateOccurences
        End Get
        Set(ByVal Value As Integer)
            _EnumSeparateOccurences = Value
        End Set
    End Property

    Public Property EnumTreatNumberAsCap() As Boolean Implements IListControl.EnumTreatNumberAsCap
        Get
            Return _EnumTreatNumberAsCap
        End Get
        Set(ByVal Value As Boolean)
            _EnumTreatNumberAsCap = Value
        End Set
    End Property

    ' Added to remove ambiguity
    <Category("StrataFrame: Framework"), _
    Description("Determines how the data source will be updated from the interaction with the control.")> _
    Public Property DataSourceUpdateMode() As System.Windows.Forms.DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
        Get
            Return _BindingUpdateMode
        End Get
        Set(ByVal Value As System.Windows.Forms.DataSourceUpdateMode)
            ' ShouldSerializeDataSourceUpdateMode and ResetDataSourceUpdateMode use the
            ' interface's binding-update-mode names because this property implements
            ' IBusinessBindable.BindingUpdateMode under a different name.
            _BindingUpdateMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Names listed here are left out when the list is populated from an enumeration; an empty
    ''' array means nothing is omitted.
    ''' </summary>
    Public Property EnumItemsToOmit() As String() Implements IListControl.EnumItemsToOmit
        Get
            Return _EnumItemsToOmit
        End Get
        Set(ByVal Value As String())
            _EnumItemsToOmit = Value
        End Set
    End Property

    Public Property EnumSeparatePascalCase() As Boolean Implements IListControl.EnumSeparatePascalCase
        Get
            Return _EnumSeparatePascalCase
        End Get
        Set(ByVal Value As Boolean)
            _EnumSeparatePascalCase = Value
        End Set
    End Property

    ''' <summary>
    ''' Shown above the other list items when not empty; ResetTopMostItem replaces it with a fresh
    ''' empty item.
    ''' </summary>
    Public Property TopMostItem() As TopMostListItem Implements IListControl.TopMostItem
        Get
            Return _TopMostItem
        End Get
        Set(ByVal Value As TopMostListItem)
            _TopMostItem = Value
        End Set
    End Property

    Public Property SortDirection() As SortOrder Implements IListControl.SortDirection
        Get
            Return _SortDirection
        End Get
        Set(ByVal Value As SortOrder)
            _SortDirection = Value
            ' Now apply the sort type.  This new code also sets the direction of the currently assigned DataSource.  If the DataSource
            ' has not been assigned, the DataSource can handle the sort within the populate method
            If Not Me.DesignMode AndAlso _Sorted AndAlso TryCast(DataSource, DataView) IsNot Nothing Then
                ' The DataView's sort string is rebuilt from DisplayMember, so with DisplayMember
                ' "Name" Ascending gives "Name", Descending gives "Name DESC" and None clears the
                ' sort. Nothing happens at design time, while Sorted is False, or when the data
                ' source is not a DataView; the stored direction is then left for population to
                ' apply.
                Select Case value
                    Case SortOrder.Ascending
                        CType(Me.DataSource, DataView).Sort = Me.DisplayMember
                    Case SortOrder.Descending
                        CType(Me.DataSource, DataView).Sort = Me.DisplayMember & " DESC"
                    Case SortOrder.None
                        CType(Me.DataSource, DataView).Sort = ""
                End Select
            End If
        End Set
    End Property

    '*** This is a replacement for the base command.
    Public Overloads Property Sorted() As Boolean Implements IListControl.Sorted
        Get
            Return _Sorted
        End Get
        Set(ByVal Value As Boolean)
            ' Keeps the base ComboBox sort flag and the framework field in step; only the field is
            ' read by SortDirection.
            MyBase.Sorted = Value
            _Sorted = Value
        End Set
    End Property

    Public Property PopulationDataSourceSettings() As ListPopulationSettings Implements IListControl.PopulationDataSourceSettings
        Get
            Return _PopulationDataSourceSettings
        End Get
        Set(ByVal Value As ListPopulationSettings)
            _PopulationDataSourceSettings = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting this does not redraw or repopulate; it is read when UseMultiColumns is set and when
    ''' items are drawn.
    ''' </summary>
    Public Property PopulationType() As ListPopulationType Implements IListControl.PopulationType
        Get
            Return _PopulationType
        End Get
        Set(ByVal Value As ListPopulationType)
            _PopulationType = Value
        End Set
    End Property

    Public Property ValueMemberDataType() As ListValueMemberDataType Implements IListControl.ValueMemberDataType
        Get
            Return _ValueMemeberDataType
        End Get
        Set(ByVal Value As ListValueMemberDataType)
            _ValueMemeberDataType = Value
        End Set
    End Property

    Public Property PopulationEnumName() As String Implements IListControl.PopulationEnumName
        Get
            Return _PopulationEnumName
        End Get
        Set(ByVal Value As String)
            _PopulationEnumName = Value
        End Set
    End Property

    Public Property BindingField() As String Implements IBusinessBindable.BindingField
        Get
            Return _BindingField
        End Get
        Set(ByVal Value As String)
            _BindingField = Value
        End Set
    End Property

    Public Property BusinessObject() As BusinessLayerBase Implements IBusinessBindable.BusinessObject
        Get
            ' The default business object is looked up only once: the flag is set before the
            ' lookup, so a failing lookup is not retried and the getter still returns whatever the
            ' field holds. Setting BusinessObjectEvaluated back to False lets the next read try
            ' again.
            If Not _BusinessObjectEvaluated Then
                _BusinessObjectEvaluated = True
                Try
                    ' The designer host comes from GetService and may be Nothing outside the
                    ' designer; any exception from the lookup is swallowed.
                    BusinessBasics.DefaultBusinessObjectToFormPrimary(Me.DesignMode, _BusinessObject, CType(Me.GetService(GetType(IDesignerHost)), System.ComponentModel.Design.IDesignerHost))
                Catch errs As Exception

                End Try
            End If
            Return _BusinessObject

        End Get
        Set(ByVal Value As BusinessLayerBase)
            ' The control is removed from the old object's bound-control list whenever the new
            ' value is a different object or Nothing.
            If Not _BusinessObject Is Nothing AndAlso Not _BusinessObject Is Value Then
                ' Assigning the same object again leaves its registration alone, while a different
                ' object or Nothing first detaches this control from the old one.
                _BusinessObject.RemoveFromListOfBoundControls(Me)
            End If
            If Not Me.DesignMode AndAlso Not Value Is Nothing Then
                ' Registration with the new object happens only at runtime, so designer
                ' assignments do not enter the bound-control list.
                Value.AddToListOfBoundControls(Me)
            End If
            ' The value must be a BusinessLayer or Nothing, since it is cast before being stored.
            _BusinessObject = CType(Value, BusinessLayer)
        End Set
    End Property

    ''' <summary>
    ''' Shared with the BusinessObject getter; True means the default-object lookup has already run.
    ''' </summary>
    Public Property BusinessObjectEvaluated() As Boolean Implements IInitializeBusinessObject.BusinessObjectEvaluated
        Get
            Return _BusinessObjectEvaluated
        End Get
        Set(ByVal Value As Boolean)
            _BusinessObjectEvaluated = Value
        End Set
    End Property

    ''' <summary>
    ''' Names the control property bound to BindingField; the default is SelectedValue.
    ''' </summary>
    Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
        Get
            Return _BindingProperty
        End Get
        Set(ByVal Value As String)
            _BindingProperty = Value
        End Set
    End Property

    <Category("StrataFrame: Framework"), _
    DefaultValue(False), _
    Description("If True, the control will ignore that auto manage editing state of the business object.  " & _
                "The control will not be automatically enabled/disabled by the business object.")> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean  Implements IBusinessBindable.IgnoreManageUIReadOnlyState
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
        Set(ByVal Value As String)
            _BindingFormat = Value
        End Set
    End Property

    <Category("StrataFrame: Framework"), _
    Description("When True, the combo box will not allow the drop down action to occur."), _
    DefaultValue(False)> _
    Public Property PreventDropDown() As Boolean
        Get
            Return _PreventDropDown
        End Get
        Set(ByVal value As Boolean)
            _PreventDropDown = value
        End Set
    End Property


    '*** Added to remove ambiguity
    ' Note that this property is no longer used directly.   It now simply returns the Enabled value.
    Public Property BindingEditable() As Boolean Implements IBusinessBindable.BindingEditable
        Get
            ' The editable state is simply the Enabled state; no separate field is kept.
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Work is done only on an actual change, so the original style and colour are captured
            ' once per disable and not overwritten by a repeated False.
            If value <> Me.Enabled Then
                ' If the form is loading, then don't controll the combo since none of the code has yet been setup
                If _Loaded AndAlso _BindingField.Length > 0 Then
                    ' Add the text. if the style is drop-down... this will force the text display to be the current text
                    If value = False AndAlso Me.DropDownStyle = ComboBoxStyle.DropDown Then
                        ' In DropDown style the typed text may not be an item, and switching to
                        ' DropDownList would then blank it; adding the text as an item and
                        ' selecting it keeps it visible. When the items cannot be changed, for
                        ' example while a DataSource is set, the exception is swallowed and the
                        ' text is not kept.
                        If Not MyBase.Items.Contains(Me.Text) Then
                            Try
                                MyBase.Items.Add(Me.Text)
                                Me.SelectedIndex = MyBase.Items.IndexOf(Me.Text)
                            Catch errs As Exception

                            End Try
                        End If
                    End If
                    ' Disabling saves the current style and colour, paints a light background and
                    ' locks the style to DropDownList; enabling puts the saved values back.
                    If value = False Then
                        _OrgStyle = Me.DropDownStyle
                        _OrgBackColor = Me.BackColor
                        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
                        Me.DropDownStyle = ComboBoxStyle.DropDownList
                    Else
                        Me.BackColor = _OrgBackColor
                        Me.DropDownStyle = _OrgStyle
                    End If
                Else
                    'Save the initial color and style
                    _OrgStyle = Me.DropDownStyle
                    _OrgBackColor = Me.BackColor
                End If

                ' Enabled is always updated once the value differs, whether or not the style work
                ' above ran.
                Me.Enabled = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Designer convention: the ShouldSerialize and Reset pairs in this region tell the designer
    ''' when a property differs from its default and how to restore it, and each default here
    ''' matches its field's initial value.
    ''' </summary>
    Private Function ShouldSerializeDataSourceUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
        Return (Not Me._BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged)
    End Function

    Private Sub ResetDataSourceUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
        Me._BindingUpdateMode = System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged
    End Sub

    ''' <summary>
    ''' An empty omit list counts as the default and is not written by the designer.
    ''' </summary>
    Private Function ShouldSerializeEnumItemsToOmit() As Boolean Implements IListControl.ShouldSerializeEnumItemsToOmit
        Return _EnumItemsToOmit.Length > 0
    End Function

    Private Sub ResetEnumItemsToOmit() Implements IListControl.ResetEnumItemsToOmit
        _EnumItemsToOmit = New String() {}
    End Sub

    Private Function ShouldSerializeTopMostItem() As Boolean Implements IListControl.ShouldSerializeTopMostItem
        Return Not _TopMostItem.IsEmpty()
    End Function

    Private Sub ResetTopMostItem() Implements IListControl.ResetTopMostItem
        _TopMostItem = New TopMostListItem("", "")
    End Sub

    Private Function ShouldSerializeSortDirection() As Boolean Implements IListControl.ShouldSerializeSortDirection
        Return _SortDirection <> SortOrder.Ascending
    End Function

    Private Sub ResetSortDirection() Implements IListControl.ResetSortDirection
        _SortDirection = SortOrder.Ascending
    End Sub

    Private Function ShouldSerializePopulationType() As Boolean Implements IListControl.ShouldSerializePopulationType
        Return _PopulationType <> ListPopulationType.Unknown
    End Function

    Private Sub ResetPopulationType() Implements IListControl.ResetPopulationType
        _PopulationType = ListPopulationType.Unknown
    End Sub

    ''' <summary>
    ''' Nothing is the default, so settings are serialized only when an object has been assigned.
    ''' </summary>
    Private Function ShouldSerializePopulationDataSourceSettings() As Boolean
        Return Not _PopulationDataSourceSettings Is Nothing
    End Function

    Private Sub ResetPopulationDataSourceSettings()
        _PopulationDataSourceSettings = Nothing
    End Sub


    ''' <summary>
    ''' DrawItem is raised only in owner-draw modes, and items are painted here only while
    ''' UseMultiColumns is True.
    ''' </summary>
    Private Sub ComboBox_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles Me.DrawItem
        If _UseMultiColumns = True Then
            Me.DrawDropDownItem(e)
        End If
    End Sub

    ' Added a method to implicitly call the populate combo
    Public Sub Requery()
        ' Public entry points for repopulating; the overload without arguments passes an empty
        ' parameter array.
        PopulateList()
    End Sub

    ' Added a method to implicitly call the populate combo
    Public Sub Requery(ByVal ParamArray Parameters() As Object)
        PopulateList(Parameters)
    End Sub

    '*** This overload is needed to allow the ComboBox and its associated designer, interfaces etc. to properly act as a 
    '*** parent combo when implementing intersection where another combo makes up the list that drives the parent combo.
    Private Sub PopulateList(ByVal ParamArray Parameters() As Object) Implements IListControl.PopulateList
        ' No population happens in the designer, so design-time views stay empty.
        If Me.DesignMode Then Exit Sub
        ' All population logic is delegated to ListControl.PopulateCombo with this control and the
        ' caller's parameters.
        ListControl.PopulateCombo(Me, Parameters)
    End Sub

#End Region


#Region " Validate Override "

    ''' <summary>
    ''' The base handlers run first, so the automatic selection happens only when none of them
    ''' cancelled validation.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidating(e)
        If _AutoSelectFirstItemOnValidateForNoSelection AndAlso Not e.Cancel Then
            ' With no selection and at least one item, the first item is chosen; for example
            ' SelectedIndex -1 with three items becomes 0, while an empty list stays at -1.
            If Me.SelectedIndex < 0 AndAlso Me.Items.Count > 0 Then Me.SelectedIndex = 0
        End If
    End Sub

#End Region

#Region " WndProc Overrides "

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' While PreventDropDown is True, messages 513 and 515 are returned without calling the
        ' base procedure, so the base combo box never handles them; every other message is passed
        ' through.
        If _PreventDropDown AndAlso (m.Msg = 513 OrElse m.Msg = 515) Then
            Exit Sub
        Else
            MyBase.WndProc(m)
        End If

    End Sub

#End Region


#Region " IInitOnFormLoad Implementation "

    ' PopulateOnFormLoad
    Private Function ShouldSerializePopulateOnLoad() As Boolean
        ' PopulateOnLoad is serialized only when it differs from Yes.
        Return Not (_PopulateOnLoad = PopulateOnLoadOptions.Yes)
    End Function

    Private Sub ResetPopulateOnLoad()
        _PopulateOnLoad = PopulateOnLoadOptions.Yes
    End Sub

    ''' <summary>
    ''' Read by InitializeObject; any value other than Yes skips the automatic requery on form load.
    ''' </summary>
    <System.ComponentModel.Category("StrataFrame: Item Population"), _
    System.ComponentModel.Description( _
      "Determines how the population of the list will be handled during the form initialization." _
    )> Public Overloads Property PopulateOnLoad() As PopulateOnLoadOptions Implements IPopulateOnFormLoad.PopulateOnLoad
        Get
            Return _PopulateOnLoad
        End Get
        Set(ByVal value As PopulateOnLoadOptions)
            _PopulateOnLoad = value
        End Set
    End Property

    ' ParentContainer
    Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
        Get
            Try
                ' The container is resolved only in the designer and only while none is set; at
                ' runtime the getter returns the assigned value.
                If _ParentContainer Is Nothing AndAlso Me.DesignMode Then
                    Dim Host As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
                    If Host IsNot Nothing Then
                        ' The root component qualifies only if IContainerControl appears among the
                        ' interfaces of its type. A root that lacks it and is not this control
                        ' shows a warning and leaves the container empty; exceptions during the
                        ' check are swallowed.
                        If Array.IndexOf(Host.RootComponent.GetType().GetInterfaces(), GetType(IContainerControl)) <= -1 AndAlso Host.RootComponent IsNot Me Then
                            MsgBox("The object that the business object has been dropped on must implement " _
                                 & vbNewLine & "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.", _
                                   MsgBoxStyle.Exclamation, "Invalid StrataFrame Container")
                            _ParentContainer = Nothing
                        ElseIf Host.RootComponent Is Me Then
                            _ParentContainer = Nothing
                        Else
                            ' Any other root is taken as the container, so a control dropped on a
                            ' valid form is linked to that form in the designer.
                            _ParentContainer = CType(Host.RootComponent, IContainerControl)
                        End If
                    End If
                End If
            Catch errs As Exception

            End Try
            Return _ParentContainer
        End Get
        Set(ByVal Value As IContainerControl)
            ' At runtime a non-null container receives this control through AddObjectToInitOnLoad;
            ' in the designer only the field is stored.
            If Not Me.DesignMode AndAlso Not Value Is Nothing Then
                Value.AddObjectToInitOnLoad(Me)
            End If
            _ParentContainer = Value
        End Set
    End Property

    ' Initialization Priority (IInitOnFormLoad.InitializationPriority)
    Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
        Get
            ' Exposed through IInitOnFormLoad.InitializationPriority; the default is 25.
            Return _InitializationPriority
        End Get
        Set(ByVal Value As Integer)
            _InitializationPriority = Value
        End Set
    End Property

    'Parent Form Loading Event
    Public Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading

    ''' <summary>
    ''' Raised through the IInitOnFormLoad interface method rather than directly by this class.
    ''' </summary>
    Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
        RaiseEvent ParentFormLoading()
    End Sub

#End Region

#Region " Init On Form Load Methods "

    'Init Object
    Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
        'Initialize the populate list
        If _PopulateOnLoad = PopulateOnLoadOptions.Yes AndAlso Me.Name.Trim.Length > 0 Then
            ' A control whose name is empty or blank is never populated here, even when
            ' PopulateOnLoad is Yes.
            Me.Requery()
        End If
        ' Set whether or not population ran, so BindingEditable changes style and colour only
        ' after the form has initialized this control.
        _Loaded = True

    End Sub

#End Region


#Region " Control Source Update Property Implementation "

    ''' <summary>
    ''' OnPropertyChanged is the default that ShouldSerializeControlSourceUpdateMode and
    ''' ResetControlSourceUpdateMode test against.
    ''' </summary>
    Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged

    Public Property ControlSourceUpdateMode() As ControlUpdateMode Implements IBusinessBindable.ControlSourceUpdateMode
        Get
            Return _ControlSourceUpdateMode
        End Get
        Set(ByVal Value As ControlUpdateMode)
            _ControlSourceUpdateMode = Value
        End Set
    End Property

    Private Sub ResetControlSourceUpdateMode()
        Me._ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
    End Sub

    Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
        Return Me._ControlSourceUpdateMode <> ControlUpdateMode.OnPropertyChanged
    End Function

#End Region

#Region " Draw Mode Methods "

    ''' <summary>
    ''' Chooses the painter: with no DataSource items are drawn as plain strings; otherwise the edit
    ''' area uses the closed-state painter and list rows use the multi-column painter.
    ''' </summary>
    Private Sub DrawDropDownItem(ByVal e As DrawItemEventArgs)

        ' For Text
        If Me.DataSource Is Nothing Then
            Me.DrawDropDownNormal(e)

        Else
            ' Closed State
            If (CType(e.State, Integer) And DrawItemState.ComboBoxEdit) <> 0 Then
                ' The ComboBoxEdit flag marks the item being painted in the closed edit box rather
                ' than in the open list.
                Me.DrawDropDownClosed(e)

            Else
                ' DropDown State
                Me.DrawDropDownMultiColumn(e)

            End If

        End If

    End Sub

    ' DrawDropDownClosed Method
    Private Sub DrawDropDownClosed(ByVal e As DrawItemEventArgs)

        ' Only Draw on Valid Selections
        If e.Index >= 0 Then

            ' Create items
            Dim Text As String
            ' These brushes are created for every drawn item and disposed after drawing.
            Dim BrushBackgroundColor As New SolidBrush(e.BackColor)
            ' Negative indexes, such as the edit area with nothing selected, draw nothing.
            Dim BrushForegroundColor As New SolidBrush(e.ForeColor)

            ' Conditional Populating
            If _PopulationType = ListPopulationType.UseDisplayAndDropDown Then
                ' Create the items
                Text = CType(CType(Me.DataSource, DataTable).Rows(e.Index).Item("display"), String)
            Else
                ' For UseDisplayAndDropDown the text comes from the "display" column of the
                ' DataTable row at the item's index; the data source must then be a DataTable.
                Try
                    ' Otherwise the DisplayMember property of the item is read through
                    ' TypeDescriptor; a missing member or null value raises an exception that is
                    ' caught here.
                    Text = TypeDescriptor.GetProperties(Me.Items(e.Index))(Me.DisplayMember).GetValue(Me.Items(e.Index)).ToString()
                Catch
                    ' Fallback text drawn when the display member cannot be read, so painting
                    ' continues.
                    Text = "<display error>"
                End Try
            End If

            ' Populate
            e.Graphics.FillRectangle(BrushBackgroundColor, e.Bounds)
            e.Graphics.DrawString(Text, e.Font, BrushForegroundColor, e.Bounds)
            BrushBackgroundColor.Dispose()
            BrushForegroundColor.Dispose()

        End If

    End Sub

    ' DrawDropDownMultiColumn(ByVal e As System.Windows.Forms.DrawItemEventArgs) Method
    Private Sub DrawDropDownMultiColumn(ByVal e As DrawItemEventArgs)

        ' Only Draw on Valid Selections
        If e.Index >= 0 Then

            ' Create Background Brushes
            Dim Text As String
            ' Each row's drop-down text becomes one string per column, painted left to right with
            ' a running left edge.
            Dim RowItems() As String
            Dim Bounds As System.Drawing.Rectangle
            Dim Column As MultiColumnItem
            Dim ColumnCounter As Integer, LeftBound As Integer
            Dim BrushBackgroundColor As New SolidBrush(e.BackColor)
            Dim BrushForegroundColor As New SolidBrush(e.ForeColor)
            Dim PenSeparatorColor As New Pen(Color.FromArgb(80, e.ForeColor))

            ' Create the items
            Dim DropDownMemberValue As Object
            ' For UseDisplayAndDropDown the text comes from the "dropdown" column of the DataTable
            ' row; otherwise DropDownMember is read from the item through TypeDescriptor.
            If _PopulationType = ListPopulationType.UseDisplayAndDropDown Then
                ' Create the items
                DropDownMemberValue = CType(Me.DataSource, DataTable).Rows(e.Index).Item("dropdown")
            Else
                DropDownMemberValue = TypeDescriptor.GetProperties(Me.Items(e.Index))(_DropDownMember).GetValue(Me.Items(e.Index))
            End If

            ' Adjust for when the value is DBNull
            If DropDownMemberValue Is Nothing OrElse DropDownMemberValue Is DBNull.Value Then
                ' Nothing and DBNull both become empty text, which splits into one empty piece.
                Text = String.Empty
            Else
                Text = DropDownMemberValue.ToString()
            End If

            ' Split into separate fields
            RowItems = Text.Split(_ColumnSeparator.ToCharArray())

            ' Starts at the item's left edge and advances by each drawn column's Width.
            LeftBound = e.Bounds.Left()

            ' Populate Each Item
            For ColumnCounter = 0 To RowItems.Length - 1
                ' Pieces beyond the number of configured columns are skipped, and columns beyond
                ' the number of pieces are not drawn.
                If ColumnCounter < _Columns.Count Then

                    ' Get column
                    Column = _Columns.Item(ColumnCounter)

                    ' Get Bounds
                    If ColumnCounter >= RowItems.Length - 1 Then
                        ' The last piece fills the rest of the row. For example, with
                        ' e.Bounds.Left 0, width 300 and column widths 50, 80 and 100, "A|B|C"
                        ' draws A at 0 with width 50, B at 50 with width 80, and C at 130 with
                        ' width 300 minus 130, which is 170.
                        Bounds = New Rectangle(LeftBound, e.Bounds.Top(), e.Bounds.Width() - LeftBound, e.Bounds.Height())
                    Else
                        ' Earlier pieces use their column's configured Width, whatever the text
                        ' length; longer text is trimmed with an ellipsis.
                        Bounds = New Rectangle(LeftBound, e.Bounds.Top(), Column.Width, e.Bounds.Height())
                    End If

                    ' Populate Background
                    e.Graphics.FillRectangle(BrushBackgroundColor, Bounds)

                    ' Set Alignment Styles
                    Dim TextStyles As New StringFormat()
                    ' Horizontal alignment comes from the column; text is always vertically
                    ' centred.
                    TextStyles.Alignment = Column.Alignment
                    TextStyles.LineAlignment = StringAlignment.Center
                    TextStyles.Trimming = StringTrimming.EllipsisCharacter

                    ' Populate Text
                    e.Graphics.DrawString(RowItems(ColumnCounter), e.Font, BrushForegroundColor, Bounds, TextStyles)
                    TextStyles.Dispose()

                    ' Draw Separator Unless Last One
                    If ColumnCounter < RowItems.Length - 1 AndAlso Column.ShowSeparator Then
                        ' A faint line is drawn one pixel inside the right edge of each piece
                        ' except the last, and only when the column's ShowSeparator is set.
                        e.Graphics.DrawLine(PenSeparatorColor, Bounds.Right() - 1, e.Bounds.Top(), Bounds.Right() - 1, e.Bounds.Bottom())
                    End If

                    ' Update Left Bound
                    LeftBound += Column.Width

                End If

            Next ColumnCounter

            ' Dispose of Brush
            BrushBackgroundColor.Dispose()
            BrushForegroundColor.Dispose()
            PenSeparatorColor.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Used when no DataSource is set; each item is cast to String, so every item must be a string.
    ''' </summary>
    Private Sub DrawDropDownNormal(ByVal e As DrawItemEventArgs)

        If e.Index >= 0 Then
            Dim BrushBackgroundColor As New SolidBrush(e.BackColor)
            Dim BrushForegroundColor As New SolidBrush(e.ForeColor)
            e.Graphics.FillRectangle(BrushBackgroundColor, e.Bounds)
            ' Drawn from the top-left corner of the item without a StringFormat, so no alignment
            ' or trimming is applied.
            e.Graphics.DrawString(CType(Me.Items(e.Index), String), e.Font, BrushForegroundColor, e.Bounds.Left(), e.Bounds.Top())
            BrushBackgroundColor.Dispose()
            BrushForegroundColor.Dispose()
        End If

    End Sub

#End Region

#Region " New DataSource Routine to Remove AutoSearch Exception "

    ' SetDataSource(ByVal DataSource As System.Object, ByVal DisplayMember As String, ByVal ValueMember As String)
    Private Sub IListDataSource_SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String) Implements IListDataSource.SetDataSource

        ' Add for Item Management
        Me.BeginUpdate()

        ' This is wrapped in a Try..Catch block to capture "IndexOutOfRangeException" exception whenever
        ' we set the SelectedIndex to -1 and the combo has not been populated.
        Try
            ' Clearing the data source first detaches the old list; exceptions while clearing are
            ' ignored so the new source is still assigned in the Finally block.
            Me.DataSource = Nothing
            Me.DisplayMember = String.Empty
            Me.ValueMember = String.Empty
        Catch errs As Exception

        Finally
            ' Assigned new datasource
            Me.DisplayMember = DisplayMember
            ' The members are set before the data source so the new list is bound with them, and
            ' set again afterwards so the control ends with the requested members.
            Me.ValueMember = ValueMember
            ' Assigning the data source fills the items from the new list.
            Me.DataSource = DataSource
            Me.DisplayMember = DisplayMember
            Me.ValueMember = ValueMember
            ' Inside Finally, so the update batch started by BeginUpdate is closed even when
            ' clearing the old source threw.
            Me.EndUpdate()
        End Try

    End Sub

#End Region


End Class
End Namespace
