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

        ''' <summary>
        ''' Puts back the rows and the position kept under the key and leaves the editing state;
        ''' False when there is no snapshot of that key.
        ''' </summary>
        Public Function RestoreCurrentDataTableFromSnapshot(ByVal snapshotKey As String) As Boolean
            Dim Snapshot As KeyValuePair(Of DataTable, Integer)
            If Not _Snapshots.TryGetValue(If(snapshotKey, ""), Snapshot) Then Return False
            CurrentDataTable.Clear()
            For Each Row As DataRow In Snapshot.Key.Rows
                CurrentDataTable.ImportRow(Row)
            Next
            _BrokenRules.Clear()
            InternalEditingState = BusinessEditingState.None
            If Snapshot.Value >= 0 AndAlso Snapshot.Value < Count Then
                _RowIndex = Snapshot.Value
                Refresh()
            Else
                MoveToRow(Nothing)
            End If
            DataChanged(Me, EventArgs.Empty)
            Return True
        End Function

    End Class

End Namespace
