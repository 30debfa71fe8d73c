Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The main form's customers business object in bound controls: they show the current row,
''' follow navigation and are editable only while the business object is edited. The buttons
''' edit, navigate, undo, check the rules and open a child form that edits the same object.
''' </summary>
Public Class BoundControlsPage
    Inherits PanelManagerPage

    Friend ReadOnly NameBox As New Textbox With {.BindingField = "cust_name"}
    Friend ReadOnly ActiveBox As New CheckBox With {.BindingField = "cust_active", .Text = "Active"}
    Friend ReadOnly CreditBox As New NumericUpDown With {.BindingField = "cust_credit", .Maximum = 100000, .DecimalPlaces = 2}
    Friend ReadOnly TypeGroup As New RadioButtonGroup With {.BindingField = "cust_type"}
    Friend ReadOnly SinceBox As New DateBox With {.BindingField = "cust_since", .Width = 120}
    ''' <summary>
    ''' Bound to the same field as NameBox but read-only, so it shows the value the business object
    ''' actually holds for cust_name, not just what is typed in the box.
    ''' </summary>
    Friend ReadOnly NameShown As New Label With {.BindingField = "cust_name", .AutoSize = True}
    ''' <summary>
    ''' A plain label with no binding; only ShowPosition sets its text.
    ''' </summary>
    Friend ReadOnly Position As New System.Windows.Forms.Label With {.AutoSize = True}
    ''' <summary>
    ''' The child form is named by its full type name. The translation added in the constructor
    ''' points its Customers at the main form's object.
    ''' </summary>
    Private ReadOnly ChildDialog As New ChildFormDialog With {.ChildForm = GetType(CustomerChildForm).FullName}

    Public Sub New(ByVal owner As MainForm)
        Name = "BoundControlsPage"
        Dock = DockStyle.Fill
        TypeGroup.Controls.Add(New RadioButton With {.Text = "Private", .Width = 100})
        TypeGroup.Controls.Add(New RadioButton With {.Text = "Business", .Width = 100, .Left = 110})
        TypeGroup.Size = New Size(220, 24)
        Dim Row As Integer = 16
        ' Each entry pairs a caption with its control. The keys must be distinct, so the check box
        ' gets the empty caption because it carries its own text. Every entry sits 32 pixels below
        ' the last one: the first at 16, the second at 48, and so on.
        For Each Item As KeyValuePair(Of String, Control) In New Dictionary(Of String, Control) From {
                {"Name", NameBox}, {"", ActiveBox}, {"Credit limit", CreditBox}, {"Type", TypeGroup}, {"Customer since", SinceBox}, {"Name in the business object:", NameShown}}
            Controls.Add(New System.Windows.Forms.Label With {.Text = Item.Key, .AutoSize = True, .Location = New Point(16, Row + 3), .BackColor = Color.Transparent})
            ' The three text-entry controls keep their own background. Every other control is made
            ' transparent so the page shows through.
            If Item.Value IsNot NameBox AndAlso Item.Value IsNot CreditBox AndAlso Item.Value IsNot SinceBox Then Item.Value.BackColor = Color.Transparent
            ' NameShown starts at x 200 because its caption is long. It is moved down 3 pixels,
            ' like the captions at Row + 3, so its text lines up with them; the other controls
            ' start at x 110.
            Item.Value.Location = New Point(If(Item.Value Is NameShown, 200, 110), Row + If(Item.Value Is NameShown, 3, 0))
            If Item.Value Is NameBox OrElse Item.Value Is CreditBox Then Item.Value.Width = 220
            Controls.Add(Item.Value)
            ' Every control in the dictionary is cast to IBusinessBindable and attached to the
            ' main form's Customers. A control added here must implement that interface, or
            ' DirectCast throws.
            DirectCast(Item.Value, VelmeNex.StrataFrame.UI.IBusinessBindable).BusinessObject = owner.Customers
            Row += 32
        Next

        Dim Left As Integer = 16
        For Each Action As KeyValuePair(Of String, Action) In New Dictionary(Of String, Action) From {
                {"Edit", Sub() owner.Edit()}, {"< Prior", Sub() owner.NavigatePrior()}, {"Next >", Sub() owner.NavigateNext()},
                {"Undo", Sub() owner.Undo()}, {"Check rules", Sub() owner.Customers.CheckRulesOnRow(True)},
                {"Open child form", Sub() ChildDialog.ShowDialog()}}
            ' Each button's handler calls the action of its own entry through this local.
            Dim Clicked As Action = Action.Value
            ' Captions longer than 8 characters get a 110-pixel button, the rest 70. For example,
            ' "Check rules" (11 characters) is 110 wide and "Edit" is 70. The row of buttons sits
            ' 8 pixels below the last control row.
            Dim Button As New System.Windows.Forms.Button With {.Text = Action.Key, .Bounds = New Rectangle(Left, Row + 8, If(Action.Key.Length > 8, 110, 70), 28)}
            AddHandler Button.Click, Sub() Clicked()
            Controls.Add(Button)
            ' The next button starts 6 pixels after this one's right edge.
            Left += Button.Width + 6
        Next
        ' The position line goes under the buttons: they start at Row + 8 and are 28 high, and
        ' this starts at Row + 50.
        Position.Location = New Point(16, Row + 50)
        Position.BackColor = Color.Transparent
        Controls.Add(Position)

        ChildDialog.ParentForm = owner
        ' The objects are named as "Form.Property". The child form's Customers is translated to
        ' the main form's, so both forms work on one object.
        ChildDialog.BusinessObjectTranslations.Add(New BusinessObjectTranslationItem With {.SourceBusinessObject = "MainForm.Customers", .DestinationBusinessObject = "CustomerChildForm.Customers"})
        ' The position line is refreshed when the parent form loads, after each navigation and
        ' whenever the editing state changes.
        AddHandler owner.Customers.ParentFormLoading, Sub() ShowPosition(owner)
        AddHandler owner.Customers.Navigated, Sub(e) ShowPosition(owner)
        AddHandler owner.Customers.EditingStateChanged, Sub(e) ShowPosition(owner)
    End Sub

    Private Sub ShowPosition(ByVal owner As MainForm)
        ' CurrentRowIndex counts from zero, so 1 is added for display. For example, index 0 of 6
        ' rows while not editing reads "Customer 1 of 6 (None)".
        Position.Text = String.Format("Customer {0} of {1} ({2})", owner.Customers.CurrentRowIndex + 1, owner.Customers.Count, owner.Customers.EditingState)
    End Sub

End Class
