Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace UI.Web

  ''' <summary>
  ''' An implementation of the CheckBoxList control, with additional
  ''' properties/methods that help in MDA scenarios.
  ''' </summary>
  ''' <seealso cref="Checkbox">CheckBox</seealso>
  <ToolboxBitmap(GetType(System.Web.UI.WebControls.CheckBoxList)),
      ToolboxData("<{0}:CheckBoxList ID=CheckBoxList1 runat=server></{0}:CheckBoxList>")> _
  Public Class CheckBoxList
    Inherits WebControls.CheckBoxList
    Implements IWebListControl

    ''' <summary>
    ''' Event raised before population takes place. This allows the 
    ''' user to override the default population scheme, whether it be
    ''' an enumeration, business object, data source, etc.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Event ListPopulating(e As ListPopulatingEventArgs) Implements IWebListControl.ListPopulating

    ''' <summary>
    ''' Method used to raise the ListPopulatingEvent. This is required
    ''' since this must be done within the Library project to keep the
    ''' event level consistent on the client end
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub RaiseListPopulatingEvent(e As ListPopulatingEventArgs) Implements IWebListControl.RaiseListPopulatingEvent
      ' This member is Friend, so only code in this assembly can raise ListPopulating. If no
      ' handlers are attached, RaiseEvent does nothing.
      RaiseEvent ListPopulating(e)
    End Sub

#Region "IListBindable Members"

    ''' <summary>
    ''' Added to call for a return of the max number of Enum values
    ''' to find, default 0 = all
    ''' </summary>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
     DefaultValue(0)> Public Property EnumSeparateOccurences() As Integer Implements IWebListControl.EnumSeparateOccurences
      Get
        Return _EnumSeparateOccurences
      End Get
      Set(ByVal value As Integer)
        _EnumSeparateOccurences = value
      End Set
    End Property
    Private _EnumSeparateOccurences As Integer = 0

    ''' <summary>
    ''' added to call for a return of pascal cased value 
    ''' but treating the number as a cap rather than as lower case
    ''' </summary>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
     DefaultValue(False)> Public Property EnumTreatNumberAsCap() As Boolean Implements IWebListControl.EnumTreatNumberAsCap
      Get
        Return _EnumTreatNumberAsCap
      End Get
      Set(ByVal value As Boolean)
        _EnumTreatNumberAsCap = value
      End Set
    End Property
    Private _EnumTreatNumberAsCap As Boolean = False

    <Category("StrataFrame"), _
     DefaultValue("")> _
   Public Property PopulationDataSourceSettings() As WebListPopulationSettings Implements IWebListControl.PopulationDataSourceSettings
      Get
        Return _PopulationDataSourceSettings
      End Get
      Set(ByVal Value As WebListPopulationSettings)
        _PopulationDataSourceSettings = Value
      End Set
    End Property
    Private _PopulationDataSourceSettings As WebListPopulationSettings = Nothing

    ''' <summary>
    ''' The Enum used to locate and populate the list. If
    ''' PopulationType = ListPopulationType.Enum
    ''' </summary>
    ''' <value>Enum Name in the form of ABCEnum.XYZEnum (in other words a fully
    ''' qualified name) or a simple Enum name if the enum class is known</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
     DefaultValue("")> _
    Public Property PopulationEnumName() As String Implements IWebListControl.PopulationEnumName
      Get
        Return _PopulationEnumName
      End Get
      Set(ByVal Value As String)
        _PopulationEnumName = Value
      End Set
    End Property
    Private _PopulationEnumName As String = ""

    ''' <summary>
    ''' Determines the method used to populate the list using the libraries
    ''' mechanisms.
    ''' </summary>
    ''' <value>
    ''' A Value of "None" must be used to specify that the user wants
    ''' to populate the list totally internally to the control, otherwise the
    ''' library will implicitly set the value based on the type of property set 
    ''' </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame")> _
    Public Property PopulationType() As ListPopulationType Implements IWebListControl.PopulationType
      Get
        Return _PopulationType
      End Get
      Set(ByVal Value As ListPopulationType)
        _PopulationType = Value
      End Set
    End Property
    ''' <summary>
    ''' This field has no initializer and no DefaultValue attribute. Whether the designer persists
    ''' it is decided by ShouldSerializePopulationType.
    ''' </summary>
    Private _PopulationType As ListPopulationType

    ''' <summary>
    ''' Defines the direction of sort for display. Note: this is only a display sort (sorting by enum value
    ''' is complex and not defined as a project goal)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
     DefaultValue(GetType(SortOrder), "Ascending")> _
    Public Property SortDirection() As SortOrder Implements IWebListControl.SortDirection
      Get
        Return _SortDirection
      End Get
      Set(ByVal Value As SortOrder)
        _SortDirection = Value

        ' The view's sort is not touched in design mode.
        If Not DesignMode Then
          ' Order matters. The view is re-sorted only if Sorted is already True and DataSource is
          ' assigned when this setter runs; setting Sorted afterwards does not apply the
          ' direction.
          If _Sorted AndAlso TryCast(DataSource, DataView) IsNot Nothing Then
            Select Case Value
              Case Global.System.Windows.Forms.SortOrder.Ascending
                ' The sort expression is built from DataTextField. For DataTextField "Name",
                ' ascending gives "Name" and descending gives "Name DESC". Items that are already
                ' bound keep their order until the next DataBind.
                CType(DataSource, DataView).Sort = DataTextField
              Case Global.System.Windows.Forms.SortOrder.Descending
                CType(DataSource, DataView).Sort = DataTextField & " DESC"
              Case Global.System.Windows.Forms.SortOrder.None
                ' An empty expression removes the view's sort, so rows come back in the underlying
                ' table's order.
                CType(DataSource, DataView).Sort = ""
            End Select
          End If
        End If
      End Set
    End Property
    Private _SortDirection As SortOrder = SortOrder.Ascending

    ''' <summary>
    ''' Determines whether or not to sort the list when binding. Sort direction occures according
    ''' to "SortDirection" property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
     DefaultValue(False)> _
    Public Property Sorted() As Boolean Implements IWebListControl.Sorted
      Get
        Return _Sorted
      End Get
      Set(ByVal Value As Boolean)
        _Sorted = Value
      End Set
    End Property
    Private _Sorted As Boolean = False

    ''' <summary>
    ''' This is a special item (class) that when set will automatically be
    ''' positioned at the top of the list so a user is allowed to 
    ''' pick a "null Or not set"" value in the combo box.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame")> _
    Public Property TopMostItem() As TopMostListItem Implements IWebListControl.TopMostItem
      Get
        Return _TopMostItem
      End Get
      Set(ByVal Value As TopMostListItem)
        _TopMostItem = Value
      End Set
    End Property
    Private _TopMostItem As New TopMostListItem

    ''' <summary>
    ''' Allows a Developer To specify items In a list From a list
    ''' which must be omitted based on the enum member name. This 
    ''' omit list Is only processed if the PopulationType
    ''' equals Enum, Property, Or Method (All Different sub meanings
    ''' of Enums).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' This list can contain both the PascalCase member name and the
    ''' Natural Language Name as well. Entries will be matched if their
    ''' Capitalized value matches the contents of this String list.
    ''' </remarks>
    <Category("StrataFrame")> _
    Public Property EnumItemsToOmit() As String() Implements IWebListControl.EnumItemsToOmit
      Get
        Return _EnumItemsToOmit
      End Get
      Set(ByVal Value As String())
        _EnumItemsToOmit = Value
      End Set
    End Property
    ''' <summary>
    ''' This starts as an empty array rather than Nothing, because ShouldSerializeEnumItemsToOmit
    ''' reads Length. Assign an empty array, not Nothing, to clear the list.
    ''' </summary>
    Private _EnumItemsToOmit() As String = New String(-1) {}

    ''' <summary>
    ''' Determines if enum is separated by pascal case (uppercase) if
    ''' the PopulationType = ListPopulationType.Enum
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Defaults to False=UPPERCASE
    ''' </remarks>
    <Category("StrataFrame")> _
    Public Property EnumSeparatePascalCase() As Boolean Implements IWebListControl.EnumSeparatePascalCase
      Get
        Return _EnumSeparatePascalCase
      End Get
      Set(ByVal Value As Boolean)
        _EnumSeparatePascalCase = Value
      End Set
    End Property
    Private _EnumSeparatePascalCase As Boolean = False

    ''' <summary>
    ''' Added property to allow population after application
    ''' postbacks and control events.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PopulateOnPostBack() As Boolean Implements IWebListControl.PopulateOnPostBack
      Get
        Return _PopulateOnPostBack
      End Get
      Set(ByVal Value As Boolean)
        _PopulateOnPostBack = Value
      End Set
    End Property
    Private _PopulateOnPostBack As Boolean = False

    ''' <summary>
    ''' Allows the Web client to specify parameters to be used during a refresh (requery)
    ''' cycle for a data source combo box binding scenario
    ''' </summary>
    ''' <param name="Parameters"></param>
    ''' <remarks></remarks>
    Private Sub PopulateList(ParamArray Parameters() As Object) Implements IWebListControl.PopulateList
      ' In design mode nothing is populated, so the designer never runs a query or resolves an
      ' enum.
      If Not DesignMode Then
        ' The hosting Page must implement ITypeResolver, or CType throws InvalidCastException
        ' before population starts.
        WebListControl.PopulateCombo(Me, CType(Page, VelmeNex.StrataFrame.Tools.ITypeResolver), Parameters)
      End If
    End Sub

    ''' <summary>
    ''' Public interface to allow a developer to call requery like in c/s situation...
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Requery()
      ' A call with no arguments gives PopulateList an empty Parameters array, not Nothing.
      PopulateList()
    End Sub

    ''' <summary>
    ''' Public interface to allow a developer to call requery like in c/s situation...
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Requery(ParamArray Parameters() As Object)
      ' The array is passed through as the ParamArray itself rather than wrapped as a single
      ' element, because one Object() argument matches the ParamArray directly.
      PopulateList(Parameters)
    End Sub

    ''' <summary>
    ''' Specifies whether or not to persist the EnumItemsToOmit property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeEnumItemsToOmit() As Boolean Implements IWebListControl.ShouldSerializeEnumItemsToOmit
      ' The designer writes the omit list only when it has at least one entry.
      Return _EnumItemsToOmit.Length > 0
    End Function

    ''' <summary>
    ''' A reset routine called by the designer to clear this forms property
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetEnumItemsToOmit() Implements IWebListControl.ResetEnumItemsToOmit
      _EnumItemsToOmit = New String(-1) {}
    End Sub

    ''' <summary>
    ''' Specifies whether or not to persist the TopMostItem property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeTopMostItem() As Boolean Implements IWebListControl.ShouldSerializeTopMostItem
      ' TopMostItem is persisted only when it is not empty, as reported by
      ' TopMostListItem.IsEmpty.
      Return Not _TopMostItem.IsEmpty
    End Function

    ''' <summary>
    ''' A reset routine called by the designer to clear this forms property
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetTopMostItem() Implements IWebListControl.ResetTopMostItem
      _TopMostItem = New TopMostListItem("", "")
    End Sub

    ''' <summary>
    ''' Specifies whether or not to persist the SortDirection property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeSortDirection() As Boolean Implements IWebListControl.ShouldSerializeSortDirection
      ' The designer writes Ascending nowhere, because it matches both the field initializer and
      ' the DefaultValue attribute.
      Return _SortDirection <> SortOrder.Ascending
    End Function

    ''' <summary>
    ''' A reset routine called by the designer to clear this forms property
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetSortDirection() Implements IWebListControl.ResetSortDirection
      _SortDirection = SortOrder.Ascending
    End Sub

    ''' <summary>
    ''' Specifies whether or not to persist the PopulationType property
    ''' </summary> 
    ''' <returns></returns> 
    ''' <remarks></remarks> 
    Private Function ShouldSerializePopulationType() As Boolean Implements IWebListControl.ShouldSerializePopulationType
      Return _PopulationType <> ListPopulationType.None
    End Function

    ''' <summary> 
    ''' A reset routine called by the designer to clear this forms property 
    ''' </summary> 
    ''' <remarks></remarks> 
    Private Sub ResetPopulationType() Implements IWebListControl.ResetPopulationType
      _PopulationType = ListPopulationType.None
    End Sub

#End Region

#Region "IListDataSource Members"

    ''' <summary>
    ''' The data source to use to populate the list. If  PopulationType
    ''' = ListPopulationType.LookupList, or Query
    ''' </summary>
    ''' <param name="DataSource">The data source defined by LookupList or Query</param>
    ''' <param name="DisplayMember">The database column used to display data in the list</param>
    ''' <param name="ValueMember">The database column used to define the value associated with
    ''' each entry in the list</param>
    ''' <remarks></remarks>
    Private Sub SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String) Implements IListDataSource.SetDataSource
      ' The Me qualifier is required here because the DataSource parameter shadows the property of
      ' the same name.
      Me.DataSource = DataSource
      ' DataTextField and DataValueField must be set before DataBind, since binding reads them to
      ' build each item's text and value.
      DataTextField = DisplayMember
      DataValueField = ValueMember
      ' DataBind rebuilds Items from the source. Unless AppendDataBoundItems is True, the existing
      ' items are cleared first.
      DataBind()
    End Sub

#End Region

#Region "WebControl Methods"

    ''' <summary>
    ''' Main bind and populate point for the client
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CheckBoxList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' On the first request the list is always populated. On postback, Items come back from view
      ' state, so the list is refilled only on opt-in. Refilling then replaces those items, along
      ' with the selection that post data loaded into them before Load.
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
