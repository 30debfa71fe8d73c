Imports System.ComponentModel
Imports System.Data
Imports System.Linq
Imports VelmeNex.StrataFrame.Business

''' <summary>
''' How a product is shipped.
''' </summary>
Public Enum ShippingMethod
    ''' <summary>
    ''' Values start at 1, so 0 belongs to no member and is left free for the "(not set)" top-most
    ''' item that ListsPage puts in its Shipping combo box.
    ''' </summary>
    GroundFreight = 1
    NextDayAir = 2
    CustomerPickup = 3
    SeaContainer40ft = 4
End Enum

''' <summary>
''' The example's in-memory business object of products, for the self-populating lists: its fill
''' methods copy rows of a shared table into CurrentDataTable.
''' </summary>
Public Class ListSourceBO
    Inherits BusinessLayer

    ''' <summary>
    ''' One descriptor per column, shared by CreateProducts, CreateTableSchema and
    ''' PropertyDescriptors so that the data, the schema and the binding fields agree. It must stay
    ''' above Products, because shared initializers run in textual order and CreateProducts would
    ''' otherwise find Fields still Nothing. Rows.Add in CreateProducts passes its values by
    ''' position, so they follow the order in which Fields.Values yields these entries.
    ''' </summary>
    Private Shared ReadOnly Fields As New PropertyDescriptorDictionary(6) From {
        {"prod_pk", New FieldDescriptor("prod_pk", GetType(Integer))},
        {"prod_name", New FieldDescriptor("prod_name", GetType(String))},
        {"prod_category", New FieldDescriptor("prod_category", GetType(String))},
        {"prod_price", New FieldDescriptor("prod_price", GetType(Decimal))},
        {"prod_shipping", New FieldDescriptor("prod_shipping", GetType(Integer))},
        {"prod_related", New FieldDescriptor("prod_related", GetType(Integer))}}

    ''' <summary>The rows that the fill methods read, as a database table would hold them.</summary>
    Public Shared ReadOnly Products As DataTable = CreateProducts()

    Private Shared Function CreateProducts() As DataTable
        Dim Table As New DataTable("Products")
        For Each Field As FieldDescriptor In Fields.Values
            Table.Columns.Add(Field.Name, Field.PropertyType)
        Next
        ' prod_related holds the prod_pk of another row, or 0 for none: the claw hammer (1) points
        ' to the wood screws (4), and the hand saw (6) points back to the hammer.
        Table.Rows.Add(1, "Claw hammer", "Tools", 12.5D, ShippingMethod.GroundFreight, 4)
        Table.Rows.Add(2, "Garden hose 25 m", "Garden", 29.9D, ShippingMethod.CustomerPickup, 0)
        Table.Rows.Add(3, "Cordless drill", "Tools", 89D, ShippingMethod.NextDayAir, 4)
        Table.Rows.Add(4, "Wood screws (200)", "Hardware", 6.75D, ShippingMethod.GroundFreight, 0)
        Table.Rows.Add(5, "Pruning shears", "Garden", 18.4D, ShippingMethod.GroundFreight, 2)
        Table.Rows.Add(6, "Hand saw", "Tools", 24D, ShippingMethod.SeaContainer40ft, 1)
        ' Marks every added row Unchanged, so the shared table starts with no pending changes,
        ' like rows just read from a database.
        Table.AcceptChanges()
        Return Table
    End Function

    Public Overrides ReadOnly Property TableName As String
        Get
            Return "Products"
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryKeyFields As String()
        Get
            Return New String() {"prod_pk"}
        End Get
    End Property

    ''' <summary>
    ''' Builds new DataColumn objects on each call, because a DataColumn can belong to only one
    ''' DataTable.
    ''' </summary>
    Protected Overrides Function CreateTableSchema() As DataColumn()
        Return Fields.Values.Select(Function(f) New DataColumn(f.Name, f.PropertyType)).ToArray()
    End Function

    Protected Overrides ReadOnly Property PropertyDescriptors As PropertyDescriptorDictionary
        Get
            Return Fields
        End Get
    End Property

    ''' <summary>Every product.</summary>
    Public Sub FillAll()
        CopyDataFrom(Products, BusinessCloneDataType.ClearAndFillFromCompleteTable)
    End Sub

    ''' <summary>The products of one category.</summary>
    Public Sub FillByCategory(ByVal category As String)
        ' The filter is built as text, so each single quote in the category is doubled to keep it
        ' inside the quoted literal: O'Neil becomes 'O''Neil'. Rows come sorted by name, so
        ' "Tools" gives Claw hammer, Cordless drill, Hand saw.
        Dim View As New DataView(Products, "prod_category = '" & category.Replace("'", "''") & "'", "prod_name", DataViewRowState.CurrentRows)
        ' ToTable copies the view's rows into a new table in the view's sort order, and
        ' CopyDataFrom then replaces the current rows with them.
        CopyDataFrom(View.ToTable(), BusinessCloneDataType.ClearAndFillFromCompleteTable)
    End Sub

    ''' <summary>The rows of another business object as it shows them (for the ListView).</summary>
    Public Sub FillFrom(ByVal source As BusinessLayer)
        ' Takes the rows as the source's default view presents them, so a sort or filter set on
        ' that view carries over to the copy.
        CopyDataFrom(source, BusinessCloneDataType.ClearAndFillFromDefaultView)
    End Sub

    ''' <summary>
    ''' A field of the current row, for data binding.
    ''' </summary>
    Private Class FieldDescriptor
        Inherits FieldPropertyDescriptor

        Private ReadOnly _FieldType As Type

        Public Sub New(ByVal name As String, ByVal fieldType As Type)
            MyBase.New(name)
            _FieldType = fieldType
        End Sub

        ''' <summary>
        ''' The component must be a BusinessLayer, or DirectCast throws. Its indexer reads this
        ''' field of its current row by name.
        ''' </summary>
        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return DirectCast(component, BusinessLayer)(Name)
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            DirectCast(component, BusinessLayer)(Name) = value
        End Sub

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(ListSourceBO)
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return _FieldType
            End Get
        End Property
    End Class

End Class
