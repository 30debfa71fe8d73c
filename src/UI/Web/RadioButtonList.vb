' A radio button list that carries business-binding settings and fills its own items, either from
' an enum or from a method on a business object, by handing itself to WebListControl.PopulateCombo
' with the Page as the type resolver. The control populates itself in its Load handler on the
' first request, and on postbacks only when PopulateOnPostBack is set. Requery repopulates on
' demand and can pass arguments through to the business object method. The ShouldSerialize/Reset
' pairs tell the designer which settings differ from their defaults. When InError is set,
' rendering appends broken-rule markup after the list.
Imports System.Web.UI

Namespace UI.Web
    <ToolboxData("<{0}:RadioButtonList ID=RadioButtonList1 runat=server></{0}:RadioButtonList>")> _
    <ToolboxBitmap(GetType(System.Web.UI.WebControls.RadioButtonList))>
    Public Class RadioButtonList
        Inherits System.Web.UI.WebControls.RadioButtonList
        Implements IWebBusinessBindable
        Implements UI.IWebListControl


        ''' <summary>
        ''' The base markup is written first and the broken-rule output second, so the error text
        ''' always follows the list; nothing extra is written while _InError is False.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            MyBase.Render(writer)
            If _InError Then
                writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
                writer.Flush()
            End If
        End Sub

        ''' <summary>
        ''' Raised by WebListControl when the business object method needs typed arguments the
        ''' caller did not supply; handlers fill e.Parameters, whose values are then passed to the
        ''' method through e.ToValueArray.
        ''' </summary>
        Public Event ListPopulating(ByVal e As ListPopulatingEventArgs) Implements UI.IWebListControl.ListPopulating

        ''' <summary>
        ''' Friend, so only code in this assembly (WebListControl) can raise ListPopulating on the
        ''' control.
        ''' </summary>
        Friend Sub RaiseListPopulatingEvent(ByVal e As ListPopulatingEventArgs) Implements UI.IWebListControl.RaiseListPopulatingEvent
            RaiseEvent ListPopulating(e)
        End Sub

        Public Property EnumSeparateOccurences As Integer Implements UI.IWebListControl.EnumSeparateOccurences
            Get
                Return _EnumSeparateOccurences
            End Get
            Set(ByVal value As Integer)
                _EnumSeparateOccurences = value
            End Set
        End Property

        Public Property EnumTreatNumberAsCap As Boolean Implements UI.IWebListControl.EnumTreatNumberAsCap
            Get
                Return _EnumTreatNumberAsCap
            End Get
            Set(ByVal value As Boolean)
                _EnumTreatNumberAsCap = value
            End Set
        End Property

        Public Property BindingField() As String Implements IWebBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal Value As String)
                _BindingField = Value
            End Set
        End Property

        Public Property BindingProperty() As String Implements IWebBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal Value As String)
                _BindingProperty = Value
            End Set
        End Property

        Public Property BindingFormat() As String Implements IWebBusinessBindable.BindingFormat
            Get
                Return _BindingFormat
            End Get
            Set(ByVal Value As String)
                _BindingFormat = Value
            End Set
        End Property

        Public Property BusinessObjectName() As String Implements IWebBusinessBindable.BusinessObjectName
            Get
                Return _BusinessObjectName
            End Get
            Set(ByVal Value As String)
                _BusinessObjectName = Value
            End Set
        End Property

        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IWebBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal Value As Boolean)
                _IgnoreManageUIReadOnlyState = Value
            End Set
        End Property

        ''' <summary>
        ''' Skipped in design mode, so the designer never resolves types or creates business
        ''' objects; Page is passed as the type resolver for both the enum and the business-object
        ''' paths.
        ''' </summary>
        Private Sub PopulateList(ByVal ParamArray Parameters() As Object) Implements UI.IWebListControl.PopulateList
            If Not DesignMode Then WebListControl.PopulateCombo(Me, Page, Parameters)
        End Sub

        ''' <summary>
        ''' Passes an empty argument array, so if MethodToExecute lists any parameter types,
        ''' ListPopulating is raised to obtain the values.
        ''' </summary>
        Public Overloads Sub Requery()
            PopulateList()
        End Sub

        ''' <summary>
        ''' Arguments are used directly only when there are at least as many as the types listed in
        ''' MethodToExecute; for example "FillByCategory;System.Int32" with Requery(5) invokes
        ''' FillByCategory(5), while Requery() raises ListPopulating instead.
        ''' </summary>
        Public Overloads Sub Requery(ByVal ParamArray Parameters() As Object)
            PopulateList(Parameters)
        End Sub

        Public Property PopulationDataSourceSettings As WebListPopulationSettings Implements UI.IWebListControl.PopulationDataSourceSettings
            Get
                Return _PopulationDataSourceSettings
            End Get
            Set(ByVal value As WebListPopulationSettings)
                _PopulationDataSourceSettings = value
            End Set
        End Property

        Public Property PopulationEnumName As String Implements UI.IWebListControl.PopulationEnumName
            Get
                Return _PopulationEnumName
            End Get
            Set(ByVal value As String)
                _PopulationEnumName = value
            End Set
        End Property

        Public Property PopulationType As ListPopulationType Implements UI.IWebListControl.PopulationType
            Get
                Return _PopulationType
            End Get
            Set(ByVal value As ListPopulationType)
                _PopulationType = value
            End Set
        End Property

        ''' <summary>
        ''' Designer convention: EnumItemsToOmit is persisted only when it holds entries, and
        ''' resetting it restores the empty array the field starts with.
        ''' </summary>
        Private Function ShouldSerializeEnumItemsToOmit() As Boolean Implements UI.IWebListControl.ShouldSerializeEnumItemsToOmit
            Return _EnumItemsToOmit.Length > 0
        End Function

        Private Sub ResetEnumItemsToOmit() Implements UI.IWebListControl.ResetEnumItemsToOmit
            _EnumItemsToOmit = New String() {}
        End Sub

        ''' <summary>
        ''' TopMostItem is persisted only when not empty; reset replaces it with an item whose
        ''' description and value are both empty strings.
        ''' </summary>
        Private Function ShouldSerializeTopMostItem() As Boolean Implements UI.IWebListControl.ShouldSerializeTopMostItem
            Return Not _TopMostItem.IsEmpty()
        End Function

        Private Sub ResetTopMostItem() Implements UI.IWebListControl.ResetTopMostItem
            _TopMostItem = New TopMostListItem("", "")
        End Sub

        ''' <summary>
        ''' Ascending is the default, so only Descending or None is written out.
        ''' </summary>
        Private Function ShouldSerializeSortDirection() As Boolean Implements UI.IWebListControl.ShouldSerializeSortDirection
            Return _SortDirection <> SortOrder.Ascending
        End Function

        Private Sub ResetSortDirection() Implements UI.IWebListControl.ResetSortDirection
            _SortDirection = SortOrder.Ascending
        End Sub

        ''' <summary>
        ''' PopulationType is compared with its zero value, which is also what the uninitialised
        ''' field holds.
        ''' </summary>
        Private Function ShouldSerializePopulationType() As Boolean Implements UI.IWebListControl.ShouldSerializePopulationType
            Return _PopulationType <> 0
        End Function

        Private Sub ResetPopulationType() Implements UI.IWebListControl.ResetPopulationType
            _PopulationType = 0
        End Sub

        ''' <summary>
        ''' Unlike the pairs above, this pair is not part of an interface; the designer finds it by
        ''' the ShouldSerialize/Reset name pattern for BindingDirection.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean

            Return _BindingDirection <> BindingDirections.ToAndFromUI

        End Function

        Private Sub ResetBindingDirection()

            Me._BindingDirection = BindingDirections.ToAndFromUI

        End Sub

        Private _BindingField As String = String.Empty
        ''' <summary>
        ''' The bindable member defaults to SelectedValue rather than Text, so a bound field maps to
        ''' the chosen item's value.
        ''' </summary>
        Private _BindingProperty As String = "SelectedValue"
        Private _BindingFormat As String = String.Empty
        Private _BusinessObjectName As String = String.Empty
        Private _BindingDirection As BindingDirections = BindingDirections.ToAndFromUI
        Private _ErrorMessage As String = String.Empty
        Private _InError As Boolean = False
        Private _IgnoreManageUIReadOnlyState As Boolean = False
        ''' <summary>
        ''' While this is Nothing, business-object population leaves the list untouched.
        ''' </summary>
        Private _PopulationDataSourceSettings As WebListPopulationSettings = Nothing
        Private _PopulationEnumName As String = String.Empty
        ''' <summary>
        ''' No initializer, so it starts at the enum's zero value, which
        ''' ShouldSerializePopulationType treats as the default.
        ''' </summary>
        Private _PopulationType As ListPopulationType
        Private _SortDirection As SortOrder = SortOrder.Ascending
        Private _Sorted As Boolean = False
        Private _TopMostItem As New TopMostListItem()
        Private _EnumItemsToOmit As String() = New String() {}
        Private _EnumSeparatePascalCase As Boolean = False
        Private _PopulateOnPostBack As Boolean = False
        Private _EnumTreatNumberAsCap As Boolean = False
        Private _EnumSeparateOccurences As Integer = 0

        ''' <summary>
        ''' DataTextField and DataValueField must be set before DataBind, which replaces the items
        ''' immediately from the new source.
        ''' </summary>
        Private Overloads Sub SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String) Implements IListDataSource.SetDataSource
            Me.DataSource = DataSource
            Me.DataTextField = DisplayMember
            Me.DataValueField = ValueMember
            DataBind()
        End Sub

        ''' <summary>
        ''' Setting SortDirection re-sorts an existing DataView source by DataTextField only when
        ''' Sorted is True and not in design mode; for example, DataTextField "Name" with Descending
        ''' sets Sort to "Name DESC". Any other source type keeps only the stored value, which
        ''' applies on the next population. No rebind happens here.
        ''' </summary>
        Public Property SortDirection As SortOrder Implements UI.IWebListControl.SortDirection
            Get
                Return _SortDirection
            End Get
            Set(ByVal value As SortOrder)
                _SortDirection = value
                If Not DesignMode AndAlso _Sorted Then
                    If TypeOf Me.DataSource Is DataView Then
                        Select Case value
                            Case SortOrder.Ascending
                                CType(Me.DataSource, DataView).Sort = Me.DataTextField
                            Case SortOrder.Descending
                                CType(Me.DataSource, DataView).Sort = Me.DataTextField & " DESC"
                            Case SortOrder.None
                                CType(Me.DataSource, DataView).Sort = ""
                        End Select
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only stores the flag; WebListControl reads it when populating, and the SortDirection
        ''' setter checks it, but changing it does not re-sort anything by itself.
        ''' </summary>
        Public Property Sorted As Boolean Implements UI.IWebListControl.Sorted
            Get
                Return _Sorted
            End Get
            Set(ByVal value As Boolean)
                _Sorted = value
            End Set
        End Property

        Public Property TopMostItem As TopMostListItem Implements UI.IWebListControl.TopMostItem
            Get
                Return _TopMostItem
            End Get
            Set(ByVal value As TopMostListItem)
                _TopMostItem = value
            End Set
        End Property

        Public Property BindingDirection As BindingDirections Implements IWebBusinessBindable.BindingDirection
            Get
                Return _BindingDirection
            End Get
            Set(ByVal Value As BindingDirections)
                _BindingDirection = Value
            End Set
        End Property

        Public Property EnumItemsToOmit As String() Implements UI.IWebListControl.EnumItemsToOmit
            Get
                Return _EnumItemsToOmit
            End Get
            Set(ByVal value As String())
                _EnumItemsToOmit = value
            End Set
        End Property

        Public Property EnumSeparatePascalCase As Boolean Implements UI.IWebListControl.EnumSeparatePascalCase
            Get
                Return _EnumSeparatePascalCase
            End Get
            Set(ByVal value As Boolean)
                _EnumSeparatePascalCase = value
            End Set
        End Property

        Public Property PopulateOnPostBack As Boolean Implements UI.IWebListControl.PopulateOnPostBack
            Get
                Return _PopulateOnPostBack
            End Get
            Set(ByVal value As Boolean)
                _PopulateOnPostBack = value
            End Set
        End Property

        ''' <summary>
        ''' No backing field: editability is the control's Enabled state, so disabling the control
        ''' also marks it non-editable for binding.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements IWebBusinessBindable.BindingEditable
            Get
                Return Me.Enabled
            End Get
            Set(ByVal Value As Boolean)
                Me.Enabled = Value
            End Set
        End Property

        Public Property ErrorMessage() As String Implements IWebBusinessBindable.ErrorMessage
            Get
                Return _ErrorMessage
            End Get
            Set(ByVal Value As String)
                _ErrorMessage = Value
            End Set
        End Property

        Public Property InError() As Boolean Implements IWebBusinessBindable.InError
            Get
                Return _InError
            End Get
            Set(ByVal Value As Boolean)
                _InError = Value
            End Set
        End Property

        ''' <summary>
        ''' The control exposes a single binding, so this is always False.
        ''' </summary>
        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IWebBusinessBindable.HasAdditionalBindings
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Items are built on the first request; on postbacks they are rebuilt only when
        ''' PopulateOnPostBack is True, otherwise the list keeps the items restored from view state.
        ''' </summary>
        Private Sub RadioButtonList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not Page.IsPostBack Then
                PopulateList()
            Else
                If _PopulateOnPostBack Then
                    PopulateList()
                End If
            End If
        End Sub

    End Class
End Namespace
