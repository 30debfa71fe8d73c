' A dialog that lists the stored application connections for one application key and lets the user
' select, add, edit, copy or delete them. LoadApplicationItems refills _ApplicationData by key and
' rebuilds the list view, storing each row's app_pk in the item's Tag. The button handlers read
' that Tag back from the first selected item. Edits go through _ApplicationData and
' _ConnectionData, are written out with SaveToXML, and are followed by a list reload. Select marks
' the chosen connection active, keeps its key for ConnectionPK and closes the dialog with OK.
Imports VelmeNex.StrataFrame.Data.BusinessObjects
Imports VelmeNex.StrataFrame.Messaging

Namespace Data
Friend Class DBEShowApplicationConnectionStrings
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.ThemeWindowBase

#Region " Private Members "
    Private _AppPK As Integer = 0
    Private _AppTitle As String = ""
    Private _ApplicationKey As String = ""
    Private _InitialCatalog As String = ""
    ''' <summary>
    ''' Set only by the Select handler, so it stays 0 when the dialog is cancelled.
    ''' </summary>
    Private _ReturnPK As Integer = 0

    ''' <summary>
    ''' Both data objects live for the whole dialog and are refilled on each load, so their current
    ''' row moves as handlers seek.
    ''' </summary>
    Private _ConnectionData As DbeConnectionData = New DbeConnectionData()
    Private _ApplicationData As DbeApplicationData = New DbeApplicationData()

#End Region

#Region " Public Properties "
    Public ReadOnly Property ConnectionPK() As Integer
        Get
            Return _ReturnPK
        End Get
    End Property
#End Region

#Region " Constructors "

    ''' <summary>
    ''' InitializeComponent must run before LoadApplicationItems, which needs the list view and
    ''' buttons to exist.
    ''' </summary>
    Public Sub New(ByVal ApplicationKey As String)
        MyBase.New()
        MyBase.AllowTransparency = False
        MyBase.TransparencyKey = System.Drawing.Color.Transparent

        ' The title comes from ConnectionManager here, while the other overload takes it as an
        ' argument.
        _AppTitle = ConnectionManager.ApplicationDefaultTitle
        _ApplicationKey = ApplicationKey

        InitializeComponent()
        LoadApplicationItems()

    End Sub

    Public Sub New(ByVal ApplicationKey As String, ByVal InitialCatalog As String, ByVal ApplicationTitle As String)
        MyBase.New()
        MyBase.AllowTransparency = False
        MyBase.TransparencyKey = System.Drawing.Color.Transparent

        _AppTitle = ApplicationTitle
        _ApplicationKey = ApplicationKey
        _InitialCatalog = InitialCatalog

        InitializeComponent()
        LoadApplicationItems()
    End Sub

#End Region


#Region " Private Event Handlers "

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        CopySelectedItem()
    End Sub

    Private Sub lvConnections_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvConnections.SelectedIndexChanged

        ' Buttons and the detail box follow the selection, so handlers that read SelectedItems(0)
        ' only run while an item is selected.
        If lvConnections.SelectedIndices.Count > 0 Then
            SetButtonEnableStatus(True)
        Else
            SetButtonEnableStatus(False)
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        ' The Tag is the app_pk boxed in LoadApplicationItems.
        _ReturnPK = CType(lvConnections.SelectedItems(0).Tag, Integer)
        SetConnectionActive(_ReturnPK)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' The list is reloaded only when the wizard reports True.
        If ConnectionManager.ShowConnectionWizard() = True Then
            LoadApplicationItems()
        End If
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        If ConnectionManager.ShowConnectionWizard(CType(lvConnections.SelectedItems(0).Tag, Integer)) = True Then
            LoadApplicationItems()
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim setActive As Boolean = False
        Dim connAppPK As Integer = 0
        Dim oMsg As MessageItem = New MessageItem()
        Dim iResult As MessageFunctionType
        ' Seeking first makes app_title in the prompt and the fields read below refer to the
        ' selected row.
        Me._ApplicationData.SeekToPrimaryKey(CType(lvConnections.SelectedItems(0).Tag, Integer))
        oMsg.EventID = "2125"
        oMsg.MessageFunctionality = MessageFunction.YesNo
        oMsg.MessageIcon = MessagingIcon.Question
        oMsg.MessageSound = MessagingSounds.ConfirmFailure
        oMsg.Text = "This will permanantly delete the application connection [" & Me._ApplicationData.app_title & "].  Are you sure you wish to delete this connection?"
        oMsg.Title = "Delete Application Connection?"
        iResult = MessageForm.ShowMessage(oMsg)

        ' Any result other than No goes ahead with the delete.
        If iResult <> MessageFunctionType.No Then
            ' The active flag and key are read before DeleteCurrentRow, because the current row
            ' changes after it.
            setActive = Me._ApplicationData.app_activeconnection
            connAppPK = Me._ApplicationData.app_pk
            Me._ApplicationData.DeleteCurrentRow(True)
            Me._ConnectionData.FillAll(connAppPK)

            ' The loop assumes each DeleteCurrentRow lowers Count, and it ends once no child rows
            ' for the deleted application remain.
            While Me._ConnectionData.Count > 0
                Me._ConnectionData.DeleteCurrentRow(True)
            End While

            ' AcceptChanges removes the deleted rows from the tables before they are saved.
            Me._ApplicationData.CurrentDataTable.AcceptChanges()
            Me._ConnectionData.CurrentDataTable.AcceptChanges()

            ' If the active connection was deleted, the first remaining row becomes active. Delete
            ' is enabled only when two or more items are listed, so one row should remain.
            If setActive = True Then
                Me._ApplicationData.MoveFirst()
                Me._ApplicationData.app_activeconnection = True
            End If

            Me._ApplicationData.SaveToXML(False)
            Me._ConnectionData.SaveToXML()
            LoadApplicationItems()
            SetButtonEnableStatus(False)
        End If

    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Turns on / off the button states
    ''' </summary>
    ''' <param name="IsEnabled">True when an item is selected in the listview</param>
    ''' <remarks>
    ''' Select, edit and copy are disabled if no item is selected in the listview.
    ''' Delete is disabled if fewer than two items are listed in the listview
    ''' </remarks>
    Private Sub SetButtonEnableStatus(ByVal IsEnabled As Boolean)
        cmdSelect.Enabled = IsEnabled
        cmdEdit.Enabled = IsEnabled
        cmdCopy.Enabled = IsEnabled

        ' With one item or none, Delete stays off, so the last connection cannot be removed here.
        If lvConnections.Items.Count > 1 Then
            cmdDelete.Enabled = IsEnabled
        Else
            cmdDelete.Enabled = False
        End If

        If IsEnabled = True Then
            ' SubItems(1) is the description added in LoadApplicationItems.
            txtDetail.Text = lvConnections.SelectedItems(0).SubItems(1).Text
        Else
            txtDetail.Text = ""
        End If
    End Sub

    Private Sub CopySelectedItem()

        Dim SourceApp As DataRow
        Dim NewPk As Integer = 0
        Dim FoundRow As DataRow
        Dim Column As DataColumn
        Dim CurrentFilter As String = ""
        Dim CurrentSort As String = ""

        _ApplicationData.SeekToPrimaryKey(CType(lvConnections.SelectedItems(0).Tag, Integer))
        SourceApp = _ApplicationData.CurrentRow

        ' Filter and sort are cleared while the new row is added and are restored afterwards. The
        ' seek to NewPk then makes the copy the current row again.
        CurrentFilter = _ApplicationData.Filter
        _ApplicationData.Filter = ""
        CurrentSort = _ApplicationData.Sort
        _ApplicationData.Sort = ""

        _ApplicationData.NewRow()

        ' For a source titled "Sales", the copy is titled "Copy of Sales".
        _ApplicationData.app_title = "Copy of " & CStr(SourceApp("app_title"))
        _ApplicationData.app_desc = CType(SourceApp("app_desc"), String)
        _ApplicationData.app_key = CType(SourceApp("app_key"), String)
        _ApplicationData.app_activeconnection = True

        NewPk = _ApplicationData.app_pk

        _ApplicationData.Filter = CurrentFilter
        _ApplicationData.Sort = CurrentSort
        _ApplicationData.SeekToPrimaryKey(NewPk)

        ' The source's connection rows are loaded and then picked by parent key. For source key 7,
        ' the expression is "cs_parentpk='7'".
        _ConnectionData.FillAll(CType(SourceApp("app_pk"), Integer))

        Dim FoundRows As DataRow() = _ConnectionData.CurrentDataTable.Select("cs_parentpk='" & CType(SourceApp("app_pk"), Integer).ToString() & "'")
        _ConnectionData.Filter = ""

        For Each FoundRow In FoundRows

            _ConnectionData.NewRow()

            For Each Column In _ConnectionData.CurrentDataTable.Columns
                ' Every column except cs_pk is copied, so each new row keeps the key it received
                ' from NewRow.
                If Column.ColumnName.Equals("cs_pk", StringComparison.OrdinalIgnoreCase) = False Then
                    _ConnectionData.CurrentRow(Column.ColumnName) = FoundRow(Column.ColumnName)
                End If
            Next

            ' The copied rows get a fresh creation time and are reparented to the new application.
            _ConnectionData.cs_created = DateTime.Now
            _ConnectionData.cs_parentpk = NewPk

        Next

        ' The copy becomes the active connection before both tables are saved.
        _ApplicationData.SetActiveConnection(NewPk)

        _ApplicationData.SaveToXML(False)
        _ConnectionData.SaveToXML()

        ' The wizard opens on the copy, and the list is reloaded whatever the wizard returns.
        ConnectionManager.ShowConnectionWizard(NewPk)
        LoadApplicationItems()
    End Sub

    Private Sub LoadApplicationItems()
        ' Buttons are disabled first because the list is about to be cleared and no item will be
        ' selected.
        SetButtonEnableStatus(False)

        lvConnections.BeginUpdate()
        _ApplicationData.FillByApplicationKey(_ApplicationKey)

        lvConnections.Items.Clear()
        ' Sorting by title makes the list appear in alphabetical order.
        _ApplicationData.Sort = "app_title"

        ' If no rows match the key, MoveFirst returns False and the list stays empty.
        If _ApplicationData.MoveFirst() = True Then
            Do
                Dim lvi As ListViewItem = New ListViewItem(_ApplicationData.app_title)

                If _ApplicationData.app_activeconnection = True Then
                    ' The icon marks which application row is the active connection.
                    lvi.ImageKey = "data_ok.ico"
                Else
                    lvi.ImageKey = "data.ico"
                End If
                lvi.SubItems.Add(_ApplicationData.app_desc)
                lvi.Tag = _ApplicationData.app_pk
                lvConnections.Items.Add(lvi)
            Loop While _ApplicationData.MoveNext()

        End If

        lvConnections.EndUpdate()

    End Sub

    ''' <summary>
    ''' The active flag is changed through SetActiveConnection and saved straight away, so it is
    ''' stored even before the dialog closes.
    ''' </summary>
    Private Sub SetConnectionActive(ByVal ApplicationPK As Integer)
        Me._ApplicationData.SetActiveConnection(ApplicationPK)
        Me._ApplicationData.SaveToXML(False)
    End Sub

#End Region

End Class
End Namespace
