Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace UI.Web

  ''' <summary>
  ''' An implementation of the DropDownList control, with additional
  ''' properties/methods that help in MDA scenarios.
  ''' </summary>
  ''' <seealso cref="ListBox">ListBox</seealso>
  <ToolboxBitmap(GetType(System.Web.UI.WebControls.DropDownList)),
   ToolboxData("<{0}:DropDownList ID=DropDownList1 runat=server></{0}:DropDownList>"),
   PersistChildren(False)>
  Public Class DropDownList
    Inherits WebControls.DropDownList
    Implements IWebBusinessBindable, IWebListControl

    ''' <summary>
    ''' Raised before the list fills itself through a business object method whose parameter
    ''' values the caller did not give; handlers set them in e.Parameters.
    ''' </summary>
    Public Event ListPopulating(e As ListPopulatingEventArgs) Implements IWebListControl.ListPopulating

    Friend Sub RaiseListPopulatingEvent(e As ListPopulatingEventArgs) Implements IWebListControl.RaiseListPopulatingEvent
      RaiseEvent ListPopulating(e)
    End Sub

#Region "IWebBusinessBindable Implementation"

    ''' <summary>
    ''' Field/Column to bind value to in the User Interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("")> Public Property BindingField() As String Implements IWebBusinessBindable.BindingField
      Get
        Return _BindingField
      End Get
      Set(ByVal Value As String)
        _BindingField = Value
      End Set
    End Property
    Private _BindingField As String = ""

    ''' <summary>
    ''' Web control property to bind Business object field to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("SelectedValue")> _
   Public Property BindingProperty() As String Implements IWebBusinessBindable.BindingProperty
      Get
        Return _BindingProperty
      End Get
      Set(ByVal Value As String)
        _BindingProperty = Value
      End Set
    End Property
    ''' <summary>
    ''' SelectedValue throws when it is set to a value missing from a non-empty Items list. The
    ''' bound field's value therefore has to be among the populated items.
    ''' </summary>
    Private _BindingProperty As String = "SelectedValue"

    ''' <summary>
    ''' Format to be used during binding
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("")> _
   Public Property BindingFormat() As String Implements IWebBusinessBindable.BindingFormat
      Get
        Return _BindingFormat
      End Get
      Set(ByVal Value As String)
        _BindingFormat = Value
      End Set
    End Property
    Private _BindingFormat As String = ""

    ''' <summary>
    ''' Name of the Business Object to create and
    ''' populate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("StrataFrame"), _
      DefaultValue("")> _
    Public Property BusinessObjectName() As String Implements IWebBusinessBindable.BusinessObjectName
      Get
        Return _BusinessObjectName
      End Get
      Set(ByVal Value As String)
        _BusinessObjectName = Value
      End Set
    End Property
    Private _BusinessObjectName As String = ""

    ''' <summary>
    ''' Allows a developer to ignore manageUI's Readonly "Mode" state. If this
    ''' property is set to TRUE, then the control will always be bound regardles
    ''' of the current state of manageUI
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Default is FALSE.</remarks>
    <Browsable(False)> _
    Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IWebBusinessBindable.IgnoreManageUIReadOnlyState
      Get
        Return _IgnoreManageUIReadOnlyState
      End Get
      Set(ByVal value As Boolean)
        _IgnoreManageUIReadOnlyState = value
      End Set
    End Property
    Private _IgnoreManageUIReadOnlyState As Boolean = False

#End Region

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

        If Not DesignMode Then
          ' Order matters. The sort is applied only when Sorted is already True and DataSource is
          ' assigned at the moment SortDirection is set; turning Sorted on later does not reapply
          ' it.
          If _Sorted AndAlso TryCast(DataSource, DataView) IsNot Nothing Then
            Select Case Value
              Case Global.System.Windows.Forms.SortOrder.Ascending
                ' The sort expression comes from DataTextField. With DataTextField "Name",
                ' ascending gives "Name" and descending gives "Name DESC". Bound Items keep their
                ' order until DataBind runs again.
                CType(DataSource, DataView).Sort = DataTextField
              Case Global.System.Windows.Forms.SortOrder.Descending
                CType(DataSource, DataView).Sort = DataTextField & " DESC"
              Case Global.System.Windows.Forms.SortOrder.None
                ' An empty expression clears the view's sort, leaving rows in the table's own
                ' order.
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

#End Region

    ''' <summary>
    ''' Direction to "bind" the field value to the control during BindToObject calls
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(True), _
     Category("StrataFrame"), _
     DefaultValue(3)> _
    Public Property BindingDirection() As BindingDirections Implements IWebBusinessBindable.BindingDirection
      Get
        Return _BindingDirection
      End Get
      Set(ByVal Value As BindingDirections)
        _BindingDirection = Value
      End Set
    End Property
    ''' <summary>
    ''' ShouldSerializeBindingDirection and ResetBindingDirection both compare against Both,
    ''' matching this initializer, so the default is never written by the designer.
    ''' </summary>
    Private _BindingDirection As BindingDirections = BindingDirections.Both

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
    ''' Kept as an empty array instead of Nothing, because ShouldSerializeEnumItemsToOmit reads
    ''' Length. Clear the list with an empty array.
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

