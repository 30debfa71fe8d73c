Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Data
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.DBEngine.SQL

''' <summary>
''' The example's business object: the rows of the "customers" table, declared the way the
''' framework's generated business objects are, loaded from the database of the connection chosen
''' in the ConnectionWizard, where PrepareDatabase makes the table (with sample rows) when missing.
''' </summary>
Public Class CustomerBO
    Inherits BusinessLayer

    ''' <summary>
    ''' Shared by all instances; PrimaryKeyFields returns this same array.
    ''' </summary>
    Private Shared ReadOnly _PrimaryKeyFields As String() = New String() {"cust_pk"}
    ''' <summary>
    ''' Sized for the six fields added in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly _PropertyDescriptors As New PropertyDescriptorDictionary(6)

    ''' <summary>
    ''' Runs once, before the type is first used. It maps each column name to a descriptor that
    ''' reads and writes the typed property of that field.
    ''' </summary>
    Shared Sub New()
        _PropertyDescriptors.Add("cust_pk", New FieldDescriptor(CustomerBOFieldNames.cust_pk, GetType(System.Int32)))
        _PropertyDescriptors.Add("cust_name", New FieldDescriptor(CustomerBOFieldNames.cust_name, GetType(System.String)))
        _PropertyDescriptors.Add("cust_active", New FieldDescriptor(CustomerBOFieldNames.cust_active, GetType(System.Boolean)))
        _PropertyDescriptors.Add("cust_credit", New FieldDescriptor(CustomerBOFieldNames.cust_credit, GetType(System.Decimal)))
        _PropertyDescriptors.Add("cust_type", New FieldDescriptor(CustomerBOFieldNames.cust_type, GetType(System.Int32)))
        _PropertyDescriptors.Add("cust_since", New FieldDescriptor(CustomerBOFieldNames.cust_since, GetType(System.DateTime)))
    End Sub

    ''' <summary>
    ''' True once PrepareDatabase reached the database.
    ''' </summary>
    Public Shared Property DatabaseAvailable As Boolean

    ''' <summary>
    ''' Makes the database of the default data source (the connection chosen in the
    ''' ConnectionWizard, see Program.SetDataSources), the customers table and its sample rows
    ''' when they are missing. Without a data source, or when the server cannot be reached,
    ''' DatabaseAvailable stays False.
    ''' </summary>
    Public Shared Sub PrepareDatabase()
        Dim Source As SqlDataSourceItem = Nothing
        ' Without a default data source the method returns at once and DatabaseAvailable keeps its
        ' value.
        If Not DataSourceManager.DataSources.TryGetValue("", Source) Then Return
        Dim ConnectionString As String = Source.ConnectionString
        Try
            Dim Builder As New SqlConnectionStringBuilder(ConnectionString)
            Using Server As New SQLServerSchema(Builder.DataSource, Builder.UserID, Builder.Password)
                ' A server that cannot be reached is reported through ErrorOccurred rather than an
                ' exception, so the method returns with DatabaseAvailable unchanged.
                If Server.ErrorOccurred Then Return
                ' The catalog is created only when it is missing. If creating it fails, the method
                ' returns before any table work.
                If Not Server.IsDatabase(Builder.InitialCatalog) AndAlso
                   Not New SQLStructure().CreateDatabase(Builder.InitialCatalog, Builder.DataSource, Builder.UserID, Builder.Password) Then Return
            End Using
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                ' The table is created only when absent. Its column defaults (active true, credit
                ' 0, type 1) match what SetDefaultValues gives a new row.
                Using Create As New SqlCommand("CREATE TABLE IF NOT EXISTS customers (cust_pk serial PRIMARY KEY, cust_name text NOT NULL, cust_active boolean NOT NULL DEFAULT true, cust_credit numeric(12,2) NOT NULL DEFAULT 0, cust_type integer NOT NULL DEFAULT 1, cust_since timestamp NOT NULL DEFAULT now())", Connection)
                    Create.ExecuteNonQuery()
                End Using
                Using Count As New SqlCommand("SELECT COUNT(*) FROM [customers]", Connection)
                    ' Sample rows are inserted only into an empty table, so an existing table's
                    ' data is never changed. The count is converted with CLng, whatever integer
                    ' type the server returns.
                    If CLng(Count.ExecuteScalar()) = 0 Then
                        ' Each tuple holds name, active, credit, type and customer-since date, in
                        ' that order. Type 2 rows are business customers and type 1 private ones.
                        For Each Sample In {Tuple.Create("Ann Archer", True, 1200D, 1, #3/1/2019#), Tuple.Create("Anderson Tools", True, 56000D, 2, #9/15/2015#),
                                            Tuple.Create("Bertram Baker", False, 0D, 1, #1/20/2021#), Tuple.Create("Brightside Ltd", True, 23000D, 2, #6/2/2017#),
                                            Tuple.Create("Carla Cruz", True, 800D, 1, #11/11/2022#), Tuple.Create("Annex Supplies", True, 9100D, 2, #4/30/2020#)}
                            ' Each row gets its own parameterized command, so the values are sent
                            ' as parameters rather than spliced into the SQL text.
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
            ' Set only after the database, the table and any samples are in place.
            DatabaseAvailable = True
        Catch ex As SqlException
            ' Only SqlException is caught here. Any other exception leaves DatabaseAvailable as it
            ' was and reaches the caller.
            DatabaseAvailable = False
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
        ' A customer must have a name before the row passes its rules.
        RequiredFields.Add(New RequiredField With {.FieldName = "cust_name"})
    End Sub

    ''' <summary>
    ''' The enum names match the column names. FieldDescriptor and GetFieldEnumType both rely on
    ''' this set of six values.
    ''' </summary>
    Public Enum CustomerBOFieldNames
        cust_pk
        cust_name
        cust_active
        cust_credit
        ''' <summary>1 private, 2 business.</summary>
        cust_type
        cust_since
    End Enum

