Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The "Customers" page: the current record of the main form's customers, which the maintenance
''' tool strip above navigates, edits and saves, and whose Browse button finds a customer.
''' </summary>
Public Class BrowsePage
    Inherits PanelManagerPage

    ''' <summary>
    ''' The page holds this object but does not create it. Its Navigated and EditingStateChanged
    ''' events drive ShowRecord, and the text boxes write into its current row.
    ''' </summary>
    Private ReadOnly _Customers As CustomerBO
    ''' <summary>
    ''' True while ShowRecord fills the boxes. It stops their TextChanged handlers from writing the
    ''' displayed text back into the row as if the user had typed it.
    ''' </summary>
    Private _Showing As Boolean
    Private ReadOnly _Record As New System.Windows.Forms.Label With {.Location = New Point(16, 16), .AutoSize = True, .Font = New Font("Arial", 11)}
    Private ReadOnly _Name As New System.Windows.Forms.TextBox With {.Location = New Point(120, 112), .Width = 260}
    Private ReadOnly _Credit As New System.Windows.Forms.TextBox With {.Location = New Point(120, 144), .Width = 120}

    Public Sub New(ByVal customers As CustomerBO)
        Name = "BrowsePage"
        Dock = DockStyle.Fill
        _Customers = customers
        Controls.Add(_Record)
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Name", .Location = New Point(16, 115), .AutoSize = True})
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Credit", .Location = New Point(16, 147), .AutoSize = True})
        Controls.Add(_Name)
        Controls.Add(_Credit)
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Browse (in the tool strip) searches the customers table; OK makes the chosen customer current." & vbCrLf &
                                                               "Edit, change a value, then Save writes it to the database; Undo throws the change away.",
                                                      .Location = New Point(16, 190), .AutoSize = True, .ForeColor = Color.DimGray})
        ' Every change to the text, key by key, is written to cust_name, but only when a row is
        ' current and the change did not come from ShowRecord.
        AddHandler _Name.TextChanged, Sub() If Not _Showing AndAlso _Customers.CurrentRow IsNot Nothing Then _Customers("cust_name") = _Name.Text
        AddHandler _Credit.TextChanged, Sub()
                                            Dim Credit As Decimal
                                            ' Only text that parses as a Decimal in the current
                                            ' culture is written. For example, "abc" or an empty
                                            ' box leaves cust_credit unchanged. The N2 text that
                                            ' ShowRecord puts here, such as "1,200.00" in an
                                            ' English culture, parses back to 1200.
                                            If Not _Showing AndAlso _Customers.CurrentRow IsNot Nothing AndAlso Decimal.TryParse(_Credit.Text, Credit) Then _Customers("cust_credit") = Credit
                                        End Sub
        ' Both events refresh the whole display: navigation changes the row, and editing-state
        ' changes switch the boxes between read-only and editable.
        AddHandler customers.Navigated, Sub(e) ShowRecord()
        AddHandler customers.EditingStateChanged, Sub(e) ShowRecord()
        ' Shows the state at construction, for example "No customer loaded." before any fill.
        ShowRecord()
    End Sub

    ''' <summary>
    ''' Shows the current customer; the boxes are editable while the customers are being edited
    ''' or added, and write their text to the current row.
    ''' </summary>
    Private Sub ShowRecord()
        ' Raised before the boxes' Text is set and lowered only at the end, so none of the
        ' assignments below reach the row.
        _Showing = True
        If _Customers.CurrentRow Is Nothing Then
            _Record.Text = "No customer loaded."
            _Name.Text = ""
            _Credit.Text = ""
        Else
            ' The record line gives the one-based position, the primary key and the editing state.
            ' For example, the third of six rows with key 7 while editing reads "Customer 3 of 6
            ' (key 7, Editing)".
            _Record.Text = String.Format("Customer {0} of {1}  (key {2}, {3})", _Customers.CurrentRowIndex + 1, _Customers.Count, _Customers("cust_pk"), _Customers.EditingState)
            _Name.Text = CStr(_Customers("cust_name"))
            ' N2 gives two decimals with group separators, for example 56000 as "56,000.00" in an
            ' English culture.
            _Credit.Text = CDec(_Customers("cust_credit")).ToString("N2")
        End If
        ' Read-only exactly when the editing state is None. Any other state, such as editing or
        ' adding, makes the boxes editable, including when no row is current.
        _Name.ReadOnly = _Customers.EditingState = VelmeNex.StrataFrame.Business.BusinessEditingState.None
        _Credit.ReadOnly = _Name.ReadOnly
        _Showing = False
    End Sub

    ''' <summary>
    ''' Gives the tool strip's image-only navigation buttons a caption too, since their images are
    ''' blank placeholders.
    ''' </summary>
    Public Shared Sub ShowNavigationCaptions(ByVal strip As MaintenanceFormToolStrip)
        ' Each tuple pairs a tool strip item name with its text caption. The four navigation items
        ' switch to text-only display.
        For Each Caption In {Tuple.Create("cmdFirst", "|<"), Tuple.Create("cmdPrior", "<"), Tuple.Create("cmdNext", ">"), Tuple.Create("cmdLast", ">|")}
            strip.Items(Caption.Item1).DisplayStyle = ToolStripItemDisplayStyle.Text
            strip.Items(Caption.Item1).Text = Caption.Item2
        Next
    End Sub

    ''' <summary>
    ''' The browse dialog of the tool strip: two search fields, results by name, credit and
    ''' customer since, and CustomerInfoPanel beside them.
    ''' </summary>
    Public Shared Function CreateBrowseDialog(ByVal customers As CustomerBO) As BrowseDialog
        ' The dialog fills the given customers object, orders its results by name and compares
        ' text without regard to case.
        Dim Dialog As New BrowseDialog With {
            .BusinessObjectToPopulate = customers,
            .HeaderTitle = "Find a customer",
            .HeaderDetailText = "Enter a name or a credit limit and press Enter.",
            .InformationPanel = GetType(CustomerInfoPanel).FullName,
            .RegistryKey = "Software\VelmeNex\StrataFrameExample\CustomerBrowse",
            .OrderBy = "cust_name",
            .ForceCaseInsensitive = True,
            .AdvancedOptionsInitiallyShown = True}
        Dialog.SearchFields.Add("cust_name", "Name", SearchFieldDataType.Text)
        ' The credit field starts with the greater-or-equal operator, so entering 5000 finds
        ' customers whose credit limit is 5000 or more.
        Dialog.SearchFields.Add("cust_credit", "Credit limit", SearchFieldDataType.Numeric).InitialOperator = SearchFieldOperator.GreaterThanOrEqualTo
        With Dialog.BrowseResultsLayout
            ' The order of these fields sets the format indexes below: cust_name is {0},
            ' cust_credit is {1} and cust_since is {2}. Reordering them shifts the column
            ' contents.
            .DisplayFieldNames.AddRange({"cust_name", "cust_credit", "cust_since"})
            .BrowseColumns.Add(New BrowseResultsColumn("Name", "{0}", 180))
            .BrowseColumns.Add(New BrowseResultsColumn("Credit", "{1:N2}", 90) With {.Alignment = HorizontalAlignment.Right})
            ' The "d" format gives the short date of the current culture.
            .BrowseColumns.Add(New BrowseResultsColumn("Customer since", "{2:d}", 110))
        End With
        Return Dialog
    End Function

