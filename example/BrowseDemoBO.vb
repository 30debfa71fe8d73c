Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Data

''' <summary>
''' The example's database-backed customers: the rows of the "customers" table (cust_pk serial,
''' cust_name, cust_active, cust_credit, cust_type, cust_since) of the example database, which
''' PrepareDatabase makes with a few sample rows.
''' </summary>
Public Class BrowseDemoBO
    Inherits BusinessLayer

    ''' <summary>
    ''' The example database on the local server; STRATAFRAME_EXAMPLE_CONNECTION replaces it.
    ''' </summary>
    Public Shared ReadOnly Property ConnectionString As String
        Get
            Dim FromEnvironment As String = Environment.GetEnvironmentVariable("STRATAFRAME_EXAMPLE_CONNECTION")
            If Not String.IsNullOrEmpty(FromEnvironment) Then Return FromEnvironment
            Return "Data Source=127.0.0.1;User ID=postgres;Password=postgres;Initial Catalog=strataframe_example"
        End Get
    End Property

    ''' <summary>
    ''' True once PrepareDatabase reached the database.
    ''' </summary>
    Public Shared Property DatabaseAvailable As Boolean

    ''' <summary>
    ''' Registers the data source, and makes the database, the customers table and its sample rows
    ''' when they are missing. A server that cannot be reached leaves DatabaseAvailable False.
    ''' </summary>
    Public Shared Sub PrepareDatabase()
        DataSourceManager.AddDataSource(New SqlDataSourceItem("", ConnectionString))
        Try
            Dim Builder As New SqlConnectionStringBuilder(ConnectionString)
            Dim Database As String = Builder.InitialCatalog
            Builder.Remove("Initial Catalog")
            Using Server As New SqlConnection(Builder.ConnectionString)
                Server.Open()
                Using Check As New SqlCommand("SELECT COUNT(*) FROM pg_database WHERE datname = @name", Server)
                    Check.Parameters.AddWithValue("@name", Database.ToLowerInvariant())
                    If CLng(Check.ExecuteScalar()) = 0 Then
                        Using Create As New SqlCommand("CREATE DATABASE [" & Database.Replace("]", "]]") & "]", Server)
                            Create.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Using Create As New SqlCommand("CREATE TABLE IF NOT EXISTS customers (cust_pk serial PRIMARY KEY, cust_name text NOT NULL, cust_active boolean NOT NULL DEFAULT true, cust_credit numeric(12,2) NOT NULL DEFAULT 0, cust_type integer NOT NULL DEFAULT 1, cust_since timestamp NOT NULL DEFAULT now())", Connection)
                    Create.ExecuteNonQuery()
                End Using
                Using Count As New SqlCommand("SELECT COUNT(*) FROM [customers]", Connection)
                    If CLng(Count.ExecuteScalar()) = 0 Then
                        For Each Sample In {Tuple.Create("Ann Archer", True, 1200D, 1, #3/1/2019#), Tuple.Create("Anderson Tools", True, 56000D, 2, #9/15/2015#),
                                            Tuple.Create("Bertram Baker", False, 0D, 1, #1/20/2021#), Tuple.Create("Brightside Ltd", True, 23000D, 2, #6/2/2017#),
                                            Tuple.Create("Carla Cruz", True, 800D, 1, #11/11/2022#), Tuple.Create("Annex Supplies", True, 9100D, 2, #4/30/2020#)}
                            Using Insert As New SqlCommand("INSERT INTO [customers] ([cust_name], [cust_active], [cust_credit], [cust_type], [cust_since]) VALUES (@n, @a, @c, @t, @s)", Connection)
                                Insert.Parameters.AddWithValue("@n", Sample.Item1)
                                Insert.Parameters.AddWithValue("@a", Sample.Item2)
                                Insert.Parameters.AddWithValue("@c", Sample.Item3)
                                Insert.Parameters.AddWithValue("@t", Sample.Item4)
                                Insert.Parameters.AddWithValue("@s", Sample.Item5)
                                Insert.ExecuteNonQuery()
                            End Using
                        Next
                    End If
                End Using
            End Using
            DatabaseAvailable = True
        Catch ex As SqlException
            DatabaseAvailable = False
        End Try
    End Sub

    Public Overrides ReadOnly Property TableName As String
        Get
            Return "customers"
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryKeyFields As String()
        Get
            Return New String() {"cust_pk"}
        End Get
    End Property

    Protected Overrides Function CreateTableSchema() As DataColumn()
        Return New DataColumn() {New DataColumn("cust_pk", GetType(Integer)), New DataColumn("cust_name", GetType(String)),
                                 New DataColumn("cust_active", GetType(Boolean)), New DataColumn("cust_credit", GetType(Decimal)),
                                 New DataColumn("cust_type", GetType(Integer)), New DataColumn("cust_since", GetType(DateTime))}
    End Function

    ''' <summary>
    ''' Loads every customer, in key order.
    ''' </summary>
    Public Sub FillAll()
        FillDataTable("SELECT * FROM [customers] ORDER BY [cust_pk]")
    End Sub

End Class
