' A form that builds a connection-setup wizard from a collection of required data sources, adding
' one wizard page and one progress-indicator item for each recognised provider, then a final
' review page. The constructor loads the application record, then that application's connection
' rows, then builds the pages, then links the application business object to the settings page;
' each step relies on the one before it. Every page is bound to the same form-level
' ApplicationData and ConnectionData through BusinessObjectTranslator. Because of that, the form
' keeps a map from page to connection primary key and repositions ConnectionData whenever Next or
' Back lands on a mapped page. When data is persisted, Finish saves both objects to XML.
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports System.Windows.Forms

Namespace Data
<Extensibility.HideFromExtensibility()> _
Public Class ConnectionWizard
    Inherits StandardForm

#Region " Private Data "
    Private _RequiredItems As RequiredDataSourceCollection
    Private _ApplicationPK As Integer = 0
    ''' <summary>
    ''' Maps each generated provider page to the cs_pk of the ConnectionData row it edits, so the
    ''' shared business object can be moved to that row before the page is shown.
    ''' </summary>
    Private _ConnectionPKs As New Dictionary(Of WizardPage, Integer)
    ''' <summary>
    ''' When False, the wizard neither fills from nor saves to storage, starts from an empty page
    ''' list, and flags provider pages as shared-settings pages.
    ''' </summary>
    Private _PersistData As Boolean
#End Region


