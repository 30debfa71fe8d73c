' Builds a database connection in a wizard and writes it out as an XML shared settings file. The
' user either picks a data source type on WizardPage2 or imports an existing settings file. Either
' way the form's ConnectionData object is reset, one new row is added, and defaults or imported
' values are filled in before the matching connection page is shown. Each connection page returns
' to WizardPage2 on Back and moves on to ConnectionReviewPage1 on Next. Finish asks for a file
' name and closes the form with OK only when that save dialog is accepted.
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Extensibility
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace Data
<HideFromExtensibility()> _
Public Class SharedSettingsWizard
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.StandardForm

#Region " Class Scope Declarations "

    Private _RequiredItems As RequiredDataSourceCollection
    Private _ApplicationPK As Integer = 0
    Private _ConnectionPKs As New Dictionary(Of WizardPage, Integer)
    ''' <summary>
    ''' Import and save both reuse this object. Import fills it from the chosen file, and save
    ''' starts it afresh with CreateNew before copying the connection fields into it.
    ''' </summary>
    Private _SharedSettings As New BusinessObjects.DbeSharedSettingsData

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' This has to come after InitializeComponent, because it uses the designer-created
        ' ConnectionData and wizard pages.
        TranslateBusinessObjects()
    End Sub

#End Region

#Region " Methods "

    '*************************************************************************************************
    '* Imports a Shared Settings File to populate the Connection Properties
    '*************************************************************************************************
    Private Sub ImportSharedSettingsFile()
        Dim NewConnection As Integer

        ' If the open dialog is cancelled, the connection row being edited is left untouched.
        If SSFOpen.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            _SharedSettings.FillWithSharedSettings(SSFOpen.FileName)

            ' Errors from Clear and Undo are swallowed so the import carries on either way. Undo
            ' runs only when pending changes remain after Clear.
            Try
                ConnectionData.Clear()
                If ConnectionData.IsDirty Then ConnectionData.Undo(BusinessUndoType.AllRows)
            Catch ex As Exception
                'do nothing
            End Try

            ' One fresh row receives each ss_ field in its cs_ counterpart. This field list must
            ' stay in step with the one in SaveSharedSettings, or a value would not round-trip
            ' through a file.
            ConnectionData.Add()
            ConnectionData.cs_datasourcetype = _SharedSettings.ss_datasourcetype
            ConnectionData.cs_host = _SharedSettings.ss_host
            ConnectionData.cs_initialcatalog = _SharedSettings.ss_initialcatalog
            ConnectionData.cs_oracletype = _SharedSettings.ss_oracletype
            ConnectionData.cs_password = _SharedSettings.ss_password
            ConnectionData.cs_port = _SharedSettings.ss_port
            ConnectionData.cs_server = _SharedSettings.ss_server
            ConnectionData.cs_servicename = _SharedSettings.ss_servicename
            ConnectionData.cs_username = _SharedSettings.ss_username
            ConnectionData.cs_windowsauthentication = _SharedSettings.ss_windowsauthentication

            ' The wizard jumps straight to the page for the imported type and skips the type
            ' choice. Access and Visual FoxPro share the generic OLE DB page, so its file dialog
            ' caption, extension and filter are set before the page is shown. Any other type
            ' leaves the active page as it was.
            Select Case ConnectionData.cs_datasourcetype
                Case DataSourceTypeOptions.SQLServer
                    ConnectionWizardControl.SetActivePage(SqlServerConnectionPage1)
                Case DataSourceTypeOptions.Oracle
                    ConnectionWizardControl.SetActivePage(OracleConnectionPage1)
                Case DataSourceTypeOptions.AccessOle
                    GenericOLEDBConnectionPage1.SetFileExtensionDetails("Select a Microsoft Access Database", "mdb", _
                        "Access Database|*.mdb|All Files|*.*")
                    ConnectionWizardControl.SetActivePage(GenericOLEDBConnectionPage1)
                Case DataSourceTypeOptions.VisualFoxPro
                    GenericOLEDBConnectionPage1.SetFileExtensionDetails("Select a Visual FoxPro Database", "dbc", _
                        "Visual FoxPro Database|*.dbc|All Files|*.*")
                    ConnectionWizardControl.SetActivePage(GenericOLEDBConnectionPage1)
            End Select

            ' Refresh runs only once every field has been assigned, so the imported row is shown
            ' complete.
            ConnectionData.Refresh()
        End If

    End Sub

    '*************************************************************************************************
    '* Saves a Shared Settings File to Disk
    '*************************************************************************************************
    Private Function SaveSharedSettings() As Boolean
        Dim retVal As Boolean

        retVal = True

        ' The result is False only when the save dialog is not accepted. In that case nothing is
        ' written, and the Finish handler keeps the wizard open.
        If SSSave.ShowDialog <> System.Windows.Forms.DialogResult.OK Then retVal = False

        If retVal = True Then
            ' CreateNew starts a fresh settings record for the chosen path. The fields are then
            ' copied back in the reverse direction of ImportSharedSettingsFile.
            _SharedSettings.CreateNew(SSSave.FileName)
            _SharedSettings.ss_datasourcetype = ConnectionData.cs_datasourcetype
            _SharedSettings.ss_host = ConnectionData.cs_host
            _SharedSettings.ss_initialcatalog = ConnectionData.cs_initialcatalog
            _SharedSettings.ss_oracletype = ConnectionData.cs_oracletype
            _SharedSettings.ss_password = ConnectionData.cs_password
            _SharedSettings.ss_port = ConnectionData.cs_port
            _SharedSettings.ss_server = ConnectionData.cs_server
            _SharedSettings.ss_servicename = ConnectionData.cs_servicename
            _SharedSettings.ss_username = ConnectionData.cs_username
            _SharedSettings.ss_windowsauthentication = ConnectionData.cs_windowsauthentication

            ' The same path returned by the save dialog is used to write the XML.
            _SharedSettings.SaveToXML(SSSave.FileName)
        End If

        Return retVal
    End Function

    '*************************************************************************************************
    '* Sets Default values for an Oracle connection
    '*************************************************************************************************
    Private Sub SetOracleDefaults(ByVal DefaultName As String)
        ' The server field is blanked and the Oracle fields are filled in: port "1521", host set
        ' to this machine's name, and service name from the caller, which is "Oracle" when called
        ' from WizardPage2. cs_oracletype is set to 1.
        ConnectionData.cs_server = ""
        ConnectionData.cs_windowsauthentication = False
        ConnectionData.cs_port = "1521"
        ConnectionData.cs_host = System.Environment.MachineName
        ConnectionData.cs_servicename = DefaultName
        ConnectionData.cs_oracletype = 1
    End Sub

    '*************************************************************************************************
    '* Sets Default values for a SQL Server connection
    '*************************************************************************************************
    Private Sub SetSQLServerDefaults()
        ' Only the server and authentication are set. Every other field keeps whatever the newly
        ' added row holds.
        ConnectionData.cs_server = "localhost"
        ConnectionData.cs_windowsauthentication = True
    End Sub

    '*************************************************************************************************
    '* Translates the UI objects to the Business Objects
    '*************************************************************************************************
    Private Sub TranslateBusinessObjects()
        ' Each wizard page's ConnectionData is mapped onto the form's ConnectionData, with one
        ' call per page. A connection page added to the wizard needs its own call here to be
        ' included.
        BusinessObjectTranslator.TranslateBusinessObjects(ConnectionData, SqlServerConnectionPage1.ConnectionData, "ConnectionData", _
                Me, SqlServerConnectionPage1)
        BusinessObjectTranslator.TranslateBusinessObjects(ConnectionData, OracleConnectionPage1.ConnectionData, "ConnectionData", _
                Me, OracleConnectionPage1)
        BusinessObjectTranslator.TranslateBusinessObjects(ConnectionData, GenericOLEDBConnectionPage1.ConnectionData, "ConnectionData", _
                Me, GenericOLEDBConnectionPage1)
        BusinessObjectTranslator.TranslateBusinessObjects(ConnectionData, ConnectionReviewPage1.ConnectionData, "ConnectionData", _
                Me, ConnectionReviewPage1)
    End Sub

