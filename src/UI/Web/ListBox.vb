' Extends the web list box so it can be bound to a business object field and can fill its own
' items. By default it binds two-way through SelectedValue. On Load the list is filled on the
' first request, and on postbacks only when PopulateOnPostBack is set. Filling always goes through
' PopulateList, which passes the control and its page to WebListControl.PopulateCombo. The
' population, enum formatting, sort and top-item settings are stored here and read through
' IWebListControl. SetDataSource and the SortDirection setter both work on the base DataSource.
' Render adds broken-rule markup after the list when InError is set.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports VelmeNex.StrataFrame.Tools

Namespace UI.Web
<ToolboxBitmap(GetType(System.Web.UI.WebControls.ListBox)), _
    ToolboxData("<{0}:ListBox ID=ListBox1 runat=server></{0}:ListBox>")> _
   Public Class ListBox
    Inherits System.Web.UI.WebControls.ListBox
    Implements IWebBusinessBindable, IWebListControl

    'Properties
#Region "Properties"

#Region "Variables"

    'IWebBusinessBindable Vars
    Private _BindingField As String = ""
    ''' <summary>
    ''' Binds to the value of the selected item rather than its display text.
    ''' </summary>
    Private _BindingProperty As String = "SelectedValue"
    Private _BindingFormat As String = ""
    Private _BusinessObjectName As String = ""
    ''' <summary>
    ''' Two-way by default, unlike LinkButton; ShouldSerializeBindingDirection and
    ''' ResetBindingDirection compare against TwoWay to match.
    ''' </summary>
    Private _BindingDirection As BindingDirections = BindingDirections.TwoWay
    Private _ErrorMessage As String = ""
    Private _InError As Boolean = False
    Private _IgnoreManageUIReadOnlyState As Boolean = False

    'IWebListControl Vars
    Private _PopulationDataSourceSettings As WebListPopulationSettings = Nothing
    Private _PopulationEnumName As String = ""
    ''' <summary>
    ''' Has no initializer, so it starts at the enum's zero value. ShouldSerializePopulationType and
    ''' ResetPopulationType treat that same zero value (Nothing) as the default.
    ''' </summary>
    Private _PopulationType As ListPopulationType
    Private _PopulateOnPostBack As Boolean = False

    Private _SortDirection As SortOrder = SortOrder.Ascending
    Private _Sorted As Boolean = False
    ''' <summary>
    ''' Built with the parameterless constructor here, while ResetTopMostItem builds it with two
    ''' empty strings. Whether it is persisted depends only on IsEmpty.
    ''' </summary>
    Private _TopMostItem As New TopMostListItem

    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so the Length check in
    ''' ShouldSerializeEnumItemsToOmit works on a fresh control.
    ''' </summary>
    Private _EnumItemsToOmit() As String = New String() {}
    Private _EnumSeparatePascalCase As Boolean = False
    Private _EnumTreatNumberAsCap As Boolean = False
    Private _EnumSeparateOccurences As Integer = 0

#End Region

    Public Event ListPopulating(ByVal e As ListPopulatingEventArgs) Implements IWebListControl.ListPopulating

    ''' <summary>
    ''' A Visual Basic event can only be raised from inside its declaring class, so this method lets
    ''' code that holds the control as IWebListControl fire ListPopulating.
    ''' </summary>
    Friend Sub RaiseListPopulatingEvent(ByVal e As ListPopulatingEventArgs) Implements IWebListControl.RaiseListPopulatingEvent
        RaiseEvent ListPopulating(e)
    End Sub

    Public Property EnumSeparateOccurences() As Integer Implements IWebListControl.EnumSeparateOccurences
        Get
            Return _EnumSeparateOccurences
        End Get
        Set(ByVal Value As Integer)
            _EnumSeparateOccurences = Value
        End Set

    End Property

    Public Property EnumTreatNumberAsCap() As Boolean Implements IWebListControl.EnumTreatNumberAsCap
        Get
            Return _EnumTreatNumberAsCap
        End Get
        Set(ByVal Value As Boolean)
            _EnumTreatNumberAsCap = Value
        End Set

    End Property

    Public Property BindingField() As String Implements IBusinessBindBase.BindingField
        Get
            Return _BindingField
        End Get
        Set(ByVal Value As String)
            _BindingField = Value
        End Set

    End Property

    Public Property BindingProperty() As String Implements IBusinessBindBase.BindingProperty
        Get
            Return _BindingProperty
        End Get
        Set(ByVal Value As String)
            _BindingProperty = Value
        End Set

    End Property

    Public Property BindingFormat() As String Implements IBusinessBindBase.BindingFormat
        Get
            Return _BindingFormat
        End Get
        Set(ByVal Value As String)
            _BindingFormat = Value
        End Set

    End Property

    Public Property BusinessObjectName() As String Implements IBusinessBindBase.BusinessObjectName
        Get
            Return _BusinessObjectName
        End Get
        Set(ByVal Value As String)
            _BusinessObjectName = Value
        End Set

    End Property

    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IBusinessBindBase.IgnoreManageUIReadOnlyState
        Get
            Return _IgnoreManageUIReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            _IgnoreManageUIReadOnlyState = Value
        End Set

    End Property

    Public Property PopulationDataSourceSettings() As WebListPopulationSettings Implements IWebListControl.PopulationDataSourceSettings
        Get
            Return _PopulationDataSourceSettings
        End Get
        Set(ByVal value As WebListPopulationSettings)
            _PopulationDataSourceSettings = value
        End Set
    End Property

    Public Property PopulationEnumName() As String Implements IWebListControl.PopulationEnumName
        Get
            Return _PopulationEnumName
        End Get
        Set(ByVal Value As String)
            _PopulationEnumName = Value
        End Set

    End Property

    Public Property PopulationType() As ListPopulationType Implements IWebListControl.PopulationType
        Get
            Return _PopulationType
        End Get
        Set(ByVal Value As ListPopulationType)
            _PopulationType = Value
        End Set

    End Property

    Public Overloads Property SortDirection() As SortOrder Implements IWebListControl.SortDirection
        Get
            Return _SortDirection
        End Get
        Set(ByVal Value As SortOrder)
            _SortDirection = Value

            ' At run time the sort is applied only when Sorted is already True. Setting Sorted
            ' afterwards just stores the flag and does not sort.
            If Not DesignMode AndAlso _Sorted Then
                ' The sort can only be applied here when DataSource is a DataView. Any other
                ' source, or Nothing, ends the setter quietly. The new direction has already been
                ' stored by this point either way.
                If TryCast(MyBase.DataSource, DataView) Is Nothing Then Exit Property

                ' The sort key is the display column. For example, with DataTextField "Name",
                ' Descending sets Sort to "Name DESC" and None clears it. The change reaches the
                ' items only when the control is bound again.
                Select Case Value
                    Case SortOrder.Ascending
                        CType(MyBase.DataSource, DataView).Sort = MyBase.DataTextField
                    Case SortOrder.Descending
                        CType(MyBase.DataSource, DataView).Sort = MyBase.DataTextField & " DESC"
                    Case SortOrder.None
                        CType(MyBase.DataSource, DataView).Sort = ""

                End Select

            End If

        End Set

    End Property

    Public Property Sorted() As Boolean Implements IWebListControl.Sorted
        Get
            Return _Sorted
        End Get
        Set(ByVal Value As Boolean)
            _Sorted = Value
        End Set

    End Property

    Public Property TopMostItem() As TopMostListItem Implements IWebListControl.TopMostItem
        Get
            Return _TopMostItem
        End Get
        Set(ByVal Value As TopMostListItem)
            _TopMostItem = Value
        End Set

    End Property

    Public Property BindingDirection() As BindingDirections Implements IBusinessBindBase.BindingDirection
        Get
            Return _BindingDirection

        End Get
        Set(ByVal Value As BindingDirections)
            _BindingDirection = Value

        End Set

    End Property

    Public Property EnumItemsToOmit() As String() Implements IWebListControl.EnumItemsToOmit
        Get
            Return _EnumItemsToOmit
        End Get
        Set(ByVal Value() As String)
            _EnumItemsToOmit = Value

        End Set

    End Property

    Public Property EnumSeparatePascalCase() As Boolean Implements IWebListControl.EnumSeparatePascalCase
        Get
            Return _EnumSeparatePascalCase
        End Get
        Set(ByVal Value As Boolean)
            _EnumSeparatePascalCase = Value
        End Set

    End Property

    Public Property PopulateOnPostBack() As Boolean Implements IWebListControl.PopulateOnPostBack
        Get
            Return _PopulateOnPostBack
        End Get
        Set(ByVal Value As Boolean)
            _PopulateOnPostBack = Value

        End Set

    End Property

    ''' <summary>
    ''' Maps straight to Enabled, so a read-only binding disables the whole list.
    ''' </summary>
    Public Property BindingEditable() As Boolean Implements IBusinessBindBase.BindingEditable
        Get
            Return Enabled

        End Get
        Set(ByVal Value As Boolean)
            Enabled = Value

        End Set

    End Property

    Public Property ErrorMessage() As String Implements IBusinessBindBase.ErrorMessage
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal Value As String)
            _ErrorMessage = Value
        End Set

    End Property

    Public Property InError() As Boolean Implements IBusinessBindBase.InError
        Get
            Return _InError
        End Get
        Set(ByVal Value As Boolean)
            _InError = Value
        End Set

    End Property

    ''' <summary>
    ''' Always False, since only the single BindingField and BindingProperty pair is exposed.
    ''' </summary>
    Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IBusinessBindBase.HasAdditionalBindings
        Get
            Return False

        End Get

    End Property

    'This function overrides the default rendering and adds in rendering for brokenRules
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' The base markup comes first, so the error output is always placed after the list.
        MyBase.Render(writer)

        If _InError Then
            writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
            writer.Flush()
        End If

    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Private, yet reachable through IWebListControl. It does nothing in design mode, so no
    ''' population work runs in the designer. Parameters are forwarded unchanged to PopulateCombo.
    ''' </summary>
    Private Sub PopulateList(ByVal ParamArray Parameters() As Object) Implements IWebListControl.PopulateList

        'Exit if in design mode
        If Me.DesignMode Then Exit Sub

        'Populate the list
        WebListControl.PopulateCombo(Me, Page, Parameters)
    End Sub

    'Call to setup the control based on the businessProperty and innate properties of the ListControl
    Sub Requery()
        ' Calls PopulateList with no arguments, so PopulateCombo receives an empty parameter
        ' array.
        PopulateList()
    End Sub

    Sub Requery(ByVal ParamArray Parameters() As Object)
        ' The array is passed on as the ParamArray itself, so the caller's values reach
        ' PopulateCombo one for one.
        PopulateList(Parameters)
    End Sub

    Private Function ShouldSerializeTopMostItem() As Boolean Implements IWebListControl.ShouldSerializeTopMostItem
        ' The top item is persisted only when it is not empty.
        Return Not _TopMostItem.IsEmpty()
    End Function

    Private Sub ResetTopMostItem() Implements IWebListControl.ResetTopMostItem
        _TopMostItem = New TopMostListItem("", "")
    End Sub

    Private Function ShouldSerializeSortDirection() As Boolean Implements IWebListControl.ShouldSerializeSortDirection
        ' Ascending is the default, matching the field initializer, so only None or Descending is
        ' persisted.
        Return _SortDirection <> SortOrder.Ascending
    End Function

    Private Sub ResetSortDirection() Implements IWebListControl.ResetSortDirection
        _SortDirection = SortOrder.Ascending
    End Sub

    Private Function ShouldSerializePopulationType() As Boolean Implements IWebListControl.ShouldSerializePopulationType
        ' Comparing with Nothing tests against the enum's zero value, the value the field starts
        ' with.
        Return _PopulationType <> Nothing
    End Function

    Private Sub ResetPopulationType() Implements IWebListControl.ResetPopulationType
        _PopulationType = Nothing
    End Sub

    Private Function ShouldSerializeBindingDirection() As Boolean
        Return _BindingDirection <> BindingDirections.TwoWay
    End Function

    Private Sub ResetBindingDirection()
        _BindingDirection = BindingDirections.TwoWay
    End Sub

    Private Function ShouldSerializeEnumItemsToOmit() As Boolean Implements IWebListControl.ShouldSerializeEnumItemsToOmit
        ' Persisted only when at least one enum name is to be left out.
        Return (_EnumItemsToOmit.Length > 0)
    End Function

    Private Sub ResetEnumItemsToOmit() Implements IWebListControl.ResetEnumItemsToOmit
        _EnumItemsToOmit = New String() {}
    End Sub

    ''' <summary>
    ''' The display and value fields are set before DataBind, so the items built from DataSource
    ''' take their text and values from those members. A DataView passed here is the source that the
    ''' SortDirection setter can re-sort later.
    ''' </summary>
    Private Sub SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String) Implements IListDataSource.SetDataSource

        Me.DataSource = DataSource
        Me.DataTextField = DisplayMember
        Me.DataValueField = ValueMember

        DataBind()

    End Sub

#End Region


#Region "Control Events"

    ''' <summary>
    ''' On the first request the list is always filled. On a postback with PopulateOnPostBack False,
    ''' nothing is refilled and the items are only what the base control restored, such as from view
    ''' state. With it True, the list is rebuilt on every postback.
    ''' </summary>
    Private Sub ListBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            PopulateList()
        Else
            If _PopulateOnPostBack Then
                PopulateList()
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