#Region " Constructor "

    Public Sub New(ByVal RequiredItems As RequiredDataSourceCollection, ByVal ApplicationPK As Integer)
        ' Defaults to persisting the data.
        Me.New(RequiredItems, ApplicationPK, True)
    End Sub

    Public Sub New(ByVal RequiredItems As RequiredDataSourceCollection, ByVal ApplicationPK As Integer, ByVal PersistData As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _RequiredItems = RequiredItems
        _ApplicationPK = ApplicationPK
        _PersistData = PersistData

        ' Order matters here. LoadConnectionData filters by ApplicationData.app_pk, and
        ' LoadRequiredPages seeks rows using that same key, so the application row must be
        ' positioned first.
        Me.LoadApplicationData()
        Me.LoadConnectionData()
        Me.LoadRequiredPages()
        Me.TranslateBusinessObjects()

    End Sub
#End Region


#Region " Public Methods "


    Public ReadOnly Property Provider() As String
        Get
            Try
                ' Reads the provider combo of the first page. Any exception, such as an empty page
                ' collection or a first page of another type, yields an empty string instead.
                Return CType(CType(Me.ConnectionWizardControl.PageCollection(0), GenericOLEDBConnectionPage).cboProvider.SelectedItem, String)
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get
    End Property

#End Region


#Region " Properties "

    Public ReadOnly Property RequiredItems() As RequiredDataSourceCollection
        Get
            Return _RequiredItems
        End Get
    End Property

#End Region


#Region " Private Methods "


    ''' <summary>
    ''' With persistence, a PK of 0 adds a new application row with default title and description.
    ''' Otherwise the code seeks the given PK and edits it only if it is found. Without persistence,
    ''' a blank row is added and nothing is loaded.
    ''' </summary>
    Private Sub LoadApplicationData()

        If _PersistData Then
            Me.ApplicationData.FillAll()

            If _ApplicationPK = 0 Then
                Me.ApplicationData.Add()
                Me.ApplicationData.app_title = ConnectionManager.ApplicationDefaultTitle
                Me.ApplicationData.app_desc = ConnectionManager.ApplicationDefaultDescription
            Else
                If Me.ApplicationData.SeekToPrimaryKey(_ApplicationPK) Then
                    Me.ApplicationData.Edit()
                End If
            End If

        Else
            Me.ApplicationData.Add()
        End If

    End Sub


    Private Sub LoadConnectionData()

        If _PersistData Then
            ' Without persistence nothing is filled, so every required data source later gets a
            ' newly added row.
            Me.ConnectionData.FillAll(Me.ApplicationData.app_pk)
        End If

    End Sub

    Private Sub LoadRequiredPages()

        Dim r As RequiredDataSource
        Dim ItemID As String = ""
        Dim NewItem As ProgressIndicatorItem
        Dim NewPage As WizardPage = Nothing

        ' In standalone mode, pages and indicator items set up in the designer are removed, so
        ' that only the generated provider pages and the review page appear. In persisted mode
        ' they are kept ahead of the generated pages.
        If Not _PersistData Then
            ConnectionWizardControl.PageCollection.Clear()
            piWizard.ItemCollection.Clear()

        End If

        For Each r In _RequiredItems

            ' A fresh GUID links the indicator item to its page through ProgressIndicatorItemKey.
            ItemID = System.Guid.NewGuid.ToString
            NewPage = Nothing

            ' Create the status item
            NewItem = New ProgressIndicatorItem
            NewItem.Key = ItemID
            NewItem.Title = r.Title
            NewItem.Description = r.Explanation
            NewItem.ItemType = ProgressIndicatorItemType.Default
            NewItem.Status = ProgressIndicatorItemStatus.ToDo
            piWizard.ItemCollection.Add(NewItem)

            ' A provider matching no case leaves NewPage as Nothing. Its indicator item is still
            ' added, but no page, connection row or map entry is created.
            Select Case r.Provider

                Case DataSourceTypeOptions.SQLServer

                    ' Each page's own ConnectionData is translated to the form's ConnectionData,
                    ' so all provider pages edit one shared object and rely on the map to sit on
                    ' the right row.
                    NewPage = New SQLServerConnectionPage()
                    CType(NewPage, SQLServerConnectionPage).InitialCatalog = r.DefaultDatabase
                    CType(NewPage, SQLServerConnectionPage).AllowDatabaseSelection = r.AllowDatabaseSelection

                    ' Connect Page
                    BusinessObjectTranslator.TranslateBusinessObjects(Me.ConnectionData, CType(NewPage, SQLServerConnectionPage).ConnectionData, "ConnectionData", Me, NewPage)

                    ' Set to "Multiuser" if we are not persisting the data, this page will be used as a "hidden" page for setting
                    ' Things up
                    If Not _PersistData Then
                        CType(NewPage, SQLServerConnectionPage).SharedSettingsWizard = True
                    End If


                Case DataSourceTypeOptions.VFP9

                    NewPage = New GenericOLEDBConnectionPage()
                    BusinessObjectTranslator.TranslateBusinessObjects(Me.ConnectionData, CType(NewPage, GenericOLEDBConnectionPage).ConnectionData, "ConnectionData", Me, NewPage)

                    'Need to re-initialize the extension and the provider title
                    CType(NewPage, GenericOLEDBConnectionPage).SetFileExtensionDetails("Select a Visual FoxPro Database", "dbc", "Visual FoxPro Database|*.dbc|All Files|*.*")
                    CType(NewPage, GenericOLEDBConnectionPage).AllowDatabaseSelection = r.AllowDatabaseSelection

                    ' Here the second SetFileExtensionDetails call replaces the one just made,
                    ' using a filter that offers both file types. The provider combo read by the
                    ' Provider property is also made visible.
                    If Not _PersistData Then
                        ' If not Persisting Data, we are running as a stand alone Connection Wizard, so we want to allow
                        ' the Data Source to be selected from this screen
                        CType(NewPage, GenericOLEDBConnectionPage).SetFileExtensionDetails("Select an OLE DB Database file", "mdb", "Access Database|*.mdb|Visual FoxPro Database|*.dbc|All Files|*.*")
                        CType(NewPage, GenericOLEDBConnectionPage).ShowProvider = True
                        CType(NewPage, GenericOLEDBConnectionPage).SharedSettingsWizard = True
                    End If

                Case DataSourceTypeOptions.Access9

                    NewPage = New GenericOLEDBConnectionPage()

                    BusinessObjectTranslator.TranslateBusinessObjects(Me.ConnectionData, CType(NewPage, GenericOLEDBConnectionPage).ConnectionData, "ConnectionData", Me, NewPage)

                    'Need to re-initialize the extension and the provider title
                    CType(NewPage, GenericOLEDBConnectionPage).SetFileExtensionDetails("Select a Microsoft Access Database", "mdb", "Access Database|*.mdb|All Files|*.*")
                    CType(NewPage, GenericOLEDBConnectionPage).AllowDatabaseSelection = r.AllowDatabaseSelection

                    ' Same standalone override as in the VFP9 case, so both OLE DB providers end
                    ' up with identical standalone pages.
                    If Not _PersistData Then
                        ' If not Persisting Data, we are running as a stand alone Connection Wizard, so we want to allow
                        ' the Data Source to be selected from this screen
                        CType(NewPage, GenericOLEDBConnectionPage).SetFileExtensionDetails("Select an OLE DB Database file", "mdb", "Access Database|*.mdb|Visual FoxPro Database|*.dbc|All Files|*.*")
                        CType(NewPage, GenericOLEDBConnectionPage).ShowProvider = True
                        CType(NewPage, GenericOLEDBConnectionPage).SharedSettingsWizard = True
                    End If

                Case DataSourceTypeOptions.Oracle9i

                    NewPage = New OracleConnectionPage()
                    BusinessObjectTranslator.TranslateBusinessObjects(Me.ConnectionData, CType(NewPage, OracleConnectionPage).ConnectionData, "ConnectionData", Me, NewPage)
                    CType(NewPage, OracleConnectionPage).AllowDatabaseSelection = r.AllowDatabaseSelection

                    ' Set to "Multiuser" if we are not persisting the data, this page will be used as a "hidden" page for setting
                    ' Things up
                    If Not _PersistData Then
                        CType(NewPage, OracleConnectionPage).SharedSettingsWizard = True
                    End If

            End Select

            If Not NewPage Is Nothing Then
                NewPage.ProgressIndicatorItemKey = ItemID

                ' The seek filter matches on the data source key and the current application's
                ' app_pk. If no row matches, a new row is added and seeded with provider defaults;
                ' otherwise the existing row is put into edit mode.
                Me.ConnectionWizardControl.PageCollection.Add(NewPage)

                'See if the data is already stored.  If so, edit, otherwise add
                If Not Me.ConnectionData.Seek("cs_datasourcekey='" & r.DataSourceKey & "' AND cs_parentpk='" & _ApplicationData.app_pk & "'") Then
                    Me.ConnectionData.Add()
                    Me.ConnectionData.cs_datasourcetype = r.Provider
                    Me.ConnectionData.cs_datasourcekey = r.DataSourceKey
                    Me.ConnectionData.cs_initialcatalog = r.DefaultDatabase

                    ' Only SQLServer and Oracle9i get extra defaults. VFP9 and Access9 rows start
                    ' with just the type, key and initial catalog.
                    Select Case r.Provider
                        Case DataSourceTypeOptions.SQLServer
                            Me.SetSQLServerDefaults()
                        Case DataSourceTypeOptions.Oracle9i
                            Me.SetOracleDefaults(r.DefaultDatabase)
                    End Select

                Else
                    Me.ConnectionData.Edit()
                End If

                ' ConnectionData is now on the row just added or found. For example, two required
                ' sources produce pages A and B, each mapped to its own row's cs_pk.
                Me._ConnectionPKs.Add(NewPage, ConnectionData.cs_pk)

            End If

        Next

        ' The review page is always added last, after every generated provider page.
        Me.AddReviewPage()

    End Sub


    ''' <summary>
    ''' Oracle defaults use port 1521, the local machine name as host, and the data source's default
    ''' database as the service name.
    ''' </summary>
    Private Sub SetOracleDefaults(ByVal DefaultName As String)

        With Me.ConnectionData
            .cs_server = ""
            .cs_windowsauthentication = False
            .cs_port = "1521"
            .cs_host = System.Environment.MachineName
            .cs_servicename = DefaultName
            .cs_oracletype = 1
        End With

    End Sub

    Private Sub SetSQLServerDefaults()

        With Me.ConnectionData
            .cs_server = "localhost"
            .cs_windowsauthentication = True
        End With

    End Sub

    ''' <summary>
    ''' The review page is bound to both shared business objects. Application settings are shown
    ''' only when persisting, matching when Finish actually saves them.
    ''' </summary>
    Private Sub AddReviewPage()

        Dim NewItem As ProgressIndicatorItem
        Dim NewPage As WizardPage = Nothing

        Dim ItemID As String = System.Guid.NewGuid.ToString

        ' Create the status item
        NewItem = New ProgressIndicatorItem
        NewItem.Key = ItemID
        NewItem.Title = "Review and Save"
        NewItem.Description = "Review the connection information and verify that information is correct.  If so, click the Finish button to commit the changes."
        NewItem.ItemType = ProgressIndicatorItemType.Default
        NewItem.Status = ProgressIndicatorItemStatus.ToDo
        Me.piWizard.ItemCollection.Add(NewItem)

        NewPage = New ConnectionReviewPage
        NewPage.ProgressIndicatorItemKey = ItemID
        CType(NewPage, ConnectionReviewPage).ShowAppSettings = _PersistData

        ' Finally, transfer the AppData to the ConnectionData
        BusinessObjectTranslator.TranslateBusinessObjects(Me.ApplicationData, CType(NewPage, ConnectionReviewPage).ApplicationData, "ApplicationData", Me, NewPage)
        BusinessObjectTranslator.TranslateBusinessObjects(Me.ConnectionData, CType(NewPage, ConnectionReviewPage).ConnectionData, "ConnectionData", Me, NewPage)

        If Not NewPage Is Nothing Then
            Me.ConnectionWizardControl.PageCollection.Add(NewPage)
        End If
    End Sub

    ''' <summary>
    ''' Binds the designer-placed settings page to the form's ApplicationData, so its edits reach
    ''' the row positioned by LoadApplicationData.
    ''' </summary>
    Private Sub TranslateBusinessObjects()

        'Translate the Business Objects
        BusinessObjectTranslator.TranslateBusinessObjects(Me.ApplicationData, Me.ApplicationConnectionSettingsPage1.ApplicationData, "ApplicationData", Me, Me.ApplicationConnectionSettingsPage1)

    End Sub


#End Region


#Region " Event Handlers "

    Private Sub ConnectionData_BusinessRulesChecked(ByVal e As BusinessRulesCheckedEventArgs) Handles ConnectionData.BusinessRulesChecked

        If e.CountOfBrokenRulesTotal > 0 Then
            ' The localized alert text is formatted with three values: broken rules on the current
            ' row, on additional rows, and in total.
            InfoBox.ErrorBox(Localization.RetrieveTextValue(Me.BrokenRulesAlertTitleKey, Me.BrokenRulesAlertTitle), String.Format(Localization.RetrieveTextValue(Me.BrokenRulesAlertTextKey, Me.BrokenRulesAlertText), _
                                                             e.CountOfBrokenRulesCurrentRow, e.CountOfBrokenRulesAdditionalRows, e.CountOfBrokenRulesTotal), Me)
        End If

    End Sub

    Private Sub ApplicationData_BusinessRulesChecked(ByVal e As BusinessRulesCheckedEventArgs) Handles ApplicationData.BusinessRulesChecked

        If e.CountOfBrokenRulesTotal > 0 Then
            InfoBox.ErrorBox(Localization.RetrieveTextValue(Me.BrokenRulesAlertTitleKey, Me.BrokenRulesAlertTitle), String.Format(Localization.RetrieveTextValue(Me.BrokenRulesAlertTextKey, Me.BrokenRulesAlertText), _
                                                             e.CountOfBrokenRulesCurrentRow, e.CountOfBrokenRulesAdditionalRows, e.CountOfBrokenRulesTotal), Me)
        End If

    End Sub

    ''' <summary>
    ''' Moving to a mapped page repositions ConnectionData on that page's row; in the A and B
    ''' example, Next from A to B seeks B's cs_pk. Moving to an unmapped page, such as the review
    ''' page, leaves the current row unchanged.
    ''' </summary>
    Private Sub ConnectionWizardControl_NextClicked(ByVal e As NextBackEventArgs) Handles ConnectionWizardControl.NextClicked

        If _ConnectionPKs.ContainsKey(e.NextPageToLoad) Then
            Me.ConnectionData.SeekToPrimaryKey(_ConnectionPKs.Item(e.NextPageToLoad))
        End If

    End Sub

    Private Sub ConnectionWizardControl_BackClicked(ByVal e As NextBackEventArgs) Handles ConnectionWizardControl.BackClicked

        ' Back also uses NextPageToLoad, which here is the page being returned to.
        If _ConnectionPKs.ContainsKey(e.NextPageToLoad) Then
            Me.ConnectionData.SeekToPrimaryKey(_ConnectionPKs.Item(e.NextPageToLoad))
        End If

    End Sub

    Private Sub ConnectionWizardControl_CancelClicked() Handles ConnectionWizardControl.CancelClicked
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ConnectionWizardControl_FinishClicked() Handles ConnectionWizardControl.FinishClicked

        ' The application is marked as the active connection before both objects are written out.
        ' Without persistence nothing is saved, and the edited business objects stay on the form.
        If _PersistData Then
            Me.ApplicationData.app_activeconnection = True
            Me.ApplicationData.SaveToXML(True)
            Me.ConnectionData.SaveToXML()
        End If

        Me.DialogResult = DialogResult.OK
    End Sub

#End Region

End Class
End Namespace
