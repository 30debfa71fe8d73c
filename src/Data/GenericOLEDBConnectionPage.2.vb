' Collects an OLE DB database file path and, optionally, a shared settings file for the connection
' record held in ConnectionData. On Load, in shared-settings-wizard mode, the page hides the
' shared-settings group and moves the groups below it up; it also shows the provider group when
' requested. Browsing for a shared settings file loads it through a DbeSharedSettingsData
' instance, checks its data source type, and copies its version and initial catalog onto the page.
' On Next, the row's rules are checked first, and the shared-settings version is written to or
' cleared from the record only if navigation goes ahead.
Imports VelmeNex.StrataFrame.Data.BusinessObjects
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace Data
Public Class GenericOLEDBConnectionPage
    Inherits WizardPage

    ''' <summary>
    ''' Version read from the last shared settings file whose source type matched. It stays empty
    ''' until such a file loads and is copied to the record on Next.
    ''' </summary>
    Private _SharedSettingsVersion As String = ""
    Private _SharedSettings As Boolean = False
    Private _ShowProvider As Boolean = False
    Private _AllowDatabaseSelection As Boolean = True

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property AllowDatabaseSelection() As Boolean
        Get
            Return _AllowDatabaseSelection
        End Get
        Set(value As Boolean)
            ' Locking the file box, browse button and provider list together stops the database
            ' from being changed while selection is disallowed.
            _AllowDatabaseSelection = value
            txtFile.Enabled = value
            cmdBrowse.Enabled = value
            cboProvider.Enabled = value
        End Set
    End Property

    <System.ComponentModel.Description("Determines if the page will behave in a manner for a Shared Settings File wizard.")>
    <System.ComponentModel.DefaultValue(False)>
    Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal value As Boolean)
            _SharedSettings = value
        End Set
    End Property

    <System.ComponentModel.Description("Determines whether the provider group box will be shown at runtime.")>
    <System.ComponentModel.DefaultValue(False)>
    Public Property ShowProvider() As Boolean
        Get
            Return _ShowProvider
        End Get
        Set(ByVal value As Boolean)
            _ShowProvider = value
        End Set
    End Property

    Private Sub chkSharedSettings_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSharedSettings.CheckedChanged

        pnlSharedSettings.Enabled = chkSharedSettings.Checked

    End Sub

    Private Sub ApplicationConnectionSettingsPage_BackClicked(e As NextBackEventArgs) Handles Me.BackClicked

    End Sub

    Private Sub GenericOLEDBConnectionPage_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' The DesignMode check keeps these layout changes out of the designer, so they happen only
        ' at runtime.
        If Not Me.DesignMode AndAlso _SharedSettings Then

            tgSharedSettings.Visible = False

            With tgDatabaseFile
                ' Subtracting the hidden group's height closes the gap it leaves. For example,
                ' with a 120-pixel group, a box at Top 200 moves to 80.
                .Top -= tgSharedSettings.Height
            End With

            With grpProvider
                .Top -= tgSharedSettings.Height
            End With

        End If

        If Not Me.DesignMode AndAlso _ShowProvider Then

            grpProvider.Visible = True

        End If

    End Sub

    Private Sub ApplicationConnectionSettingsPage_NextClicked(e As NextBackEventArgs) Handles Me.NextClicked

        'check the validity of all pages, manually here since this page does not "have wizard" custom buttons
        CheckRulesBeforeNavigate(e)

        ' Saving happens only after the rules pass, so a cancelled Next leaves the record's
        ' shared-settings fields untouched.
        If Not e.CancelNavigation Then
            SetSharedSettingsInfo()
        End If

    End Sub

    Private Sub SetSharedSettingsInfo()

        ' When the record has no shared settings, both the file and the version are blanked so
        ' that values from an earlier file are not kept.
        If ConnectionData.cs_sharedsettings Then
            'set the version
            ConnectionData.cs_sharedsettingsversion = _SharedSettingsVersion.Trim
        Else
            ConnectionData.cs_sharedsettingsfile = ""
            ConnectionData.cs_sharedsettingsversion = ""
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the file exists and its data source type equals the record's. With
    ''' SkipFormLoad set, the file is still validated and its version read, but the page's database
    ''' field is left as it is.
    ''' </summary>
    Private Function LoadSharedSettings(Optional ByVal SkipFormLoad As Boolean = False) As Boolean

        Dim IsValidFile As Boolean = True

        Dim frmSharedSettings As New DbeSharedSettingsData

        If Not System.IO.File.Exists(txtSharedFolder.Text.Trim) Then
            InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file does not exist.  Please specify a valid settings file.", Me.ParentForm)
            IsValidFile = False
        End If

        If IsValidFile Then

            'load info from selected file
            frmSharedSettings.FillWithSharedSettings(txtSharedFolder.Text.Trim)

            ' On a mismatch, the record's shared settings file is cleared and the shared folder
            ' box is refreshed against the record.
            If frmSharedSettings.ss_datasourcetype <> ConnectionData.cs_datasourcetype Then

                InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file is not for this type of connection source.", Me.ParentForm)

                ConnectionData.cs_sharedsettingsfile = ""
                ConnectionData.Refresh(txtSharedFolder)

                IsValidFile = False

            Else
                _SharedSettingsVersion = frmSharedSettings.ss_version
            End If

        End If


        If IsValidFile AndAlso Not SkipFormLoad Then

            'store selected file data
            With frmSharedSettings
                txtFile.Text = .ss_initialcatalog
            End With

        End If

        ' The loader is disposed whether or not the file proved valid.
        Call frmSharedSettings.Dispose()

        Return IsValidFile

    End Function

    ''' <summary>
    ''' If any rule on the row fails, CheckRulesOnRow returns False and the pending navigation is
    ''' cancelled through the event args.
    ''' </summary>
    Private Sub CheckRulesBeforeNavigate(ByVal e As NextBackEventArgs)
        'check the validity of all pages
        If Not ConnectionData.CheckRulesOnRow(True) Then
            e.CancelNavigation = True
        End If

    End Sub

    Private Sub cmdBrowse_Click(sender As System.Object, e As System.EventArgs) Handles cmdBrowse.Click

        If OpenDBFile.ShowDialog = DialogResult.OK Then
            txtFile.Text = OpenDBFile.FileName
        End If

    End Sub

    Private Sub cmdBrowseSharedFolder_Click(sender As System.Object, e As System.EventArgs) Handles cmdBrowseSharedFolder.Click

        If OpenSharedFile.ShowDialog = DialogResult.OK Then
            'insert the file name into the shared settings field
            txtSharedFolder.Text = OpenSharedFile.FileName

            'load the shared settings into page
            LoadSharedSettings(False)
        End If

    End Sub

    ''' <summary>
    ''' Only the database-file dialog is configured here; the shared-settings dialog keeps its own
    ''' settings.
    ''' </summary>
    Public Sub SetFileExtensionDetails(ByVal Title As String, ByVal DefaultExtension As String, ByVal FileFilter As String)
        'set the dialog options
        With OpenDBFile
            .DefaultExt = DefaultExtension
            .Filter = FileFilter
            .Title = Title
        End With

    End Sub

End Class
End Namespace
