' A Windows Forms checked list box that binds to a business object and fills its items from a
' configured source. The binding, sorting and population settings live in private fields behind
' interface properties, and the ShouldSerialize and Reset pairs keep the designer from writing out
' default values. Requery and the form-load InitializeObject both go through
' IListControl_PopulateList, which passes the control to ListControl.PopulateCombo only at run
' time. Assigning BusinessObject or ParentContainer at run time registers the control with that
' object, and SetDataSource swaps the bound list in a single redraw-suppressed pass.
Imports VelmeNex.StrataFrame.Business
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace UI.Windows.Forms
    <DefaultEvent("ListPopulating"), ToolboxBitmap(GetType(System.Windows.Forms.CheckedListBox))> _
    Partial Public Class CheckedListBox
        Inherits System.Windows.Forms.CheckedListBox
        Implements IBusinessBindable, IListControl, IPopulateOnFormLoad

#Region "  Properties  "

#Region "  Private Class Level Variables  "

        ''' <summary>
        ''' Raised only through RaiseListPopulatingEvent. Because that method is Friend, other code
        ''' in the same assembly can fire the event for this control.
        ''' </summary>
        Public Shadows Event ListPopulating As IListControl.ListPopulatingEventHandler Implements IListControl.ListPopulating
        Private _BusinessObject As BusinessLayer
        Private _BindingField As String = ""
        Private _BindingFormat As String = ""
        ''' <summary>
        ''' The default binding target is SelectedValue, so a BindingField bound without changing
        ''' BindingProperty goes to the selected item's value member.
        ''' </summary>
        Private _BindingProperty As String = "SelectedValue"
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        Private _PopulationEnumName As String = ""
        Private _PopulationType As ListPopulationType = ListPopulationType.None
        Private _PopulationDataSourceSettings As ListPopulationSettings = Nothing
        Private _Binding() As Binding
        Private _SortDirection As SortOrder = SortOrder.Ascending
        ''' <summary>
        ''' Kept alongside MyBase.Sorted so that the SortDirection setter can check it before it
        ''' rewrites a DataView's Sort string.
        ''' </summary>
        Private _Sorted As Boolean = True
        ''' <summary>
        ''' An empty top-most item is the default. ShouldSerializeTopMostItem checks IsEmpty against
        ''' this, so an unchanged item is not serialized.
        ''' </summary>
        Private _TopMostItem As New TopMostListItem("", "")
        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so the Length check in
        ''' ShouldSerializeEnumItemsToOmit does not fail on a new control.
        ''' </summary>
        Private _EnumItemsToOmit() As String = New String() {}
        Private _EnumSeparatePascalCase As Boolean = False

        ''' <summary>
        ''' OnPropertyChanged is the default for both the data source update mode and
        ''' ControlSourceUpdateMode, and their ShouldSerialize methods compare against it.
        ''' </summary>
        Private _BindingUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnPropertyChanged

        Private _EnumTreatNumberAsCap As Boolean = False
        Private _EnumSeparateOccurences As Integer = 0

        Private _ValueMemeberDataType As ListValueMemberDataType = ListValueMemberDataType.System_String

        Private _ParentContainer As IContainerControl
        ''' <summary>
        ''' The default priority of 25 is exposed unchanged through InitializationPriority.
        ''' </summary>
        Private _InitializationPriority As Integer = 25
        ''' <summary>
        ''' Populate is the default, so InitializeObject requeries on form load unless this is
        ''' changed.
        ''' </summary>
        Private _PopulateOnLoad As PopulateOnLoadOptions = PopulateOnLoadOptions.Populate

#End Region

#Region "   Public Properties  "

        Friend Sub RaiseListPopulatingEvent(e As ListPopulatingEventArgs) Implements IListControl.RaiseListPopulatingEvent
            RaiseEvent ListPopulating(e)
        End Sub

#Region "  IListControl Properties  "

        ''' <summary>
        ''' Designer support: returns False while the top-most item is still empty, so the default
        ''' is not written to the form's designer code.
        ''' </summary>
        Private Function ShouldSerializeTopMostItem() As Boolean Implements IListControl.ShouldSerializeTopMostItem
            Return Not _TopMostItem.IsEmpty
        End Function

        Private Sub ResetTopMostItem() Implements IListControl.ResetTopMostItem
            _TopMostItem = New TopMostListItem("", "")
        End Sub

        ''' <summary>
        ''' Ascending is treated as the default direction, both here and in ResetSortDirection.
        ''' </summary>
        Private Function ShouldSerializeSortDirection() As Boolean Implements IListControl.ShouldSerializeSortDirection
            Return (_SortDirection <> SortOrder.Ascending)
        End Function

        Private Sub ResetSortDirection() Implements IListControl.ResetSortDirection
            _SortDirection = SortOrder.Ascending
        End Sub

        Private Function ShouldSerializePopulationType() As Boolean Implements IListControl.ShouldSerializePopulationType
            Return (_PopulationType <> ListPopulationType.None)
        End Function

        Private Sub ResetPopulationType() Implements IListControl.ResetPopulationType
            _PopulationType = ListPopulationType.None
        End Sub

        ''' <summary>
        ''' Any non-empty omit list is serialized. An empty array counts as the default.
        ''' </summary>
        Private Function ShouldSerializeEnumItemsToOmit() As Boolean Implements IListControl.ShouldSerializeEnumItemsToOmit
            Return _EnumItemsToOmit.Length > 0
        End Function

        Private Sub ResetEnumItemsToOmit() Implements IListControl.ResetEnumItemsToOmit
            _EnumItemsToOmit = New String() {}
        End Sub
#End Region

#Region "  IBusinessBindable Properties  "


#End Region

        Private Function ShouldSerializeBindingUpdateMode() As Boolean Implements IBusinessBindable.ShouldSerializeBindingUpdateMode
            Return (_BindingUpdateMode <> DataSourceUpdateMode.OnPropertyChanged)
        End Function

        Private Sub ResetBindingUpdateMode() Implements IBusinessBindable.ResetBindingUpdateMode
            _BindingUpdateMode = DataSourceUpdateMode.OnPropertyChanged
        End Sub

        ''' <summary>
        ''' Exposed publicly as DataSourceUpdateMode but implements the interface's
        ''' BindingUpdateMode. Both names read and write the same _BindingUpdateMode field.
        ''' </summary>
        <Category("StrataFrame: Framework"), Description("Determines how the data source will be updated from the interaction with the control.")> _
        Public Property DataSourceUpdateMode() As DataSourceUpdateMode Implements IBusinessBindable.BindingUpdateMode
            Get
                Return _BindingUpdateMode
            End Get
            Set(ByVal value As DataSourceUpdateMode)
                _BindingUpdateMode = value
            End Set
        End Property

        ''' <summary>
        ''' Stored only. How the value is used depends on the list population code that reads it
        ''' through IListControl.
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

        Public Property EnumItemsToOmit() As String() Implements IListControl.EnumItemsToOmit
            Get
                Return _EnumItemsToOmit
            End Get
            Set(ByVal value As String())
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

        Public Property TopMostItem() As TopMostListItem Implements IListControl.TopMostItem
            Get
                Return _TopMostItem
            End Get
            Set(ByVal value As TopMostListItem)
                _TopMostItem = value
            End Set
        End Property

        ''' <summary>
        ''' The value is always stored. At run time, when Sorted is True and the data source is a
        ''' DataView, it is also applied to that view at once. For example, DisplayMember "Name"
        ''' with Descending sets Sort to "Name DESC". With any other data source, or while Sorted is
        ''' False, the stored value has no immediate effect.
        ''' </summary>
        Public Shadows Property SortDirection() As SortOrder Implements IListControl.SortDirection
            Get
                Return _SortDirection
            End Get
            Set(ByVal SortOrder As SortOrder)
                _SortDirection = SortOrder
                Dim DataSourceView As DataView = TryCast(MyBase.DataSource, DataView)
                If Not DesignMode AndAlso _Sorted AndAlso DataSourceView IsNot Nothing Then
                    Select Case SortOrder
                        Case SortOrder.Ascending
                            DataSourceView.Sort = MyBase.DisplayMember
                        Case SortOrder.Descending
                            DataSourceView.Sort = String.Concat(MyBase.DisplayMember, " DESC")
                        Case SortOrder.None
                            DataSourceView.Sort = ""
                    End Select
                End If
            End Set
        End Property

        ''' <summary>
        ''' Writes the base Sorted before the local flag, so the base list's own sorting and _Sorted
        ''' always agree after the set.
        ''' </summary>
        Public Shadows Property Sorted() As Boolean Implements IListControl.Sorted
            Get
                Return _Sorted
            End Get
            Set(ByVal value As Boolean)
                MyBase.Sorted = value
                _Sorted = value
            End Set
        End Property

        Public Property PopulationDataSourceSettings() As ListPopulationSettings Implements IListControl.PopulationDataSourceSettings
            Get
                Return _PopulationDataSourceSettings
            End Get
            Set(ByVal value As ListPopulationSettings)
                _PopulationDataSourceSettings = value
            End Set
        End Property

        Public Property ValueMemberDataType() As ListValueMemberDataType Implements IListControl.ValueMemberDataType
            Get
                Return _ValueMemeberDataType
            End Get
            Set(ByVal value As ListValueMemberDataType)
                _ValueMemeberDataType = value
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
            Set(ByVal Value As String)
                _BindingField = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the field typed as the base business class. The setter keeps bound-control
        ''' registration consistent with the field.
        ''' </summary>
        Public Property BusinessObject() As Business.BusinessLayerBase Implements IBusinessBindable.BusinessObject
            Get
                Return _BusinessObject
            End Get
            Set(ByVal value As Business.BusinessLayerBase)

                ' Unregisters from the current business object when the property is cleared to
                ' Nothing or set to another object.
                If _BusinessObject IsNot Nothing AndAlso value IsNot _BusinessObject Then
                    _BusinessObject.RemoveFromListOfBoundControls(Me)
                End If

                ' Registration is skipped in design mode. Reassigning the same object skips the
                ' removal above but still calls AddToListOfBoundControls again.
                If Not DesignMode AndAlso value IsNot Nothing Then
                    value.AddToListOfBoundControls(Me)
                End If

                _BusinessObject = value
            End Set
        End Property

        Public Property BindingProperty() As String Implements IBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal Value As String)
                _BindingProperty = Value
            End Set
        End Property

        <Category("StrataFrame: Framework"), System.ComponentModel.DefaultValue(False), Description("If True, the control will ignore that auto manage editing state of the business object.  The control will not be automatically enabled/disabled by the business object.")> _
        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal Value As Boolean)
                _IgnoreManageUIReadOnlyState = Value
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

        ''' <summary>
        ''' There is no separate field: reading and writing this property reads and writes Enabled
        ''' directly.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements VelmeNex.StrataFrame.UI.IBusinessBindable.BindingEditable
            Get
                Return Enabled
            End Get
            Set(ByVal Value As Boolean)
                Enabled = Value
            End Set
        End Property

#End Region

#End Region

#Region "  Shadowed Methods  "

        ''' <summary>
        ''' The parameterless form passes an empty array, so population runs with no arguments
        ''' rather than a Nothing array.
        ''' </summary>
        Public Overloads Sub Requery()
            IListControl_PopulateList(New Object() {})
        End Sub

        Public Overloads Sub Requery(ByVal ParamArray Parameters() As Object)
            IListControl_PopulateList(Parameters)
        End Sub

        ''' <summary>
        ''' Both Requery overloads and the interface call end here. The design-mode guard means the
        ''' designer never runs population or touches a data source.
        ''' </summary>
        Private Sub IListControl_PopulateList(ByVal ParamArray Parameters() As Object) Implements IListControl.PopulateList
            If Not DesignMode Then
                Windows.Forms.ListControl.PopulateCombo(Me, Parameters)
            End If
        End Sub

#End Region

#Region "  Interface Methods and Properties  "

        ''' <summary>
        ''' Private and raised only by RaiseParentFormLoadingEvent, so code outside the class can
        ''' reach it only through the interface.
        ''' </summary>
        Private Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading

        ''' <summary>
        ''' No Implements clause: these two methods are matched to PopulateOnLoad by the designer's
        ''' ShouldSerialize and Reset naming pattern.
        ''' </summary>
        Private Function ShouldSerializePopulateOnLoad() As Boolean
            Return (_PopulateOnLoad <> PopulateOnLoadOptions.Populate)
        End Function

        Private Sub ResetPopulateOnLoad()
            _PopulateOnLoad = PopulateOnLoadOptions.Populate
        End Sub

        <Category("StrataFrame: Item Population"), Description("Determines how the population of the list will be handled during the form initialization.")> _
        Public Property PopulateOnLoad() As PopulateOnLoadOptions Implements IPopulateOnFormLoad.PopulateOnLoad
            Get
                Return _PopulateOnLoad
            End Get
            Set(ByVal Value As PopulateOnLoadOptions)
                _PopulateOnLoad = Value
            End Set
        End Property

        ''' <summary>
        ''' At run time the getter simply returns the stored container. In design mode, while
        ''' nothing is stored, it tries to resolve the designer's root component.
        ''' </summary>
        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Try
                    If _ParentContainer Is Nothing AndAlso DesignMode Then
                        Dim designerService As IDesignerHost
                        designerService = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

                        If Not designerService Is Nothing Then
                            ' The root is accepted if its type lists IContainerControl among its
                            ' interfaces, or if the root is this control itself. In that second
                            ' case the parent stays Nothing, because a control cannot contain
                            ' itself.
                            If Array.IndexOf(designerService.RootComponent.GetType.GetInterfaces, GetType(IContainerControl)) > -1 OrElse designerService.RootComponent Is Me Then
                                If designerService.RootComponent Is Me Then
                                    _ParentContainer = Nothing
                                Else
                                    _ParentContainer = CType(designerService.RootComponent, IContainerControl)
                                End If
                            Else
                                ' Because _ParentContainer stays Nothing on this path, the warning
                                ' reappears on every later read while the root remains invalid.
                                MsgBox("The object that the business object has been dropped on must implement " & vbNewLine & "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.", MsgBoxStyle.Exclamation, "Invalid StrataFrame Container")
                                _ParentContainer = Nothing
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' We are in design mode and will throw a designer error when in invalid situations.
                End Try

                Return _ParentContainer
            End Get
            Set(ByVal Value As IContainerControl)
                ' At run time a non-null container receives this control through
                ' AddObjectToInitOnLoad before the field is stored. Setting Nothing only clears
                ' the field.
                If Not DesignMode AndAlso (Value IsNot Nothing) Then
                    Value.AddObjectToInitOnLoad(Me)
                End If
                _ParentContainer = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored only. Any ordering by this value is done by the container that initializes the
        ''' control.
        ''' </summary>
        Public Property InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal Value As Integer)
                _InitializationPriority = Value
            End Set
        End Property

        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        ''' <summary>
        ''' Requeries only when PopulateOnLoad is Populate and Name is not blank. For example, a
        ''' control whose Name is "" or "  " is skipped even when Populate is set.
        ''' </summary>
        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
            If _PopulateOnLoad = PopulateOnLoadOptions.Populate AndAlso Name.Trim.Length > 0 Then
                Requery()
            End If
        End Sub

#End Region

        Private _ControlSourceUpdateMode As ControlUpdateMode = ControlUpdateMode.OnPropertyChanged
        Public Property ControlSourceUpdateMode() As ControlUpdateMode Implements VelmeNex.StrataFrame.UI.IControlBinding.ControlSourceUpdateMode
            Get
                Return _ControlSourceUpdateMode
            End Get
            Set(ByVal Value As ControlUpdateMode)
                _ControlSourceUpdateMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Like the PopulateOnLoad pair, this Reset and ShouldSerialize pair has no Implements
        ''' clause and relies on designer naming.
        ''' </summary>
        Private Sub ResetControlSourceUpdateMode()
            _ControlSourceUpdateMode = ControlUpdateMode.OnPropertyChanged
        End Sub

        Private Function ShouldSerializeControlSourceUpdateMode() As Boolean
            Return (_ControlSourceUpdateMode <> ControlUpdateMode.OnPropertyChanged)
        End Function

#Region "  IListDataSource Methods  "

        ''' <summary>
        ''' BeginUpdate and EndUpdate suppress repainting while the binding is rebuilt. The data
        ''' source and both members are first cleared so the old list is detached. The members are
        ''' then set before the new DataSource, so the base class resolves them against the new
        ''' list, and set again afterwards, so they hold the requested names whatever the DataSource
        ''' assignment did to them.
        ''' </summary>
        Private Sub SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String) Implements IListDataSource.SetDataSource
            BeginUpdate()
            MyBase.DataSource = Nothing
            MyBase.DisplayMember = String.Empty
            MyBase.ValueMember = String.Empty
            MyBase.DisplayMember = DisplayMember
            MyBase.ValueMember = ValueMember
            MyBase.DataSource = DataSource
            MyBase.DisplayMember = DisplayMember
            MyBase.ValueMember = ValueMember
            EndUpdate()
        End Sub

#End Region

    End Class

End Namespace
