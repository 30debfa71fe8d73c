Imports VelmeNex.StrataFrame.Application
Imports VelmeNex.StrataFrame.Data

''' <summary>
''' Starts the example the way an application of the framework starts: it handles SetDataSources
''' and InitializingApplication and hands over to RunApplication.
''' </summary>
Public Module Program

    Public Sub Main()
        System.Windows.Forms.Application.EnableVisualStyles()
        AddHandler StrataFrameApplication.SetDataSources, AddressOf SetDataSources
        AddHandler StrataFrameApplication.InitializingApplication, AddressOf InitializingApplication
        StrataFrameApplication.RunApplication()
    End Sub

    ''' <summary>
    ''' The example needs one SQL Server database, the default data source (key ""). The first
    ''' start opens the ConnectionWizard for it; later starts use the saved connection.
    ''' </summary>
    Private Sub SetDataSources()
        ConnectionManager.ApplicationKey = "VelmeNexStrataFrameExample"
        ConnectionManager.ApplicationDefaultTitle = "Example connections"
        ConnectionManager.ApplicationDefaultDescription = "The database of the example's customers."
        ConnectionManager.RequiredDataSources.Add(New RequiredDataSource("Example database", "The SQL Server database that holds the example's customers.", "", "strataframe_example", DataSourceTypeOptions.SQLServer))
        If ConnectionManager.SetDataSources() Then CustomerBO.PrepareDatabase()
    End Sub

    Private Sub InitializingApplication(ByVal e As InitializingApplicationEventArgs)
        e.Forms.Add(GetType(MainForm))
    End Sub

End Module
