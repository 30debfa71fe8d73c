' Collects SQL Server connection details for a wizard page: server, authentication mode,
' credentials and database, optionally pre-filled from a shared settings file. Server names are
' discovered on a background worker the first time the server drop-down opens, and the combo is
' filled when that worker completes. Database names are re-read from the server each time the
' database combo gains focus. On Next, row rules are checked first, then a live connection test
' runs, and the shared-settings fields in ConnectionData are written only if both pass. One wait
' window is shown and hidden around each slow step and disposed when the parent form closes.
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.DBEngine.SQL
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.Data.BusinessObjects

Namespace Data
Public Class SQLServerConnectionPage

#Region "Class Level Declarations"
    ''' <summary>
    ''' One schema object serves server discovery, database listing and connection tests; listing
    ''' and testing disconnect it first so an earlier session doesn't carry over.
    ''' </summary>
    Private _SQLSchema As New SQLServerSchema
    ''' <summary>
    ''' Replaced wholesale by the list the background worker gets from LoadSQLServerList, then
    ''' copied into the combo by LoadSQLServers.
    ''' </summary>
    Private _Servers As New List(Of String)
    ''' <summary>
    ''' Set before the worker starts, so the server search runs at most once per page even if the
    ''' drop-down is opened again while searching.
    ''' </summary>
    Private _ServersLoaded As Boolean = False
    ''' <summary>
    ''' Version from the last shared settings file whose data source type matched; copied to
    ''' ConnectionData on Next only when shared settings are in use.
    ''' </summary>
    Private _SharedSettingsVersion As String = ""
    Private _InitialCatalog As String = ""
    ''' <summary>
    ''' Read only in Load, so changing it after the page has loaded doesn't alter the layout.
    ''' </summary>
    Private _SharedSettings As Boolean = False
    Private _AllowDatabaseSelection As Boolean = True
#End Region

#Region "Declarations"
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property AllowDatabaseSelection() As Boolean
        Get
            Return _AllowDatabaseSelection
        End Get
        Set(ByVal value As Boolean)
            _AllowDatabaseSelection = value
            ' The combo is enabled or disabled as the value is stored, so the setting takes effect
            ' at once.
            cboDatabase.Enabled = value
        End Set
    End Property

    <Description("Determines if the page will behave in a manner for a Shared Settings File wizard."), _
    DefaultValue(False)> _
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
            ' LoadDatabaseCombo adds this name to the list when the server doesn't report it, so a
            ' preset catalog stays selectable.
            _InitialCatalog = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' This procedure places the list of available SQL Databases into the 
    ''' databases combo box.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadDatabaseCombo()
        ' Stays False if Connect throws, because the exception is swallowed, leaving the list
        ' holding only InitialCatalog.
        Dim blnLoaded As Boolean = False

        Me._SQLSchema.Disconnect()
        Me.MyWaitWindow.ShowInScreen = False
        Me.MyWaitWindow.ShowWaitWindow("Loading...", _
                        "Attempting to load the databases, please wait...")
        'Give the wait window time to show.
        System.Threading.Thread.Sleep(1000)

        Try
            If Me.chkWindowsAuthentication.Checked = True Then
                ' Windows authentication passes empty username and password.
                blnLoaded = Me._SQLSchema.Connect(Me.cboServers.Text, "", "", False)
            Else
                blnLoaded = Me._SQLSchema.Connect(Me.cboServers.Text.Trim, Me.txtUsername.Text.Trim, Me.txtpword.Text.Trim, False)
            End If
        Catch ex As Exception
        End Try

        'Now lets add it to the combo box.
        Me.cboDatabase.Items.Clear()
        If blnLoaded = True Then
            For Each item As String In Me._SQLSchema.Databases
                Me.cboDatabase.Items.Add(item)
            Next

        End If
        ' Example: the server returns A and B and InitialCatalog is C, so the list becomes A, B,
        ' C; had it been B, nothing would be added.
        If Me.cboDatabase.Items.IndexOf(Me._InitialCatalog) = -1 Then
            Me.cboDatabase.Items.Add(Me._InitialCatalog)
        End If
        ' Disconnecting again leaves no open session while the page waits for input.
        Me._SQLSchema.Disconnect()
        Me.MyWaitWindow.HideWaitWindow()

    End Sub

    ''' <summary>
    ''' Loads the connection information from the selected shared settings file.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function LoadSharedSettings(Optional ByVal SkipFormLoad As Boolean = False) As Boolean
        ' Validation has two stages, file existence and data source type; failing either leaves
        ' this False and skips copying values to the form.
        Dim blnSucess As Boolean = True
        Dim mySharedSettings As New DbeSharedSettingsData

        If System.IO.File.Exists(Me.txtSharedFolder.Text.Trim) = False Then
            InfoBox.ErrorBox("Invalid Shared Settings File", _
                                    "The specified shared settings file does not exist.  " & _
                                    "Please specify a valid settings file.", Me.ParentForm)
            blnSucess = False
        End If
        If blnSucess = True Then
            mySharedSettings.FillWithSharedSettings(Me.txtSharedFolder.Text.Trim)

            ' A file for another data source type is rejected, and the stored path is cleared and
            ' the textbox refreshed from ConnectionData.
            If mySharedSettings.ss_datasourcetype <> Me.ConnectionData.cs_datasourcetype Then
                InfoBox.ErrorBox("Invalid Shared Settings File", _
                                    "The specified shared settings file is not for this type of connection source.", Me.ParentForm)
                Me.ConnectionData.cs_sharedsettingsfile = ""
                Me.ConnectionData.Refresh(Me.txtSharedFolder)
                blnSucess = False
            Else
                'Update the shared settings info.
                Me._SharedSettingsVersion = mySharedSettings.ss_version
            End If
        End If

        If blnSucess = True Then
            ' With SkipFormLoad True the file is still validated and its version kept, but the
            ' user's typed values are not overwritten.
            If SkipFormLoad = False Then
                With mySharedSettings
                    Me.cboServers.Text = .ss_server
                    Me.chkWindowsAuthentication.Checked = .ss_windowsauthentication
                    Me.txtUsername.Text = .ss_username
                    Me.txtpword.Text = .ss_password
                    Me.cboDatabase.Text = .ss_initialcatalog
                End With
            End If
        End If
        ' Reached on every path, so the settings object is disposed after failures too.
        mySharedSettings.Dispose()
        Return blnSucess
    End Function

    ''' <summary>
    ''' Loads the servers list into the combo box.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSQLServers()
        Me.cboServers.Items.Clear()

        ' An empty discovery result falls back to a single localhost entry, so selecting index 0
        ' below always has an item to select.
        If Me._Servers.Count > 0 Then
            For Each item As String In Me._Servers
                Me.cboServers.Items.Add(item)
            Next

        Else
            'Unable to find any SQL servers on the network, try the current machine.
            Me.cboServers.Items.Add("localhost")
        End If

        Me.cboServers.Enabled = True

        'Select the first item.
        Me.cboServers.SelectedIndex = 0

        'Close the wait window.
        Me.MyWaitWindow.HideWaitWindow()
    End Sub

    ''' <summary>
    ''' sets the shared settings information.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSharedSettingsInfo()
        ' With shared settings off, both file and version are blanked so values left from an
        ' earlier browse are not saved.
        If Me.ConnectionData.cs_sharedsettings = True Then
            Me.ConnectionData.cs_sharedsettingsversion = Me._SharedSettingsVersion.Trim
        Else
            Me.ConnectionData.cs_sharedsettingsfile = ""
            Me.ConnectionData.cs_sharedsettingsversion = ""
        End If
    End Sub
