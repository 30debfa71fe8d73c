' Builds an HTML summary of the connection rows in ConnectionData, writes it to a uniquely named
' temporary file and shows it in webReview, and the user can save the shown page to a file of
' their choice. Each PageActivated stores the previous page in shared settings mode and then
' rebuilds the review. The rebuild renders each row through the per-source-type detail builders
' and, outside shared settings mode, removes rows whose key the parent ConnectionWizard does not
' require. _TempPage ties the load to DeleteTempPage on Back, and _LastPage ties activation to the
' Back target.
Imports System.Text
Imports System.IO
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.UI.Windows.Forms.DialogConstants

Namespace Data
Public Class ConnectionReviewPage
    ''' <summary>
    ''' Path of the HTML file written by the latest LoadConnectionReview, replaced on every load, so
    ''' DeleteTempPage only ever removes the newest file.
    ''' </summary>
    Private _TempPage As String = ""
    Private _SharedSettings As Boolean = False
    Private _ShowAppSettings As Boolean = True

    ''' <summary>
    ''' Page that preceded this one, recorded on activation and only in shared settings mode, then
    ''' handed back as the Back target.
    ''' </summary>
    Private _LastPage As String

#Region "Public Properties"
    ''' <summary>
    ''' When True, rows are not filtered against the wizard's required items, every section gets the
    ''' same generic title, and Back returns to the recorded previous page.
    ''' </summary>
    <System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("Determines if the page will behave in a manner for a Shared Settings File wizard.")> _
    Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal value As Boolean)
            _SharedSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Has an effect only while SharedSettingsWizard is False, since both flags gate the
    ''' application section together.
    ''' </summary>
    <System.ComponentModel.DefaultValue(True), System.ComponentModel.Description("Determines whether the Application Settings region will be added to the review page.")> _
    Public Property ShowAppSettings() As Boolean
        Get
            Return _ShowAppSettings
        End Get
        Set(ByVal value As Boolean)
            _ShowAppSettings = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' File.Exists is False for an empty path, so calling this before any load does nothing.
    ''' </summary>
    Private Sub DeleteTempPage()
        'see if the temporary file still exists and delete it if it does...

        If File.Exists(_TempPage) Then
            File.Delete(_TempPage)
        End If
    End Sub

    Private Sub LoadConnectionReview()
        Dim Builder As New StringBuilder(4096)
        Dim IDsToDelete As New List(Of Integer)
        Dim FailedID As Integer

        ' A new GUID per load gives each rebuild its own file name in the user's temp folder.
        _TempPage = StrataFrame.Strings.StringBasics.AddBS(My.Computer.FileSystem.SpecialDirectories.Temp) & Guid.NewGuid.ToString & ".html"

        'header...

        Builder.AppendLine("<html><body leftmargin=0 rightmargin=0 topmargin=0 bgcolor='#ffffff' style='font-family: Arial, Verdana; font-size: 9pt; color: #000000; background-color: #ffffff;'>")

        'the main table for everything...

        Builder.AppendLine("<table width='100%' cellspacing='0' cellpadding='2' style='font-family: Verdana, Arial; font-size: 8pt; color: #000000; background-color: #ffffff;'>")

        'set the application info if this isn't for a shared settings file...

        If (_SharedSettings = False) AndAlso (_ShowAppSettings) Then
            ' The application section comes first, ahead of every connection section.
            AddApplicationInfo(Builder)
        End If

        'move to the first connection row...

        If ConnectionData.MoveFirst Then
            Do
                'if this isn't a shared settings file, then we'll compare the datasourcekey value to
                'the RequiredItems list for the wizard to make sure it's a set that we want to persist.

                If (_SharedSettings = False) AndAlso (CType(Me.Wizard.ParentForm, ConnectionWizard).RequiredItems.ContainsKey(ConnectionData.cs_datasourcekey) = False) Then
                    'this one's NOT expected, so, mark it for deletion...
                    IDsToDelete.Add(ConnectionData.cs_pk)

                    ' Continue Do jumps to the Loop While test, so MoveNext still runs and the
                    ' skipped row is neither rendered nor stops the walk.
                    Continue Do
                Else
                    'this one has been saved, so, let's show it in the review...

                    If (_SharedSettings = False) Then
                        ' The section heading is the Title of the RequiredItems entry matched by
                        ' this row's datasourcekey, with a white top border separating it from the
                        ' section above.
                        CreateTitleLine(Builder, CType(Me.Wizard.ParentForm, ConnectionWizard).RequiredItems(ConnectionData.cs_datasourcekey).Title, True)
                    Else
                        CreateTitleLine(Builder, "Shared Settings Details", False)
                    End If

                    ' A source type not listed here produces just the title row with no details.
                    Select Case ConnectionData.cs_datasourcetype
                        Case DataSourceTypeOptions.SQLServer
                            CreateSQLServerDetail(Builder)

                        Case DataSourceTypeOptions.MicrosoftAccess, DataSourceTypeOptions.VisualFoxPro
                            CreateOLEDBDetail(Builder)

                        Case DataSourceTypeOptions.Oracle
                            CreateOracleDetail(Builder)

                    End Select
                End If
            Loop While ConnectionData.MoveNext
        End If

        'this is where we actually delete any values from the connections table that aren't used
        'in the current wizard...

        If (_SharedSettings = False) AndAlso (IDsToDelete.Count > 0) Then
            ' Deletion waits until the walk is finished, and only the collected primary keys are
            ' sought again.
            For Each p As Integer In IDsToDelete.ToArray()
                FailedID = p

                ' A key that can no longer be found is skipped without error.
                If ConnectionData.SeekToPrimaryKey(FailedID) Then
                    ConnectionData.DeleteCurrentRow(True)
                End If
            Next
            ' Commits the deletions in the DataTable so the removed rows are dropped rather than
            ' held as pending deletes.
            ConnectionData.CurrentDataTable.AcceptChanges()
        End If

        ' Closes the table and body opened in the header, matching the markup built above.
        Builder.Append("</table></body></html>")

        'create the temporary file to load our browser...
        File.WriteAllText(_TempPage, Builder.ToString)

        'browse to our resource...

        webReview.Navigate(_TempPage)
    End Sub

    ''' <summary>
    ''' Only reached for Access and FoxPro rows, so any type other than Access is labelled FoxPro.
    ''' </summary>
    Private Sub CreateOLEDBDetail(ByVal Builder As StringBuilder)
        If ConnectionData.cs_datasourcetype = DataSourceTypeOptions.MicrosoftAccess Then
            CreateDetailLine(Builder, "Data Source:", "Microsoft Access")
        Else
            CreateDetailLine(Builder, "Data Source:", "Visual FoxPro")
        End If

        CreateDetailLine(Builder, "Database:", ConnectionData.cs_initialcatalog)
        CreateDetailLine(Builder, "Shared Settings:", CStr(IIf(ConnectionData.cs_sharedsettings, "Yes", "No")))

        If ConnectionData.cs_sharedsettings Then
            CreateDetailLine(Builder, "Shared Settings File:", ConnectionData.cs_sharedsettingsfile)
        End If

        CreateBlankLine(Builder)
    End Sub

    Private Sub CreateOracleDetail(ByVal Builder As StringBuilder)
        CreateDetailLine(Builder, "Data Source:", "Oracle")

        ' Type 1 builds a descriptor from host, port and service name; for example host dbhost,
        ' port 1521, service orcl gives (DESCRIPTION = (ADDRESS = (PROTOCOL = TCP)(HOST =
        ' dbhost)(PORT = 1521)) (CONNECT_DATA = (SERVER = DEDICATED)(SERVICE_NAME = orcl))). Any
        ' other value shows cs_server as a TNS name.
        If ConnectionData.cs_oracletype = 1 Then
            CreateDetailLine(Builder, "Connection Type:", "Server Parameters")

            Dim ds As String = "(DESCRIPTION = (ADDRESS = (PROTOCOL = TCP)(HOST = " & ConnectionData.cs_host & ")(PORT = " & ConnectionData.cs_port & ")) " & _
                               "(CONNECT_DATA = (SERVER = DEDICATED)(SERVICE_NAME = " & ConnectionData.cs_servicename & ")))"

            CreateDetailLine(Builder, "Data Source:", ds)
        Else
            CreateDetailLine(Builder, "Connection Type:", "TNS (Transparent Network Substrate)")
            CreateDetailLine(Builder, "Data Source:", ConnectionData.cs_server)
        End If

        CreateDetailLine(Builder, "Integrated Security:", CStr(IIf(ConnectionData.cs_windowsauthentication, "Yes", "No")))

        ' The user name is listed only for non-integrated logins, and no detail builder writes a
        ' password row.
        If ConnectionData.cs_windowsauthentication = False Then
            CreateDetailLine(Builder, "User ID:", ConnectionData.cs_username)
        End If

        CreateDetailLine(Builder, "Shared Settings:", CStr(IIf(ConnectionData.cs_sharedsettings, "Yes", "No")))

        If ConnectionData.cs_sharedsettings Then
            CreateDetailLine(Builder, "Shared Settings File:", ConnectionData.cs_sharedsettingsfile)
        End If

        CreateBlankLine(Builder)
    End Sub

    ''' <summary>
    ''' Same layout as the Oracle and OLEDB builders: fixed source label, location fields,
    ''' authentication, then the shared settings file only when that flag is set.
    ''' </summary>
    Private Sub CreateSQLServerDetail(ByVal Builder As StringBuilder)
        CreateDetailLine(Builder, "Data Source:", "SQL Server")
        CreateDetailLine(Builder, "Server:", ConnectionData.cs_server)
        CreateDetailLine(Builder, "Database:", ConnectionData.cs_initialcatalog)
        CreateDetailLine(Builder, "Windows Authentication:", CStr(IIf(ConnectionData.cs_windowsauthentication, "Yes", "No")))

        If ConnectionData.cs_windowsauthentication = False Then
            CreateDetailLine(Builder, "User Name:", ConnectionData.cs_username)
        End If

        CreateDetailLine(Builder, "Shared Settings:", CStr(IIf(ConnectionData.cs_sharedsettings, "Yes", "No")))

        If ConnectionData.cs_sharedsettings Then
            CreateDetailLine(Builder, "Shared Settings File:", ConnectionData.cs_sharedsettingsfile)
        End If

        CreateBlankLine(Builder)
    End Sub

    ''' <summary>
    ''' Title and description come from ApplicationData, not from the connection rows.
    ''' </summary>
    Private Sub AddApplicationInfo(ByVal Builder As StringBuilder)
        CreateTitleLine(Builder, "Application Settings", False)

        CreateDetailLine(Builder, "Title:", ApplicationData.app_title)
        CreateDetailLine(Builder, "Description:", ApplicationData.app_desc)

        CreateBlankLine(Builder)
    End Sub

    ''' <summary>
    ''' The title cell spans both columns of the two-column table, and the text is appended as given
    ''' into the HTML.
    ''' </summary>
    Private Sub CreateTitleLine(ByVal Builder As StringBuilder, ByVal TitleText As String, ByVal AddHeadingBorder As Boolean)
        Builder.Append("<tr><td colspan='2' style='font-weight: bold; color:#ffffff; background-color: #4172b5;")

        If AddHeadingBorder Then
            Builder.Append("border-top: solid 3px #ffffff;")
        End If

        Builder.Append("'>")
        Builder.Append(TitleText)
        Builder.Append("</td></tr>")
    End Sub

    ''' <summary>
    ''' Writes a label cell of fixed 150px width, right aligned, beside the value cell; both are top
    ''' aligned so multi-line values such as the Oracle descriptor line up.
    ''' </summary>
    Private Sub CreateDetailLine(ByVal Builder As StringBuilder, ByVal TitleText As String, ByVal Value As String)
        Builder.Append("<tr><td style='background-color: #a9c2e2; color: #1c314c; font-weight: bold; text-align: right; vertical-align: top; width: 150px;'>")
        Builder.Append(TitleText)
        Builder.Append("</td><td style='background-color: #ffffff; color: #000000; font-weight: normal; text-align: left; vertical-align: top;'>")
        Builder.Append(Value)
        Builder.Append("</td></tr>")
    End Sub

    ''' <summary>
    ''' Appends nothing to Builder, so the calls that end each section add no markup.
    ''' </summary>
    Private Sub CreateBlankLine(ByVal Builder As StringBuilder)
    End Sub

