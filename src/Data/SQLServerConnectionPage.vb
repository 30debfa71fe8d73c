Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.Messaging
Imports System.IO
Imports VelmeNex.StrataFrame.DBEngine.SQL
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.UI

Namespace Data
''' <summary>
''' Provides a way to connect to a SQL Server using the SQL Server provider.
''' </summary>
Public Class SQLServerConnectionPage

#Region "Private Variables"

    ''' <summary>
    ''' Shared by the database list and the connection check; each of them disconnects before its
    ''' own connect.
    ''' </summary>
    Private _SQLSchema As New SQLServerSchema
    ''' <summary>
    ''' Replaced on the worker thread in DoWork and read on the UI thread only after
    ''' RunWorkerCompleted, so the two never touch it at the same time.
    ''' </summary>
    Private _Servers As New List(Of String)
    ''' <summary>
    ''' Set before the worker starts, so the server search runs at most once per page, even when it
    ''' finds nothing.
    ''' </summary>
    Private _ServersLoaded As Boolean = False
    ''' <summary>
    ''' Filled only when a shared settings file of the matching source type is loaded, then copied
    ''' into cs_sharedsettingsversion when Next succeeds.
    ''' </summary>
    Private _SharedSettingsVersion As String = ""
    Private _InitialCatalog As String = ""
    ''' <summary>
    ''' Read only in Load, so changing it after the page has loaded does not change the layout.
    ''' </summary>
    Private _SharedSettings As Boolean = False
    Private _AllowDatabaseSelection As Boolean = True

#End Region