#End Region

#Region "Events"

#Region "Page Event Handlers"

    Private Sub chkSharedSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSharedSettings.CheckedChanged
        Me.pnlSharedSettings.Enabled = Me.chkSharedSettings.Checked
    End Sub

    Private Sub cmdBrowseSharedFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseSharedFolder.Click
        If Me.OpenSharedFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.txtSharedFolder.Text = Me.OpenSharedFile.FileName.Trim
            ' The chosen file is applied at once, so a missing or mismatched file is reported
            ' before Next.
            LoadSharedSettings()
        End If
    End Sub

    Private Sub chkWindowsAuthentication_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWindowsAuthentication.CheckedChanged
        ' Login fields apply only to SQL authentication.
        Me.pnlSQLLoginInfo.Enabled = Not Me.chkWindowsAuthentication.Checked
    End Sub

    ''' <summary>
    ''' Fires on every focus entry, so the database list is fetched again with the current server
    ''' and credentials, showing the wait window each time.
    ''' </summary>
    Private Sub cboDatabase_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDatabase.Enter
        'Load the databases based on the login information, if supplied.
        'If not, default to the current machine.
        LoadDatabaseCombo()
    End Sub

    Private Sub SQLServerConnectionPage_BackClicked(ByVal e As Windows.Forms.NextBackEventArgs) Handles Me.BackClicked

    End Sub

    Private Sub SQLServerConnectionPage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' In shared settings wizard mode the shared settings group is hidden and the three groups
        ' below move up by its height; the DesignMode check keeps the designer layout unchanged.
        If Me.DesignMode = False AndAlso Me._SharedSettings = True Then
            Me.tgSharedSettings.Visible = False
            Me.tgSQLServer.Top -= Me.tgSharedSettings.Height
            Me.tgDatabase.Top -= Me.tgSharedSettings.Height
            Me.tgLoginInformation.Top -= Me.tgSharedSettings.Height
        End If
    End Sub

    ''' <summary>
    ''' Order matters: a failed rule check skips the slow connection test, and shared settings info
    ''' is written only after both pass.
    ''' </summary>
    Private Sub SQLServerConnectionPage_NextClicked(ByVal e As Windows.Forms.NextBackEventArgs) Handles Me.NextClicked
        CheckRulesBeforeNavigate(e)
        If e.CancelNavigation = False Then
            'Lets verify the server.  If it's connectible, we'll allow page navigation.
            e.CancelNavigation = Not VerifyServerConnection()
        End If

        If e.CancelNavigation = False Then
            SetSharedSettingsInfo()
        End If
    End Sub

    Private Sub cboServers_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServers.DropDown
        'Force the servers combo load.
        If Me._ServersLoaded = False Then
            Me._ServersLoaded = True
            'Display the wait window to let the user know whats going on.
            Me.MyWaitWindow.ShowInScreen = False
            Me.MyWaitWindow.ShowWaitWindow("Searching...", "Looking for servers, please wait...", MessagingCardinalPosition.Center)
            ' The wait window opened above is closed by LoadSQLServers, which RunWorkerCompleted
            ' calls after the search ends.
            Me.bwLoadServers.RunWorkerAsync()
        End If

    End Sub

    Private Sub SQLServerConnectionPage_ParentFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.ParentFormClosed
        ' The wait window lives as long as the parent form, not the page.
        Me.MyWaitWindow.Dispose()
    End Sub