End Class

''' <summary>
''' The browse window's information panel: the details of the selected customer.
''' </summary>
Public Class CustomerInfoPanel
    Inherits BrowseDialogInformationPanel

    Private ReadOnly _Details As New System.Windows.Forms.Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8), .Font = New Font("Arial", 9)}

    Public Sub New()
        BackColor = Color.White
        Controls.Add(_Details)
        ' Every change of the selected row in the browse results rewrites the details.
        AddHandler RowChanged, AddressOf ShowCustomer
    End Sub

    Private Sub ShowCustomer(ByVal e As BrowseDialogRowChangedEventArgs)
        ' Uses the business object that comes with the event, not the page's customers object.
        Dim Bo = e.BusinessObject
        If Bo.CurrentRow Is Nothing Then
            _Details.Text = "No customer selected."
            Return
        End If
        ' A cust_type of 2 shows as "Business" and any other value as "Private". The credit has
        ' two decimals and the date is short.
        _Details.Text = String.Format("{0}" & vbCrLf & vbCrLf & "Key: {1}" & vbCrLf & "Type: {2}" & vbCrLf & "Active: {3}" & vbCrLf & "Credit limit: {4:N2}" & vbCrLf & "Customer since: {5:d}",
                                      Bo("cust_name"), Bo("cust_pk"), If(CInt(Bo("cust_type")) = 2, "Business", "Private"), If(CBool(Bo("cust_active")), "Yes", "No"), Bo("cust_credit"), Bo("cust_since"))
    End Sub

End Class
