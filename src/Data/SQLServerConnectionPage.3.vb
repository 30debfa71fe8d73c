' Collects SQL Server connection details for a wizard page: the server, the authentication mode,
' the credentials and the database, optionally pre-filled from a shared settings file. The server
' list is discovered on a background worker the first time the server combo drops down. The
' database list is rebuilt each time the database combo gains focus. Both, and the connection
' test, go through one shared schema object that is disconnected around each use. On Next, the
' bound row's rules run first, then a live connection test, and the shared-settings fields are
' written back only if both pass.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports VelmeNex.StrataFrame.DBEngine.SQL
Imports VelmeNex.StrataFrame.Data.BusinessObjects
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace Data
Public Class SQLServerConnectionPage

#Region " Declarations "

    ''' <summary>
    ''' One schema object serves server discovery, database listing and connection verification, so
    ''' each of those disconnects it before reconnecting.
    ''' </summary>
    Private _SQLSchema As New SQLServerSchema()
    ''' <summary>
    ''' Filled on the worker thread and read on the UI thread only after the worker completes.
    ''' </summary>
    Private _Servers As New List(Of String)
    ''' <summary>
    ''' Set before the worker starts, so later drop-downs start no second search; nothing resets it,
    ''' so the search runs once per page instance.
    ''' </summary>
    Private _ServersLoaded As Boolean = False
    ''' <summary>
    ''' Version taken from the last shared settings file whose data source type matched; copied into
    ''' ConnectionData on Next only when shared settings are enabled.
    ''' </summary>
    Private _SharedSettingsVersion As String = ""
    ''' <summary>
    ''' Appended to the database list whenever absent, so it appears even when the connection fails.
    ''' </summary>
    Private _InitialCatalog As String = ""

    Private _SharedSettings As Boolean = False
    Private _AllowDatabaseSelection As Boolean = True

#End Region

