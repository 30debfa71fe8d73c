Namespace UI

    ''' <summary>
    ''' The text of one list column of a row being populated, which a RowPopulating handler sets.
    ''' </summary>
    Public Class ListViewPopulationColumnValue

        Private ReadOnly _ColumnIndex As Integer

        Public Sub New(ByVal columnIndex As Integer)
            _ColumnIndex = columnIndex
        End Sub

        Public ReadOnly Property ColumnIndex() As Integer
            Get
                Return _ColumnIndex
            End Get
        End Property

        Public Property DisplayValue As String = ""

    End Class

    ''' <summary>
    ''' The column values of a row being populated, found by their column index.
    ''' </summary>
    Public Class ListViewPopulationColumnValueCollection
        Inherits System.Collections.ObjectModel.Collection(Of ListViewPopulationColumnValue)

        ''' <summary>
        ''' The value of the column with the index, or Nothing when the row has none for it.
        ''' </summary>
        Public Function ItemByColumnIndex(ByVal index As Integer) As ListViewPopulationColumnValue
            Return Me.FirstOrDefault(Function(v) v.ColumnIndex = index)
        End Function

    End Class

End Namespace
