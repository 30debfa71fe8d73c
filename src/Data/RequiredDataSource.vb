Namespace Data

    ''' <summary>
    ''' A data source that the application needs: the ConnectionWizard shows one connection page
    ''' for it, and ConnectionManager.SetConnections turns the connection saved for it into the
    ''' data source of the same key (see DataSourceManager).
    ''' </summary>
    Public Class RequiredDataSource

        ''' <summary>
        ''' A data source of the key (the Database of the business objects that use it; "" for the
        ''' default one).
        ''' </summary>
        ''' <param name="title">The name the wizard shows for it.</param>
        ''' <param name="explanation">What the wizard tells the user about it.</param>
        ''' <param name="dataSourceKey">The data source key.</param>
        ''' <param name="defaultDatabase">The database (SQL Server), service name (Oracle) or file a new connection starts with.</param>
        ''' <param name="provider">The kind of data source.</param>
        Public Sub New(ByVal title As String, ByVal explanation As String, ByVal dataSourceKey As String, ByVal defaultDatabase As String, ByVal provider As DataSourceTypeOptions)
            Me.Title = title
            Me.Explanation = explanation
            Me.DataSourceKey = If(dataSourceKey, "")
            Me.DefaultDatabase = If(defaultDatabase, "")
            Me.Provider = provider
        End Sub

        Public Property Title As String
        Public Property Explanation As String
        Public Property DataSourceKey As String
        Public Property DefaultDatabase As String
        Public Property Provider As DataSourceTypeOptions

        ''' <summary>
        ''' False keeps the database of the connection at DefaultDatabase: the wizard's page does not
        ''' let the user choose another. True by default.
        ''' </summary>
        Public Property AllowDatabaseSelection As Boolean = True

    End Class

    ''' <summary>
    ''' The data sources an application needs, keyed by their data source key (case-insensitive).
    ''' </summary>
    Public Class RequiredDataSourceCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, RequiredDataSource)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Function ContainsKey(ByVal key As String) As Boolean
            Return Contains(If(key, ""))
        End Function

        Protected Overrides Function GetKeyForItem(ByVal item As RequiredDataSource) As String
            Return item.DataSourceKey
        End Function

    End Class

End Namespace