#Region "Properties"

    ''' <summary>
    ''' Determines if the user can select the database from the combobox.
    ''' </summary>
    ''' <value>A boolean</value>
    ''' <remarks>This is hidden on the designer interface.</remarks>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property AllowDatabaseSelection() As Boolean
        Get
            Return _AllowDatabaseSelection
        End Get
        Set(ByVal value As Boolean)
            _AllowDatabaseSelection = value
            cboDatabase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating if the wizard can be displayed as a way to obtain information for a shared settings file.
    ''' </summary>
    ''' <value>A boolean</value>
    ''' <remarks>Defaults to false.</remarks>
    <System.ComponentModel.Description("Determines if the page will behave in a manner for a Shared Settings File wizard."), System.ComponentModel.DefaultValue(False)> _
    Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal value As Boolean)
            _SharedSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the initial catalog (database) of the SQL Server connection.
    ''' </summary>
    ''' <value>A string</value>
    ''' <remarks>This property is hidden on the designer interface.</remarks>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property InitialCatalog() As String
        Get
            Return _InitialCatalog
        End Get
        Set(ByVal value As String)
            _InitialCatalog = value
        End Set
    End Property

#End Region

#Region "Private Methods"

    Private Sub bwLoadServers_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwLoadServers.DoWork
        ' Runs on the worker thread and touches no controls; the result reaches the UI through
        ' _Servers.
        _Servers = _SQLSchema.LoadSQLServerList()
    End Sub

    Private Sub bwLoadServers_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwLoadServers.RunWorkerCompleted
        ' RunWorkerCompleted is raised on the thread that started the worker, here the UI thread,
        ' so the combobox can be filled from it.
        Call LoadSQLServers()
    End Sub

    ''' <summary>
    ''' Runs every time the database combo gets focus, so a changed server or login takes effect. It
    ''' connects, refills the list and disconnects again.
    ''' </summary>
    Private Sub LoadDatabaseCombo()

        Dim DatabaseName As String
        Dim WasConnected As Boolean = False

        ' Starts disconnected, whatever the last connect or check left open.
        _SQLSchema.Disconnect()

        MyWaitWindow.ShowInScreen = False
        MyWaitWindow.ShowWaitWindow("Loading...", "Attempting to load the databases, please wait...")

        System.Threading.Thread.Sleep(1000)

        Try
            If chkWindowsAuthentication.Checked = True Then
                WasConnected = _SQLSchema.Connect(cboServers.Text, "", "", False)
            Else
                WasConnected = _SQLSchema.Connect(cboServers.Text.Trim, txtUsername.Text.Trim, txtpword.Text, False)
            End If
        Catch ex As Exception
        End Try

        'clear contents of the combobox
        cboDatabase.Items.Clear()

        'verify the sql server was connected
        If WasConnected = True Then

            'now lets grab the list of databases and add them to our list
            For Each DatabaseName In _SQLSchema.Databases
                cboDatabase.Items.Add(DatabaseName)
            Next

        End If

        ' Keeps the stored catalog selectable, even when the server could not be reached.
        If cboDatabase.Items.IndexOf(_InitialCatalog) = -1 Then
            cboDatabase.Items.Add(_InitialCatalog)
        End If

        'now that we have the list of databases from the server, disconnect it
        _SQLSchema.Disconnect()

        MyWaitWindow.HideWaitWindow()

    End Sub

    ''' <summary>
    ''' Loads information within the shared settings file into the page.
    ''' </summary>
    ''' <param name="SkipFormLoad">True to prevent updating of the form with the new information from the shared settings file, false to allow it.</param>
    ''' <returns>True if the information was properly loaded, false if it was not loaded.</returns>
    Private Function LoadSharedSettings(Optional ByVal SkipFormLoad As Boolean = False) As Boolean

        Dim IsValid As Boolean = True
        Dim SharedSettings As New BusinessObjects.DbeSharedSettingsData

        'first check if we even have a valid file, notify the user if we dont
        If Not File.Exists(txtSharedFolder.Text.Trim) Then
            Call InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file does not exist.  Please specify a valid settings file.", ParentForm)
            IsValid = False
        End If

        'lets make sure the data types match what we have in our connection data form
        If IsValid = True Then

            'the file exists and we need to evaluate it for proper content
            SharedSettings.FillWithSharedSettings(txtSharedFolder.Text.Trim)

            If SharedSettings.ss_datasourcetype <> ConnectionData.cs_datasourcetype Then

                Call InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file is not for this type of connection source.", ParentForm)

                ' On a type mismatch the path is cleared; on a missing file the path is kept.
                ConnectionData.cs_sharedsettingsfile = ""
                ConnectionData.Refresh(txtSharedFolder)

                IsValid = False

            Else
                _SharedSettingsVersion = SharedSettings.ss_version
            End If

        End If

        'if everything is still good, lets connect it to our form
        If IsValid = True Then
            ' With SkipFormLoad true the file is only checked and its version kept; the controls
            ' are left alone.
            If SkipFormLoad = False Then
                With SharedSettings
                    cboServers.Text = .ss_server
                    ' Setting Checked raises CheckedChanged, which enables or disables the login
                    ' panel to match.
                    chkWindowsAuthentication.Checked = .ss_windowsauthentication
                    txtUsername.Text = .ss_username
                    txtpword.Text = .ss_password
                    cboDatabase.Text = .ss_initialcatalog
                End With
            End If
        End If

        SharedSettings.Dispose()

        Return (IsValid)

    End Function

    Private Sub LoadSQLServers()

        Dim ServerName As String

        'clears the items within the combobox
        cboServers.Items.Clear()

        'if our server array has members, lets display them
        If _Servers.Count > 0 Then
            For Each ServerName In _Servers
                cboServers.Items.Add(ServerName)
            Next
        Else
            ' Keeps the list non-empty, because setting SelectedIndex to 0 on an empty list
            ' throws.
            cboServers.Items.Add("localhost")
        End If

        'Allow user to select the SQL Server
        cboServers.Enabled = True
        ' Replaces any server text the user typed with the first entry in the list.
        cboServers.SelectedIndex = 0
        ' Hides the wait window shown when the dropdown started the search.
        MyWaitWindow.HideWaitWindow()

    End Sub

    ''' <summary>
    ''' Called only after the rules and the live connection check pass. When unchecked, the file and
    ''' version are cleared so an old path is not saved.
    ''' </summary>
    Private Sub SetSharedSettingsInfo()

        'need to set the shared settings data object information here if checked
        If ConnectionData.cs_sharedsettings = True Then
            ConnectionData.cs_sharedsettingsversion = _SharedSettingsVersion.Trim
        Else
            ConnectionData.cs_sharedsettingsfile = ""
            ConnectionData.cs_sharedsettingsversion = ""
        End If

    End Sub

#End Region

