Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Data

Namespace Business

    ''' <summary>
    ''' Loading and saving through the data source of the business object's Database.
    ''' </summary>
    Partial Public Class BusinessLayer

        ''' <summary>
        ''' Raised when a row that another user changed is saved; a handler lets the user choose
        ''' each field's value and sets Resolved.
        ''' </summary>
        Public Event RowCollisionFound(ByVal e As RowCollisionEventArgs)

        Private ReadOnly Property QualifiedTableName As String
            Get
                ' The schema part appears only when TableSchema is not empty, e.g. schema "dbo"
                ' and table "Orders" give "[dbo].[Orders]", and an empty schema gives "[Orders]".
                Return If(TableSchema = "", "", "[" & TableSchema & "].") & "[" & TableName & "]"
            End Get
        End Property

        ''' <summary>
        ''' Fills CurrentDataTable with the rows that the query returns.
        ''' </summary>
        Public Sub FillDataTable(ByVal selectCommand As SqlCommand)
            ' Zero is the "no limit" value of the overload below.
            FillDataTable(selectCommand, 0)
        End Sub

        ''' <summary>
        ''' Fills CurrentDataTable with at most maximumRecords of the rows that the query returns
        ''' (all of them when maximumRecords is 0).
        ''' </summary>
        Public Sub FillDataTable(ByVal selectCommand As SqlCommand, ByVal maximumRecords As Integer)
            ' Rows load into a separate table first, so a query that fails leaves CurrentDataTable
            ' as it was.
            Dim Loaded As New DataTable
            Using Connection As SqlConnection = DataSourceManager.GetDataSource(Database).CreateConnection()
                Connection.Open()
                selectCommand.Connection = Connection
                Using Adapter As New SqlDataAdapter(selectCommand)
                    ' Fill reads from the first record, and a maxRecords of 0 loads every row;
                    ' Math.Max turns a negative limit such as -5 into 0, so it also loads
                    ' everything.
                    Adapter.Fill(0, Math.Max(0, maximumRecords), Loaded)
                End Using
            End Using
            CopyDataFrom(Loaded, BusinessCloneDataType.ClearAndFillFromCompleteTable)
            ' The freshly loaded rows hold no edits, so the object leaves any adding or editing
            ' state.
            InternalEditingState = BusinessEditingState.None
        End Sub

        ''' <summary>
        ''' Fills CurrentDataTable from a select statement whose values are passed as parameters.
        ''' </summary>
        Public Sub FillDataTable(ByVal selectStatement As String, ByVal ParamArray parameters() As SqlParameter)
            Dim Command As New SqlCommand(selectStatement)
            ' An empty ParamArray adds no parameters, and the statement runs as written.
            Command.Parameters.AddRange(parameters)
            FillDataTable(Command)
        End Sub

        ''' <summary>
        ''' Writes the added, modified and deleted rows in one transaction. A modified row that
        ''' another user changed meanwhile (UpdateConcurrencyType CheckForChanged) raises
        ''' RowCollisionFound; unless it is resolved, nothing is saved and False is returned.
        ''' </summary>
        Public Function Save() As Boolean
            ' The changed rows are fixed in a list, so the write loop and the AcceptChanges loop
            ' in SaveRows both walk the same rows.
            Return SaveRows(ChangedRows().ToList())
        End Function

        Private Function SaveRows(ByVal rows As List(Of DataRow)) As Boolean
            ' Keys from the database and server values are collected here and applied only after
            ' Commit, so a rollback leaves the local rows untouched.
            Dim NewKeys As New Dictionary(Of DataRow, Object)
            Dim ServerValues As New Dictionary(Of DataRow, Dictionary(Of String, Object))
            Using Connection As SqlConnection = DataSourceManager.GetDataSource(Database).CreateConnection()
                Connection.Open()
                Using Transaction As SqlTransaction = Connection.BeginTransaction()
                    For Each Row As DataRow In rows
                        Select Case Row.RowState
                            Case DataRowState.Added
                                Dim Key As Object = InsertRow(Connection, Transaction, Row)
                                If Key IsNot Nothing Then NewKeys.Add(Row, Key)
                            Case DataRowState.Modified
                                Dim Server As Dictionary(Of String, Object) = Nothing
                                ' UpdateRow matches on the values the row was read with. When no
                                ' row matches, ResolveCollision merges in the server's changes and
                                ' retries. Server stays Nothing when the first update succeeds.
                                If Not UpdateRow(Connection, Transaction, Row, Function(f) Row(f, DataRowVersion.Original)) AndAlso Not ResolveCollision(Connection, Transaction, Row, Server) Then
                                    ' The rollback undoes the rows already written in this loop.
                                    ' No row is accepted, so every edit stays pending for another
                                    ' try.
                                    Transaction.Rollback()
                                    Return False
                                End If
                                If Server IsNot Nothing Then ServerValues.Add(Row, Server)
                            Case DataRowState.Deleted
                                ' DeleteRow throws on a collision. Leaving the Using blocks
                                ' without Commit disposes the transaction, which rolls it back.
                                DeleteRow(Connection, Transaction, Row)
                        End Select
                    Next
                    Transaction.Commit()
                End Using
            End Using
            ' Fields that only the other user changed now show the server's value locally.
            ' AcceptChanges below makes them part of the row's originals.
            For Each Pair As KeyValuePair(Of DataRow, Dictionary(Of String, Object)) In ServerValues
                For Each Field As KeyValuePair(Of String, Object) In Pair.Value
                    Pair.Key(Field.Key) = Field.Value
                Next
            Next
            ' The map is cleared on each successful save, so it holds only the keys replaced by
            ' this save.
            PrimaryKeyPostPreSaveValues.Clear()
            For Each Pair As KeyValuePair(Of DataRow, Object) In NewKeys
                ' SCOPE_IDENTITY returns a decimal, so it is converted to the key column's type,
                ' e.g. 42D becomes 42 for an Integer column.
                Dim NewKey As Object = Convert.ChangeType(Pair.Value, Pair.Key.Table.Columns(PrimaryKeyField).DataType)
                ' The temporary key is recorded before it is overwritten, so controls can map
                ' their old key to the new one.
                PrimaryKeyPostPreSaveValues.Add(Pair.Key(PrimaryKeyField), NewKey)
                Pair.Key(PrimaryKeyField) = NewKey
            Next
            For Each Row As DataRow In rows
                ' Accepting makes the written values the new originals, which the next save's
                ' where clause needs. A deleted row becomes detached here, and rows already
                ' detached are skipped.
                If Row.RowState <> DataRowState.Detached Then Row.AcceptChanges()
            Next
            DataChanged(Me, EventArgs.Empty)
            InternalEditingState = BusinessEditingState.None
            Refresh()
            ' AfterSave is raised last, so handlers see the new keys, the accepted rows and the
            ' reset editing state.
            RaiseEvent AfterSave(New AfterSaveUndoEventArgs)
            Return True
        End Function

        Private Function DataColumns(ByVal includeKey As Boolean) As List(Of DataColumn)
            ' With includeKey False, every primary key field is left out, matched without regard
            ' to case.
            Return CurrentDataTable.Columns.Cast(Of DataColumn)().Where(Function(c) includeKey OrElse Not PrimaryKeyFields.Contains(c.ColumnName, StringComparer.OrdinalIgnoreCase)).ToList()
        End Function

        Private Shared Function NewCommand(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As SqlCommand
            Return New SqlCommand With {.Connection = connection, .Transaction = transaction}
        End Function

        Private Shared Function AddParameter(ByVal command As SqlCommand, ByVal value As Object) As String
            ' Names follow the parameter count, so a command that uses AddParameter for both SET
            ' and WHERE numbers on. For example, three assignments take @p0 to @p2, and the where
            ' clause starts at @p3.
            Dim Name As String = "@p" & command.Parameters.Count
            ' A value of Nothing is sent as DBNull.
            command.Parameters.AddWithValue(Name, If(value, DBNull.Value))
            Return Name
        End Function

        ''' <summary>
        ''' Inserts the row; returns the key that the database gave it when the key is
        ''' auto-incremented, else Nothing.
        ''' </summary>
        Private Function InsertRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal row As DataRow) As Object
            Dim Command As SqlCommand = NewCommand(connection, transaction)
            ' The key column is written only when the database does not generate it.
            Dim Columns As List(Of DataColumn) = DataColumns(Not PrimaryKeyIsAutoIncremented)
            Dim Values As List(Of String) = Columns.Select(Function(c) AddParameter(Command, row(c))).ToList()
            Command.CommandText = "INSERT INTO " & QualifiedTableName & " (" & String.Join(", ", Columns.Select(Function(c) "[" & c.ColumnName & "]")) & ") VALUES (" & String.Join(", ", Values) & ")"
            If Not PrimaryKeyIsAutoIncremented Then
                Command.ExecuteNonQuery()
                Return Nothing
            End If
            ' The identity query runs in the same batch, so SCOPE_IDENTITY returns the key
            ' generated by this insert.
            Command.CommandText &= "; SELECT SCOPE_IDENTITY()"
            Return Command.ExecuteScalar()
        End Function

        ''' <summary>
        ''' The where clause that finds the row by its key and, when checked for changes, by the
        ''' values it had when it was read.
        ''' </summary>
        Private Function WhereClause(ByVal command As SqlCommand, ByVal row As DataRow, ByVal original As Func(Of String, Object), ByVal checkForChanged As Boolean) As String
            Dim Conditions As New List(Of String)
            For Each Field As String In PrimaryKeyFields
                ' Key fields are matched on their original values, so a row whose key was edited
                ' locally still finds its stored row.
                Conditions.Add("[" & Field & "] = " & AddParameter(command, original(Field)))
            Next
            If checkForChanged Then
                For Each Column As DataColumn In DataColumns(False)
                    Dim Name As String = AddParameter(command, original(Column.ColumnName))
                    ' SQL's = is never true for NULL, so a field that was NULL when read matches
                    ' only through the IS NULL branch.
                    Conditions.Add("([" & Column.ColumnName & "] = " & Name & " OR ([" & Column.ColumnName & "] IS NULL AND " & Name & " IS NULL))")
                Next
            End If
            Return " WHERE " & String.Join(" AND ", Conditions)
        End Function

        ''' <summary>
        ''' Updates the row where it still holds the original values; False when no row matched.
        ''' </summary>
        Private Function UpdateRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal row As DataRow, ByVal original As Func(Of String, Object)) As Boolean
            Dim Command As SqlCommand = NewCommand(connection, transaction)
            Dim Assignments As List(Of String) = DataColumns(False).Select(Function(c) "[" & c.ColumnName & "] = " & AddParameter(Command, row(c))).ToList()
            ' Without CheckForChanged, only the key is matched, so another user's changes are
            ' overwritten and False means the row is gone.
            Command.CommandText = "UPDATE " & QualifiedTableName & " SET " & String.Join(", ", Assignments) & WhereClause(Command, row, original, UpdateConcurrencyType = ConcurrencyTypeOptions.CheckForChanged)
            Return Command.ExecuteNonQuery() > 0
        End Function

        Private Sub DeleteRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal row As DataRow)
            Dim Command As SqlCommand = NewCommand(connection, transaction)
            Command.CommandText = "DELETE FROM " & QualifiedTableName & WhereClause(Command, row, Function(f) row(f, DataRowVersion.Original), DeleteConcurrencyType = ConcurrencyTypeOptions.CheckForChanged)
            ' Without the change check, a delete that matches no row is taken as already done.
            If Command.ExecuteNonQuery() = 0 AndAlso DeleteConcurrencyType = ConcurrencyTypeOptions.CheckForChanged Then
                Throw New DataLayerException("The record was changed or deleted by another user and was not deleted.")
            End If
        End Sub

        ''' <summary>
        ''' Reads the row as another user saved it. Fields that only the other user changed take the
        ''' server's value; fields that both changed are put to the user (RowCollisionFound). The row
        ''' is then saved over the server's values. serverValues returns the values to show locally.
        ''' </summary>
        Private Function ResolveCollision(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal row As DataRow, ByRef serverValues As Dictionary(Of String, Object)) As Boolean
            Dim Command As SqlCommand = NewCommand(connection, transaction)
            ' This select matches on the key only, to read the row as the server now holds it.
            Command.CommandText = "SELECT * FROM " & QualifiedTableName & WhereClause(Command, row, Function(f) row(f, DataRowVersion.Original), False)
            Dim Server As New DataTable
            Using Adapter As New SqlDataAdapter(Command)
                Adapter.Fill(Server)
            End Using
            If Server.Rows.Count = 0 Then Throw New DataLayerException("The record was deleted by another user.")
            Dim ServerRow As DataRow = Server.Rows(0)
            Dim Collisions As New List(Of FieldCollision)
            Dim Values As New Dictionary(Of String, Object)
            For Each Column As DataColumn In DataColumns(False)
                Dim Original As Object = row(Column, DataRowVersion.Original)
                Dim Local As Object = row(Column)
                Dim ServerValue As Object = ServerRow(Column.ColumnName)
                ' A field that the server still holds as read keeps the local value. For example,
                ' with original 5: local 5 and server 9 takes 9; local 7 and server 9 is a
                ' collision; local 9 and server 9 needs nothing.
                If Object.Equals(ServerValue, Original) Then Continue For
                If Object.Equals(Local, Original) Then
                    Values(Column.ColumnName) = ServerValue
                ElseIf Not Object.Equals(Local, ServerValue) Then
                    Collisions.Add(New FieldCollision(Column.ColumnName, FieldDescription(Column.ColumnName), Local, ServerValue))
                End If
            Next
            If Collisions.Count > 0 Then
                Dim Args As New RowCollisionEventArgs(New RowCollision(row, Collisions))
                RaiseEvent RowCollisionFound(Args)
                ' An unresolved collision returns False, and SaveRows rolls the transaction back.
                If Not Args.Resolved Then Return False
                For Each Collision As FieldCollision In Collisions
                    If Collision.AcceptServerData Then Values(Collision.FieldName) = Collision.ServerValue
                Next
            End If
            Dim Saved As Boolean
            ' The merged values are set on the row only for the update, then the user's values are
            ' put back. The row is unchanged if the transaction later rolls back, and SaveRows
            ' applies serverValues only after Commit.
            Dim Current As New Dictionary(Of String, Object)
            For Each Pair As KeyValuePair(Of String, Object) In Values
                Current(Pair.Key) = row(Pair.Key)
                row(Pair.Key) = Pair.Value
            Next
            ' The server row's values serve as the originals, so this update matches unless the
            ' row changed again after it was read.
            Saved = UpdateRow(connection, transaction, row, Function(f) ServerRow(f))
            For Each Pair As KeyValuePair(Of String, Object) In Current
                row(Pair.Key) = Pair.Value
            Next
            serverValues = Values
            Return Saved
        End Function

        ''' <summary>
        ''' The Description of the field's property, else its name.
        ''' </summary>
        Private Function FieldDescription(ByVal fieldName As String) As String
            ' The field is looked up as a property of the business object by name, and its
            ' Description comes from that property's descriptor.
            Dim Descriptor As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())(fieldName)
            If Descriptor IsNot Nothing AndAlso Not String.IsNullOrEmpty(Descriptor.Description) Then Return Descriptor.Description
            Return fieldName
        End Function

    End Class

End Namespace