#End Region

#Region " More Event Handlers "

    ''' <summary>
    ''' Navigation is routed only when no other handler has already cancelled it. In this example,
    ''' Back from the SQL Server page goes to WizardPage2 and never straight to the review page.
    ''' </summary>
    Private Sub SqlServerConnectionPage1_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles SqlServerConnectionPage1.BackClicked
        If e.CancelNavigation = False Then
            e.NextPageToLoad = WizardPage2
        End If
    End Sub

    Private Sub SqlServerConnectionPage1_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles SqlServerConnectionPage1.NextClicked
        If e.CancelNavigation = False Then
            e.NextPageToLoad = ConnectionReviewPage1
        End If
    End Sub

    ''' <summary>
    ''' The generic OLE DB page uses the same Back and Next routing as the SQL Server page.
    ''' </summary>
    Private Sub GenericOLEDBConnectionPage1_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles GenericOLEDBConnectionPage1.BackClicked
        If e.CancelNavigation = False Then
            e.NextPageToLoad = WizardPage2
        End If
    End Sub

    Private Sub GenericOLEDBConnectionPage1_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles GenericOLEDBConnectionPage1.NextClicked
        If e.CancelNavigation = False Then
            e.NextPageToLoad = ConnectionReviewPage1
        End If
    End Sub

    ''' <summary>
    ''' The Oracle page also returns to the type choice on Back and goes to the review page on Next.
    ''' </summary>
    Private Sub OracleConnectionPage1_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles OracleConnectionPage1.BackClicked
        If e.CancelNavigation = False Then
            e.NextPageToLoad = WizardPage2
        End If
    End Sub

    Private Sub OracleConnectionPage1_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles OracleConnectionPage1.NextClicked
        If e.CancelNavigation = False Then
            e.NextPageToLoad = ConnectionReviewPage1
        End If
    End Sub

#End Region

