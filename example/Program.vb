Imports VelmeNex.StrataFrame.Application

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

    Private Sub SetDataSources()
        CustomerBO.PrepareDatabase()
    End Sub

    Private Sub InitializingApplication(ByVal e As InitializingApplicationEventArgs)
        e.Forms.Add(GetType(MainForm))
    End Sub

End Module
