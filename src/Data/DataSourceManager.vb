Imports Microsoft.Data.SqlClient

Namespace Data

    ''' <summary>
    ''' The data sources that an application sets in its SetDataSources handler. A business object
    ''' uses the data source keyed by its Database, else the default one (key "").
    ''' </summary>
    Public NotInheritable Class DataSourceManager

        Private Shared ReadOnly _DataSources As New Dictionary(Of String, SqlDataSourceItem)(StringComparer.OrdinalIgnoreCase)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DataSources As Dictionary(Of String, SqlDataSourceItem)
            Get
                Return _DataSources
            End Get
        End Property

        ''' <summary>
        ''' Adds the data source, replacing one with the same key.
        ''' </summary>
        Public Shared Sub AddDataSource(ByVal item As SqlDataSourceItem)
            _DataSources(item.DataSourceKey) = item
        End Sub

        Public Shared Function GetDataSource(ByVal key As String) As SqlDataSourceItem
            Dim Item As SqlDataSourceItem = Nothing
            If _DataSources.TryGetValue(If(key, ""), Item) OrElse _DataSources.TryGetValue("", Item) Then Return Item
            Throw New DataLayerException("No data source has been set for the database [" & key & "]. Add one in the SetDataSources handler.")
        End Function

    End Class

    ''' <summary>
    ''' A SQL Server data source: its key and connection string.
    ''' </summary>
    Public Class SqlDataSourceItem

        Public Sub New(ByVal dataSourceKey As String, ByVal connectionString As String)
            Me.DataSourceKey = dataSourceKey
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property DataSourceKey As String
        Public ReadOnly Property ConnectionString As String

        Public Function CreateConnection() As SqlConnection
            Return New SqlConnection(ConnectionString)
        End Function

    End Class

    Public Class DataLayerException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class AfterSaveUndoEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' A field that the user changed while another user saved a different value.
    ''' </summary>
    Public Class FieldCollision
        Public Sub New(ByVal fieldName As String, ByVal fieldDescription As String, ByVal localValue As Object, ByVal serverValue As Object)
            Me.FieldName = fieldName
            Me.FieldDescription = fieldDescription
            Me.LocalValue = localValue
            Me.ServerValue = serverValue
        End Sub
        Public ReadOnly Property FieldName As String
        Public ReadOnly Property FieldDescription As String
        Public ReadOnly Property LocalValue As Object
        Public ReadOnly Property ServerValue As Object
        ''' <summary>
        ''' The user's choice: True keeps the server's value, False saves the local one.
        ''' </summary>
        Public Property AcceptServerData As Boolean
    End Class

    ''' <summary>
    ''' A row that another user changed since it was read; the fields in conflict.
    ''' </summary>
    Public Class RowCollision
        Public Sub New(ByVal row As DataRow, ByVal fieldCollisions As List(Of FieldCollision))
            Me.Row = row
            Me.FieldCollisions = fieldCollisions
        End Sub
        Public ReadOnly Property Row As DataRow
        Public ReadOnly Property FieldCollisions As List(Of FieldCollision)
    End Class

    Public Class RowCollisionEventArgs
        Inherits EventArgs
        Public Sub New(ByVal collision As RowCollision)
            Me.Collision = collision
        End Sub
        Public ReadOnly Property Collision As RowCollision
        ''' <summary>
        ''' Set by a handler once the user chose a value for every field; otherwise the save fails.
        ''' </summary>
        Public Property Resolved As Boolean
    End Class

End Namespace
