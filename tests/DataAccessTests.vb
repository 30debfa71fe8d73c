Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Data
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' Saving to PostgreSQL through the SqlClient stand-in (stubs/pg-setup.sh must have started it).
''' </summary>
Public Class DataAccessTests

    ''' <summary>A business object over the test table items(item_pk serial, item_name, item_qty).</summary>
    Public Class ItemBO
        Inherits BusinessLayer
        ''' <summary>
        ''' Must name the same table that the shared constructor creates, because every fill and
        ''' save of this business object goes to it.
        ''' </summary>
        Public Overrides ReadOnly Property TableName As String
            Get
                Return "items"
            End Get
        End Property
        ''' <summary>
        ''' item_pk is a serial column, so the server assigns its value on insert; the save test
        ''' later reads it back and expects a value above zero.
        ''' </summary>
        Public Overrides ReadOnly Property PrimaryKeyFields As String()
            Get
                Return New String() {"item_pk"}
            End Get
        End Property
        ''' <summary>
        ''' The column types must match what the tests cast to: serial and integer are 32-bit in
        ''' PostgreSQL, so Integer fits, and the tests read these columns with CInt.
        ''' </summary>
        Protected Overrides Function CreateTableSchema() As DataColumn()
            Return New DataColumn() {New DataColumn("item_pk", GetType(Integer)), New DataColumn("item_name", GetType(String)), New DataColumn("item_qty", GetType(Integer))}
        End Function
        Public Sub FillByName(ByVal name As String)
            ' Unique names contain only letters and digits, so LIKE with them works as an exact
            ' match. Ordering by item_pk returns rows in insertion order, so in the save test
            ' MoveFirst reaches the row with qty 1 and MoveLast the row with qty 2.
            FillDataTable("SELECT * FROM [items] WHERE [item_name] LIKE @name ORDER BY [item_pk]", New SqlParameter("@name", name))
        End Sub
    End Class

    ''' <summary>
    ''' This string has no catalog, so it can connect before the test database exists; it is used
    ''' only to check for that database and to create it. TestConnection adds the catalog for
    ''' everything else.
    ''' </summary>
    Friend Const ServerConnection As String = "Data Source=127.0.0.1;User ID=postgres;Password=postgres"
    Friend Const TestConnection As String = ServerConnection & ";Initial Catalog=strataframe_tests"

    ''' <summary>
    ''' The steps must run in this order. The database is created first, then the table is created
    ''' over TestConnection, which needs that database, and only then is the data source registered
    ''' for the business objects.
    ''' </summary>
    Shared Sub New()
        Using Connection As New SqlConnection(ServerConnection)
            Connection.Open()
            Using Check As New SqlCommand("SELECT COUNT(*) FROM pg_database WHERE datname = 'strataframe_tests'", Connection)
                ' COUNT(*) returns a bigint in PostgreSQL, so the scalar is read with CLng; any
                ' count other than zero means the database is already there.
                If CLng(Check.ExecuteScalar()) = 0 Then
                    ' CREATE DATABASE runs on the catalog-less connection, because the target
                    ' database cannot be connected to before it exists.
                    Using Create As New SqlCommand("CREATE DATABASE [strataframe_tests]", Connection)
                        Create.ExecuteNonQuery()
                    End Using
                End If
            End Using
        End Using
        ' IF NOT EXISTS lets later runs reuse the table. Rows from earlier runs stay in it, so
        ' each test works only on rows carrying its own Unique name.
        Execute("CREATE TABLE IF NOT EXISTS items (item_pk serial PRIMARY KEY, item_name text NOT NULL, item_qty integer NOT NULL)")
        DataSourceManager.AddDataSource(New SqlDataSourceItem("", TestConnection))
    End Sub

    ''' <summary>
    ''' Opens a new connection for each call and returns the first column of the first row. For
    ''' statements with no result set, such as INSERT or UPDATE, the return value is ignored.
    ''' Calling it with no parameters passes an empty array, and AddRange then adds nothing.
    ''' </summary>
    Friend Shared Function Execute(ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As Object
        Using Connection As New SqlConnection(TestConnection)
            Connection.Open()
            Using Command As New SqlCommand(sql, Connection)
                Command.Parameters.AddRange(parameters)
                Return Command.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function Unique() As String
        ' Produces "t" followed by the 32 hexadecimal digits of a new GUID, so each test gets row
        ' names that no other test or run uses.
        Return "t" & Guid.NewGuid().ToString("N")
    End Function

    <Fact>
    Public Sub SaveWritesAddedModifiedAndDeletedRows()
        Dim Name As String = Unique()
        Dim Bo As New ItemBO
        Bo.Add()
        Bo("item_name") = Name
        Bo("item_qty") = 1
        Bo.Add()
        Bo("item_name") = Name
        Bo("item_qty") = 2
        ' Both added rows are inserted in one save. Afterwards nothing is pending, and the current
        ' row, which is the second one added, holds its server-assigned key.
        Assert.True(Bo.Save())
        Assert.False(Bo.IsDirty)
        Assert.True(CInt(Bo("item_pk")) > 0)

        ' A second object reloads the two rows from the server, so the edit and the delete work on
        ' rows as they were saved rather than on the inserting object's copies.
        Dim Reader As New ItemBO
        Reader.FillByName(Name)
        Assert.Equal(2, Reader.Count)
        Reader.MoveFirst()
        Reader.Edit()
        Reader("item_qty") = 10
        Reader.MoveLast()
        ' Passing True only marks the row as deleted, so this delete and the quantity edit are
        ' both written by the one Save that follows.
        Reader.DeleteCurrentRow(True)
        Assert.True(Reader.Save())

        ' Traced: rows with qty 1 and qty 2 were saved, the first was edited to 10 and the second
        ' deleted, which leaves exactly one row, with qty 10.
        Assert.Equal(1L, CLng(Execute("SELECT COUNT(*) FROM items WHERE item_name = @n", New SqlParameter("@n", Name))))
        Assert.Equal(10, CInt(Execute("SELECT item_qty FROM items WHERE item_name = @n", New SqlParameter("@n", Name))))
    End Sub

    <Fact>
    Public Sub DeletingWithoutMarkingRemovesTheRowAtOnce()
        Dim Name As String = Unique()
        Execute("INSERT INTO items (item_name, item_qty) VALUES (@n, 1)", New SqlParameter("@n", Name))
        Dim Bo As New ItemBO
        Bo.FillByName(Name)
        ' Without the mark argument the row is deleted on the server at once. The count is zero
        ' straight away, and no Save is needed to leave the object clean.
        Assert.True(Bo.DeleteCurrentRow())
        Assert.Equal(0L, CLng(Execute("SELECT COUNT(*) FROM items WHERE item_name = @n", New SqlParameter("@n", Name))))
        Assert.False(Bo.IsDirty)
    End Sub

    ''' <summary>Reads a row, has another user change it, and edits it locally.</summary>
    Private Function ChangedBehindTheBack(ByVal localQty As Integer, ByVal serverQty As Integer, ByVal serverName As String) As ItemBO
        Dim Name As String = Unique()
        Execute("INSERT INTO items (item_name, item_qty) VALUES (@n, 1)", New SqlParameter("@n", Name))
        Dim Bo As New ItemBO
        Bo.FillByName(Name)
        ' The business object already holds qty 1 and the original name, and the server now holds
        ' serverQty and serverName. The row is found by its original name because its key is not
        ' known here.
        Execute("UPDATE items SET item_qty = @q, item_name = @s WHERE item_name = @n", New SqlParameter("@q", serverQty), New SqlParameter("@s", serverName), New SqlParameter("@n", Name))
        Bo.Edit()
        ' Only qty is edited locally, so qty differs on both sides while the name differs only on
        ' the server.
        Bo("item_qty") = localQty
        Return Bo
    End Function

    <Fact>
    Public Sub ACollisionSavesTheChosenValueAndTakesFieldsOnlyTheServerChanged()
        Dim ServerName As String = Unique()
        Dim Bo As ItemBO = ChangedBehindTheBack(5, 7, ServerName)
        Dim Seen As RowCollision = Nothing
        ' The handler sees the one field collision, keeps the local value by refusing the server
        ' data, and marks the collision resolved so that the save can go on.
        AddHandler Bo.RowCollisionFound, Sub(e)
                                             Seen = e.Collision
                                             e.Collision.FieldCollisions.Single().AcceptServerData = False
                                             e.Resolved = True
                                         End Sub
        Assert.True(Bo.Save())
        ' Only item_qty is reported. The name changed only on the server, so it is not a collision
        ' and is taken from the server instead, as the check on item_name below shows.
        Assert.Equal("item_qty", Seen.FieldCollisions.Single().FieldName)
        Assert.Equal(5, CInt(Seen.FieldCollisions.Single().LocalValue))
        Assert.Equal(7, CInt(Seen.FieldCollisions.Single().ServerValue))
        Assert.Equal(5, CInt(Execute("SELECT item_qty FROM items WHERE item_name = @s", New SqlParameter("@s", ServerName))))
        Assert.Equal(ServerName, Bo("item_name"))
        Assert.False(Bo.IsDirty)
    End Sub

    <Fact>
    Public Sub AnUnresolvedCollisionSavesNothing()
        Dim ServerName As String = Unique()
        Dim Bo As ItemBO = ChangedBehindTheBack(5, 7, ServerName)
        ' No handler resolves the collision, so Save fails, the local edit stays pending, and the
        ' server keeps its value of 7.
        Assert.False(Bo.Save())
        Assert.True(Bo.IsDirty)
        Assert.Equal(7, CInt(Execute("SELECT item_qty FROM items WHERE item_name = @s", New SqlParameter("@s", ServerName))))
    End Sub

    <Fact>
    Public Sub WithoutConcurrencyCheckingTheLastSaveWins()
        Dim ServerName As String = Unique()
        Dim Bo As ItemBO = ChangedBehindTheBack(5, 7, ServerName)
        ' With concurrency checking off, the update writes the local 5 over the server's 7 without
        ' comparing them.
        Bo.UpdateConcurrencyType = ConcurrencyTypeOptions.NoneSpecified
        Assert.True(Bo.Save())
        ' The row is looked up by key, so the check does not depend on which name ended up stored.
        Assert.Equal(5, CInt(Execute("SELECT item_qty FROM items WHERE item_pk = @k", New SqlParameter("@k", Bo("item_pk")))))
    End Sub

    <Fact>
    Public Sub TheFormShowsTheSoftCollisionDialogAndSavesTheUsersChoice()
        Dim ServerName As String = Unique()
        Dim Bo As ItemBO = ChangedBehindTheBack(5, 7, ServerName)
        Dim Form As New StandardForm With {.PrimaryBusinessObject = Bo}
        ' Form.Save shows the collision dialog modally and blocks, so a timer polls every 100 ms
        ' for the open dialog and answers it from the message loop.
        Dim Chooser As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler Chooser.Tick, Sub()
                                     Dim Dialog As SoftCollisionDialog = System.Windows.Forms.Application.OpenForms.OfType(Of SoftCollisionDialog)().FirstOrDefault()
                                     If Dialog Is Nothing Then Return
                                     ' The timer is stopped before the dialog is answered, so a
                                     ' later tick cannot act on it a second time.
                                     Chooser.Stop()
                                     Dialog.Collision.FieldCollisions.Single().AcceptServerData = True
                                     Dialog.DialogResult = DialogResult.OK
                                 End Sub
        UiFoundationTests.WithShownForm(Form, Sub() Assert.True(Form.Save()))
        Chooser.Dispose()
        ' Accepting the server data leaves 7 both on the server and in the business object.
        Assert.Equal(7, CInt(Execute("SELECT item_qty FROM items WHERE item_name = @s", New SqlParameter("@s", ServerName))))
        Assert.Equal(7, CInt(Bo("item_qty")))
    End Sub

End Class