#Region " BusinessRulesChecked Handlers "

    ''' <summary>
    ''' An error box is shown only when at least one rule is broken. The localized text is formatted
    ''' with the counts for the current row, the other rows and the total, in that order.
    ''' </summary>
    Private Sub ConnectionData_BusinessRulesChecked(ByVal e As VelmeNex.StrataFrame.Business.BusinessRulesCheckedEventArgs) Handles ConnectionData.BusinessRulesChecked
        If e.CountOfBrokenRulesTotal > 0 Then
            VelmeNex.StrataFrame.Messaging.InfoBox.ErrorBox( _
                    VelmeNex.StrataFrame.UI.Localization.RetrieveTextValue(Me.BrokenRulesAlertTitleKey, Me.BrokenRulesAlertTitle), _
                    String.Format(VelmeNex.StrataFrame.UI.Localization.RetrieveTextValue(Me.BrokenRulesAlertTextKey, Me.BrokenRulesAlertText), e.CountOfBrokenRulesCurrentRow, _
                    e.CountOfBrokenRulesAdditionalRows, e.CountOfBrokenRulesTotal), Me)
        End If
    End Sub

    ''' <summary>
    ''' ApplicationData's broken rules are reported in the same way, with the same title, text and
    ''' count order.
    ''' </summary>
    Private Sub ApplicationData_BusinessRulesChecked(ByVal e As VelmeNex.StrataFrame.Business.BusinessRulesCheckedEventArgs) Handles ApplicationData.BusinessRulesChecked
        If e.CountOfBrokenRulesTotal > 0 Then
            VelmeNex.StrataFrame.Messaging.InfoBox.ErrorBox( _
                    VelmeNex.StrataFrame.UI.Localization.RetrieveTextValue(Me.BrokenRulesAlertTitleKey, Me.BrokenRulesAlertTitle), _
                    String.Format(VelmeNex.StrataFrame.UI.Localization.RetrieveTextValue(Me.BrokenRulesAlertTextKey, Me.BrokenRulesAlertText), e.CountOfBrokenRulesCurrentRow, _
                    e.CountOfBrokenRulesAdditionalRows, e.CountOfBrokenRulesTotal), Me)
        End If
    End Sub

#End Region

    Private Sub ConnectionWizardControl_CancelClicked() Handles ConnectionWizardControl.CancelClicked
        ' Cancel closes the dialog with Cancel, and no settings file is written.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ConnectionWizardControl_FinishClicked() Handles ConnectionWizardControl.FinishClicked
        ' OK is set only when the save dialog is accepted. If that dialog is cancelled, the form
        ' stays open on the current page.
        If SaveSharedSettings() = True Then Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub WizardPage2_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles WizardPage2.NextClicked
        Dim NewConnection As Integer

        ' Each Next from the type page throws away the previous row and starts a new one. Values
        ' already entered are lost if the user goes back and leaves again, even with the same
        ' type.
        Try
            ConnectionData.Clear()
            If ConnectionData.IsDirty Then ConnectionData.Undo(BusinessUndoType.AllRows)
        Catch ex As Exception
            'do nothing
        End Try
        ' The filter is cleared so that the newly added row is not hidden by an earlier filter.
        ConnectionData.Filter = ""
        ConnectionData.Add()

        ' The radio buttons are tested with separate If blocks. If none is checked, no type is
        ' assigned and NextPageToLoad is not set here.
        If rbSQLServer.Checked Then
            ConnectionData.cs_datasourcetype = DataSourceTypeOptions.SQLServer
            SetSQLServerDefaults()
            ConnectionData.Refresh()
            e.NextPageToLoad = SqlServerConnectionPage1
        End If

        If rbOracle.Checked Then
            ConnectionData.cs_datasourcetype = DataSourceTypeOptions.Oracle
            SetOracleDefaults("Oracle")
            ConnectionData.Refresh()
            e.NextPageToLoad = OracleConnectionPage1
        End If

        ' Visual FoxPro and Access get no field defaults, only a type. The shared OLE DB page's
        ' dialog text is set here, before that page loads.
        If rbVFP.Checked Then
            ConnectionData.cs_datasourcetype = DataSourceTypeOptions.VisualFoxPro
            ConnectionData.Refresh()
            e.NextPageToLoad = GenericOLEDBConnectionPage1
            GenericOLEDBConnectionPage1.SetFileExtensionDetails("Select a Visual FoxPro Database", "dbc", _
                        "Visual FoxPro Database|*.dbc|All Files|*.*")
        End If

        If rbAccess.Checked Then
            ConnectionData.cs_datasourcetype = DataSourceTypeOptions.AccessOle
            ConnectionData.Refresh()
            e.NextPageToLoad = GenericOLEDBConnectionPage1
            GenericOLEDBConnectionPage1.SetFileExtensionDetails("Select a Microsoft Access Database", "mdb", _
                        "Access Database|*.mdb|All Files|*.*")
        End If
    End Sub

    ''' <summary>
    ''' Import can be triggered from a button on the form and replaces whichever row is being
    ''' edited.
    ''' </summary>
    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        ImportSharedSettingsFile()
    End Sub

End Class
End Namespace
