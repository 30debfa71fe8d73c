' Builds an HTML summary of the connection settings held in ConnectionData (and optionally
' ApplicationData), writes it to a temporary file and shows it in the webReview control. Each time
' the page is activated, LoadConnectionReview walks every connection row and adds a title row and
' a per-data-source detail block to one shared StringBuilder through the Create*Line helpers. In
' the normal wizard it also deletes rows whose data source key the parent ConnectionWizard did not
' ask for. Going back deletes the temporary file, and in shared settings mode it returns to the
' page recorded on activation.
Imports System.Text
Imports System.IO
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports VelmeNex.StrataFrame.Strings

Namespace Data
Public Class ConnectionReviewPage

    ''' <summary>
    ''' Path of the HTML file from the latest load; it stays empty until the first load, and each
    ''' load replaces it with a new file name, so DeleteTempPage removes only the most recent file.
    ''' </summary>
    Private _TempPage As String = ""
    ''' <summary>
    ''' When True, the application section is left out, rows are not filtered against RequiredItems,
    ''' every block gets the fixed "Shared Settings Details" title, and Back goes to _LastPage.
    ''' </summary>
    Private _SharedSettings As Boolean = False
    ''' <summary>
    ''' Set only in shared settings mode when the page is activated, and read only by the Back
    ''' handler.
    ''' </summary>
    Private _LastPage As UI.Windows.Forms.WizardPage
    ''' <summary>
    ''' Has an effect only when _SharedSettings is False.
    ''' </summary>
    Private _ShowAppSettings As Boolean = True

    <System.ComponentModel.Description("Determines if the page will behave in a manner for a Shared Settings File wizard."), _
        System.ComponentModel.DefaultValue(False)> _
    Public Property SharedSettingsWizard() As Boolean
        Get
            Return _SharedSettings
        End Get
        Set(ByVal value As Boolean)
            _SharedSettings = value
        End Set
    End Property
    <System.ComponentModel.Description("Determines whether the Application Settings region will be added to the review page."), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property ShowAppSettings() As Boolean
        Get
            Return _ShowAppSettings
        End Get
        Set(ByVal value As Boolean)
            _ShowAppSettings = value
        End Set
    End Property
    Private Sub DeleteTempPage()
        ' File.Exists returns False for the empty initial path, so calling this before any load
        ' does nothing.
        If File.Exists(_TempPage) Then File.Delete(_TempPage)
    End Sub
    Private Sub LoadConnectionReview()
        Dim Builder As New StringBuilder(4096)
        Dim IDsToDelete As List(Of Integer) = New List(Of Integer)
        ' The GUID gives each load its own file name in the system temp directory, so reloading
        ' never overwrites a page the control may still be showing.
        _TempPage = AddBS(Path.GetTempPath) & Guid.NewGuid.ToString & ".html"

        Builder.AppendLine("<html><body leftmargin=0 rightmargin=0 topmargin=0 bgcolor='#ffffff' style='font-family: Arial, Verdana; font-size: 9pt; color: #000000; background-color: #ffffff;'>")
        Builder.AppendLine("<table width='100%' cellspacing='0' cellpadding='2' style='font-family: Verdana, Arial; font-size: 8pt; color: #000000; background-color: #ffffff;'>")
        If Not _SharedSettings AndAlso _ShowAppSettings Then AddApplicationInfo(Builder)

        ' When MoveFirst finds no rows the loop is skipped, and the page still gets the opening
        ' table and any application section.
        If ConnectionData.MoveFirst Then
            Do
                ' Unrequested rows are only recorded here, and deletion waits until the walk is
                ' done, so no rows are removed while MoveNext is still stepping through them.
                If Not _SharedSettings AndAlso Not DirectCast(Me.Wizard.ParentForm, ConnectionWizard).RequiredItems.ContainsKey(ConnectionData.cs_datasourcekey) Then
                    'This will eliminate any wizard connection items that were not specified by the host application.
                    IDsToDelete.Add(ConnectionData.cs_pk)
                    ' Continue Do jumps to the Loop While test, so MoveNext still runs and the
                    ' walk goes on to the next row.
                    Continue Do
                End If
                If Not _SharedSettings Then
                    ' The heading text comes from the matching RequiredItems entry, and the white
                    ' top border separates this heading from the block above it.
                    CreateTitleLine(Builder, DirectCast(Me.Wizard.ParentForm, ConnectionWizard).RequiredItems(ConnectionData.cs_datasourcekey).Title, True)
                Else
                    CreateTitleLine(Builder, "Shared Settings Details", False)
                End If
                ' A data source type not listed here produces a title row with no detail rows.
                Select Case ConnectionData.cs_datasourcetype
                    Case DataSourceTypeOptions.SQLServer
                        CreateSQLServerDetail(Builder)
                    ' Both types share one renderer, which picks the display name from
                    ' cs_datasourcetype again.
                    Case DataSourceTypeOptions.MSAccess, DataSourceTypeOptions.VisualFoxPro
                        CreateOLEDBDetail(Builder)
                    Case DataSourceTypeOptions.Oracle
                        CreateOracleDetail(Builder)
                End Select
            Loop While ConnectionData.MoveNext
        End If
        'Whatever blacklisted items we find we can just remove from the collection before anything gets saved.        
        If Not _SharedSettings AndAlso IDsToDelete.Count > 0 Then
            For Each r As Integer In IDsToDelete.ToArray
                ' An ID that can no longer be found by primary key is skipped quietly.
                If ConnectionData.SeekToPrimaryKey(New Object() {r}) Then
                    ConnectionData.DeleteCurrentRow(True)
                End If
            Next
            ' AcceptChanges commits the deletions, so the removed rows drop out of the table
            ' instead of staying as pending deletes.
            ConnectionData.CurrentDataTable.AcceptChanges()
        End If

        Builder.Append("</table></body></html>")
        ' The file must exist before Navigate is called; it stays on disk until Back deletes it.
        File.WriteAllText(_TempPage, Builder.ToString)
        webReview.Navigate(_TempPage)
    End Sub
    Private Sub CreateOLEDBDetail(ByVal Builder As StringBuilder)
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
        CreateDetailLine(Builder, "Data Source:", "Oracle")
        ' Only the value 1 selects host, port and service parameters; any other value is shown as
        ' a TNS name taken from cs_server.
        If ConnectionData.cs_oracletype = 1 Then 'Server connection construction.
            CreateDetailLine(Builder, "Connection Type:", "Server Parameters")
            ' For example, host "db1", port 1521 and service "orcl" give "(DESCRIPTION = (ADDRESS
            ' = (PROTOCOL = TCP)(HOST = db1)(PORT = 1521)) (CONNECT_DATA = (SERVER =
            ' DEDICATED)(SERVICE_NAME = orcl)))".
            Dim sps As String = "(DESCRIPTION = " & _
                                                  "(ADDRESS = (PROTOCOL = TCP)(HOST = " & ConnectionData.cs_host & ")(PORT = " & _
                                                  ConnectionData.cs_port & ")) (CONNECT_DATA = (SERVER = DEDICATED)(SERVICE_NAME = " & _
                                                  ConnectionData.cs_servicename & ")))"
            CreateDetailLine(Builder, "Data Source:", sps)
        Else
            CreateDetailLine(Builder, "Connection Type:", "TNS (Transparent Network Substrate)")
            CreateDetailLine(Builder, "Data Source:", ConnectionData.cs_server)
        End If
        CreateDetailLine(Builder, "Integrated Security:", IIf(ConnectionData.cs_windowsauthentication, "Yes", "No"))
        ' The user ID row appears only when integrated security is off, the same rule the SQL
        ' Server block follows.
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
        ' The title cell spans both columns of the table so that it sits above the label and value
        ' cells.
        Builder.Append("<tr><td colspan='2' style='font-weight: bold; color:#ffffff; background-color: #4172b5;")
        If AddHeadingBorder Then
            Builder.Append("border-top: solid 3px #ffffff;")
        End If
        Builder.Append("'>")
        Builder.Append(TitleText)
        Builder.Append("</td></tr>")
    End Sub

    Private Sub CreateDetailLine(ByVal Builder As StringBuilder, ByVal TitleText As String, ByVal Value As String)
        ' The label cell has a fixed width of 150px and right-aligned text, so the labels line up
        ' against the left-aligned value cell.
        Builder.Append("<tr><td style='background-color: #a9c2e2; color: #1c314c; font-weight: bold; text-align: right; vertical-align: top; width: 150px;'>")
        Builder.Append(TitleText)
        Builder.Append("</td><td style='background-color: #ffffff; color: #000000; font-weight: normal; text-align: left; vertical-align: top;'>")
        Builder.Append(Value)
        Builder.Append("</td></tr>")
    End Sub

    Private Sub CreateBlankLine(ByVal Builder As StringBuilder)
    End Sub

    Private Sub ConnectionReviewPage_BackClicked(ByVal e As UI.Windows.Forms.NextBackEventArgs) Handles MyBase.BackClicked
        DeleteTempPage()
        ' This replaces the wizard's default back target with the page that led here, because in
        ' shared settings mode the previous page is not fixed.
        If _SharedSettings Then e.NextPageToLoad = _LastPage 'Handles traversing backwards for the shared settings wizard
    End Sub

    Private Sub ConnectionReviewPage_PageActivated(ByVal e As UI.Windows.Forms.PageEventArgs) Handles MyBase.PageActivated
        ' Recorded before the review is built, so Back can return to whichever page actually led
        ' here.
        If _SharedSettings Then _LastPage = e.PreviousPage 'Handles traversing backwards for the shared settings wizard
        ' The review is rebuilt on every activation, so edits made on earlier pages show up, and
        ' RequiredItems filtering runs again, each time the user comes back.
        LoadConnectionReview()
    End Sub

    Private Sub lnkSave_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSave.LinkClicked
        If SaveSettingsDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' This saves the HTML currently loaded in the control, not a copy of the temporary
            ' file.
            File.WriteAllText(SaveSettingsDlg.FileName, webReview.DocumentText)
        End If
    End Sub
End Class
End Namespace