#Region "Page Events"

    ''' <summary>
    ''' Going back discards the generated file; in shared settings mode the wizard is sent to the
    ''' page recorded at activation instead of its default.
    ''' </summary>
    Private Sub ConnectionReviewPage_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles Me.BackClicked
        'the user has clicked the Back button, so, let's delete the temporary page we had...

        DeleteTempPage()

        'if this is a shared settings wizard, then let's get the name of the last page...

        If _SharedSettings = True Then
            e.NextPageToLoad = _LastPage
        End If
    End Sub

    ''' <summary>
    ''' The previous page has to be captured before LoadConnectionReview runs, because Back relies
    ''' on _LastPage in shared settings mode.
    ''' </summary>
    Private Sub ConnectionReviewPage_PageActivated(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.PageEventArgs) Handles Me.PageActivated
        'if this is for a shared settings file, then let's store the name of the page
        'that was the last one before this review page...

        If _SharedSettings Then
            _LastPage = e.PreviousPage
        End If

        LoadConnectionReview()
    End Sub

#End Region

    ''' <summary>
    ''' Saves webReview.DocumentText, the HTML currently shown, rather than re-reading the temp
    ''' file; cancelling the dialog writes nothing.
    ''' </summary>
    Private Sub lnkSave_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSave.LinkClicked
        If SaveSettingsDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            File.WriteAllText(SaveSettingsDlg.FileName, webReview.DocumentText)
        End If
    End Sub
End Class
End Namespace