#End Region

#Region "Non Event Procedure"
    ''' <summary>
    ''' This function will validate whether or not the user has
    ''' entered a valid sql connection.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function VerifyServerConnection() As Boolean
        Dim blnConnectable As Boolean = False
        ' The message names the trimmed server text, matching the value tested below.
        Me.MyWaitWindow.ShowWaitWindow("Connecting...", "Attempting to connect to [" & _
                                        Me.cboServers.Text.Trim & "], please wait...")
        Me._SQLSchema.Disconnect()

        ' Windows authentication sends empty username and password; SQL authentication sends the
        ' trimmed textbox values.
        If Me.chkWindowsAuthentication.Checked = False Then
            blnConnectable = Me._SQLSchema.IsValidConnection(Me.cboServers.Text.Trim, _
                                                             Me.txtUsername.Text.Trim, _
                                                             Me.txtpword.Text.Trim)
        Else
            blnConnectable = Me._SQLSchema.IsValidConnection(Me.cboServers.Text.Trim, _
                                                                "", "")
        End If
        ' The error box appears while the wait window is still showing; it is hidden only
        ' afterwards.
        If blnConnectable = False Then
            Messaging.InfoBox.ErrorBox("Invalid Server Connection", _
                                        "Could not authenticate the SQL server.", _
                                            ParentForm)
        End If

        Me.MyWaitWindow.HideWaitWindow()
        Return blnConnectable
    End Function
#End Region

#End Region

#Region "BusinessObject Events"

#End Region

#Region "BackGroundWorker"
    Private Sub bwLoadServers_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwLoadServers.DoWork
        ' DoWork runs on a pool thread, so it touches only _SQLSchema and _Servers; the controls
        ' are filled later in RunWorkerCompleted.
        Me._Servers = Me._SQLSchema.LoadSQLServerList()
    End Sub

    Private Sub bwLoadServers_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwLoadServers.RunWorkerCompleted
        LoadSQLServers()
    End Sub

    Private Sub CheckRulesBeforeNavigate(ByVal e As NextBackEventArgs)
        ' This only ever sets CancelNavigation to True, so a cancel already set on the event args
        ' is never undone here.
        If Me.ConnectionData.CheckRulesOnRow(True) = False Then
            e.CancelNavigation = True
        End If
    End Sub

#End Region

End Class
End Namespace
