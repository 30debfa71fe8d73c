Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Data

Namespace Business

    Partial Public Class BusinessLayer

        ''' <summary>
        ''' Fills CurrentDataTable with at most maximumRecords of the rows that the query returns
        ''' (all of them when maximumRecords is 0).
        ''' </summary>
        Public Sub FillDataTable(ByVal selectCommand As SqlCommand, ByVal maximumRecords As Integer)
            Dim Loaded As New DataTable
            Using Connection As SqlConnection = DataSourceManager.GetDataSource(Database).CreateConnection()
                Connection.Open()
                selectCommand.Connection = Connection
                Using Adapter As New SqlDataAdapter(selectCommand)
                    Adapter.Fill(0, Math.Max(0, maximumRecords), Loaded)
                End Using
            End Using
            CopyDataFrom(Loaded, BusinessCloneDataType.ClearAndFillFromCompleteTable)
            InternalEditingState = BusinessEditingState.None
        End Sub

    End Class

End Namespace