#Region " Table Declaration "

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return "customers"
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryKeyFields() As String()
        Get
            Return _PrimaryKeyFields
        End Get
    End Property

    ''' <summary>
    ''' One column per enum value, with the same names and types as the descriptors.
    ''' </summary>
    Protected Overrides Function CreateTableSchema() As DataColumn()
        Return New DataColumn() {New DataColumn("cust_pk", GetType(System.Int32)),
                                 New DataColumn("cust_name", GetType(System.String)),
                                 New DataColumn("cust_active", GetType(System.Boolean)),
                                 New DataColumn("cust_credit", GetType(System.Decimal)),
                                 New DataColumn("cust_type", GetType(System.Int32)),
                                 New DataColumn("cust_since", GetType(System.DateTime))}
    End Function

    Public Overrides Function GetFieldEnumType() As Type
        Return GetType(CustomerBOFieldNames)
    End Function

    Protected Overrides ReadOnly Property PropertyDescriptors() As PropertyDescriptorDictionary
        Get
            Return _PropertyDescriptors
        End Get
    End Property

#End Region

#Region " Fields "

    ''' <summary>
    ''' Browsable(False) hides these properties from property grids and designers.
    ''' </summary>
    <Browsable(False), Description("Customer key")>
    Public Property cust_pk() As System.Int32
        Get
            ' Reads from the current row, so a row must be current before any of these properties
            ' is used.
            Return CType(CurrentRow.Item("cust_pk"), System.Int32)
        End Get
        Set(ByVal value As System.Int32)
            CurrentRow.Item("cust_pk") = value
        End Set
    End Property

    <Browsable(False), Description("Name")>
    Public Property cust_name() As System.String
        Get
            Return CType(CurrentRow.Item("cust_name"), System.String)
        End Get
        Set(ByVal value As System.String)
            CurrentRow.Item("cust_name") = value
        End Set
    End Property

    <Browsable(False), Description("Active")>
    Public Property cust_active() As System.Boolean
        Get
            Return CType(CurrentRow.Item("cust_active"), System.Boolean)
        End Get
        Set(ByVal value As System.Boolean)
            CurrentRow.Item("cust_active") = value
        End Set
    End Property

    <Browsable(False), Description("Credit limit")>
    Public Property cust_credit() As System.Decimal
        Get
            Return CType(CurrentRow.Item("cust_credit"), System.Decimal)
        End Get
        Set(ByVal value As System.Decimal)
            CurrentRow.Item("cust_credit") = value
        End Set
    End Property

    <Browsable(False), Description("Customer type")>
    Public Property cust_type() As System.Int32
        Get
            Return CType(CurrentRow.Item("cust_type"), System.Int32)
        End Get
        Set(ByVal value As System.Int32)
            CurrentRow.Item("cust_type") = value
        End Set
    End Property

    <Browsable(False), Description("Customer since")>
    Public Property cust_since() As System.DateTime
        Get
            Return CType(CurrentRow.Item("cust_since"), System.DateTime)
        End Get
        Set(ByVal value As System.DateTime)
            CurrentRow.Item("cust_since") = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Fills the business object with every customer of the customers table, in key order.
    ''' </summary>
    Public Sub FillAll()
        ' Replaces the contents with every row of the table, in ascending key order.
        FillDataTable("SELECT * FROM [customers] ORDER BY [cust_pk]")
    End Sub

    ''' <summary>
    ''' A new row starts active, as a private customer (type 1), with today's date as its
    ''' customer-since value.
    ''' </summary>
    Private Sub CustomerBO_SetDefaultValues() Handles Me.SetDefaultValues
        cust_active = True
        cust_type = 1
        cust_since = Date.Today
    End Sub

    ''' <summary>
    ''' Reads and writes one field of the current row through the typed property.
    ''' </summary>
    Private Class FieldDescriptor
        Inherits FieldPropertyDescriptor(Of CustomerBOFieldNames)

        ''' <summary>
        ''' The field value tells GetValue and SetValue which typed property to use.
        ''' </summary>
        Public Sub New(ByVal field As CustomerBOFieldNames, ByVal fieldType As System.Type)
            MyBase.New(field, fieldType)
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Dim Bo As CustomerBO = CType(component, CustomerBO)
            ' Goes through the typed property, so reads convert the value the same way the
            ' property does.
            Select Case Field
                Case CustomerBOFieldNames.cust_pk : Return Bo.cust_pk
                Case CustomerBOFieldNames.cust_name : Return Bo.cust_name
                Case CustomerBOFieldNames.cust_active : Return Bo.cust_active
                Case CustomerBOFieldNames.cust_credit : Return Bo.cust_credit
                Case CustomerBOFieldNames.cust_type : Return Bo.cust_type
                Case CustomerBOFieldNames.cust_since : Return Bo.cust_since
                ' Reached only for a value outside the six declared fields.
                Case Else : Throw New BusinessLayerException("Field not supported.")
            End Select
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            Dim Bo As CustomerBO = CType(component, CustomerBO)
            ' The value is converted to the field's type with CType before it is assigned through
            ' the property.
            Select Case Field
                Case CustomerBOFieldNames.cust_pk : Bo.cust_pk = CType(value, System.Int32)
                Case CustomerBOFieldNames.cust_name : Bo.cust_name = CType(value, System.String)
                Case CustomerBOFieldNames.cust_active : Bo.cust_active = CType(value, System.Boolean)
                Case CustomerBOFieldNames.cust_credit : Bo.cust_credit = CType(value, System.Decimal)
                Case CustomerBOFieldNames.cust_type : Bo.cust_type = CType(value, System.Int32)
                Case CustomerBOFieldNames.cust_since : Bo.cust_since = CType(value, System.DateTime)
                Case Else : Throw New BusinessLayerException("Field not supported.")
            End Select
        End Sub

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return GetType(CustomerBO)
            End Get
        End Property
    End Class

End Class
