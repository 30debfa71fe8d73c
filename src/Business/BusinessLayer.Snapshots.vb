Namespace Business

    Partial Public Class BusinessLayer

        Private ReadOnly _Snapshots As New Dictionary(Of String, KeyValuePair(Of DataTable, Integer))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Keeps a copy of CurrentDataTable (its rows with their states and original values) and
        ''' of the current position under the key, replacing an earlier snapshot of that key; the
        ''' ListView takes one before it adds or edits a row through its child form.
        ''' </summary>
        Public Sub SaveCurrentDataTableToSnapshot(ByVal snapshotKey As String)
            _Snapshots(If(snapshotKey, "")) = New KeyValuePair(Of DataTable, Integer)(CurrentDataTable.Copy(), CurrentRowIndex)
        End Sub

    End Class

End Namespace
