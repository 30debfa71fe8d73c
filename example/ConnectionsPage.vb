Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Data
Imports VelmeNex.StrataFrame.DBEngine.SQL
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The example's connections: the connection in use, the list of saved connection sets, the
''' shared settings wizard, and the databases of the server, where one can be made or dropped.
''' </summary>
Public Class ConnectionsPage
    Inherits PanelManagerPage

    Friend ReadOnly Current As New System.Windows.Forms.Label
    Friend ReadOnly Databases As New System.Windows.Forms.ListBox
    Friend ReadOnly DatabaseName As New System.Windows.Forms.TextBox

    Public Sub New()
        Name = "ConnectionsPage"
        Dock = DockStyle.Fill
        ' A wide label for the one-line description of the current connection.
        Current.SetBounds(8, 8, 600, 36)
        Current.BackColor = Color.Transparent
        ' The server view is refreshed only when the connections dialog returns True.
        AddButton("Connections...", 8, 48, Sub() If ConnectionManager.ShowApplicationConnections() Then ShowServer())
        AddButton("Shared settings file...", 160, 48, Sub()
                                                           ' The wizard is shown modally over this page's form
                                                           ' and disposed when it closes.
                                                           Using Wizard As New SharedSettingsWizard
                                                               Wizard.ShowDialog(FindForm())
                                                           End Using
                                                       End Sub)
        Databases.SetBounds(8, 88, 220, 200)
        DatabaseName.SetBounds(240, 88, 150, 21)
        AddButton("Create database", 240, 116, Sub() Change(True))
        AddButton("Drop database", 240, 146, Sub() Change(False))
        Controls.AddRange(New Control() {Current, Databases, DatabaseName})
        ' Fills the description and the database list at construction.
        ShowServer()
    End Sub

    ''' <summary>
    ''' Every button is 145 by 26 pixels and calls its action on each click.
    ''' </summary>
    Private Sub AddButton(ByVal text As String, ByVal left As Integer, ByVal top As Integer, ByVal click As Action)
        Dim Button As New System.Windows.Forms.Button With {.Text = text}
        Button.SetBounds(left, top, 145, 26)
        AddHandler Button.Click, Sub() click()
        Controls.Add(Button)
    End Sub

    ''' <summary>
    ''' The server, database and login of the default data source, and the server's databases.
    ''' </summary>
    Private Function ShowServer() As SqlConnectionStringBuilder
        Dim Source As SqlDataSourceItem = Nothing
        ' The data source under the empty key is the default one. Without it the page says so and
        ' returns Nothing, which Change treats as nothing to do.
        If Not DataSourceManager.DataSources.TryGetValue("", Source) Then
            Current.Text = "No connection has been chosen."
            Return Nothing
        End If
        Dim Builder As New SqlConnectionStringBuilder(Source.ConnectionString)
        ' With integrated security no login name is shown, for example "Server db1, database shop,
        ' integrated security".
        Current.Text = "Server " & Builder.DataSource & ", database " & Builder.InitialCatalog & ", " & If(Builder.IntegratedSecurity, "integrated security", "login " & Builder.UserID)
        ' Cleared first so each refresh replaces the list rather than adding to it.
        Databases.Items.Clear()
        ' The schema is read with the server and credentials of the connection string only, so the
        ' list covers every database on that server, not just the catalog in use.
        Using Schema As New SQLServerSchema(Builder.DataSource, Builder.UserID, Builder.Password)
            Databases.Items.AddRange(Schema.Databases.ToArray())
        End Using
        ' Returned so that Change can reuse the parsed server and credentials.
        Return Builder
    End Function

    Private Sub Change(ByVal create As Boolean)
        ' Refreshes the view first and gets the current connection's parts.
        Dim Builder As SqlConnectionStringBuilder = ShowServer()
        ' A name that is empty or only spaces does nothing. A name that is not blank is passed on
        ' exactly as typed, spaces included.
        If Builder Is Nothing OrElse DatabaseName.Text.Trim().Length = 0 Then Return
        Dim Sql As New SQLStructure
        Dim Done As Boolean = If(create, Sql.CreateDatabase(DatabaseName.Text, Builder.DataSource, Builder.UserID, Builder.Password),
                                         Sql.DeleteDatabase(DatabaseName.Text, Builder.DataSource, Builder.UserID, Builder.Password))
        ' On failure the SQLStructure's last error message is shown over this page's form.
        If Not Done Then VelmeNex.StrataFrame.Messaging.InfoBox.ErrorBox("Database", Sql.GetLastErrorMessage(), FindForm())
        ' The list is reread either way, so it shows the database that was created or dropped.
        ShowServer()
    End Sub

End Class