#Region "IBindable Implementation"

    ''' <summary>
    ''' Creates DialogBox and UIMode bindabilty mechanism
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property BindingEditable() As Boolean Implements IWebBusinessBindable.BindingEditable
      Get
        Return Enabled
      End Get
      Set(ByVal Value As Boolean)
        ' Non-editable means disabled. Browsers do not post disabled selects, so the selection is
        ' not returned while this is False.
        Enabled = Value
      End Set
    End Property

    ''' <summary>
    ''' Allows property to be set and used by other methods
    ''' for UI IErrorProvider
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ErrorMessage() As String Implements IWebBusinessBindable.ErrorMessage
      Get
        Return _ErrorMessage
      End Get
      Set(ByVal Value As String)
        ' The message is only rendered while InError is True, so setting it alone has no visible
        ' effect.
        _ErrorMessage = Value
      End Set
    End Property
    Private _ErrorMessage As String = ""

    ''' <summary>
    ''' ErrorProvider Condition state [true is in error state, false is not in error]
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property InError() As Boolean Implements IWebBusinessBindable.InError
      Get
        Return _InError
      End Get
      Set(ByVal Value As Boolean)
        _InError = Value
      End Set
    End Property
    Private _InError As Boolean = False

    ''' <summary>
    ''' Method that allows a control containing other business object
    ''' information that is not actually bound to the Text property of the
    ''' control in question. This property allows the BusinessBinder to 
    ''' determine how to handle processing.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IBindable.HasAdditionalBindings
      Get
        Return False
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Override of main rendering process used to display broken rules and other UI Elements
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
      MyBase.Render(writer)

      ' Broken-rule markup follows the select's own markup and appears only while InError is True.
      ' Clearing InError hides it without clearing ErrorMessage.
      If _InError Then
        writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
        writer.Flush()
      End If

    End Sub

    ''' <summary>
    ''' Allows the Web client to specify parameters to be used during a refresh (requery)
    ''' cycle for a data source combo box binding scenario
    ''' </summary>
    ''' <param name="Parameters"></param>
    ''' <remarks></remarks>
    Private Sub PopulateList(ParamArray Parameters() As Object) Implements IWebListControl.PopulateList
      ' Design mode skips population, so no data is queried while the page is being designed.
      If Not DesignMode Then
        ' The Page must implement ITypeResolver; otherwise CType throws InvalidCastException.
        WebListControl.PopulateCombo(Me, CType(Page, VelmeNex.StrataFrame.Tools.ITypeResolver), Parameters)
      End If
    End Sub

    ''' <summary>
    ''' Public interface to allow a developer to call requery like in c/s situation...
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Requery()
      ' This call passes an empty Parameters array rather than Nothing.
      PopulateList()
    End Sub

    ''' <summary>
    ''' Public interface to allow a developer to call requery like in c/s situation...
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Requery(ParamArray Parameters() As Object)
      ' The caller's array is handed on unchanged as the ParamArray, not nested inside another
      ' array.
      PopulateList(Parameters)
    End Sub

    ''' <summary>
    ''' Specifies whether or not to persist the EnumItemsToOmit property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShouldSerializeEnumItemsToOmit() As Boolean Implements IWebListControl.ShouldSerializeEnumItemsToOmit
      ' The omit list is persisted only when it holds at least one entry.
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
      ' Persisted only when TopMostListItem.IsEmpty reports the item as not empty.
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
      ' The designer writes PopulationType only when it differs from None.
      Return _PopulationType <> ListPopulationType.None
    End Function

    ''' <summary> 
    ''' A reset routine called by the designer to clear this forms property 
    ''' </summary> 
    ''' <remarks></remarks> 
    Private Sub ResetPopulationType() Implements IWebListControl.ResetPopulationType
      _PopulationType = ListPopulationType.None
    End Sub

#Region "IDesigner Methods"

    ''' <summary>
    ''' Determines whether some property values should be serialized to the InitializeComponent() method in the parent form
    ''' </summary>
    Private Function ShouldSerializeBindingDirection() As Boolean
      Return _BindingDirection <> BindingDirections.Both
    End Function

    ''' <summary>
    ''' Reset routine if the above returns TRUE
    ''' </summary>
    Private Sub ResetBindingDirection()
      _BindingDirection = BindingDirections.Both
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
      ' Me is needed because the DataSource parameter hides the DataSource property.
      Me.DataSource = DataSource
      DataTextField = DisplayMember
      ' Both field names have to be in place before DataBind, which reads them for each item's
      ' text and value.
      DataValueField = ValueMember
      ' Items are rebuilt from the source, and old items are cleared unless AppendDataBoundItems
      ' is True. A value the binder sets afterwards must exist among the new items.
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
    Private Sub DropDownList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' The first request always populates the list. On postback, Items are restored from view
      ' state, and repopulating is opt-in because it replaces those items along with the selection
      ' posted back into them.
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
