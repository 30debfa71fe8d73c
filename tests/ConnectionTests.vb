Imports System.IO
Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Data
Imports VelmeNex.StrataFrame.Data.BusinessObjects
Imports VelmeNex.StrataFrame.DBEngine.SQL
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The connection wizards, the connection files and the SQL Server schema, against the
''' PostgreSQL server behind the SqlClient stand-in. Every test keeps its connection files in a
''' folder of its own.
''' </summary>
Public Class ConnectionTests
    Implements IDisposable

    ''' <summary>
    ''' Key of the one required data source: the connections that SaveSet writes, the
    ''' DataSourceManager entry that each test reads back, and the entry removed on setup and
    ''' teardown all use this same value.
    ''' </summary>
    Private Const Key As String = "conntests"
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test gets a fresh folder
    ''' name. The folder is only created when something writes to it, which is why Dispose checks
    ''' that it exists before deleting it.
    ''' </summary>
    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), "sf-connections-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' ConnectionManager and DataSourceManager hold shared state, so every test starts from the
    ''' same setup. Connection files go to this instance's folder, the application key is "Tests",
    ''' and only one SQL Server source is required. Removing Key means GetDataSource(Key) can only
    ''' return what this test's own SetDataSources call registers.
    ''' </summary>
    Public Sub New()
        ConnectionManager.ConnectionDataFolder = _Folder
        ConnectionManager.ApplicationKey = "Tests"
        ConnectionManager.ApplicationDefaultTitle = "Test connections"
        ConnectionManager.ApplicationDefaultDescription = "The database of the tests."
        ConnectionManager.RequiredDataSources.Clear()
        ' The fourth argument, "postgres", is the database that a new SQL Server page shows by
        ' default, as the first wizard test asserts.
        ConnectionManager.RequiredDataSources.Add(New RequiredDataSource("Test database", "The database of the tests.", Key, "postgres", DataSourceTypeOptions.SQLServer))
        DataSourceManager.DataSources.Remove(Key)
    End Sub

    ''' <summary>
    ''' Undoes the constructor's shared settings so the next test starts from the same state, then
    ''' deletes the folder and every connection file in it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ConnectionManager.ConnectionDataFolder = Nothing
        ConnectionManager.RequiredDataSources.Clear()
        DataSourceManager.DataSources.Remove(Key)
        If Directory.Exists(_Folder) Then Directory.Delete(_Folder, True)
    End Sub

