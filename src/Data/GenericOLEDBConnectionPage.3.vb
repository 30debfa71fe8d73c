' A wizard page gathers a database file path and an OLE DB provider for the connection record held
' in ConnectionData, and can tie that record to a shared settings file. On load, a shared settings
' wizard hides the shared-settings toggle and moves the controls below it up, and ShowProvider
' reveals the provider box. Clicking Next checks the connection row's rules and, only if
' navigation isn't cancelled, copies or clears the shared settings fields. Picking a shared
' settings file reads it, checks its data source type and keeps its version for that later step.
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.Data.BusinessObjects
Imports VelmeNex.StrataFrame.Messaging

Namespace Data
Public Class GenericOLEDBConnectionPage

    ''' <summary>
    ''' Holds the version from the last shared settings file whose data source type matched, and
    ''' stays empty until such a file is loaded.
    ''' </summary>
    Private _SharedSettingsVersion As String = ""
    Private _SharedSettings As Boolean = False
    Private _ShowProvider As Boolean = False

#Region " Properties "

    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property AllowDatabaseSelection() As Boolean
        Get
            Return _AllowDatabaseSelection
        End Get
        Set(ByVal value As Boolean)
            ' The file box, browse button and provider list are switched together, so the database
            ' choice is locked as a whole while this is False.
            _AllowDatabaseSelection = value
            Me.txtFile.Enabled = value
            Me.cmdBrowse.Enabled = value
            Me.cboProvider.Enabled = value
        End Set
    End Property
    Private _AllowDatabaseSelection As Boolean = True

    ''' <summary>
    ''' Determines if the page will behave in a manner for a Shared Settings File wizard.
    ''' </summary>
    <System.ComponentModel.Description("Determines if the page will behave in a manner for a Shared Settings File wizard."), _
    System.ComponentModel.DefaultValue(False)> _
    Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal Value As Boolean)
            _SharedSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the provider group box will be shown at runtime.
    ''' </summary>
    <System.ComponentModel.Description("Determines whether the provider group box will be shown at runtime."), _
    System.ComponentModel.DefaultValue(False)> _
    Public Property ShowProvider() As Boolean
        Get
            Return _ShowProvider
        End Get
        Set(ByVal Value As Boolean)
            _ShowProvider = Value
        End Set
    End Property

#End Region

#Region " Event Handlers "

    Private Sub chkSharedSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSharedSettings.CheckedChanged
        pnlSharedSettings.Enabled = chkSharedSettings.Checked
    End Sub
    Private Sub ApplicationConnectionSettingsPage_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles MyBase.BackClicked

    End Sub
    Private Sub GenericOLEDBConnectionPage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Skipped in design mode so the designer layout isn't shifted. Each control moves up by
        ' the hidden toggle's height; with a toggle 40 high, a group at top 100 moves to 60.
        If Not Me.DesignMode AndAlso _SharedSettings Then
            tgSharedSettings.Visible = False
            tgDatabaseFile.Top = tgDatabaseFile.Top - tgSharedSettings.Height
            grpProvider.Top = grpProvider.Top - tgSharedSettings.Height
        End If
        If Not Me.DesignMode AndAlso _ShowProvider Then
            grpProvider.Visible = True
        End If
    End Sub
    Private Sub ApplicationConnectionSettingsPage_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles MyBase.NextClicked
        ' The rules run first because SetSharedSettingsInfo should only write to ConnectionData
        ' when the page is allowed to move on.
        CheckRulesBeforeNavigate(e)
        If Not e.CancelNavigation Then
            SetSharedSettingsInfo()
        End If
    End Sub

#End Region

#Region " Private Methods "

    Private Sub SetSharedSettingsInfo()
        ' When shared settings are off, both the file and the version are blanked so values from
        ' an earlier choice don't stay on the record.
        If ConnectionData.cs_sharedsettings Then
            ConnectionData.cs_sharedsettingsversion = _SharedSettingsVersion.Trim
        Else
            ConnectionData.cs_sharedsettingsfile = ""
            ConnectionData.cs_sharedsettingsversion = ""
        End If
    End Sub
    ''' <summary>
    ''' Returns False if the file is missing or its data source type differs from the connection's.
    ''' Passing SkipFormLoad as True leaves txtFile unchanged but still records the version.
    ''' </summary>
    Private Function LoadSharedSettings(Optional ByVal SkipFormLoad As Boolean = False) As Boolean
        Dim blnSuccess As Boolean = True
        Dim sharedSettingsData As New DbeSharedSettingsData()

        If Not System.IO.File.Exists(txtSharedFolder.Text.Trim) Then
            InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file does not exist.  Please specify a valid settings file.", Me.ParentForm)
            blnSuccess = False
        End If

        If blnSuccess Then
            sharedSettingsData.FillWithSharedSettings(txtSharedFolder.Text.Trim)
            If sharedSettingsData.ss_datasourcetype <> ConnectionData.cs_datasourcetype Then
                InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file is not for this type of connection source.", Me.ParentForm)
                ' Clears the file on the record and refreshes the bound text box so the rejected
                ' path is not kept.
                ConnectionData.cs_sharedsettingsfile = ""
                ConnectionData.Refresh(txtSharedFolder)
                blnSuccess = False
            Else
                _SharedSettingsVersion = sharedSettingsData.ss_version
            End If
        End If

        If blnSuccess AndAlso Not SkipFormLoad Then
            With sharedSettingsData
                txtFile.Text = .ss_initialcatalog
            End With
        End If
        ' Disposal happens on every path, since the method has no early return.
        sharedSettingsData.Dispose()
        Return blnSuccess

    End Function
    Private Sub CheckRulesBeforeNavigate(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs)

        ' Any failed rule cancels navigation, so the wizard stays on this page.
        If Not ConnectionData.CheckRulesOnRow(True) Then
            e.CancelNavigation = True
        End If

    End Sub

#End Region

#Region " Public Methods "

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        If OpenDBFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            txtFile.Text = OpenDBFile.FileName
        End If
    End Sub
    Private Sub cmdBrowseSharedFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If OpenSharedFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            txtSharedFolder.Text = OpenSharedFile.FileName
            ' Loading right after the pick validates the file at once and fills txtFile with the
            ' file's initial catalog.
            LoadSharedSettings(False)
        End If
    End Sub

    ''' <summary>
    ''' Sets the title, default extension and filter of the dialog that cmdBrowse opens, so it
    ''' should be called before the user browses.
    ''' </summary>
    Public Sub SetFileExtensionDetails(ByVal Title As String, ByVal DefaultExtension As String, _
                ByVal FileFilter As String)
        With OpenDBFile
            .DefaultExt = DefaultExtension
            .Filter = FileFilter
            .Title = Title
        End With
    End Sub

#End Region

End Class
End Namespace
