Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The self-populating lists: a combo box filled from an enumeration, a multi-column combo box
''' filled from a business object method, both bound to fields of the current product; a list
''' box filled from a method with a parameter, a checked list box filled from an enumeration, and
''' a ListView of the products that adds, edits and deletes them through a child form.
''' </summary>
Public Class ListsPage
    Inherits PanelManagerPage

    ''' <summary>
    ''' The one business object of the page: Shipping and Related bind to its current row, the
    ''' ListView is filled from its rows, and the child form edits it.
    ''' </summary>
    Friend ReadOnly Product As New ListSourceBO
    Friend ReadOnly CurrentName As New System.Windows.Forms.Label
    Friend ReadOnly PreviousButton As New System.Windows.Forms.Button
    Friend ReadOnly NextButton As New System.Windows.Forms.Button
    Friend ReadOnly Shipping As New ComboBox
    Friend ReadOnly Related As New ComboBox
    Friend ReadOnly Tools As New VelmeNex.StrataFrame.UI.Windows.Forms.ListBox
    Friend ReadOnly Methods As New VelmeNex.StrataFrame.UI.Windows.Forms.CheckedListBox
    Friend ReadOnly Products As New VelmeNex.StrataFrame.UI.Windows.Forms.ListView
    Friend ReadOnly AddButton As New System.Windows.Forms.Button
    Friend ReadOnly EditButton As New System.Windows.Forms.Button
    Friend ReadOnly DeleteButton As New System.Windows.Forms.Button

    Public Sub New(ByVal form As BaseForm)
        Name = "ListsPage"
        Dock = DockStyle.Fill
        ' The page joins the form only when it is first shown: it binds in the form's context from the start.
        BindingContext = form.BindingContext
        ' Filled first, so that a current row exists when CurrentName reads prod_name further
        ' down.
        Product.FillAll()

        ' The enumeration, with words split ("NextDayAir" shows "Next Day Air"), a top-most item
        ' and Int32 values, bound to the product's prod_shipping field.
        Shipping.Name = "Shipping"
        Shipping.DropDownStyle = ComboBoxStyle.DropDownList
        Shipping.PopulationType = ListPopulationType.Enum
        Shipping.PopulationEnumName = GetType(ShippingMethod).FullName
        Shipping.EnumSeparatePascalCase = True
        Shipping.EnumTreatNumberAsCap = True
        ' Int32 values match the Integer column prod_shipping that the list is bound to.
        Shipping.ValueMemberDataType = ListValueMemberDataType.Int32
        ' Value 0 belongs to no ShippingMethod member, because those start at 1.
        Shipping.TopMostItem = New TopMostListItem("(not set)", 0)
        Shipping.IgnoreManageUIReadOnlyState = True
        Shipping.BindingField = "prod_shipping"

        ' FillAll of the business object: name, category and price in drop-down columns, the
        ' name alone when closed; bound to prod_related.
        Related.Name = "Related"
        Related.DropDownStyle = ComboBoxStyle.DropDownList
        Related.PopulationType = ListPopulationType.BusinessObjectMethod
        ' MethodToExecute names the method, then lists its parameter types after the semicolon;
        ' FillAll takes none. When closed, the box shows field {0}, which is prod_name. In the
        ' drop-down the pipes split the three display fields over the three Columns below, so the
        ' drill shows as Cordless drill|Tools|89.00.
        Related.PopulationDataSourceSettings = New ListPopulationSettings With {.BusinessObjectType = GetType(ListSourceBO).FullName, .MethodToExecute = "FillAll;", .ValueMember = "prod_pk", .FormatString = "{0}", .DropDownFormatString = "{0}|{1}|{2:0.00}"}
        ' The order here sets the indices in the format strings: prod_name is {0}, prod_category
        ' is {1}, prod_price is {2}.
        Related.PopulationDataSourceSettings.DisplayFieldNames.AddRange({"prod_name", "prod_category", "prod_price"})
        ' 0 is the prod_related value of rows with no related product, such as the garden hose.
        Related.TopMostItem = New TopMostListItem("(none)", 0)
        Related.UseMultiColumns = True
        Related.Columns.Add(New MultiColumnItem With {.Name = "Name", .Width = 150})
        Related.Columns.Add(New MultiColumnItem With {.Name = "Category", .Width = 80})
        ' Prices are right-aligned; this column is given no width.
        Related.Columns.Add(New MultiColumnItem With {.Name = "Price", .Alignment = StringAlignment.Far})
        Related.DropDownWidth = 320
        Related.IgnoreManageUIReadOnlyState = True
        Related.BindingField = "prod_related"

        ' FillByCategory(String): the parameter comes from the ListPopulating event.
        Tools.Name = "Tools"
        Tools.PopulationType = ListPopulationType.BusinessObjectMethod
        ' Each item reads as the name followed by the price, for example "Claw hammer (12.50)".
        Tools.PopulationDataSourceSettings = New ListPopulationSettings With {.BusinessObjectType = GetType(ListSourceBO).FullName, .MethodToExecute = "FillByCategory;System.String", .ValueMember = "prod_pk", .FormatString = "{0} ({1:0.00})"}
        Tools.PopulationDataSourceSettings.DisplayFieldNames.AddRange({"prod_name", "prod_price"})
        ' Supplies the one String parameter of FillByCategory, so the list holds the three
        ' products in the Tools category.
        AddHandler Tools.ListPopulating, Sub(e) e.Parameters(0).Value = "Tools"

        Methods.Name = "Methods"
        Methods.PopulationType = ListPopulationType.Enum
        Methods.PopulationEnumName = GetType(ShippingMethod).FullName
        Methods.EnumSeparatePascalCase = True
        Methods.EnumTreatNumberAsCap = True
        Methods.SortDirection = SortOrder.None
        ' A single click toggles an item's check box. The list is bound to no field.
        Methods.CheckOnClick = True

        ' FillFrom(BusinessLayer) copies the rows of the page's business object, so that the list
        ' shows its adds, edits and deletes; RowPopulating fills the code column and colours rows.
        Products.PopulationDataSourceSettings = New ListViewPopulationSettings With {.BusinessObjectType = GetType(ListSourceBO).FullName, .MethodToExecute = "FillFrom;VelmeNex.StrataFrame.Business.BusinessLayer", .ValueMember = "prod_pk"}
        Products.PopulationDataSourceSettings.DisplayFieldNames.AddRange({"prod_name", "prod_category", "prod_price"})
        Products.PopulationDataSourceSettings.FormatColumns.Add(New ListViewPopulationColumn With {.FormatString = "{0}"})
        Products.PopulationDataSourceSettings.FormatColumns.Add(New ListViewPopulationColumn With {.FormatString = "{1}"})
        Products.PopulationDataSourceSettings.FormatColumns.Add(New ListViewPopulationColumn With {.FormatString = "{2:0.00}"})
        ' The fourth column takes no format string; its text is set in RowPopulating.
        Products.PopulationDataSourceSettings.FormatColumns.Add(New ListViewPopulationColumn With {.PopulationType = ListViewColumnPopulationType.BusinessObject})
        Products.Columns.Add("Product", 170)
        Products.Columns.Add("Category", 90)
        Products.Columns.Add("Price", 70, HorizontalAlignment.Right)
        Products.Columns.Add("Code", 70)
        ' Product becomes the BusinessLayer argument of FillFrom.
        AddHandler Products.ListPopulating, Sub(e) e.Parameters(0).Value = Product
        AddHandler Products.RowPopulating, Sub(e)
                                               Dim Key As Integer = CInt(e.BusinessObject("prod_pk"))
                                               ' A positive key becomes a code padded to three
                                               ' digits (3 gives P-003, 12 gives P-012); a key of 0
                                               ' or below shows (new).
                                               e.Values.ItemByColumnIndex(3).DisplayValue = If(Key > 0, "P-" & Key.ToString("000"), "(new)")
                                               ' Garden rows, the hose and the pruning shears, are
                                               ' drawn in dark green.
                                               If e.BusinessObject("prod_category").Equals("Garden") Then e.RowForeColor = Color.DarkGreen
                                           End Sub
        Products.BusinessObject = Product
        Products.AutoNavigateToSelectedRecord = True
        Products.ChildForm = New ChildFormDialog With {.ChildForm = GetType(ProductForm).FullName, .ParentForm = form}
        ' Passes Product to the child form; ProductForm's constructor takes exactly one
        ' ListSourceBO.
        AddHandler Products.BeforeChildFormExecuted, Sub(s, e) e.ChildFormParameters.Add(Product)
        AddHandler Products.ChildFormResults, Sub(s, e)
                                                  ' Any result other than OK, such as Cancel, rolls
                                                  ' back the child form's changes to Product. The list
                                                  ' is requeried in either case, so it shows the kept
                                                  ' edit or the restored rows.
                                                  If e.Results <> DialogResult.OK Then Product.Undo()
                                                  e.Requery = True
                                              End Sub
        AddButton.Text = "Add..."
        EditButton.Text = "Edit..."
        DeleteButton.Text = "Delete"
        Products.AddObject = AddButton
        Products.EditObject = EditButton
        Products.DeleteObject = DeleteButton
        ' The message text itself is given as the key.
        Products.DeleteMessageKey = "Delete this product?"

        PreviousButton.Text = "< Previous"
        NextButton.Text = "Next >"
        AddHandler PreviousButton.Click, Sub() Product.MovePrevious()
        AddHandler NextButton.Click, Sub() Product.MoveNext()
        ' Set once here, because the Navigated handler below runs only on later moves.
        CurrentName.Text = Product("prod_name").ToString()
        AddHandler Product.Navigated, Sub(e) CurrentName.Text = Product("prod_name").ToString()
        CurrentName.Font = New Font(Font, FontStyle.Bold)

        Place(New System.Windows.Forms.Label With {.Text = "Current product:"}, 16, 20, 120)
        Place(CurrentName, 140, 20, 200)
        Place(PreviousButton, 350, 15, 90)
        Place(NextButton, 446, 15, 90)
        Place(New System.Windows.Forms.Label With {.Text = "Shipping (enum):"}, 16, 60, 120)
        Place(Shipping, 140, 56, 200)
        Place(New System.Windows.Forms.Label With {.Text = "Related (BO method):"}, 16, 96, 120)
        Place(Related, 140, 92, 200)
        Place(New System.Windows.Forms.Label With {.Text = "Tools (FillByCategory):"}, 16, 136, 200)
        Place(Tools, 16, 158, 240)
        ' The height is set after Place, because Place keeps the height the control already had.
        Tools.Height = 90
        Place(New System.Windows.Forms.Label With {.Text = "Shipping methods (enum):"}, 280, 136, 200)
        Place(Methods, 280, 158, 200)
        Methods.Height = 90
        Place(New System.Windows.Forms.Label With {.Text = "Products (ListView, FillFrom):"}, 16, 264, 200)
        Place(Products, 16, 286, 420)
        Products.Height = 150
        Place(AddButton, 446, 286, 90)
        Place(EditButton, 446, 318, 90)
        Place(DeleteButton, 446, 350, 90)

        ' The loop variable is typed as Object, so ParentContainer is set by late binding on five
        ' controls of different types. This needs Option Strict Off.
        For Each List As Object In New Object() {Shipping, Related, Tools, Methods, Products}
            List.ParentContainer = form
        Next
        Shipping.BusinessObject = Product
        Related.BusinessObject = Product
    End Sub

    ''' <summary>
    ''' Labels get a transparent background and AutoSize, so they size to their text. Other controls
    ''' take the given position and width and keep their current height.
    ''' </summary>
    Private Sub Place(ByVal control As Control, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer)
        If TypeOf control Is System.Windows.Forms.Label Then
            control.BackColor = Color.Transparent
            DirectCast(control, System.Windows.Forms.Label).AutoSize = True
        End If
        control.SetBounds(left, top, width, control.Height)
        Controls.Add(control)
    End Sub

