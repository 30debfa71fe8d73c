Imports System.Web.Configuration
Imports System.Web.UI.WebControls
Imports VelmeNex.StrataFrame.Tools
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Web
Imports Web = VelmeNex.StrataFrame.UI.Web

''' <summary>
''' The example page: the session's customers (the Customers property, which BasePage keeps in
''' Session) bound to the form's controls, listed by the ListView and edited in the grid.
''' Default.aspx?vname=...&amp;index=... (the thumbnail viewer's larger-image window) shows the
''' larger image of that item.
''' </summary>
Public Class DefaultPage
    Inherits BasePage
    Implements ITypeResolver

    Protected ddlReferredBy As Web.DropDownList
    Protected lvCustomers As Web.ListView
    Protected btnPrevious As Button
    Protected btnSave As Button
    Protected btnNext As Button
    Protected lblStatus As System.Web.UI.WebControls.Label

    Public Property Customers As CustomersBO

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        ErrorIcon = ResolveUrl("~/images/BrokenRule.svg")

        ddlReferredBy.PopulationDataSourceSettings = New WebListPopulationSettings With {
            .BusinessObjectType = GetType(CustomersBO).FullName, .MethodToExecute = "FillAll;",
            .DisplayFieldNames = New List(Of String) From {"name"}, .ValueMember = "id"}
        ddlReferredBy.TopMostItem = New TopMostListItem("(nobody)", 0)

        Dim Settings As New WebListViewPopulationSettings With {
            .BusinessObjectType = GetType(CustomersBO).FullName, .MethodToExecute = "FillAll;",
            .DisplayFieldNames = New List(Of String) From {"name", "email", "credit"}}
        Settings.FormatColumns.Add(New WebListViewPopulationColumn With {.ColumnHeader = "Name", .FormatString = "{0}"})
        Settings.FormatColumns.Add(New WebListViewPopulationColumn With {.ColumnHeader = "Level", .PopulationType = ListViewColumnPopulationType.Literal})
        Settings.FormatColumns.Add(New WebListViewPopulationColumn With {.ColumnHeader = "Credit", .FormatString = "{2:N2}", .ColumnAlignment = HorizontalAlign.Right})
        lvCustomers.PopulationDataSourceSettings = Settings

        AddHandler lvCustomers.RowPopulating, AddressOf ShowLevel
        AddHandler btnPrevious.Click, Sub() Customers.MovePrevious()
        AddHandler btnNext.Click, Sub() Customers.MoveNext()
        AddHandler btnSave.Click, AddressOf Save
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If Request.QueryString("vname") IsNot Nothing Then
            ShowLargerImage(Request.QueryString("vname"), CInt(Request.QueryString("index")))
            Return
        End If
        If Customers.Count = 0 Then
            Customers.FillAll()
            Customers.Edit()
        End If
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Checks the rules of the current customer and, when it breaks none, saves the changes (with
    ''' those made in the grid).
    ''' </summary>
    Private Sub Save(ByVal sender As Object, ByVal e As EventArgs)
        If Customers.CheckRulesOnRow() Then
            Customers.Save()
            lblStatus.Text = "Saved " & Customers.Item("name").ToString() & "."
        Else
            lblStatus.Text = "Please correct the marked fields."
        End If
    End Sub

    Private Sub ShowLevel(ByVal e As RowPopulatingEventArgs)
        Dim Customer As CustomersBO = CType(e.BusinessObject, CustomersBO)
        e.Values.ItemByColumnIndex(1).DisplayValue = Customer.Level.ToString()
        If Not CBool(Customer.Item("active")) Then e.CssClass = "inactive"
    End Sub

    ''' <summary>
    ''' The larger-image window of the thumbnail viewer: the viewer keeps its items in Session
    ''' under vname; the window shows the item's full image.
    ''' </summary>
    Private Sub ShowLargerImage(ByVal sessionName As String, ByVal index As Integer)
        Dim Items As ThumbNailItemsCollection = TryCast(Session(sessionName), ThumbNailItemsCollection)
        If Items Is Nothing OrElse index < 0 OrElse index >= Items.Count Then Throw New System.Web.HttpException(404, "No such picture.")
        Response.Redirect(ResolveUrl("~/" & Items(index).FullImageURL))
    End Sub

    Public Function ResolveType(ByVal typeName As String) As Type Implements ITypeResolver.ResolveType
        Return GetType(DefaultPage).Assembly.GetType(typeName, False, True)
    End Function

    Public Function GetCompilationSection() As CompilationSection Implements ITypeResolver.GetCompilationSection
        Return CType(WebConfigurationManager.GetSection("system.web/compilation"), CompilationSection)
    End Function

End Class