#Region " Helpers "

    ''' <summary>
    ''' Depth-first search that returns the first control matching both the name and T. A child is
    ''' checked before its own descendants. A child with the right name but the wrong type is still
    ''' searched inside. Returns Nothing when nothing matches, so the callers that chain a member
    ''' onto the result would throw.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal root As Control, ByVal name As String) As T
        For Each Child As Control In root.Controls
            If Child.Name = name AndAlso TypeOf Child Is T Then Return CType(Child, T)
            Dim Found As T = Find(Of T)(Child, name)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Both wizards host their pages in a WizardControl with this name, so the same helper serves
    ''' the connection wizard and the shared settings wizard.
    ''' </summary>
    Private Shared Function CurrentPage(ByVal form As Form) As WizardPage
        Return Find(Of WizardControl)(form, "ConnectionWizardControl").CurrentPage
    End Function

    ''' <summary>
    ''' DoEvents runs the messages that the click posted, such as a page change, before the caller
    ''' asserts on the result.
    ''' </summary>
    Private Shared Sub Click(ByVal root As Control, ByVal name As String)
        Find(Of System.Windows.Forms.Button)(root, name).PerformClick()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns Nothing when no such window is open, which lets Drive steps wait for a window to
    ''' open or to close.
    ''' </summary>
    Private Shared Function OpenForm(Of T As Form)() As T
        Return System.Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault()
    End Function

    ''' <summary>
    ''' Runs the steps in turn on a timer while modal windows are up: a step waits until its
    ''' condition holds, then its action is posted to the message loop, so a step that opens a
    ''' modal window lets the next steps run inside it.
    ''' </summary>
    Private Shared Function Drive(ByVal ParamArray steps() As Tuple(Of Func(Of Boolean), Action)) As Timer
        ' Only the head of the queue is tested on each tick, so the steps run strictly in the
        ' order given, even if a later condition already holds.
        Dim Pending As New Queue(Of Tuple(Of Func(Of Boolean), Action))(steps)
        ' A Windows Forms timer ticks on the UI thread's message loop, so it keeps ticking while a
        ' modal window runs its own loop. The check interval is 100 ms.
        Dim Driver As New Timer With {.Interval = 100, .Enabled = True}
        ' One 60-second budget covers all the steps together, counted from the moment Drive is
        ' called rather than from each step.
        Dim Deadline As Date = Date.Now.AddSeconds(60)
        AddHandler Driver.Tick, Sub()
                                    ' Stopping does not free the timer. The caller still disposes
                                    ' the returned timer, either with Using or in Finally.
                                    If Pending.Count = 0 Then Driver.Stop() : Return
                                    If Date.Now > Deadline Then
                                        ' A step that never came: the windows close, so the test fails instead of hanging.
                                        Driver.Stop()
                                        ' Reverse closes the newest window first, which is the top
                                        ' modal one. ToList copies the collection because each
                                        ' Close changes OpenForms while it is being walked.
                                        For Each Open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                                            Open.Close()
                                        Next
                                        Return
                                    End If
                                    ' A condition that is not met yet leaves the step at the head,
                                    ' and the timer tries it again on the next tick.
                                    If Not Pending.Peek().Item1.Invoke() Then Return
                                    ' Posted, not run here: a timer does not tick again while its
                                    ' own Tick handler waits in a modal window (Mono).
                                    System.Windows.Forms.Application.OpenForms(0).BeginInvoke(Pending.Dequeue().Item2)
                                End Sub
        ' Returned already running. Callers start it before the click that opens the first modal
        ' window, because that click does not return until the window closes.
        Return Driver
    End Function

    ''' <summary>
    ''' Item1 is the wait condition and Item2 is the action. Drive relies on this order.
    ''' </summary>
    Private Shared Function [Step](ByVal ready As Func(Of Boolean), ByVal act As Action) As Tuple(Of Func(Of Boolean), Action)
        Return Tuple.Create(ready, act)
    End Function

    ''' <summary>
    ''' A step that answers Mono's file dialog with the path: its file name box and its Save or
    ''' Open button.
    ''' </summary>
    Private Shared Function AnswerFileDialog(ByVal path As String) As Tuple(Of Func(Of Boolean), Action)
        ' The dialog may open in the desktop folder, which a bare machine lacks: it then stops
        ' at a message box before the dialog is up.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", IO.Path.GetTempPath())
        ' A lambda, so each call searches the open forms again: the dialog does not exist yet when
        ' the step is built. The condition keeps calling it until the dialog appears, and the
        ' action finds it once more.
        Dim Dialog As Func(Of Form) = Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm")
        Return [Step](Function() Dialog() IsNot Nothing,
                      Sub()
                          ' The only editable combo box (DropDown style) is taken as the file name
                          ' box. The path is typed there in full, so the folder the dialog opened
                          ' in does not matter.
                          Dialog().Controls.OfType(Of System.Windows.Forms.ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                          ' Matching either caption lets one step answer both a save dialog and an
                          ' open dialog.
                          Dialog().Controls.OfType(Of System.Windows.Forms.Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                      End Sub)
    End Function

    ''' <summary>
    ''' Saves a connection set with one SQL Server connection (integrated security) for the
    ''' required data source; the set becomes the active one.
    ''' </summary>
    Private Shared Function SaveSet(ByVal title As String, ByVal server As String, ByVal database As String) As Integer
        ' Both business objects are disposed when the set is saved, so every caller reads the
        ' files back fresh through new objects.
        Using Applications As New DbeApplicationData, Connections As New DbeConnectionData
            ' Loads the sets already saved so the new row joins them. Three SaveSet calls leave
            ' three rows in the application file, as the active-set test counts.
            Applications.FillAll()
            Applications.Add()
            Applications.app_title = title
            Applications.app_desc = "A saved set."
            ' Writes the set to the application file. From here the set is the active one for the
            ' current ApplicationKey, and an earlier set with the same key loses that mark. app_pk
            ' is read just after, to link the connection.
            Applications.SaveToXML(True)
            ' Connections are filled and saved per set, so the new connection belongs only to the
            ' set just written.
            Connections.FillAll(Applications.app_pk)
            Connections.Add()
            Connections.cs_datasourcekey = Key
            Connections.cs_datasourcetype = DataSourceTypeOptions.SQLServer
            Connections.cs_server = server
            Connections.cs_windowsauthentication = True
            Connections.cs_initialcatalog = database
            Connections.SaveToXML()
            ' The set's key, which is what DbeConnectionData.FillAll and the ConnectionWizard
            ' constructor take.
            Return Applications.app_pk
        End Using
    End Function

    ''' <summary>
    ''' MessageShown is a shared event. Every message window shown while the handler is attached
    ''' records its text and is answered at once with the given choice, so nothing blocks. The
    ''' caller must remove the returned handler, or later tests would have their messages answered
    ''' too.
    ''' </summary>
    Private Shared Function AnswerMessages(ByVal shown As List(Of String), ByVal answer As MessageFunctionType) As EventHandler
        Dim Handler As EventHandler = Sub(sender, e)
                                          shown.Add(DirectCast(sender, MessageForm).Message.Text)
                                          DirectCast(sender, MessageForm).Choose(answer)
                                      End Sub
        AddHandler MessageForm.MessageShown, Handler
        Return Handler
    End Function

#End Region

#Region " ConnectionWizard, ConnectionManager "

    <Fact>
    Public Sub TheConnectionWizardSavesTheConnectionThatBecomesTheDataSource()
        ' No saved connection yet: nothing to set without the wizard.
        Assert.False(ConnectionManager.SetDataSources(False))
        ' 0 starts a new set, as in the tests with no saved set. The test that edits a set passes
        ' that set's key instead.
        Dim Wizard As New ConnectionWizard(ConnectionManager.RequiredDataSources, 0)
        UiFoundationTests.WithShownForm(Wizard,
            Sub()
                ' The title box starts with ApplicationDefaultTitle from the constructor.
                Assert.Equal("Test connections", Find(Of Control)(Wizard, "txtTitle").Text)
                Click(Wizard, "cmdNext")
                Dim Page As WizardPage = CurrentPage(Wizard)
                Assert.IsType(Of SQLServerConnectionPage)(Page)
                ' A new SQL Server connection: this machine's server, integrated security, the default database.
                Assert.Equal("localhost", Find(Of Control)(Page, "cboServers").Text)
                Assert.Equal("postgres", Find(Of Control)(Page, "cboDatabase").Text)
                Click(Wizard, "cmdNext")
                Assert.IsType(Of ConnectionReviewPage)(CurrentPage(Wizard))
                Click(Wizard, "cmdFinish")
                Assert.Equal(DialogResult.OK, Wizard.DialogResult)
            End Sub)
        ' Both files are written to ConnectionDataFolder, which is this test's own folder.
        Assert.True(File.Exists(Path.Combine(_Folder, "AppKeys.dat")))
        Assert.True(File.Exists(Path.Combine(_Folder, "Connections.dat")))

        ' The next start reads the saved set without asking.
        Assert.True(ConnectionManager.SetDataSources(False))
        ' The connection string is parsed back into its parts so the server, the database and the
        ' security mode can each be compared.
        Dim Source As New SqlConnectionStringBuilder(DataSourceManager.GetDataSource(Key).ConnectionString)
        Assert.Equal("localhost", Source.DataSource)
        Assert.Equal("postgres", Source.InitialCatalog)
        Assert.True(Source.IntegratedSecurity)
        ' Opening the connection shows that the saved string reaches a live server, not just that
        ' it parses.
        Using Connection As SqlConnection = DataSourceManager.GetDataSource(Key).CreateConnection()
            Connection.Open()
        End Using
    End Sub

    <Fact>
    Public Sub TheSqlServerPageKeepsTheUserUntilTheLoginPassesItsRulesAndTheServer()
        Dim Shown As New List(Of String)
        ' Every message is answered with OK, so a rejected Next returns to the same page instead
        ' of waiting for a click.
        Dim Handler As EventHandler = AnswerMessages(Shown, MessageFunctionType.OK)
        Try
            Dim Wizard As New ConnectionWizard(ConnectionManager.RequiredDataSources, 0)
            UiFoundationTests.WithShownForm(Wizard,
                Sub()
                    Click(Wizard, "cmdNext")
                    Dim Page As WizardPage = CurrentPage(Wizard)
                    Find(Of System.Windows.Forms.CheckBox)(Page, "chkWindowsAuthentication").Checked = False
                    ' SQL Server authentication needs a user name and a password: no connection is tried.
                    Click(Wizard, "cmdNext")
                    Assert.Same(Page, CurrentPage(Wizard))
                    ' The missing user name and password are two broken rules, yet they make one
                    ' message, and no connection is tried.
                    Assert.Equal({"The record could not be saved because it breaks 2 rule(s)."}, Shown.ToArray())

                    Find(Of Control)(Page, "txtUsername").Text = "postgres"
                    Find(Of Control)(Page, "txtpword").Text = "not the password"
                    ' The login now passes the rules, so a connection is tried, and the server
                    ' refuses it.
                    Click(Wizard, "cmdNext")
                    Assert.Same(Page, CurrentPage(Wizard))
                    Assert.Equal("Could not authenticate the SQL server.", Shown.Last())

                    Find(Of Control)(Page, "txtpword").Text = "postgres"
                    Click(Wizard, "cmdNext")
                    Assert.IsType(Of ConnectionReviewPage)(CurrentPage(Wizard))
                    ' Two messages, the rules message and the login message. The successful
                    ' attempt shows none.
                    Assert.Equal(2, Shown.Count)
                End Sub)
        Finally
            ' Removed in Finally so that a failing assert does not leave the shared handler
            ' answering messages in later tests.
            RemoveHandler MessageForm.MessageShown, Handler
        End Try
    End Sub

    <Fact>
    Public Sub AConnectionWithSharedSettingsTakesTheServerOfItsFile()
        ' The shared file gives a server, a database and a SQL login that all differ from the set
        ' saved below, so the assertions show which source won.
        Dim SharedFile As String = Path.Combine(_Folder, "shared.ssf")
        Using Settings As New DbeSharedSettingsData
            Settings.CreateNew(SharedFile)
            Settings.ss_datasourcetype = DataSourceTypeOptions.SQLServer
            Settings.ss_server = "127.0.0.1"
            Settings.ss_initialcatalog = "template1"
            Settings.ss_windowsauthentication = False
            Settings.ss_username = "postgres"
            Settings.ss_password = "postgres"
            Settings.SaveToXML(SharedFile)
        End Using
        ' The set itself points to localhost and postgres with integrated security. The next block
        ' only switches it to the shared file.
        Dim SetPK As Integer = SaveSet("Shared", "localhost", "postgres")
        Using Connections As New DbeConnectionData
            Connections.FillAll(SetPK)
            Connections.cs_sharedsettings = True
            Connections.cs_sharedsettingsfile = SharedFile
            Connections.SaveToXML()
        End Using

        Assert.True(ConnectionManager.SetDataSources(False))
        Dim Source As New SqlConnectionStringBuilder(DataSourceManager.GetDataSource(Key).ConnectionString)
        Assert.Equal("127.0.0.1", Source.DataSource)
        Assert.Equal("template1", Source.InitialCatalog)
        Assert.Equal("postgres", Source.UserID)
        Assert.False(Source.IntegratedSecurity)
    End Sub

    <Fact>
    Public Sub FinishingTheWizardOnASavedSetMakesItTheActiveOne()
        ' Second is saved last, so it is active before the wizard runs. Its template1 database
        ' tells the two sets apart.
        Dim First As Integer = SaveSet("First", "localhost", "postgres")
        SaveSet("Second", "localhost", "template1")
        ' Opening the wizard on First's key edits that set, and finishing makes it active again,
        ' so the database read afterwards is postgres.
        Dim Wizard As New ConnectionWizard(ConnectionManager.RequiredDataSources, First)
        UiFoundationTests.WithShownForm(Wizard,
            Sub()
                Click(Wizard, "cmdNext")
                Click(Wizard, "cmdNext")
                Click(Wizard, "cmdFinish")
                Assert.Equal(DialogResult.OK, Wizard.DialogResult)
            End Sub)
        Assert.True(ConnectionManager.SetDataSources(False))
        Assert.Equal("postgres", New SqlConnectionStringBuilder(DataSourceManager.GetDataSource(Key).ConnectionString).InitialCatalog)
    End Sub

    ''' <summary>
    ''' The test passes as long as neither construction throws: first with the Excel source after
    ''' the SQL Server one, then with the Excel source alone.
    ''' </summary>
    <Fact>
    Public Sub ADataSourceWithoutAConnectionPageIsLeftOutOfTheWizard()
        ' No page is made for Excel: the wizard builds after a SQL Server source and alone.
        Dim Book As New RequiredDataSource("Workbook", "A workbook.", "book", "", DataSourceTypeOptions.Excel)
        ConnectionManager.RequiredDataSources.Add(Book)
        ' Only builds the wizard and frees it. It is never shown.
        Call New ConnectionWizard(ConnectionManager.RequiredDataSources, 0).Dispose()
        ' The list now holds just the workbook, so no source has a page.
        ConnectionManager.RequiredDataSources.Clear()
        ConnectionManager.RequiredDataSources.Add(Book)
        Call New ConnectionWizard(ConnectionManager.RequiredDataSources, 0).Dispose()
    End Sub

#End Region

#Region " SharedSettingsWizard "

    <Fact>
    Public Sub TheSharedSettingsWizardWritesAFileThatTheSqlServerPageImports()
        ' The save dialog is given a path inside the folder, and nothing else in this test has
        ' written there yet.
        Directory.CreateDirectory(_Folder)
        Dim SharedFile As String = Path.Combine(_Folder, "team.ssf")
        Dim SettingsWizard As New SharedSettingsWizard
        UiFoundationTests.WithShownForm(SettingsWizard,
            Sub()
                ' SQL Server is the type chosen at first.
                Click(SettingsWizard, "cmdNext")
                Dim Page As WizardPage = CurrentPage(SettingsWizard)
                Assert.IsType(Of SQLServerConnectionPage)(Page)
                Find(Of System.Windows.Forms.CheckBox)(Page, "chkWindowsAuthentication").Checked = False
                Find(Of Control)(Page, "txtUsername").Text = "postgres"
                Find(Of Control)(Page, "txtpword").Text = "postgres"
                Find(Of Control)(Page, "cboDatabase").Text = "template1"
                Click(SettingsWizard, "cmdNext")
                Assert.IsType(Of ConnectionReviewPage)(CurrentPage(SettingsWizard))
                ' The driver is started before Finish because the click opens a modal save dialog
                ' and does not return until the step answers it. Using disposes the timer
                ' afterwards.
                Using Driver As Timer = Drive(AnswerFileDialog(SharedFile))
                    Click(SettingsWizard, "cmdFinish")
                End Using
                Assert.Equal(DialogResult.OK, SettingsWizard.DialogResult)
            End Sub)
        Assert.True(File.Exists(SharedFile))

        Dim Wizard As New ConnectionWizard(ConnectionManager.RequiredDataSources, 0)
        UiFoundationTests.WithShownForm(Wizard,
            Sub()
                Click(Wizard, "cmdNext")
                Dim Page As WizardPage = CurrentPage(Wizard)
                ' Shared settings must be on before the browse button loads a file into the page.
                Find(Of System.Windows.Forms.CheckBox)(Page, "chkSharedSettings").Checked = True
                Using Driver As Timer = Drive(AnswerFileDialog(SharedFile))
                    ' The open dialog is answered with the file that the first wizard wrote. The
                    ' page then shows that file's login and database.
                    Click(Page, "cmdBrowseSharedFolder")
                End Using
                Assert.False(Find(Of System.Windows.Forms.CheckBox)(Page, "chkWindowsAuthentication").Checked)
                Assert.Equal("postgres", Find(Of Control)(Page, "txtUsername").Text)
                Assert.Equal("template1", Find(Of Control)(Page, "cboDatabase").Text)
            End Sub)
    End Sub

#End Region

#Region " DBEShowApplicationConnectionStrings "

    ''' <summary>
    ''' One saved set, so the list starts with one row.
    ''' </summary>
    <Fact>
    Public Sub TheConnectionListCopiesDeletesAllButTheLastAndSelectsASet()
        SaveSet("Office", "localhost", "postgres")
        Dim Seen As New List(Of String)
        Dim List As Func(Of Form) = Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "DBEShowApplicationConnectionStrings")
        Dim Items As Func(Of System.Windows.Forms.ListView) = Function() Find(Of System.Windows.Forms.ListView)(List(), "lvConnections")
        ' The steps run inside the modal list window, and then inside the windows it opens. Each
        ' step waits for the window or the row count that the step before it produces.
        Dim Driver As Timer = Drive(
            [Step](Function() List() IsNot Nothing,
                   Sub()
                       ' With a single set, Delete is disabled, which is recorded as False.
                       Items().Items(0).Selected = True
                       Seen.Add("delete one: " & Find(Of System.Windows.Forms.Button)(List(), "cmdDelete").Enabled)
                       Find(Of System.Windows.Forms.Button)(List(), "cmdCopy").PerformClick()
                   End Sub),
            [Step](Function() OpenForm(Of ConnectionWizard)() IsNot Nothing,
                   Sub()
                       ' Copy opens a connection wizard titled after the source set, which is
                       ' recorded before it is cancelled.
                       Seen.Add("copy: " & Find(Of Control)(OpenForm(Of ConnectionWizard)(), "txtTitle").Text)
                       Find(Of System.Windows.Forms.Button)(OpenForm(Of ConnectionWizard)(), "cmdCancel").PerformClick()
                   End Sub),
            [Step](Function() OpenForm(Of ConnectionWizard)() Is Nothing AndAlso Items().Items.Count = 2,
                   Sub()
                       Items().Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "Copy of Office").Selected = True
                       ' With two sets, Delete is enabled again, so the copy can be removed.
                       Seen.Add("delete two: " & Find(Of System.Windows.Forms.Button)(List(), "cmdDelete").Enabled)
                       Find(Of System.Windows.Forms.Button)(List(), "cmdDelete").PerformClick()
                   End Sub),
            [Step](Function() OpenForm(Of MessageForm)() IsNot Nothing, Sub() OpenForm(Of MessageForm)().Choose(MessageFunctionType.Yes)),
            [Step](Function() OpenForm(Of MessageForm)() Is Nothing AndAlso Items().Items.Count = 1,
                   Sub()
                       Items().Items(0).Selected = True
                       Seen.Add("left: " & Items().Items(0).Text)
                       Find(Of System.Windows.Forms.Button)(List(), "cmdSelect").PerformClick()
                   End Sub))
        Try
            ' Blocks while the list window is open. It returns True after cmdSelect is clicked on
            ' the remaining set.
            Assert.True(ConnectionManager.ShowApplicationConnections())
        Finally
            ' Disposed in Finally so a failed step cannot leave the timer ticking into later
            ' tests.
            Driver.Dispose()
        End Try
        Assert.Equal({"delete one: False", "copy: Copy of Office", "delete two: True", "left: Office"}, Seen.ToArray())
        Using Applications As New DbeApplicationData
            ' Only the active set for the "Tests" key is loaded. Exactly one remains, "Office".
            Applications.FillWithActiveKey("Tests")
            Assert.Equal(1, Applications.Count)
            Assert.Equal("Office", Applications.app_title)
        End Using
        Assert.Equal("postgres", New SqlConnectionStringBuilder(DataSourceManager.GetDataSource(Key).ConnectionString).InitialCatalog)
    End Sub

