Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The self-populating lists: a combo box filled from an enumeration, a multi-column combo box
''' filled from a business object method, both bound to fields of the current product; a list
''' box filled from a method with a parameter, and a checked list box filled from an enumeration.
''' </summary>
Public Class ListsPage
    Inherits PanelManagerPage

    Friend ReadOnly Product As New ListSourceBO
    Friend ReadOnly CurrentName As New System.Windows.Forms.Label
    Friend ReadOnly PreviousButton As New System.Windows.Forms.Button
    Friend ReadOnly NextButton As New System.Windows.Forms.Button
    Friend ReadOnly Shipping As New ComboBox
    Friend ReadOnly Related As New ComboBox
    Friend ReadOnly Tools As New VelmeNex.StrataFrame.UI.Windows.Forms.ListBox
    Friend ReadOnly Methods As New VelmeNex.StrataFrame.UI.Windows.Forms.CheckedListBox

    Public Sub New(ByVal form As BaseForm)
        Name = "ListsPage"
        Dock = DockStyle.Fill
        Product.ParentContainer = form
        ' The page joins the form only when it is first shown: it binds in the form's context from the start.
        BindingContext = form.BindingContext
        Product.FillAll()

        ' The enumeration, with words split ("NextDayAir" shows "Next Day Air"), a top-most item
        ' and Int32 values, bound to the product's prod_shipping field.
        Shipping.Name = "Shipping"
        Shipping.DropDownStyle = ComboBoxStyle.DropDownList
        Shipping.PopulationType = ListPopulationType.Enum
        Shipping.PopulationEnumName = GetType(ShippingMethod).FullName
        Shipping.EnumSeparatePascalCase = True
        Shipping.EnumTreatNumberAsCap = True
        Shipping.ValueMemberDataType = ListValueMemberDataType.Int32
        Shipping.TopMostItem = New TopMostListItem("(not set)", 0)
        Shipping.IgnoreManageUIReadOnlyState = True
        Shipping.BindingField = "prod_shipping"

        ' FillAll of the business object: name, category and price in drop-down columns, the
        ' name alone when closed; bound to prod_related.
        Related.Name = "Related"
        Related.DropDownStyle = ComboBoxStyle.DropDownList
        Related.PopulationType = ListPopulationType.BusinessObjectMethod
        Related.PopulationDataSourceSettings = New ListPopulationSettings With {.BusinessObjectType = GetType(ListSourceBO).FullName, .MethodToExecute = "FillAll;", .ValueMember = "prod_pk", .FormatString = "{0}", .DropDownFormatString = "{0}|{1}|{2:0.00}"}
        Related.PopulationDataSourceSettings.DisplayFieldNames.AddRange({"prod_name", "prod_category", "prod_price"})
        Related.TopMostItem = New TopMostListItem("(none)", 0)
        Related.UseMultiColumns = True
        Related.Columns.Add(New MultiColumnItem With {.Name = "Name", .Width = 150})
        Related.Columns.Add(New MultiColumnItem With {.Name = "Category", .Width = 80})
        Related.Columns.Add(New MultiColumnItem With {.Name = "Price", .Alignment = StringAlignment.Far})
        Related.DropDownWidth = 320
        Related.IgnoreManageUIReadOnlyState = True
        Related.BindingField = "prod_related"

        ' FillByCategory(String): the parameter comes from the ListPopulating event.
        Tools.Name = "Tools"
        Tools.PopulationType = ListPopulationType.BusinessObjectMethod
        Tools.PopulationDataSourceSettings = New ListPopulationSettings With {.BusinessObjectType = GetType(ListSourceBO).FullName, .MethodToExecute = "FillByCategory;System.String", .ValueMember = "prod_pk", .FormatString = "{0} ({1:0.00})"}
        Tools.PopulationDataSourceSettings.DisplayFieldNames.AddRange({"prod_name", "prod_price"})
        AddHandler Tools.ListPopulating, Sub(e) e.Parameters(0).Value = "Tools"

        Methods.Name = "Methods"
        Methods.PopulationType = ListPopulationType.Enum
        Methods.PopulationEnumName = GetType(ShippingMethod).FullName
        Methods.EnumSeparatePascalCase = True
        Methods.EnumTreatNumberAsCap = True
        Methods.SortDirection = SortOrder.None
        Methods.CheckOnClick = True

        PreviousButton.Text = "< Previous"
        NextButton.Text = "Next >"
        AddHandler PreviousButton.Click, Sub() Product.MovePrevious()
        AddHandler NextButton.Click, Sub() Product.MoveNext()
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
        Tools.Height = 90
        Place(New System.Windows.Forms.Label With {.Text = "Shipping methods (enum):"}, 280, 136, 200)
        Place(Methods, 280, 158, 200)
        Methods.Height = 90

        For Each List As Object In New Object() {Shipping, Related, Tools, Methods}
            List.ParentContainer = form
        Next
        Shipping.BusinessObject = Product
        Related.BusinessObject = Product
    End Sub

    Private Sub Place(ByVal control As Control, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer)
        If TypeOf control Is System.Windows.Forms.Label Then
            control.BackColor = Color.Transparent
            DirectCast(control, System.Windows.Forms.Label).AutoSize = True
        End If
        control.SetBounds(left, top, width, control.Height)
        Controls.Add(control)
    End Sub

End Class
