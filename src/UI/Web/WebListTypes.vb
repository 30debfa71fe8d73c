Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports VelmeNex.StrataFrame.UI.Web

Namespace UI

    ''' <summary>
    ''' A web list control that fills itself (WebListControl.PopulateCombo) from an enumeration or
    ''' from a business object method, when the page is first requested (and on postback when
    ''' PopulateOnPostBack).
    ''' </summary>
    Public Interface IWebListControl
        Inherits IListDataSource

        Event ListPopulating(ByVal e As ListPopulatingEventArgs)
        Sub RaiseListPopulatingEvent(ByVal e As ListPopulatingEventArgs)
        Sub PopulateList(ByVal ParamArray Parameters() As Object)

        Property PopulationType() As ListPopulationType
        Property PopulationEnumName() As String
        Property PopulationDataSourceSettings() As WebListPopulationSettings
        Property PopulateOnPostBack() As Boolean
        Property SortDirection() As SortOrder
        Property Sorted() As Boolean
        Property TopMostItem() As TopMostListItem
        Property EnumItemsToOmit() As String()
        Property EnumSeparatePascalCase() As Boolean
        Property EnumTreatNumberAsCap() As Boolean
        Property EnumSeparateOccurences() As Integer

        Function ShouldSerializeEnumItemsToOmit() As Boolean
        Sub ResetEnumItemsToOmit()
        Function ShouldSerializeTopMostItem() As Boolean
        Sub ResetTopMostItem()
        Function ShouldSerializeSortDirection() As Boolean
        Sub ResetSortDirection()
        Function ShouldSerializePopulationType() As Boolean
        Sub ResetPopulationType()
    End Interface

End Namespace

Namespace UI.Web

    ''' <summary>
    ''' How a web list control fills itself from a business object: MethodToExecute
    ''' ("MethodName;Type1,Type2", the parameter types after the semicolon) fills a new instance of
    ''' BusinessObjectType; each row gives an item whose text is FormatString over the
    ''' DisplayFieldNames and whose value is the ValueMember field.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class WebListPopulationSettings
        Public Property BusinessObjectType As String = ""
        Public Property MethodToExecute As String = ""
        Public Property ValueMember As String = ""
        Public Property FormatString As String = "{0}"
        Public Property DisplayFieldNames As New List(Of String)
    End Class

    ''' <summary>
    ''' How the web ListView fills itself: MethodToExecute fills a new instance of
    ''' BusinessObjectType, as for WebListPopulationSettings, and each row shows the FormatColumns,
    ''' whose format strings index the DisplayFieldNames.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class WebListViewPopulationSettings
        Public Property BusinessObjectType As String = ""
        Public Property MethodToExecute As String = ""
        Public Property DisplayFieldNames As New List(Of String)
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public Property FormatColumns As New List(Of WebListViewPopulationColumn)
    End Class

    ''' <summary>
    ''' A column of the web ListView: its header, and either a composite format over the display
    ''' fields (PopulationType BusinessObject) or a text that RowPopulating sets (Literal).
    ''' </summary>
    Public Class WebListViewPopulationColumn
        Public Property ColumnHeader As String = ""
        Public Property PopulationType As ListViewColumnPopulationType = ListViewColumnPopulationType.BusinessObject
        Public Property FormatString As String = "{0}"
        Public Property HeaderAlignment As HorizontalAlign = HorizontalAlign.NotSet
        Public Property ColumnAlignment As HorizontalAlign = HorizontalAlign.NotSet
        Public Property ColumnWidth As Unit = Unit.Empty
    End Class

End Namespace
