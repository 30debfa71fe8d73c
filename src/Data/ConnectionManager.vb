Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Data.BusinessObjects

Namespace Data

    ''' <summary>
    ''' The connections of an application, kept per user: AppKeys.dat holds the application's
    ''' connection sets (one active per application key) and Connections.dat the connection of each
    ''' required data source in a set, both in <see cref="ConnectionDataFolder" />.
    ''' </summary>
    ''' <remarks>
    ''' An application sets <see cref="ApplicationKey" />, the defaults of a new set's title and
    ''' description and its <see cref="RequiredDataSources" /> in its SetDataSources handler, then
    ''' calls <see cref="SetDataSources" />. The first start, with no saved set, opens the
    ''' ConnectionWizard; later starts use the saved active set without asking.
    ''' </remarks>
    Public NotInheritable Class ConnectionManager

        ''' <summary>
        ''' The environment variable that, when set, names the folder of the connection files (see
        ''' ConnectionDataFolder).
        ''' </summary>
        Public Const ConnectionDataFolderVariable As String = "STRATAFRAME_CONNECTION_FOLDER"

        Private Shared _ConnectionDataFolder As String = ""
        Private Shared ReadOnly _RequiredDataSources As New RequiredDataSourceCollection

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The key that the application's connection sets are saved under; several applications
        ''' share the files, each with its own key.
        ''' </summary>
        Public Shared Property ApplicationKey As String = ""

        ''' <summary>
        ''' The title a new connection set starts with in the ConnectionWizard.
        ''' </summary>
        Public Shared Property ApplicationDefaultTitle As String = ""

        ''' <summary>
        ''' The description a new connection set starts with in the ConnectionWizard.
        ''' </summary>
        Public Shared Property ApplicationDefaultDescription As String = ""

        ''' <summary>
        ''' The data sources the application needs; the ConnectionWizard asks for a connection to
        ''' each.
        ''' </summary>
        Public Shared ReadOnly Property RequiredDataSources As RequiredDataSourceCollection
            Get
                Return _RequiredDataSources
            End Get
        End Property

        ''' <summary>
        ''' The folder of AppKeys.dat and Connections.dat, always ending with a path separator. The
        ''' folder set here wins; else the one named by the STRATAFRAME_CONNECTION_FOLDER
        ''' environment variable; else the user's own VelmeNex/StrataFrame folder in the
        ''' application data folder (under Mono on Linux ~/.config/VelmeNex/StrataFrame/). Set
        ''' Nothing or "" to go back to the default.
        ''' </summary>
        Public Shared Property ConnectionDataFolder As String
            Get
                Dim Folder As String = _ConnectionDataFolder
                If String.IsNullOrEmpty(Folder) Then Folder = Environment.GetEnvironmentVariable(ConnectionDataFolderVariable)
                If String.IsNullOrEmpty(Folder) Then
                    Folder = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VelmeNex"), "StrataFrame")
                End If
                Return Strings.StringBasics.AddBS(Folder)
            End Get
            Set(ByVal value As String)
                _ConnectionDataFolder = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' Shows the ConnectionWizard for the required data sources: a new connection set when
        ''' applicationPK is 0, else the set with that key. True when the user finished it (the set
        ''' is then saved and active), False when cancelled.
        ''' </summary>
        Public Shared Function ShowConnectionWizard(Optional ByVal applicationPK As Integer = 0) As Boolean
            Using Wizard As New ConnectionWizard(_RequiredDataSources, applicationPK)
                Wizard.StartPosition = FormStartPosition.CenterScreen
                Return Wizard.ShowDialog() = DialogResult.OK
            End Using
        End Function

        ''' <summary>
        ''' Shows the application's saved connection sets, where the user adds, edits, copies,
        ''' deletes and selects them. True when the user selected a set: it is then the active one
        ''' and the data sources are set from it.
        ''' </summary>
        Public Shared Function ShowApplicationConnections() As Boolean
            Using Window As New DBEShowApplicationConnectionStrings(ApplicationKey)
                Window.StartPosition = FormStartPosition.CenterScreen
                If Window.ShowDialog() <> DialogResult.OK Then Return False
            End Using
            Return SetDataSources(False)
        End Function

        ''' <summary>
        ''' Adds a data source (see DataSourceManager) for each required SQL Server data source,
        ''' keyed by its data source key, from the active connection set. When there is no active
        ''' set, or it has no connection for a required data source, the ConnectionWizard opens
        ''' first (unless showWizard is False). False when no complete set could be had: nothing
        ''' is set then.
        ''' </summary>
        ''' <remarks>
        ''' A connection with shared settings takes the server, database and login from its shared
        ''' settings file while the file exists, so a change made there reaches every user of it.
        ''' Data sources of other kinds are saved with the set but become no data source: the data
        ''' layer speaks to SQL Server only.
        ''' </remarks>
        Public Shared Function SetDataSources(Optional ByVal showWizard As Boolean = True) As Boolean
            Dim ActivePK As Integer = 0
            Dim ConnectionStrings As Dictionary(Of String, String) = ReadActiveConnections(ActivePK)
            If ConnectionStrings Is Nothing Then
                If Not showWizard OrElse Not ShowConnectionWizard(ActivePK) Then Return False
                ConnectionStrings = ReadActiveConnections(ActivePK)
                If ConnectionStrings Is Nothing Then Return False
            End If
            For Each Pair As KeyValuePair(Of String, String) In ConnectionStrings
                DataSourceManager.AddDataSource(New SqlDataSourceItem(Pair.Key, Pair.Value))
            Next
            Return True
        End Function

        ''' <summary>
        ''' The connection strings of the required SQL Server data sources in the active set, by
        ''' data source key; Nothing when there is no active set (activePK 0) or it lacks a
        ''' required data source.
        ''' </summary>
        Private Shared Function ReadActiveConnections(ByRef activePK As Integer) As Dictionary(Of String, String)
            activePK = 0
            Using Applications As New DbeApplicationData, Connections As New DbeConnectionData
                Applications.FillWithActiveKey(Replace(ApplicationKey, "'", "''"))
                If Applications.Count = 0 Then Return Nothing
                activePK = Applications.app_pk
                Connections.FillAll(activePK)
                Dim Result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each Required As RequiredDataSource In _RequiredDataSources
                    If Not Connections.Seek("cs_datasourcekey='" & Replace(Required.DataSourceKey, "'", "''") & "'") Then Return Nothing
                    If Connections.cs_datasourcetype = DataSourceTypeOptions.SQLServer Then Result(Required.DataSourceKey) = SqlConnectionString(Connections)
                Next
                Return Result
            End Using
        End Function

        ''' <summary>
        ''' The SQL Server connection string of the current connection row.
        ''' </summary>
        Private Shared Function SqlConnectionString(ByVal connection As DbeConnectionData) As String
            Dim Server As String = connection.cs_server
            Dim Database As String = connection.cs_initialcatalog
            Dim Integrated As Boolean = connection.cs_windowsauthentication
            Dim User As String = connection.cs_username
            Dim Password As String = connection.cs_password
            If connection.cs_sharedsettings AndAlso File.Exists(connection.cs_sharedsettingsfile) Then
                Using Settings As New DbeSharedSettingsData
                    Settings.FillWithSharedSettings(connection.cs_sharedsettingsfile)
                    If Settings.MoveFirst() AndAlso Settings.ss_datasourcetype = DataSourceTypeOptions.SQLServer Then
                        Server = Settings.ss_server
                        Database = Settings.ss_initialcatalog
                        Integrated = Settings.ss_windowsauthentication
                        User = Settings.ss_username
                        Password = Settings.ss_password
                    End If
                End Using
            End If
            Dim Builder As New SqlConnectionStringBuilder()
            Builder.DataSource = Server
            Builder.InitialCatalog = Database
            If Integrated Then
                Builder.IntegratedSecurity = True
            Else
                Builder.UserID = User
                Builder.Password = Password
            End If
            Return Builder.ConnectionString
        End Function

    End Class

End Namespace
