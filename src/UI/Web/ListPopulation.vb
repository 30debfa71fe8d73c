Namespace UI

    ''' <summary>
    ''' A list control that takes its items from a data source (a table with a display and a value
    ''' column).
    ''' </summary>
    Public Interface IListDataSource
        Sub SetDataSource(ByVal DataSource As Object, ByVal DisplayMember As String, ByVal ValueMember As String)
    End Interface

    ''' <summary>
    ''' Where a self-populating list takes its items from.
    ''' </summary>
    Public Enum ListPopulationType
        ''' <summary>The list is filled by the page's own code.</summary>
        None = 0
        ''' <summary>The values of the enumeration named by PopulationEnumName.</summary>
        [Enum] = 1
        ''' <summary>The rows that a business object method fills (PopulationDataSourceSettings).</summary>
        BusinessObject = 2
    End Enum

    ''' <summary>
    ''' An item put at the top of a self-populating list (for example "(none)"); empty when both its
    ''' description and its value are empty.
    ''' </summary>
    Public Class TopMostListItem

        Public Sub New()
            Me.New("", Nothing)
        End Sub

        Public Sub New(ByVal description As String, ByVal value As Object)
            TopMostDescription = description
            TopMostValue = value
        End Sub

        Public Property TopMostDescription As String
        Public Property TopMostValue As Object

        Public Function IsEmpty() As Boolean
            Return String.IsNullOrEmpty(TopMostDescription) AndAlso (TopMostValue Is Nothing OrElse IsDBNull(TopMostValue) OrElse TopMostValue.ToString().Length = 0)
        End Function

    End Class

    ''' <summary>
    ''' One parameter of the business object method that fills a list; a ListPopulating handler
    ''' sets its Value.
    ''' </summary>
    Public Class ListParameterItem

        Public Sub New(ByVal parameterType As Type)
            Me.ParameterType = parameterType
        End Sub

        Public ReadOnly Property ParameterType As Type
        Public Property Value As Object

    End Class

    ''' <summary>
    ''' Raised before a list fills itself through a business object method with parameters that the
    ''' caller did not give: the handlers set the values of Parameters, in the method's order.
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
        ''' The parameter values, each converted to its parameter's type where it is not of it.
        ''' </summary>
        Public Function ToValueArray() As Object()
            Dim Values(_Parameters.Count - 1) As Object
            For Index As Integer = 0 To _Parameters.Count - 1
                Dim Item As ListParameterItem = _Parameters(Index)
                Values(Index) = Item.Value
                If Item.Value IsNot Nothing AndAlso Item.ParameterType IsNot Nothing AndAlso Not Item.ParameterType.IsInstanceOfType(Item.Value) Then
                    Values(Index) = If(Item.ParameterType.IsEnum, [Enum].Parse(Item.ParameterType, Item.Value.ToString(), True), Convert.ChangeType(Item.Value, Item.ParameterType))
                End If
            Next
            Return Values
        End Function

    End Class

    ''' <summary>
    ''' How a list view column gets its text: formatted from business object fields, or set by a
    ''' RowPopulating handler.
    ''' </summary>
    Public Enum ListViewColumnPopulationType
        BusinessObject = 0
        Literal = 1
    End Enum

    ''' <summary>
    ''' The text of one Literal column of a list view row, which a RowPopulating handler sets.
    ''' </summary>
    Public Class ListViewPopulationColumnValue

        Public Sub New(ByVal columnIndex As Integer)
            Me.ColumnIndex = columnIndex
        End Sub

        Public ReadOnly Property ColumnIndex As Integer
        Public Property DisplayValue As String = ""

    End Class

    Public Class ListViewPopulationColumnValueCollection
        Inherits List(Of ListViewPopulationColumnValue)

        ''' <summary>
        ''' The value of the column at the index, or Nothing when that column is not a Literal one.
        ''' </summary>
        Public Function ItemByColumnIndex(ByVal index As Integer) As ListViewPopulationColumnValue
            Return Me.FirstOrDefault(Function(Value) Value.ColumnIndex = index)
        End Function

    End Class

    ''' <summary>
    ''' An error of a user interface control, such as a failed binding or list population.
    ''' </summary>
    Public Class UIException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