#End Region

#Region " SQLServerSchema, SQLStructure "

    <Fact>
    Public Sub TheSchemaListsThisMachinesServerItsDatabasesAndChecksALogin()
        Using Schema As New SQLServerSchema
            ' This machine's name is expected among the listed servers, and Connect then accepts
            ' that name.
            Assert.Contains(Environment.MachineName, Schema.LoadSQLServerList())
            Assert.True(Schema.Connect(Environment.MachineName))
            Assert.Contains("postgres", Schema.Databases)
            ' The lookup ignores case, so "POSTGRES" finds the "postgres" database.
            Assert.True(Schema.IsDatabase("POSTGRES"))
            Assert.False(Schema.IsDatabase("no_such_database"))
            Schema.Disconnect()
            ' The login checks are made after Disconnect and take their own server, user and
            ' password.
            Assert.True(Schema.IsValidConnection("localhost", "postgres", "postgres"))
            Assert.False(Schema.IsValidConnection("localhost", "postgres", "not the password"))
            ' ErrorOccurred is set by the rejected login just before it.
            Assert.True(Schema.ErrorOccurred)
        End Using
    End Sub

    <Fact>
    Public Sub TheStructureCreatesAndDropsADatabase()
        ' Eight hex characters from a new Guid keep the name unique across runs. The "N" format
        ' gives lowercase hex with no dashes.
        Dim Name As String = "sf_structure_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim Sql As New SQLStructure
        Assert.True(Sql.CreateDatabase(Name, "localhost"))
        ' A second database of the same name is refused with the server's message.
        Assert.False(Sql.CreateDatabase(Name, "localhost"))
        ' The failed create leaves a message from the server that is not empty.
        Assert.NotEqual("", Sql.GetLastErrorMessage())
        ' A new schema object is used for each check, so each one reads the server's current list
        ' of databases.
        Using Schema As New SQLServerSchema("localhost")
            Assert.True(Schema.IsDatabase(Name))
        End Using
        Assert.True(Sql.DeleteDatabase(Name, "localhost"))
        Using Schema As New SQLServerSchema("localhost")
            Assert.False(Schema.IsDatabase(Name))
        End Using
    End Sub