End Class

''' <summary>
''' The child form of the products ListView: edits the current product of the business object
''' it is given.
''' </summary>
Public Class ProductForm
    Inherits StandardForm

    ''' <summary>
    ''' product is the ListSourceBO that the BeforeChildFormExecuted handler on ListsPage adds.
    ''' </summary>
    Public Sub New(ByVal product As ListSourceBO)
        Text = "Product"
        ClientSize = New Size(320, 150)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        Dim Top As Integer = 16
        ' Adds one label and one text box per field, with Top advancing by 30 each time. The rows
        ' sit at 16, 46 and 76, which leaves Top at 106 and puts the buttons at 114.
        For Each Field As String() In {New String() {"Name", "prod_name"}, New String() {"Category", "prod_category"}, New String() {"Price", "prod_price"}}
            Controls.Add(New System.Windows.Forms.Label With {.Text = Field(0) & ":", .AutoSize = True, .Location = New Point(16, Top + 3)})
            Dim Box As New System.Windows.Forms.TextBox With {.Bounds = New Rectangle(100, Top, 200, 22)}
            ' With formatting on, the text is converted to the field's type, so Price text is
            ' parsed into the Decimal prod_price. OnValidation writes the value when the box
            ' validates, not on each keystroke.
            Box.DataBindings.Add("Text", product, Field(1), True, DataSourceUpdateMode.OnValidation)
            Controls.Add(Box)
            Top += 30
        Next
        Dim OkButton As New System.Windows.Forms.Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Bounds = New Rectangle(144, Top + 8, 75, 26)}
        Dim CancelButton As New System.Windows.Forms.Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Bounds = New Rectangle(225, Top + 8, 75, 26)}
        Controls.AddRange({OkButton, CancelButton})
        AcceptButton = OkButton
        ' Me is needed because the local CancelButton hides the form's property of the same name.
        Me.CancelButton = CancelButton
    End Sub

End Class
