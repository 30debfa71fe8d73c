Imports VelmeNex.StrataFrame.Business

Public Enum CustomerLevel
    Bronze = 0
    Silver = 1
    Gold = 2
    PlatinumPartner = 3
End Enum

''' <summary>
''' The web example's business object: customers, kept in memory. A name is required, the credit
''' may not be negative and an e-mail address needs an "@".
''' </summary>
Public Class CustomersBO
    Inherits BusinessLayer

    ''' <summary>
    ''' The example's stand-in for the customers table, shared by all sessions. With the data
    ''' layer, FillAll and Save read and write the database instead (the one place where the
    ''' example would switch to it).
    ''' </summary>
    Private Shared ReadOnly Store As DataTable = CreateStore()

    Public Sub New()
        RequiredFields.Add(New RequiredField With {.FieldName = "name", .FieldType = SqlDbType.VarChar})
    End Sub

    Public Overrides ReadOnly Property TableName As String
        Get
            Return "customers"
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryKeyFields As String()
        Get
            Return New String() {"id"}
        End Get
    End Property

    Protected Overrides Function CreateTableSchema() As DataColumn()
        Return New DataColumn() {
            New DataColumn("id", GetType(Integer)),
            New DataColumn("name", GetType(String)),
            New DataColumn("email", GetType(String)),
            New DataColumn("active", GetType(Boolean)),
            New DataColumn("level", GetType(Integer)),
            New DataColumn("credit", GetType(Decimal)),
            New DataColumn("referred_by", GetType(Integer))}
    End Function

    ''' <summary>
    ''' The customer's level, held as its number in the "level" field.
    ''' </summary>
    Public Property Level As CustomerLevel
        Get
            Return CType(CInt(CurrentRow("level")), CustomerLevel)
        End Get
        Set(ByVal value As CustomerLevel)
            CurrentRow("level") = CInt(value)
        End Set
    End Property

    Private Shared Function CreateStore() As DataTable
        Dim Table As DataTable = New CustomersBO().CurrentDataTable.Clone()
        Table.PrimaryKey = New DataColumn() {Table.Columns("id")}
        Table.Rows.Add(1, "Ada Lovelace", "ada@example.org", True, CustomerLevel.Gold, 1200D, 0)
        Table.Rows.Add(2, "Charles Babbage", "charles@example.org", True, CustomerLevel.Silver, 340.5D, 1)
        Table.Rows.Add(3, "Grace Hopper", "grace@example.org", True, CustomerLevel.PlatinumPartner, 5000D, 1)
        Table.Rows.Add(4, "Alan Turing", "alan@example.org", False, CustomerLevel.Bronze, 0D, 3)
        Table.Rows.Add(5, "Edsger Dijkstra", "", True, CustomerLevel.Silver, 75.25D, 3)
        Table.Rows.Add(6, "Barbara Liskov", "barbara@example.org", True, CustomerLevel.Gold, 910D, 2)
        Table.Rows.Add(7, "Donald Knuth", "don@example.org", False, CustomerLevel.Bronze, 12D, 5)
        Table.AcceptChanges()
        Return Table
    End Function

    ''' <summary>
    ''' Fills the object with all customers.
    ''' </summary>
    Public Sub FillAll()
        SyncLock Store
            CopyDataFrom(Store, BusinessCloneDataType.ClearAndFillFromCompleteTable)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes the added, changed and deleted rows to the store.
    ''' </summary>
    Public Sub Save()
        Dim Changes As DataTable = CurrentDataTable.GetChanges()
        If Changes Is Nothing Then Return
        SyncLock Store
            Store.Merge(Changes)
            Store.AcceptChanges()
        End SyncLock
        CurrentDataTable.AcceptChanges()
    End Sub

    Private Sub CheckRules(ByVal e As CheckRulesEventArgs) Handles Me.CheckRulesOnCurrentRow
        If CDec(CurrentRow("credit")) < 0 Then AddBrokenRule("credit", "The credit may not be negative.")
        Dim Email As String = If(IsDBNull(CurrentRow("email")), "", CStr(CurrentRow("email")))
        If Email.Length > 0 AndAlso Not Email.Contains("@") Then AddBrokenRule("email", "An e-mail address needs an @.")
    End Sub

End Class