#Region " Properties "

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property AllowDatabaseSelection() As Boolean
        Get
            Return _AllowDatabaseSelection
        End Get
        Set(ByVal value As Boolean)
            ' The setter also enables or disables the combo at once, keeping control state in step
            ' with the flag.
            _AllowDatabaseSelection = value
            cboDatabase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in the Load handler, so changing it after the page has loaded does not rearrange
    ''' the controls.
    ''' </summary>
    <Description("Determines if the page will behave in a manner for a Shared Settings File wizard."), DefaultValue(False)> _
    Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal value As Boolean)
            _SharedSettings = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property InitialCatalog() As String
        Get
            Return _InitialCatalog
        End Get
        Set(ByVal value As String)
            _InitialCatalog = value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Runs on the worker thread and touches no controls; it only replaces the list reference.
    ''' </summary>
    Private Sub bwLoadServers_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwLoadServers.DoWork
        _Servers = _SQLSchema.LoadSQLServerList
    End Sub

    ''' <summary>
    ''' Runs back on the UI thread, where filling the combo is allowed.
    ''' </summary>
    Private Sub bwLoadServers_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwLoadServers.RunWorkerCompleted
        LoadSQLServers()
    End Sub

    ''' <summary>
    ''' Rebuilds the database list by connecting with the current server and credentials, copying
    ''' every database name, then disconnecting; a failed connection leaves only the initial
    ''' catalog.
    ''' </summary>
    Private Sub LoadDatabaseCombo()
        Dim result As Boolean = False

        ' ---> Close existing connection
        _SQLSchema.Disconnect()

        ' ---> Load the existing databases
        MyWaitWindow.ShowInScreen = False
        MyWaitWindow.ShowWaitWindow("Loading...", "Attempting to load the databases, please wait...")
        ' Blocks the UI thread for one second with the wait window already showing, before any
        ' connection attempt.
        System.Threading.Thread.Sleep(1000)

        ' Any exception leaves result False, so the list falls back to the initial catalog alone.
        Try
            If chkWindowsAuthentication.Checked Then
                ' With Windows authentication, empty credentials are passed and the server text is
                ' used untrimmed.
                result = _SQLSchema.Connect(cboServers.Text, "", "", False)
            Else
                result = _SQLSchema.Connect(cboServers.Text.Trim, txtUsername.Text.Trim, txtpword.Text.Trim, False)
            End If

        Catch ex As Exception
            ' Ignore
        End Try


        ' Clearing first means earlier entries never survive a reload; the initial catalog is
        ' appended after the loaded names when it is missing.
        cboDatabase.Items.Clear()

        If result Then
            For Each value As String In _SQLSchema.Databases
                cboDatabase.Items.Add(value)
            Next value
        End If

        ' ---> Add the initial catalog to the list if it doesn't exist
        If cboDatabase.Items.IndexOf(_InitialCatalog) = -1 Then cboDatabase.Items.Add(_InitialCatalog)


        ' ---> Close open connection
        _SQLSchema.Disconnect()
        MyWaitWindow.HideWaitWindow()
    End Sub

    ''' <summary>
    ''' Returns False when the file is missing or its data source type does not match; with
    ''' SkipFormLoad True it only validates the file and captures the version without touching the
    ''' controls.
    ''' </summary>
    Private Function LoadSharedSettings(Optional ByVal SkipFormLoad As Boolean = False) As Boolean
        Dim Result As Boolean = True
        Dim SharedSettings As New DbeSharedSettingsData

        ' ---> Verify that the file exists
        If Not System.IO.File.Exists(txtSharedFolder.Text.Trim) Then
            ' Setting Result False here skips parsing and form loading; the settings object is
            ' still disposed.
            InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file does not exist.  Please specify a valid settings file.", Me.ParentForm)
            Result = False
        End If

        ' ---> Try to parse the settings
        If Result Then
            SharedSettings.FillWithSharedSettings(txtSharedFolder.Text.Trim)

            ' On a mismatch, the stored file path is cleared and the bound text box refreshed, so
            ' the rejected path is not kept.
            If SharedSettings.ss_datasourcetype <> ConnectionData.cs_datasourcetype Then
                InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file is not for this type of connection source.", Me.ParentForm)
                ConnectionData.cs_sharedsettingsfile = ""
                ConnectionData.Refresh(txtSharedFolder)
                Result = False
            Else
                ' ---> Set the settings version
                _SharedSettingsVersion = SharedSettings.ss_version
            End If
        End If


        ' ---> Load the information into the connection
        If Result AndAlso Not SkipFormLoad Then
            ' Setting the checkbox raises its CheckedChanged handler, which enables or disables
            ' the login panel to match.
            With SharedSettings
                ' ---> Very wasteful in code but it's easier to write this way ;)
                cboServers.Text = .ss_server
                chkWindowsAuthentication.Checked = .ss_windowsauthentication
                txtUsername.Text = .ss_username
                txtpword.Text = .ss_password
                cboDatabase.Text = .ss_initialcatalog
            End With
        End If

        ' ---> Dispose
        SharedSettings.Dispose()


        Return Result
    End Function

    ''' <summary>
    ''' Fills the server combo from the worker's results, falling back to a single localhost entry
    ''' when none were found.
    ''' </summary>
    Private Sub LoadSQLServers()
        cboServers.Items.Clear()

        If _Servers.Count > 0 Then
            For Each Result As String In _Servers
                cboServers.Items.Add(Result)
            Next
        Else
            ' ---> Assume localhost if we didn't find anything
            cboServers.Items.Add("localhost")
        End If

        cboServers.Enabled = True
        ' The combo always holds at least one item here, so index 0 is valid.
        cboServers.SelectedIndex = 0


        ' ---> Hide the wait message
        MyWaitWindow.HideWaitWindow()
    End Sub

    ''' <summary>
    ''' Keeps ConnectionData consistent: with shared settings off, both the file and the version are
    ''' blanked, so a stale file cannot linger.
    ''' </summary>
    Private Sub SetSharedSettingsInfo()
        If ConnectionData.cs_sharedsettings Then
            ConnectionData.cs_sharedsettingsversion = _SharedSettingsVersion.Trim
        Else
            ConnectionData.cs_sharedsettingsfile = ""
            ConnectionData.cs_sharedsettingsversion = ""
        End If
    End Sub

    Private Sub chkSharedSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSharedSettings.CheckedChanged
        ' The panel is enabled only while the checkbox is checked.
        pnlSharedSettings.Enabled = chkSharedSettings.Checked
    End Sub

    Private Sub cmdBrowseSharedFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseSharedFolder.Click
        ' Only an OK result changes the path and triggers validation; cancelling leaves both
        ' unchanged.
        If OpenSharedFile.ShowDialog() = DialogResult.OK Then
            ' ---> Copy info back to screen
            txtSharedFolder.Text = OpenSharedFile.FileName.Trim

            ' ---> Load the shared settings
            LoadSharedSettings()
        End If
    End Sub

    Private Sub chkWindowsAuthentication_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWindowsAuthentication.CheckedChanged
        pnlSQLLoginInfo.Enabled = Not chkWindowsAuthentication.Checked
    End Sub

    Private Sub cboDatabase_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDatabase.Enter
        ' Runs on every entry, so each focus reconnects to the server and refreshes the list.
        LoadDatabaseCombo()
    End Sub

    Private Sub SQLServerConnectionPage_BackClicked(ByVal e As UI.Windows.Forms.NextBackEventArgs) Handles MyBase.BackClicked

    End Sub

    Private Sub SQLServerConnectionPage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Skips the layout change in the designer so it is not applied at design time.
        If DesignMode Then Return

        ' ---> Set the control's if this is the shared settings wizard
        If _SharedSettings Then
            tgSharedSettings.Visible = False

            ' ---> Move the other controls up the screen
            tgSQLServer.Top -= tgSharedSettings.Height
            ' Each group moves up by the hidden group's height; for example, a height of 80 shifts
            ' every group 80 pixels up to close the gap.
            tgDatabase.Top -= tgSharedSettings.Height
            tgLoginInformation.Top -= tgSharedSettings.Height
        End If
    End Sub

    Private Sub SQLServerConnectionPage_NextClicked(ByVal e As UI.Windows.Forms.NextBackEventArgs) Handles MyBase.NextClicked
        ' Rules run first; the connection test and the settings write each run only while
        ' navigation is still allowed.
        CheckRulesBeforeNavigate(e)

        ' ---> Verify that the specified server exists
        If e.CancelNavigation = False Then
            e.CancelNavigation = Not VerifyServerConnection()
        End If

        ' ---> Set the shared settings information
        If e.CancelNavigation = False Then SetSharedSettingsInfo()
    End Sub

    Private Sub cboServers_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboServers.DropDown
        If _ServersLoaded = False Then
            _ServersLoaded = True
            MyWaitWindow.ShowInScreen = False
            ' The wait window is hidden later by LoadSQLServers, once the worker completes.
            MyWaitWindow.ShowWaitWindow("Searching...", "Looking for servers, please wait...", MessagingCardinalPosition.Center)
            bwLoadServers.RunWorkerAsync()
        End If
    End Sub

    Private Sub SQLServerConnectionPage_ParentFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.ParentFormClosed
        ' ---> Destroy resources
        MyWaitWindow.Dispose()
    End Sub

    ''' <summary>
    ''' Tests the connection without listing databases, reports failure in an error box, and hides
    ''' the wait window on both outcomes.
    ''' </summary>
    Private Function VerifyServerConnection() As Boolean
        Dim Result As Boolean = False


        ' ---> Show a wait message
        MyWaitWindow.ShowWaitWindow("Connecting...", "Attempting to connect to [" & cboServers.Text.Trim & "], please wait...")


        ' ---> Close the existing connection
        _SQLSchema.Disconnect()

        ' ---> Try to open the connection
        If Not chkWindowsAuthentication.Checked Then
            ' SQL authentication passes the trimmed username and password.
            Result = _SQLSchema.IsValidConnection(cboServers.Text.Trim, txtUsername.Text.Trim, txtpword.Text.Trim)
        Else
            Result = _SQLSchema.IsValidConnection(cboServers.Text.Trim, "", "")
        End If

        ' ---> Show an error if we couldn't connect
        If Not Result Then
            InfoBox.ErrorBox("Invalid Server Connection", "Could not authenticate the SQL server.", Me.ParentForm)
        End If


        ' ---> Hide the wait message
        MyWaitWindow.HideWaitWindow()

        Return Result
    End Function

    Private Sub CheckRulesBeforeNavigate(ByVal e As UI.Windows.Forms.NextBackEventArgs)
        ' This only ever sets the cancel flag, never clears one already set by another handler.
        If ConnectionData.CheckRulesOnRow(True) = False Then e.CancelNavigation = True
    End Sub

#End Region

End Class
End Namespace
