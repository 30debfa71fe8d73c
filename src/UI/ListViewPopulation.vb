Namespace UI

    ''' <summary>
    ''' Where the text of a list view column comes from. The Windows Forms ListView formats a
    ''' String column from the row's fields (FormatString over DisplayFieldNames) and leaves a
    ''' BusinessObject column to its RowPopulating handlers (through e.Values); the web ListView
    ''' formats a BusinessObject column from the fields and leaves a Literal column to its
    ''' handlers.
    ''' </summary>
    Public Enum ListViewColumnPopulationType
        [String] = 0
        BusinessObject = 1
        Literal = 2
    End Enum

    ''' <summary>
    ''' One column of a Windows Forms ListView filled from a business object.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Class ListViewPopulationColumn

        Public Property PopulationType As ListViewColumnPopulationType = ListViewColumnPopulationType.String

        ''' <summary>
        ''' The text of a String column, such as "{1}, {0}" ({0} is the first display field).
        ''' </summary>
        Public Property FormatString As String = "{0}"

    End Class

    ''' <summary>
    ''' The value that a RowPopulating handler gives one column of the row being filled.
    ''' </summary>
    Public Class ListViewPopulationColumnValue

        Private ReadOnly _ColumnIndex As Integer

        Public Sub New(ByVal columnIndex As Integer)
            _ColumnIndex = columnIndex
        End Sub

        Public ReadOnly Property ColumnIndex As Integer
            Get
                Return _ColumnIndex
            End Get
        End Property

        Public Property DisplayValue As Object

    End Class

    ''' <summary>
    ''' The handler-filled column values of the row being filled.
    ''' </summary>
    Public Class ListViewPopulationColumnValueCollection
        Inherits System.Collections.ObjectModel.Collection(Of ListViewPopulationColumnValue)

        ''' <summary>
        ''' The value of the column, or Nothing when the column is not filled by handlers.
        ''' </summary>
        Public Function ItemByColumnIndex(ByVal index As Integer) As ListViewPopulationColumnValue
            For Each Value As ListViewPopulationColumnValue In Me
                If Value.ColumnIndex = index Then Return Value
            Next
            Return Nothing
        End Function

    End Class

End Namespace
