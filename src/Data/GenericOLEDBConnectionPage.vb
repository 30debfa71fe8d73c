' Collects the database file path for an OLE DB connection wizard page, with an optional shared
' settings file, and validates both against the bound ConnectionData row. Load adjusts the layout
' once. It hides the shared-settings section in shared-settings-wizard mode and shows the provider
' group when requested. Next checks the row's rules first, then re-reads the shared settings file
' if that option is set, cancelling navigation on any failure. Only then does it write the
' settings version, or clear the file and version, on the row. Browsing for a settings file loads
' it at once and fills the file box from it.
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Data.BusinessObjects
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace Data
Public Class GenericOLEDBConnectionPage

   ''' <summary>
   ''' Set only by a LoadSharedSettings call whose file matched the connection's data source type;
   ''' SetSharedSettingsInfo copies it, trimmed, onto the row.
   ''' </summary>
   Private _SharedSettingsVersion As String = ""
   Private _SharedSettings As Boolean = False
   Private _ShowProvider As Boolean = False
   Private _AllowDatabaseSelection As Boolean = True

   <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property AllowDatabaseSelection() As Boolean
      Get
         Return _AllowDatabaseSelection
      End Get
      Set(ByVal value As Boolean)
         _AllowDatabaseSelection = value
         ' These three controls are switched together here; Load does not apply this setting.
         txtFile.Enabled = value
         cmdBrowse.Enabled = value
         cboProvider.Enabled = value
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

   <DefaultValue(False), _
    Description("Determines whether the provider group box will be shown at runtime.")> _
    Public Property ShowProvider() As Boolean
      Get
         Return _ShowProvider
      End Get
      Set(ByVal value As Boolean)
         _ShowProvider = value
      End Set
   End Property

   Private Sub chkSharedSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSharedSettings.CheckedChanged
      pnlSharedSettings.Enabled = chkSharedSettings.Checked
   End Sub

   Private Sub GenericOLEDBConnectionPage_BackClicked(ByVal e As NextBackEventArgs) Handles Me.BackClicked
   End Sub

   Private Sub GenericOLEDBConnectionPage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      If Not DesignMode Then
         If _SharedSettings Then
            tgSharedSettings.Visible = False
            ' Both lower sections move up by the hidden section's height to close the gap, e.g. a
            ' height of 80 moves a top of 120 to 40.
            tgDatabaseFile.Top = tgDatabaseFile.Top - tgSharedSettings.Height
            grpProvider.Top = grpProvider.Top - tgSharedSettings.Height
         End If
      End If
      If Not DesignMode Then
         If _ShowProvider Then
            grpProvider.Visible = True
         End If
      End If
   End Sub

   Private Sub GenericOLEDBConnectionPage_NextClicked(ByVal e As NextBackEventArgs) Handles Me.NextClicked
      Me.CheckRulesBeforeNavigate(e)
      ' Settings are reloaded only after the row rules pass, with SkipFormLoad True so the path
      ' already in txtFile is kept.
      If Not e.CancelNavigation AndAlso ConnectionData.cs_sharedsettings Then
         If Not LoadSharedSettings(True) Then
            e.CancelNavigation = True
         End If
      End If
      If Not e.CancelNavigation Then
         SetSharedSettingsInfo()
      End If
   End Sub

   Private Sub SetSharedSettingsInfo()
      If ConnectionData.cs_sharedsettings Then
         ConnectionData.cs_sharedsettingsversion = _SharedSettingsVersion.Trim()
      Else
         ' With shared settings off, file and version are cleared so values from an earlier choice
         ' are not kept on the row.
         ConnectionData.cs_sharedsettingsfile = ""
         ConnectionData.cs_sharedsettingsversion = ""
      End If
   End Sub

   ''' <summary>
   ''' Returns False when the file is missing or its data source type differs from the row's; a
   ''' mismatch also clears the row's settings file.
   ''' </summary>
   Private Function LoadSharedSettings(Optional ByVal SkipFormLoad As Boolean = False) As Boolean
      Dim Success As Boolean = True
      Dim ssData As New DbeSharedSettingsData

      If Not IO.File.Exists(txtSharedFolder.Text.Trim()) Then
         InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file does not exist.  Please specify a valid settings file.", ParentForm)
         Success = False
      End If

      If Success Then
         ssData.FillWithSharedSettings(txtSharedFolder.Text.Trim())

         If ssData.ss_datasourcetype <> ConnectionData.cs_datasourcetype Then
            InfoBox.ErrorBox("Invalid Shared Settings File", "The specified shared settings file is not for this type of connection source.", ParentForm)
            ConnectionData.cs_sharedsettingsfile = ""
            ConnectionData.Refresh(txtSharedFolder)
            Success = False
         Else
            _SharedSettingsVersion = ssData.ss_version
         End If
      End If

      If Success Then
         ' Only the initial catalog is copied into the form, and only when the caller allows it.
         If Not SkipFormLoad Then
            With ssData
               txtFile.Text = .ss_initialcatalog
            End With
         End If
      End If

      ssData.Dispose()
      Return Success
   End Function

   Private Sub CheckRulesBeforeNavigate(ByVal e As NextBackEventArgs)
      If Not ConnectionData.CheckRulesOnRow(True) Then
         e.CancelNavigation = True
      End If
   End Sub

   Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
      If OpenDBFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
         txtFile.Text = OpenDBFile.FileName
      End If
   End Sub

   Private Sub cmdBrowseSharedFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseSharedFolder.Click
      If OpenSharedFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
         txtSharedFolder.Text = OpenSharedFile.FileName
         ' Called without SkipFormLoad, so a matching file also replaces txtFile's text with its
         ' initial catalog.
         LoadSharedSettings()
      End If
   End Sub

   ''' <summary>
   ''' Affects only the database file dialog; the shared settings dialog keeps its own settings.
   ''' </summary>
   Public Sub SetFileExtensionDetails(ByVal Title As String, ByVal DefaultExtension As String, ByVal FileFilter As String)
      With OpenDBFile
         .DefaultExt = DefaultExtension
         .Filter = FileFilter
         .Title = Title
      End With
   End Sub


End Class
End Namespace
