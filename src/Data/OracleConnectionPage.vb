' Collects Oracle connection settings for a wizard page, optionally filled from a shared settings
' file, and tests them before the wizard moves on. Browsing for a shared file loads it, checks
' that it matches this data source type and fills the controls. On Next, the page runs the row
' rules on ConnectionData, opens a live Oracle connection built from ConnectionData, reloads the
' shared file without touching the controls, and then writes or clears the shared settings fields.
' _SharedSettingsVersion carries the version from LoadSharedSettings to SetSharedSettingsInfo, so
' loading must happen first.
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Namespace Data
Public Class OracleConnectionPage

    ''' <summary>
    ''' Holds the version from the last shared file that passed the type check. It stays empty until
    ''' then, and a later failed load leaves the previous value in place.
    ''' </summary>
    Private _SharedSettingsVersion As String = ""

    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Property AllowDatabaseSelection() As Boolean
        Get
            Return _AllowDatabaseSelection
        End Get
        Set(ByVal value As Boolean)
            _AllowDatabaseSelection = value
            ' The setter also enables or disables the server name textbox, so this flag changes
            ' both the stored value and the UI.
            Me.txtServerName.Enabled = value
        End Set
    End Property
    Private _AllowDatabaseSelection As Boolean = True

    <ComponentModel.Description("Determines if the page will behave in a manner for a Shared Settings File wizard."), ComponentModel.DefaultValue(False)> _
        Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal value As Boolean)
            _SharedSettings = value
        End Set
    End Property
    Private _SharedSettings As Boolean = False

    <ComponentModel.Browsable(False)> _
    Public Property InitialCatalog() As String = ""




    ''' <summary>
    ''' Returns False when the trimmed path does not exist or the file's data source type differs
    ''' from ConnectionData's. SkipFormLoad True only validates and captures the version, so Next
    ''' does not overwrite what the user has typed.
    ''' </summary>
    Private Function LoadSharedSettings(Optional ByVal SkipFormLoad As Boolean = False) As Boolean

        Dim RetVal As Boolean = True
        Dim SharedSettings As New BusinessObjects.DbeSharedSettingsData

        If Not IO.File.Exists(Me.txtSharedFolder.Text.Trim) Then
            InfoBox.ErrorBox("Invalid Shared Settings File", _
                             "The specified shared settings file does not exist.  Please specify a valid settings file.", _
                             Me.ParentForm)
            RetVal = False
        End If

        If RetVal Then

            SharedSettings.FillWithSharedSettings(Me.txtSharedFolder.Text.Trim)

            ' On a mismatch the file path is cleared in ConnectionData, and txtSharedFolder is
            ' passed to Refresh so the rejected path is not kept.
            If SharedSettings.ss_datasourcetype <> Me.ConnectionData.cs_datasourcetype Then

                InfoBox.ErrorBox("Invalid Shared Settings File", _
                                 "The specified shared settings file is not for this type of connection source.", _
                                 Me.ParentForm)
                ConnectionData.cs_sharedsettingsfile = ""
                ConnectionData.Refresh(Me.txtSharedFolder)

                RetVal = False

            Else

                _SharedSettingsVersion = SharedSettings.ss_version

            End If

        End If

        ' Controls are filled only from a file that passed both checks.
        If RetVal AndAlso Not SkipFormLoad Then

            With SharedSettings

                Me.rgConnectionType.Value = .ss_oracletype
                Me.txtServerName.Text = .ss_server
                Me.txtHost.Text = .ss_host
                Me.txtPort.Text = .ss_port
                Me.txtServiceName.Text = .ss_servicename
                Me.chkWindowsAuthentication.Checked = .ss_windowsauthentication
                Me.txtUsername.Text = .ss_username
                Me.txtpword.Text = .ss_password

            End With


        End If

        ' Every branch falls through to here, so the settings object is disposed whether the load
        ' succeeded or failed.
        SharedSettings.Dispose()
        Return RetVal

    End Function

    Private Sub SetSharedSettingsInfo()

        ' When shared settings are off, both the file and the version are cleared, so no stale
        ' shared-file details stay on the connection.
        If Me.ConnectionData.cs_sharedsettings Then
            Me.ConnectionData.cs_sharedsettingsversion = _SharedSettingsVersion.Trim
        Else
            Me.ConnectionData.cs_sharedsettingsfile = ""
            Me.ConnectionData.cs_sharedsettingsversion = ""
        End If

    End Sub


    Private Sub OracleConnectionPage_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles Me.BackClicked

        ' All processing occurs on the next clicked event


    End Sub


    Private Sub OracleConnectionPage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Skipped in the designer. Each of the four groups moves up by the hidden group's height;
        ' for example, height 60 turns Top 80 into 20.
        If Not Me.DesignMode AndAlso Me._SharedSettings Then

            Me.tgSharedSettings.Visible = False
            With Me.tgConnectionType
                .Top -= Me.tgSharedSettings.Height
            End With
            With Me.tgServerName
                .Top -= Me.tgSharedSettings.Height
            End With
            With Me.tgServerParms
                .Top -= Me.tgSharedSettings.Height
            End With
            With Me.tgUserAuth
                .Top -= Me.tgSharedSettings.Height
            End With


        End If

    End Sub

    Private Sub OracleConnectionPage_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles Me.NextClicked


        ' Steps run in this order: rules, connection test, shared file recheck, write. Each step
        ' is skipped once CancelNavigation is set, so a failed rule avoids the connection attempt.
        Me.CheckRulesBeforeNavigate(e)

        ' When a user changes their account, the connection must be re-verified
        If Not e.CancelNavigation Then e.CancelNavigation = Not Me.VerifyServerConnection
        If Not e.CancelNavigation AndAlso Me.ConnectionData.cs_sharedsettings Then e.CancelNavigation = Not Me.LoadSharedSettings(True)

        If Not e.CancelNavigation Then

            ' Set the shared settings, if necessary
            Me.SetSharedSettingsInfo()

        End If

    End Sub

    Private Sub chkSharedSettings_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSharedSettings.CheckedChanged

        Me.pnlSharedSettings.Enabled = Me.chkSharedSettings.Checked

    End Sub

    Private Sub cmdBrowseSharedFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseSharedFolder.Click

        ' The result of LoadSharedSettings is ignored here because it reports its own errors, and
        ' Next validates the file again.
        If Me.OpenSharedFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtSharedFolder.Text = Me.OpenSharedFile.FileName.Trim()

            Me.LoadSharedSettings()

            ' The version is set upon load.  We use a portion of the file to determine
            ' if it is a valid file.  We then use the version and the server here to set 
            ' the matching setting in the database.

        End If

    End Sub

    Private Sub chkWindowsAuthentication_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWindowsAuthentication.CheckedChanged


        ' Windows authentication disables the username and password panel.
        Me.pnlSQLLoginInfo.Enabled = Not Me.chkWindowsAuthentication.Checked


    End Sub

    Private Sub RadioTNS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioTNS.CheckedChanged


        ' Both radio handlers pass RadioTNS.Checked, so the panels follow the TNS state whichever
        ' button raised the event.
        Me.SetActivePanels(RadioTNS.Checked)


    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged


        Me.SetActivePanels(RadioTNS.Checked)

    End Sub

    Private Sub rgConnectionType_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles rgConnectionType.PropertyChanged

    End Sub

    Private Sub OracleConnectionPage_ParentFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.ParentFormClosed
        ' The wait window is disposed when the hosting form closes.
        Me.MyWaitWindow.Dispose()
    End Sub

    ''' <summary>
    ''' Exactly one group is enabled. TNS uses the server name; otherwise host, port and service
    ''' name are used.
    ''' </summary>
    Private Sub SetActivePanels(ByVal TNSSelected As Boolean)

        If TNSSelected Then
            Me.tgServerName.Enabled = True
            Me.tgServerParms.Enabled = False
        Else

            Me.tgServerName.Enabled = False
            Me.tgServerParms.Enabled = True

        End If

    End Sub


    ''' <summary>
    ''' Builds the connection string from ConnectionData rather than reading the controls. It
    ''' returns True only if Open succeeds; any exception is shown with its message and yields
    ''' False.
    ''' </summary>
    Private Function VerifyServerConnection() As Boolean

        ' When a user changes their account, the connection must also be tested.

        Dim ConnectionGood As Boolean = False

        Dim conn As System.Data.OracleClient.OracleConnection
        Dim ConnectionString As String = "Data Source="

        Me.MyWaitWindow.ShowInScreen = False

        Me.MyWaitWindow.ShowWaitWindow("Connecting...", "Contacting Oracle server, please wait...", VelmeNex.StrataFrame.Messaging.MessagingCardinalPosition.East)
        ' Blocks the calling thread for one second after the wait window appears and before
        ' connecting.
        System.Threading.Thread.Sleep(1000)


        ' Type 0 treats cs_server as a TNS alias, so "ORCL" gives "Data Source=ORCL;". Any other
        ' value builds a full descriptor, for example HOST = db1, PORT = 1521, SERVICE_NAME = XE.
        If Me.ConnectionData.cs_oracletype = 0 Then
            ConnectionString &= Me.ConnectionData.cs_server & ";"
        Else
            ConnectionString &= "(DESCRIPTION = (ADDRESS = (PROTOCOL = TCP)(HOST = " & Me.ConnectionData.cs_host & ")(PORT = " & _
                                    Me.ConnectionData.cs_port & ")) (CONNECT_DATA = (SERVER = DEDICATED)(SERVICE_NAME = " & _
                                    Me.ConnectionData.cs_servicename & ")));"
        End If


        If Me.ConnectionData.cs_windowsauthentication Then

            ConnectionString &= "Integrated Security=True;"

        End If

        If Not Me.ConnectionData.cs_windowsauthentication Then

            ' The builder quotes values that contain separators such as semicolons, so a password
            ' like a;b cannot split the string. Its output is appended last.
            Dim Login As New System.Data.Common.DbConnectionStringBuilder()
            Login("user id") = Me.ConnectionData.cs_username
            Login("password") = Me.ConnectionData.cs_password
            ConnectionString &= Login.ConnectionString

        End If

        conn = New System.Data.OracleClient.OracleConnection(ConnectionString)

        Try
            ' The connection is closed right away; only reachability and credentials are tested.
            conn.Open()
            conn.Close()
            ConnectionGood = True
        Catch ex As Exception
            InfoBox.ErrorBox("Error Connecting To Server", ex.Message, Me.ParentForm)
        End Try

        ' Reached after both success and a caught failure, so the wait window is always hidden.
        Me.MyWaitWindow.HideWaitWindow()

        Return ConnectionGood

    End Function
    Private Sub CheckRulesBeforeNavigate(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs)

        ' This is very important for connection pages.  We don't want any
        ' previous data to exist in underlying objects we may use for connecting.  We
        ' want these objects to verify what the user is actively trying to do.  To accomplish
        ' this we need to run rules on the connection before we allow them to navigate.

        If Not Me.ConnectionData.CheckRulesOnRow(True) Then e.CancelNavigation = True

    End Sub

End Class
End Namespace