#Region "Private Events"

    Private Sub chkSharedSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSharedSettings.CheckedChanged

        pnlSharedSettings.Enabled = chkSharedSettings.Checked

    End Sub

    Private Sub cmdBrowseSharedFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseSharedFolder.Click

        If OpenSharedFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            txtSharedFolder.Text = OpenSharedFile.FileName.Trim
            Call LoadSharedSettings(False)
        End If

    End Sub

    Private Sub chkWindowsAuthentication_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWindowsAuthentication.CheckedChanged
        pnlSQLLoginInfo.Enabled = Not chkWindowsAuthentication.Checked
    End Sub

    Private Sub cboDatabase_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDatabase.Enter

        ' Reloads on every Enter rather than once, so the list follows the current server and
        ' login.
        Call LoadDatabaseCombo()

    End Sub

    Private Sub SQLServerConnectionPage_BackClicked(ByVal e As StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles MyBase.BackClicked

    End Sub

    Private Sub SQLServerConnectionPage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If DesignMode = False Then

            ' Hides the shared settings group and moves the other groups up by its height of 79.
            ' For example, tgSQLServer moves from Top 93 to 14 and tgDatabase from 155 to 76.
            If _SharedSettings = True Then
                'lets resize the page to account for the shared settings area
                tgSharedSettings.Visible = False
                With tgSQLServer
                    .Top -= tgSharedSettings.Height
                End With
                With tgDatabase
                    .Top -= tgSharedSettings.Height
                End With
                With tgLoginInformation
                    .Top -= tgSharedSettings.Height
                End With
            End If

        End If

    End Sub

    Private Sub SQLServerConnectionPage_NextClicked(ByVal e As StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles MyBase.NextClicked

        ' Order matters: the rules first, then the live connection, then the shared settings. Once
        ' navigation is cancelled the later steps are skipped, so no connection is tried after a
        ' rule failure.
        Call CheckRulesBeforeNavigate(e)

        If e.CancelNavigation = False Then
            e.CancelNavigation = Not VerifyServerConnection()
        End If

        If e.CancelNavigation = False AndAlso ConnectionData.cs_sharedsettings = True Then
            e.CancelNavigation = Not LoadSharedSettings(True)
        End If

        If e.CancelNavigation = False Then
            Call SetSharedSettingsInfo()
        End If

    End Sub

    Private Sub cboServers_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboServers.DropDown

        If _ServersLoaded = False Then
            ' Set before RunWorkerAsync, so a second dropdown during the search does not start the
            ' busy worker again, which would throw.
            _ServersLoaded = True

            MyWaitWindow.ShowInScreen = False
            MyWaitWindow.ShowWaitWindow("Searching...", "Looking for servers, please wait...", MessagingCardinalPosition.SouthEast)
            bwLoadServers.RunWorkerAsync()

        End If

    End Sub

    Private Sub SQLServerConnectionPage_ParentFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.ParentFormClosed

        MyWaitWindow.Dispose()

    End Sub

#End Region

#Region "Protected Functions"

    ''' <summary>
    ''' Returns true only when the server accepts the login, and shows an error box otherwise.
    ''' </summary>
    Private Function VerifyServerConnection() As Boolean

        Dim IsValid As Boolean = False

        MyWaitWindow.ShowWaitWindow("Connecting...", "Attempting to connect to [" & cboServers.Text.Trim & "], please wait...")

        _SQLSchema.Disconnect()

        'try to connect to the server
        If chkWindowsAuthentication.Checked = False Then
            IsValid = _SQLSchema.IsValidConnection(cboServers.Text.Trim, txtUsername.Text.Trim, txtpword.Text)
        Else
            IsValid = _SQLSchema.IsValidConnection(cboServers.Text.Trim, "", "")
        End If

        'notify the user if the server failed to connect
        If Not IsValid Then
            Call InfoBox.ErrorBox("Invalid Server Connection", "Could not authenticate the SQL server.", ParentForm)
        End If

        MyWaitWindow.HideWaitWindow()

        Return (IsValid)

    End Function


    Private Sub CheckRulesBeforeNavigate(ByVal e As NextBackEventArgs)

        ' A failed rule check cancels navigation; a passing one leaves e as it was.
        If ConnectionData.CheckRulesOnRow(True) Then
            'do nothing
        Else
            e.CancelNavigation = True
        End If

    End Sub

#End Region

End Class
End Namespace
