Imports System.ComponentModel

Namespace UI

    ''' <summary>
    ''' Where a self-populating list takes its items from. The list controls name the values in
    ''' several ways: Unknown is None, Enumeration is Enum, and BusinessObject and
    ''' UseDisplayAndDropDown are BusinessObjectMethod (a business object method fills a table
    ''' with a display, a drop-down and a value column).
    ''' </summary>
    Public Enum ListPopulationType
        None = 0
        Unknown = 0
        [Enum] = 1
        Enumeration = 1
        BusinessObjectMethod = 2
        BusinessObject = 2
        UseDisplayAndDropDown = 2
    End Enum

    ''' <summary>
    ''' The type of the value column of a populated list. String (also named System_String),
    ''' Int32 and Int64 give values of that type; UseValueMember and Object keep each value as
    ''' it comes (the enumeration value, or the business object field).
    ''' </summary>
    Public Enum ListValueMemberDataType
        UseValueMember = 0
        [Object] = 1
        Int32 = 2
        Int64 = 3
        [String] = 4
        System_String = 4
    End Enum

    ''' <summary>
    ''' A list control that gives its items to SetDataSource: a table with the display member
    ''' and the value member.
    ''' </summary>
    Public Interface IListDataSource
        Sub SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String)
    End Interface

    ''' <summary>
    ''' A Windows Forms list that fills itself (ListControl.PopulateCombo) from an enumeration or
    ''' from a business object method, with an optional top-most item.
    ''' </summary>
    Public Interface IListControl
        Inherits IListDataSource

        Delegate Sub ListPopulatingEventHandler(ByVal e As ListPopulatingEventArgs)

        ''' <summary>
        ''' Raised when the business object method needs parameters that the caller did not give:
        ''' the handler puts their values into e.Parameters.
        ''' </summary>
        Event ListPopulating As ListPopulatingEventHandler

        Property PopulationType() As ListPopulationType
        Property PopulationEnumName() As String
        Property PopulationDataSourceSettings() As ListPopulationSettings
        Property ValueMemberDataType() As ListValueMemberDataType
        Property TopMostItem() As TopMostListItem
        Property Sorted() As Boolean
        Property SortDirection() As SortOrder
        Property EnumItemsToOmit() As String()
        Property EnumSeparatePascalCase() As Boolean
        Property EnumTreatNumberAsCap() As Boolean
        Property EnumSeparateOccurences() As Integer

        Sub PopulateList(ByVal ParamArray Parameters() As Object)
        Sub RaiseListPopulatingEvent(ByVal e As ListPopulatingEventArgs)

        Function ShouldSerializeTopMostItem() As Boolean
        Sub ResetTopMostItem()
        Function ShouldSerializeSortDirection() As Boolean
        Sub ResetSortDirection()
        Function ShouldSerializePopulationType() As Boolean
        Sub ResetPopulationType()
        Function ShouldSerializeEnumItemsToOmit() As Boolean
        Sub ResetEnumItemsToOmit()
    End Interface

    ''' <summary>
    ''' A control that fills itself when its form loads, as PopulateOnLoad says.
    ''' </summary>
    Public Interface IPopulateOnFormLoad
        Inherits IInitOnFormLoad
        Property PopulateOnLoad() As PopulateOnLoadOptions
    End Interface

    ''' <summary>
    ''' How a list is filled from a business object: an instance of BusinessObjectType runs
    ''' MethodToExecute ("Name;Type,Type", the parameter types after the semicolon), and each of
    ''' its rows gives an item whose text is FormatString over the DisplayFieldNames values
    ''' ({0} is the first field) and whose value is the ValueMember field.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class ListPopulationSettings

        Private _DisplayFieldNames As New List(Of String)

        ''' <summary>
        ''' The type name of the business object (namespace-qualified).
        ''' </summary>
        Public Property BusinessObjectType As String = ""

        ''' <summary>
        ''' The fill method and its parameter types, such as "FillAll;" or
        ''' "FillByCity;System.String".
        ''' </summary>
        Public Property MethodToExecute As String = ""

        ''' <summary>
        ''' The fields whose values fill FormatString and DropDownFormatString.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Property DisplayFieldNames As List(Of String)
            Get
                Return _DisplayFieldNames
            End Get
            Set(ByVal value As List(Of String))
                _DisplayFieldNames = If(value, New List(Of String))
            End Set
        End Property

        ''' <summary>
        ''' The text of an item, such as "{0} - {1}".
        ''' </summary>
        Public Property FormatString As String = "{0}"

        ''' <summary>
        ''' The text of an item in the drop-down of a multi-column combo box (columns separated by
        ''' the combo box's ColumnSeparator); empty for none.
        ''' </summary>
        Public Property DropDownFormatString As String = ""

        ''' <summary>
        ''' The field whose value is the item's value.
        ''' </summary>
        Public Property ValueMember As String = ""

    End Class

    ''' <summary>
    ''' An item shown above the populated items, such as "(none)", with its own value.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class TopMostListItem

        Public Sub New()
            Me.New("", Nothing)
        End Sub

        Public Sub New(ByVal description As String, ByVal value As Object)
            TopMostDescription = If(description, "")
            TopMostValue = value
        End Sub

        ''' <summary>
        ''' The text of the item.
        ''' </summary>
        Public Property TopMostDescription As String = ""

        ''' <summary>
        ''' The value of the item, converted to the type of the list's values.
        ''' </summary>
        <TypeConverter(GetType(StringConverter))>
        Public Property TopMostValue As Object

        ''' <summary>
        ''' The drop-down text of the item in a multi-column combo box; empty to use the
        ''' description.
        ''' </summary>
        Public Property TopMostDropDown As String = ""

        ''' <summary>
        ''' True when the item has neither a description nor a value, so that no top-most item is
        ''' shown.
        ''' </summary>
        Public Function IsEmpty() As Boolean
            Return String.IsNullOrEmpty(TopMostDescription) AndAlso (TopMostValue Is Nothing OrElse IsDBNull(TopMostValue) OrElse TopMostValue.ToString().Length = 0)
        End Function

        Public Overrides Function ToString() As String
            Return TopMostDescription
        End Function

    End Class

    ''' <summary>
    ''' One parameter of a business object fill method: its type, and the value that a
    ''' ListPopulating handler gives it.
    ''' </summary>
    Public Class ListParameterItem

        Private ReadOnly _ParameterType As Type

        Public Sub New(ByVal parameterType As Type)
            _ParameterType = parameterType
        End Sub

        Public ReadOnly Property ParameterType As Type
            Get
                Return _ParameterType
            End Get
        End Property

        Public Property Value As Object

    End Class

    ''' <summary>
    ''' The parameters of the business object method that fills a list, in order; a handler of
    ''' ListPopulating sets their values.
    ''' </summary>
    Public Class ListPopulatingEventArgs
        Inherits EventArgs

        Private ReadOnly _Parameters As New List(Of ListParameterItem)

        Public ReadOnly Property Parameters As List(Of ListParameterItem)
            Get
                Return _Parameters
            End Get
        End Property

        ''' <summary>
        ''' The values of the parameters, in order, for the method call.
        ''' </summary>
        Public Function ToValueArray() As Object()
            Return _Parameters.Select(Function(p) p.Value).ToArray()
        End Function

    End Class

End Namespace