#End Region

#Region " Connection business objects "

    <Fact>
    Public Sub TheApplicationFileKeepsOneActiveSetPerApplicationKey()
        ' Three sets under two keys: First and Second under "Tests", the other one under "Other".
        ' The key is put back before Second is saved.
        Dim First As Integer = SaveSet("First", "localhost", "postgres")
        ConnectionManager.ApplicationKey = "Other"
        SaveSet("Other application", "localhost", "postgres")
        ConnectionManager.ApplicationKey = "Tests"
        Dim Second As Integer = SaveSet("Second", "localhost", "template1")

        Using Applications As New DbeApplicationData
            Applications.FillAll()
            Assert.Equal(3, Applications.Count)
            ' The active rows, sorted by title, are one per application key. First lost the mark
            ' when Second was saved under the same key.
            Assert.Equal({"Other application", "Second"}, Applications.CurrentDataTable.Select("app_activeconnection = true", "app_title").Select(Function(r) CStr(r("app_title"))).ToArray())
            ' Makes First active again, and the change is written to the application file.
            Applications.SetActiveConnection(First)
            Applications.SaveToXML()
        End Using
        ' SetDataSources now reads First's postgres database.
        Assert.True(ConnectionManager.SetDataSources(False))
        Assert.Equal("postgres", New SqlConnectionStringBuilder(DataSourceManager.GetDataSource(Key).ConnectionString).InitialCatalog)
        Using Connections As New DbeConnectionData
            ' Second keeps its own connection even though it is no longer active.
            Connections.FillAll(Second)
            Assert.Equal(1, Connections.Count)
            Assert.Equal("template1", Connections.cs_initialcatalog)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionRulesFollowTheKindOfDataSource()
        SaveSet("Taken", "localhost", "postgres")
        Using Applications As New DbeApplicationData
            Applications.FillAll()
            Applications.Add()
            Applications.app_title = "Taken"
            Applications.app_desc = "Same title."
            ' The title is already used by a set under this application key.
            Assert.False(Applications.CheckRulesOnRow())
            Assert.Equal("This title is already in use for this application.", Applications.BrokenRules.Single().Description)
            ' " x " has three characters, yet the length rule below is broken, so the rule does
            ' not measure the raw text.
            Applications.app_title = " x "
            Assert.False(Applications.CheckRulesOnRow())
            Assert.Equal("The title length must be greater than two characters.", Applications.BrokenRules.Single().Description)
        End Using
        Using Connections As New DbeConnectionData
            Connections.FillAll(1)
            Connections.Add()
            Connections.cs_datasourcetype = DataSourceTypeOptions.SQLServer
            Connections.cs_windowsauthentication = False
            Assert.False(Connections.CheckRulesOnRow())
            ' With SQL Server authentication, the user name, the password and the initial catalog
            ' are each required, and they are reported in this order.
            Assert.Equal({"cs_username", "cs_password", "cs_initialcatalog"}, Connections.BrokenRules.Select(Function(r) r.FieldName).ToArray())

            ' Switching to Oracle over EZConnect drops the SQL Server rules. Only the port is now
            ' checked, and 70000 is above the 65000 limit.
            Connections.cs_datasourcetype = DataSourceTypeOptions.Oracle
            Connections.cs_windowsauthentication = True
            Connections.cs_oracletype = OracleTypeOptions.EZConnect
            Connections.cs_host = "dbhost"
            Connections.cs_servicename = "orcl"
            Connections.cs_port = "70000"
            Assert.False(Connections.CheckRulesOnRow())
            Assert.Equal("Invalid port number.  Enter a value between 1 and 65000.", Connections.BrokenRules.Single().Description)
            ' 1521 is within 1 to 65000, so no rule is broken.
            Connections.cs_port = "1521"
            Assert.True(Connections.CheckRulesOnRow())
        End Using
    End Sub

#End Region

End Class
