' Builds an HTML summary of the application and connection settings each time the page is
' activated, writes it to a uniquely named temp file and shows it in the embedded browser.
' LoadConnectionReview walks ConnectionData and emits a title row plus detail rows for each
' connection through the Create helpers. Outside shared-settings mode it also deletes the
' connection rows whose data source key is absent from the parent ConnectionWizard's
' RequiredItems. Back removes the temp file and, in shared-settings mode, returns to the page
' recorded at activation. The save link writes the browser's current document text to a file the
' user picks.
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Imports System.Text
Imports System.IO
Imports VelmeNex.StrataFrame.Strings

Namespace Data
Public Class ConnectionReviewPage
    Inherits UI.Windows.Forms.WizardPage

    ''' <summary>
    ''' Path of the generated HTML file; it stays empty until the first activation, so
    ''' DeleteTempPage's File.Exists check does nothing before then.
    ''' </summary>
    Private _TempPage As String = ""
    Private _SharedSettings As Boolean = False
    Private _ShowAppSettings As Boolean = True
    ''' <summary>
    ''' Set only in shared-settings mode on activation, and read only by the Back handler.
    ''' </summary>
    Private _LastPage As WizardPage

    <System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("Determines if the page will behave in a manner for a Shared Settings File wizard.")> _
    Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal value As Boolean)
            _SharedSettings = value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True), System.ComponentModel.Description("Determines whether the Application Settings region will be added to the review page.")> _
    Public Property ShowAppSettings() As Boolean
        Get
            Return _ShowAppSettings
        End Get
        Set(ByVal value As Boolean)
            _ShowAppSettings = value
        End Set
    End Property

    Private Sub DeleteTempPage()
        ' Removes the file written by the latest LoadConnectionReview; the File.Exists guard
        ' covers the empty initial path and a second Back click.
        If File.Exists(_TempPage) Then File.Delete(_TempPage)
    End Sub

    Private Sub LoadConnectionReview()
        Dim Builder As New Text.StringBuilder(4096)
        Dim DeletionIDX As New List(Of Integer)

        ' A new GUID per activation gives each review a distinct file name under the temp
        ' directory, which is passed through AddBS before the name and the .html extension are
        ' appended.
        _TempPage = AddBS(My.Computer.FileSystem.SpecialDirectories.Temp) & Guid.NewGuid.ToString.ToString & ".html"

        'Append prologue
        Builder.AppendLine("<html><body leftmargin=0 rightmargin=0 topmargin=0 bgcolor='#ffffff' style='font-family: Arial, Verdana; font-size: 9pt; color: #000000; background-color: #ffffff;'>")
        Builder.AppendLine("<table width='100%' cellspacing='0' cellpadding='2' style='font-family: Verdana, Arial; font-size: 8pt; color: #000000; background-color: #ffffff;'>")

        'We need to add the application data if we're not in the case of shared settings.
        If Not _SharedSettings AndAlso _ShowAppSettings = True Then
            AddApplicationInfo(Builder)
        End If

        'Check for empty list
        If ConnectionData.MoveFirst Then
            Do
                'Make sure that we need this connection details.
                If Not _SharedSettings _
                    AndAlso Not DirectCast(Me.Wizard.ParentForm, ConnectionWizard).RequiredItems.ContainsKey(ConnectionData.cs_datasourcekey) Then

                    'Add item to deletion index
                    DeletionIDX.Add(ConnectionData.cs_pk)
                    ' In a Do...Loop While, Continue Do jumps to the MoveNext condition, so the
                    ' skipped row adds nothing to the HTML and the walk still advances.
                    Continue Do
                End If

                'Create block title differently for a shared settings accessibility
                If Not _SharedSettings Then
                    ' Passing True adds a white top border to the heading, which separates stacked
                    ' connection blocks.
                    CreateTitleLine(Builder, DirectCast(Me.Wizard.ParentForm, ConnectionWizard).RequiredItems(ConnectionData.cs_datasourcekey).Title, True)
                Else
                    CreateTitleLine(Builder, "Shared Settings Details", False)
                End If

                'Action depends on source
                Select Case ConnectionData.cs_datasourcetype
                    Case DataSourceTypeOptions.SQLServer
                        CreateSQLServerDetail(Builder)

                    Case DataSourceTypeOptions.Oracle
                        CreateOracleDetail(Builder)

                    Case DataSourceTypeOptions.MSAccess, DataSourceTypeOptions.VisualFoxPro
                        CreateOLEDBDetail(Builder)

                End Select

            Loop While ConnectionData.MoveNext
        End If

        'Get rid of records in the deletion index
        If Not _SharedSettings AndAlso DeletionIDX.Count > 0 Then
            ' Each queued key is sought again and deleted only if found; AcceptChanges then
            ' removes the deleted rows from the DataTable and clears their pending state.
            For Each Index As Integer In DeletionIDX.ToArray
                If ConnectionData.SeekToPrimaryKey(Index) Then
                    ConnectionData.DeleteCurrentRow(True)
                End If
            Next
            ConnectionData.CurrentDataTable.AcceptChanges()
        End If

        'Append epilogue
        Builder.Append("</table></body></html>")

        'Save temp page
        File.WriteAllText(_TempPage, Builder.ToString)

        'Navigate to browser
        webReview.Navigate(_TempPage)
    End Sub

    Private Sub CreateOLEDBDetail(ByVal Builder As StringBuilder)
        ' Only MSAccess and VisualFoxPro rows reach this method, so the Else branch always means
        ' Visual FoxPro.
        If ConnectionData.cs_datasourcetype = DataSourceTypeOptions.MSAccess Then
            CreateDetailLine(Builder, "Data Source:", "Microsoft Access")
        Else
            CreateDetailLine(Builder, "Data Source:", "Visual FoxPro")
        End If
        CreateDetailLine(Builder, "Database:", ConnectionData.cs_initialcatalog)
        CreateDetailLine(Builder, "Shared Settings:", IIf(ConnectionData.cs_sharedsettings, "Yes", "No"))
        If ConnectionData.cs_sharedsettings Then CreateDetailLine(Builder, "Shared Settings File:", ConnectionData.cs_sharedsettingsfile)
        CreateBlankLine(Builder)
    End Sub

    Private Sub CreateOracleDetail(ByVal Builder As StringBuilder)
        'Define and build connection string.
        CreateDetailLine(Builder, "Data Source:", "Oracle")
        If ConnectionData.cs_oracletype = OracleDatabaseType.ServerParameterConnection Then
            CreateDetailLine(Builder, "Connection Type:", "Server Parameters")
            ' Assembles a connect descriptor from the host, port and service name; for example
            ' host db1, port 1521 and service ORCL give "(DESCRIPTION = (ADDRESS = (PROTOCOL =
            ' TCP)(HOST = db1)(PORT = 1521)) (CONNECT_DATA = (SERVER = DEDICATED)(SERVICE_NAME =
            ' ORCL)))".
            Dim Value As String = "(DESCRIPTION = (ADDRESS = (PROTOCOL = TCP)(HOST = " & ConnectionData.cs_host & ")(PORT = " _
                & ConnectionData.cs_port & ")) (CONNECT_DATA = (SERVER = DEDICATED)(SERVICE_NAME = " & ConnectionData.cs_servicename & ")))"
            CreateDetailLine(Builder, "Data Source:", Value)
        Else
            CreateDetailLine(Builder, "Connection Type:", "TNS (Transparent Network Substrate)")
            CreateDetailLine(Builder, "Data Source:", ConnectionData.cs_server)
        End If
        CreateDetailLine(Builder, "Integrated Security:", IIf(ConnectionData.cs_windowsauthentication, "Yes", "No"))
        ' The user name is shown only when integrated security is off, matching the SQL Server
        ' block.
        If Not ConnectionData.cs_windowsauthentication Then CreateDetailLine(Builder, "User ID:", ConnectionData.cs_username)
        CreateDetailLine(Builder, "Shared Settings:", IIf(ConnectionData.cs_sharedsettings, "Yes", "No"))
        If ConnectionData.cs_sharedsettings Then CreateDetailLine(Builder, "Shared Settings File:", ConnectionData.cs_sharedsettingsfile)
        CreateBlankLine(Builder)
    End Sub

    Private Sub CreateSQLServerDetail(ByVal Builder As StringBuilder)
        CreateDetailLine(Builder, "Data Source:", "SQL Server")
        CreateDetailLine(Builder, "Server:", ConnectionData.cs_server)
        CreateDetailLine(Builder, "Database:", ConnectionData.cs_initialcatalog)
        CreateDetailLine(Builder, "Windows Authentication:", IIf(ConnectionData.cs_windowsauthentication, "Yes", "No"))
        If Not ConnectionData.cs_windowsauthentication Then CreateDetailLine(Builder, "User Name:", ConnectionData.cs_username)
        CreateDetailLine(Builder, "Shared Settings:", IIf(ConnectionData.cs_sharedsettings, "Yes", "No"))
        If ConnectionData.cs_sharedsettings Then CreateDetailLine(Builder, "Shared Settings File:", ConnectionData.cs_sharedsettingsfile)
        CreateBlankLine(Builder)
    End Sub

    Private Sub AddApplicationInfo(ByVal Builder As StringBuilder)
        CreateTitleLine(Builder, "Application Settings", False)
        CreateDetailLine(Builder, "Title:", ApplicationData.app_title)
        CreateDetailLine(Builder, "Description:", ApplicationData.app_desc)
        CreateBlankLine(Builder)
    End Sub

    Private Sub CreateTitleLine(ByVal Builder As StringBuilder, ByVal TitleText As String, ByVal AddHeadingBorder As Boolean)
        ' The title cell spans both columns of the two-column table that CreateDetailLine fills.
        Builder.Append("<tr><td colspan='2' style='font-weight: bold; color:#ffffff; background-color: #4172b5;")
        If AddHeadingBorder Then Builder.Append("border-top: solid 3px #ffffff;")
        Builder.Append("'>")
        Builder.Append(TitleText)
        Builder.Append("</td></tr>")
    End Sub

    Private Sub CreateDetailLine(ByVal Builder As StringBuilder, ByVal TitleText As String, ByVal Value As String)
        ' The label cell is fixed at 150px and right-aligned, and the value cell takes the rest of
        ' the row width.
        Builder.Append("<tr><td style='background-color: #a9c2e2; color: #1c314c; font-weight: bold; text-align: right; vertical-align: top; width: 150px;'>")
        Builder.Append(TitleText)
        Builder.Append("</td><td style='background-color: #ffffff; color: #000000; font-weight: normal; text-align: left; vertical-align: top;'>")
        Builder.Append(Value)
        Builder.Append("</td></tr>")
    End Sub

    Private Sub CreateBlankLine(ByVal Builder As StringBuilder)
    End Sub

    Private Sub ConnectionReviewPage_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles MyBase.BackClicked
        'If we are coming from shared settings, set to load last page
        DeleteTempPage()
        If _SharedSettings Then
            ' Overrides the wizard's default Back target with the page captured in PageActivated.
            e.NextPageToLoad = _LastPage
        End If
    End Sub

    Private Sub ConnectionReviewPage_PageActivated(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.PageEventArgs) Handles MyBase.PageActivated
        ' The previous page must be captured before the review is built so that Back can return to
        ' it later.
        If _SharedSettings Then _LastPage = e.PreviousPage
        ' The review is rebuilt on every activation, so changes made on earlier pages show up each
        ' time the page is reached.
        LoadConnectionReview()
    End Sub

    Private Sub lnkSave_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSave.LinkClicked
        ' Only an OK result saves; the browser's DocumentText is the HTML as loaded from the temp
        ' file.
        If SaveSettingsDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            File.WriteAllText(SaveSettingsDlg.FileName, webReview.DocumentText)
        End If
    End Sub
End Class
End Namespace
