Namespace UI.Windows.Forms

    ''' <summary>
    ''' The kind of value a browse dialog search field takes; it decides the input control and the
    ''' operators offered.
    ''' </summary>
    Public Enum SearchFieldDataType
        ''' <summary>A text box; compared as text.</summary>
        Text = 0
        ''' <summary>A text box that takes a number.</summary>
        Numeric = 1
        ''' <summary>A date picker whose check box turns the criterion on.</summary>
        DateTime = 2
        ''' <summary>A yes/no list.</summary>
        [Boolean] = 3
        ''' <summary>A list of the values of the enum named by EnumerationType.</summary>
        Enumeration = 4
        ''' <summary>A list filled from a business object method (ListBusinessObjectType, ListMethodToExecute).</summary>
        BusinessObjectList = 5
    End Enum

    ''' <summary>
    ''' How a search field's value is compared with the field in the WHERE clause.
    ''' </summary>
    Public Enum SearchFieldOperator
        ''' <summary>BeginsWith for text fields, Equals for the others.</summary>
        [Default] = 0
        Equals = 1
        DoesNotEqual = 2
        BeginsWith = 3
        Contains = 4
        EndsWith = 5
        GreaterThan = 6
        GreaterThanOrEqualTo = 7
        LessThan = 8
        LessThanOrEqualTo = 9
        ''' <summary>Between the first and the second value, both included.</summary>
        Between = 10
    End Enum

    ''' <summary>
    ''' Where the text of a browse results column comes from.
    ''' </summary>
    Public Enum BrowseColumnPopulationType
        ''' <summary>FormatString applied to the values of BrowseResultsPopulationSettings.DisplayFieldNames.</summary>
        FormattedString = 0
        ''' <summary>The DisplayValue that a RowPopulating handler sets for the column.</summary>
        PopulatedThroughEvent = 1
    End Enum

End Namespace
