Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI
Imports Web = VelmeNex.StrataFrame.UI.Web

''' <summary>
''' The web example's page (example-web/Default.aspx with its code-behind), run in-process by
''' System.Web's hosting API in an application domain of its own, over a copy of the site.
''' </summary>
Public Class WebSiteFixture
    Implements IDisposable

    ''' <summary>
    ''' Proxy to the WebHost created inside the site's own application domain; every call on it
    ''' crosses into that domain, and it lives as long as the fixture does.
    ''' </summary>
    Public ReadOnly Host As WebHost
    ''' <summary>
    ''' A fresh folder under the temp path for each fixture, so parallel or repeated runs never
    ''' share or overwrite a site copy.
    ''' </summary>
    Private ReadOnly _Site As String = Path.Combine(Path.GetTempPath(), "sf-web-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Builds a runnable copy of the site (page, config, images, and in bin the assemblies the page
    ''' needs) and only then starts the application domain, because the hosting API resolves WebHost
    ''' from the site's bin folder.
    ''' </summary>
    Public Sub New()
        ' The test assembly's own folder (the runner may run a shadow copy of it).
        Dim Bin As String = Path.GetDirectoryName(New Uri(GetType(WebHost).Assembly.CodeBase).LocalPath)
        ' Climbs four folders from the test assembly's folder to reach the example-web folder.
        Dim Example As String = Path.GetFullPath(Path.Combine(Bin, "../../../../example-web"))
        ' ASP.NET loads assemblies from bin under the physical path, so bin has to exist before
        ' any copy lands there.
        Directory.CreateDirectory(Path.Combine(_Site, "bin"))
        Directory.CreateDirectory(Path.Combine(_Site, "images"))
        For Each Name As String In {"Default.aspx", "web.config"}
            File.Copy(Path.Combine(Example, Name), Path.Combine(_Site, Name))
        Next
        For Each Image As String In Directory.GetFiles(Path.Combine(Example, "images"))
            File.Copy(Image, Path.Combine(_Site, "images", Path.GetFileName(Image)))
        Next
        ' The third name is the test assembly itself: it holds WebHost, which
        ' CreateApplicationHost instantiates in the new domain.
        For Each Name As String In {"VelmeNex.StrataFrame.dll", "ExampleWeb.dll", Path.GetFileName(New Uri(GetType(WebHost).Assembly.CodeBase).LocalPath)}
            File.Copy(Path.Combine(Bin, Name), Path.Combine(_Site, "bin", Name))
        Next
        ' Maps virtual "/" to the copied folder; because WebHost inherits MarshalByRefObject, the
        ' result is a proxy, not a local object.
        Host = CType(ApplicationHost.CreateApplicationHost(GetType(WebHost), "/", _Site), WebHost)
    End Sub

    ''' <summary>
    ''' An IOException during the delete leaves the temp folder behind rather than failing the test
    ''' run.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(_Site, True)
        Catch ex As IOException
        End Try
    End Sub

End Class

''' <summary>
''' Runs one request in the site's application domain: the status, the Location and Set-Cookie
''' headers and the body.
''' </summary>
Public Class WebHost
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Runs one request and returns four strings in a fixed order: status code, Location,
    ''' Set-Cookie, body. A Nothing form makes a GET; any other form, even an empty one, makes a
    ''' POST.
    ''' </summary>
    Public Function Process(ByVal page As String, ByVal query As String, ByVal form As String, ByVal cookie As String) As String()
        Using Output As New StringWriter
            Dim Request As New PostWorkerRequest(page, query, Output, form, cookie)
            HttpRuntime.ProcessRequest(Request)
            ' The runtime may finish the request on another thread, so this blocks until
            ' EndOfRequest signals Done. After 60 seconds it goes on anyway and returns whatever
            ' was captured.
            Request.Done.WaitOne(60000)
            ' Flushes before reading so the returned body holds everything the response wrote.
            Output.Flush()
            Return {Request.Status.ToString(), Request.Location, Request.SetCookie, Output.ToString()}
        End Using
    End Function

    ''' <summary>
    ''' Nothing gives the proxy an unlimited lease, so the remoting layer never reclaims the host
    ''' while the test class still holds it.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Extends the GET-only SimpleWorkerRequest with a form body and a cookie header, and records
    ''' the status and the two headers the tests inspect.
    ''' </summary>
    Private Class PostWorkerRequest
        Inherits SimpleWorkerRequest

        Public ReadOnly Done As New Threading.ManualResetEvent(False)
        Public Status As Integer
        ''' <summary>
        ''' These start as empty strings so Process never returns Nothing, and WebBrowserSession can
        ''' test their Length directly.
        ''' </summary>
        Public Location As String = ""
        Public SetCookie As String = ""
        Private ReadOnly _Body As Byte()
        Private ReadOnly _Cookie As String

        Public Sub New(ByVal page As String, ByVal query As String, ByVal output As TextWriter, ByVal form As String, ByVal cookie As String)
            MyBase.New(page, query, output)
            ' The form is sent as UTF-8 bytes; a Nothing body is what makes this a GET in the
            ' overrides below.
            _Body = If(form Is Nothing, Nothing, Text.Encoding.UTF8.GetBytes(form))
            _Cookie = cookie
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return If(_Body Is Nothing, "GET", "POST")
        End Function

        ''' <summary>
        ''' Serves the request headers the base class lacks. Content type and length are given only
        ''' when a body exists, so a GET carries neither.
        ''' </summary>
        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            Select Case index
                Case HeaderCookie : Return _Cookie
                Case HeaderContentType : Return If(_Body Is Nothing, Nothing, "application/x-www-form-urlencoded")
                Case HeaderContentLength : Return If(_Body Is Nothing, Nothing, _Body.Length.ToString())
            End Select
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return _Body
        End Function

        ''' <summary>
        ''' The whole body was supplied up front, so the runtime reads nothing beyond
        ''' GetPreloadedEntityBody.
        ''' </summary>
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
            Status = statusCode
            MyBase.SendStatus(statusCode, statusDescription)
        End Sub

        ''' <summary>
        ''' Location and Set-Cookie may arrive through this path or the unknown-header one, so both
        ''' are watched. Each new value overwrites the last, so only the final Set-Cookie is kept.
        ''' </summary>
        Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
            If index = HeaderLocation Then Location = value
            If index = HeaderSetCookie Then SetCookie = value
            MyBase.SendKnownResponseHeader(index, value)
        End Sub

        Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
            If String.Equals(name, "Location", StringComparison.OrdinalIgnoreCase) Then Location = value
            If String.Equals(name, "Set-Cookie", StringComparison.OrdinalIgnoreCase) Then SetCookie = value
            MyBase.SendUnknownResponseHeader(name, value)
        End Sub

        ''' <summary>
        ''' Signals only after the base has ended the request, so the waiting Process sees complete
        ''' output.
        ''' </summary>
        Public Overrides Sub EndOfRequest()
            MyBase.EndOfRequest()
            Done.Set()
        End Sub
    End Class

End Class

''' <summary>
''' A browser of one session: it keeps the session cookie and posts the form of the page it shows,
''' with the given fields changed.
''' </summary>
Public Class WebBrowserSession

    Private ReadOnly _Host As WebHost
    ''' <summary>
    ''' The name=value part of the last Set-Cookie received; it is sent back on every request so the
    ''' server keeps the same session, and it stays empty until the server sets one.
    ''' </summary>
    Private _Cookie As String = ""
    ''' <summary>
    ''' The last body received. Post builds its form from it, so a Get has to come before the first
    ''' Post.
    ''' </summary>
    Public Html As String = ""
    Public Status As Integer
    Public Location As String = ""

    Public Sub New(ByVal host As WebHost)
        _Host = host
    End Sub

    ''' <summary>
    ''' The query string is given without its leading "?", e.g. "vname=thumbs_Items&amp;index=1".
    ''' </summary>
    Public Function [Get](Optional ByVal query As String = "") As String
        Return Send(query, Nothing)
    End Function

    ''' <summary>
    ''' Posts the shown form: its inputs, checked boxes and selected options, with the changes
    ''' ("name", "value"; a Nothing value leaves the field out).
    ''' </summary>
    Public Function Post(ByVal ParamArray changes() As String) As String
        ' Keyed by field name, so a later tag or change with the same name replaces the earlier
        ' value.
        Dim Fields As New Dictionary(Of String, String)
        ' Mimics what a browser submits. A missing type counts as text, submit buttons are left
        ' out so a click has to be passed as a change, and an unchecked box is omitted while a
        ' checked one without value sends "on".
        For Each Input As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim Name As String = Attribute(Input.Value, "name")
            Dim Type As String = If(Attribute(Input.Value, "type"), "text")
            If Name Is Nothing OrElse Type = "submit" OrElse (Type = "checkbox" AndAlso Not Input.Value.Contains("checked")) Then Continue For
            Fields(Name) = If(Attribute(Input.Value, "value"), If(Type = "checkbox", "on", ""))
        Next
        ' Pairs each select's name with the value of the option marked selected after it;
        ' Singleline lets the lazy match run across line breaks.
        For Each Selection As Match In Regex.Matches(Html, "<select name=""([^""]*)""[^>]*>.*?<option selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline)
            Fields(Selection.Groups(1).Value) = HttpUtility.HtmlDecode(Selection.Groups(2).Value)
        Next
        ' Changes come in pairs: ("txtName", "Ada King", "chkActive", Nothing) sets the name and
        ' drops the box, which is how an unchecked box is posted. An odd count throws
        ' IndexOutOfRangeException on the last pair.
        For Index As Integer = 0 To changes.Length - 1 Step 2
            If changes(Index + 1) Is Nothing Then Fields.Remove(changes(Index)) Else Fields(changes(Index)) = changes(Index + 1)
        Next
        ' Both keys and values are URL-encoded, so "Ada King" goes as "Ada+King" and a "$" in a
        ' grid control name goes as "%24".
        Return Send("", String.Join("&", Fields.Select(Function(f) HttpUtility.UrlEncode(f.Key) & "=" & HttpUtility.UrlEncode(f.Value))))
    End Function

    ''' <summary>
    ''' Reads a double-quoted attribute, HTML-decoded, or returns Nothing when it is absent. The
    ''' leading \s keeps "name" from matching inside a longer attribute name.
    ''' </summary>
    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim Found As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(Found.Success, HttpUtility.HtmlDecode(Found.Groups(1).Value), Nothing)
    End Function

    ''' <summary>
    ''' Every request targets Default.aspx; the session's Status, Location, cookie and Html are
    ''' overwritten with the latest response.
    ''' </summary>
    Private Function Send(ByVal query As String, ByVal form As String) As String
        Dim Result As String() = _Host.Process("Default.aspx", query, form, _Cookie)
        Status = CInt(Result(0))
        Location = Result(1)
        ' Keeps only the part before the first ";", e.g. "ASP.NET_SessionId=abc; path=/; HttpOnly"
        ' becomes "ASP.NET_SessionId=abc". A response with no Set-Cookie leaves the current cookie
        ' in place.
        If Result(2).Length > 0 Then _Cookie = Result(2).Split(";"c)(0)
        Html = Result(3)
        Return Html
    End Function

    ''' <summary>
    ''' The texts of the cells of the table with the id.
    ''' </summary>
    Public Function CellsOf(ByVal tableId As String) As String()
        ' Takes the table from its id to the first "</table>". A missing id yields an empty string
        ' and so no cells, and a cell containing markup is not matched at all.
        Dim Table As String = Regex.Match(Html, "<table[^>]*id=""" & tableId & """.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(Table, "<td[^>]*>([^<]*)</td>").Cast(Of Match).Select(Function(m) HttpUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

End Class

''' <summary>
''' One WebSiteFixture, and so one application domain, serves every test here; each test opens its
''' own WebBrowserSession to get a session of its own.
''' </summary>
Public Class WebTests
    Implements IClassFixture(Of WebSiteFixture)

    Private ReadOnly _Site As WebSiteFixture

    Public Sub New(ByVal site As WebSiteFixture)
        _Site = site
    End Sub

    ''' <summary>The page shows its session's business object; a posted text reaches it.</summary>
    <Fact>
    Public Sub ThePageShowsTheSessionsBusinessObjectAndAPostedTextReachesIt()
        Dim Browser As New WebBrowserSession(_Site.Host)
        Browser.Get()
        Assert.Contains("value=""Ada Lovelace"" name=""txtName""", Browser.Html)
        Assert.Contains("<input id=""chkActive"" type=""checkbox"" name=""chkActive"" checked=""checked""", Browser.Html)
        Assert.Contains(">Customer no. 1</span>", Browser.Html)
        Assert.Contains("<a id=""lnkEmail"" href=""mailto:ada@example.org"">write to ada@example.org</a>", Browser.Html)
        ' Dropping chkActive from the post is how the box gets unchecked.
        Browser.Post("txtName", "Ada King", "chkActive", Nothing)
        ' A fresh GET shows what the session kept from the post, not just the postback's own
        ' render.
        Browser.Get()
        Assert.Contains("value=""Ada King"" name=""txtName""", Browser.Html)
        Assert.DoesNotContain("checked", Regex.Match(Browser.Html, "<input id=""chkActive""[^>]*>").Value)
        ' Another session has business objects of its own.
        Assert.Contains("value=""Ada Lovelace"" name=""txtName""", New WebBrowserSession(_Site.Host).Get())
    End Sub

    ''' <summary>A broken rule renders right after the control bound to its field.</summary>
    <Fact>
    Public Sub ABrokenRuleRendersBesideItsControl()
        Dim Browser As New WebBrowserSession(_Site.Host)
        Browser.Get()
        ' btnSave is passed explicitly because Post leaves submit buttons out.
        Browser.Post("txtCredit", "-5", "btnSave", "Save")
        ' The rule's span has to follow the input's closing "/>" directly, with the icon and the
        ' message inside it.
        Assert.Matches("name=""txtCredit""[^>]*/><span id=""txtCredit_BrokenRule""[^>]*><img src=""/images/BrokenRule.svg""[^>]*/>&nbsp;The credit may not be negative\.</span>", Browser.Html)
        Assert.DoesNotContain("txtName_BrokenRule", Browser.Html)
        Assert.Contains("Please correct the marked fields.", Browser.Html)
    End Sub

    ''' <summary>
    ''' Encodes each option as value=text, with "*" in front of the selected one; e.g. a selected
    ''' Gold option becomes "*Gold=Gold".
    ''' </summary>
    Private Shared Function Options(ByVal html As String, ByVal id As String) As String()
        Dim List As String = Regex.Match(html, "<select name=""" & id & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(List, "<option( selected=""selected"")? value=""([^""]*)"">([^<]*)<").Cast(Of Match).Select(Function(m) If(m.Groups(1).Success, "*", "") & m.Groups(2).Value & "=" & m.Groups(3).Value).ToArray()
    End Function

    ''' <summary>Lists fill from an enumeration and from a business object method, and bind.</summary>
    <Fact>
    Public Sub ListsFillFromAnEnumAndFromABusinessObjectMethodAndBindTheirSelection()
        Dim Browser As New WebBrowserSession(_Site.Host)
        Browser.Get()
        ' The enum member PlatinumPartner is listed with the display text "Platinum Partner".
        Assert.Equal({"Bronze=Bronze", "Silver=Silver", "*Gold=Gold", "PlatinumPartner=Platinum Partner"}, Options(Browser.Html, "ddlLevel"))
        ' "(nobody)" with value 0 comes first and is selected; the people after it are in name
        ' order, so their ids are not.
        Assert.Equal({"*0=(nobody)", "1=Ada Lovelace", "4=Alan Turing", "6=Barbara Liskov", "2=Charles Babbage", "7=Donald Knuth", "5=Edsger Dijkstra", "3=Grace Hopper"}, Options(Browser.Html, "ddlReferredBy"))
        Browser.Post("ddlLevel", "Silver", "ddlReferredBy", "3")
        Browser.Get()
        Assert.Contains("*Silver=Silver", Options(Browser.Html, "ddlLevel"))
        Assert.Contains("*3=Grace Hopper", Options(Browser.Html, "ddlReferredBy"))

        ' Filled from a business object, a list holds a DataTable: a sort direction set afterwards is only stored.
        Dim Settings As New Web.WebListPopulationSettings With {.BusinessObjectType = GetType(ExampleWeb.CustomersBO).FullName, .MethodToExecute = "FillAll;", .DisplayFieldNames = New List(Of String) From {"name"}, .ValueMember = "id"}
        ' The same settings run through both list types; the CType gives the array a common
        ' element type.
        For Each List As IWebListControl In {New Web.DropDownList, CType(New Web.ListBox, IWebListControl)}
            List.PopulationType = ListPopulationType.BusinessObject
            List.PopulationDataSourceSettings = Settings
            ' The list is populated outside any request, with a new page instance as the host.
            Web.WebListControl.PopulateCombo(CType(List, System.Web.UI.WebControls.ListControl), New ExampleWeb.DefaultPage())
            List.Sorted = True
            List.SortDirection = SortOrder.Descending
            Assert.Equal(SortOrder.Descending, List.SortDirection)
        Next
    End Sub

    ''' <summary>The ListView shows a row per record, sorted, shaped by RowPopulating.</summary>
    <Fact>
    Public Sub TheListViewShowsARowPerRecordSortedAndShapedByRowPopulating()
        Dim Browser As New WebBrowserSession(_Site.Host)
        Browser.Get()
        ' One header row plus seven records, three cells each: 24 cells.
        Dim Cells As String() = Browser.CellsOf("lvCustomers")
        Assert.Equal(3 * 8, Cells.Length)
        ' Rows come in name order, so Alan Turing follows Ada Lovelace, and credit is shown with a
        ' thousands separator.
        Assert.Equal({"Name", "Level", "Credit", "Ada Lovelace", "Gold", "1,200.00", "Alan Turing", "Bronze", "0.00"}, Cells.Take(9))
        ' Skipping 21 cells (header plus six rows) leaves the last row, where Level appears as the
        ' raw enum name.
        Assert.Equal({"Grace Hopper", "PlatinumPartner", "5,000.00"}, Cells.Skip(21))
        Assert.Matches("<tr class=""inactive"">\s*<td>Alan Turing</td>", Browser.Html)
    End Sub

    ''' <summary>The grid pages, sorts, updates and deletes through WebBusinessBindingSource.</summary>
    <Fact>
    Public Sub TheGridPagesSortsUpdatesAndDeletesThroughTheBindingSource()
        Dim Browser As New WebBrowserSession(_Site.Host)
        Browser.Get()
        ' The first page holds three rows of four cells in id order.
        Assert.Equal({"1", "Ada Lovelace", "Gold", "1200.00", "2", "Charles Babbage", "Silver", "340.50", "3", "Grace Hopper", "PlatinumPartner", "5000.00"}, Browser.CellsOf("gvCustomers"))
        ' Setting __EVENTTARGET and __EVENTARGUMENT reproduces the __doPostBack a clicked grid
        ' link would make.
        Browser.Post("__EVENTTARGET", "gvCustomers", "__EVENTARGUMENT", "Sort$name")
        Browser.Post("__EVENTTARGET", "gvCustomers", "__EVENTARGUMENT", "Page$2")
        ' With name order (Ada, Alan, Barbara, Charles, Donald, Edsger, Grace), page 2 holds rows
        ' four to six. Index Mod 4 < 2 keeps only the id and name cells.
        Assert.Equal({"2", "Charles Babbage", "7", "Donald Knuth", "5", "Edsger Dijkstra"}, Browser.CellsOf("gvCustomers").Where(Function(c, i) i Mod 4 < 2))
        Browser.Post("__EVENTTARGET", "gvCustomers", "__EVENTARGUMENT", "Edit$0")
        ' The edit-row text boxes, found by their name followed by a title attribute; the name box
        ' comes first and the credit box second.
        Dim Boxes As String() = Regex.Matches(Browser.Html, "name=""(gvCustomers\$[^""]*)"" title=").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
        ' The Update link's postback target, read from the HTML-encoded __doPostBack call.
        Dim Update As String = Regex.Match(Browser.Html, "__doPostBack\(&#39;(gvCustomers\$[^&]*)&#39;,&#39;&#39;\)"">Update").Groups(1).Value
        Browser.Post(Boxes(0), "Charles B.", Boxes(1), "99.5", "__EVENTTARGET", Update, "__EVENTARGUMENT", "")
        Assert.Equal({"2", "Charles B.", "Silver", "99.50"}, Browser.CellsOf("gvCustomers").Take(4))
        ' Row 1 of the page is Donald Knuth (id 7). Six records remain, two pages of three, so no
        ' third page link is rendered.
        Browser.Post("__EVENTTARGET", "gvCustomers", "__EVENTARGUMENT", "Delete$1")
        Assert.Equal({"2", "5", "3"}, Browser.CellsOf("gvCustomers").Where(Function(c, i) i Mod 4 = 0))
        Assert.DoesNotContain("Page$3", Browser.Html)
    End Sub

    ''' <summary>The thumbnail viewer renders its items; its larger-image window shows one.</summary>
    <Fact>
    Public Sub TheThumbnailViewerRendersItsItemsAndItsWindowShowsTheLargerImage()
        Dim Browser As New WebBrowserSession(_Site.Host)
        Browser.Get()
        Assert.Contains("onclick=""ShowHideThumbNailDropDown('thumbs_Link','thumbs_Window','thumbs_Shadow','thumbs_LinkImage','images/show.svg','images/hide.svg');""", Browser.Html)
        ' The window markup runs from its DIV to the shadow DIV that follows it.
        Dim Window As String = Regex.Match(Browser.Html, "<DIV id='thumbs_Window'.*?<DIV id='thumbs_Shadow'", RegexOptions.Singleline).Value
        Assert.Contains("display:none", Window)
        Assert.Equal({"thumb-ada", "thumb-grace", "thumb-alan"}, Regex.Matches(Window, "src='images/([^.]*)\.svg'").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        Assert.Contains("Grace Hopper</span>", Window)
        Assert.Contains("onclick=""javascript:thumbs_ViewLargerImage('Default.aspx','thumbs_Items','1');""", Window)
        ' Asking for item 1 of thumbs_Items makes the page answer with a 302 redirect to that
        ' item's larger image.
        Browser.Get("vname=thumbs_Items&index=1")
        Assert.Equal(302, Browser.Status)
        Assert.EndsWith("/images/grace.svg", Browser.Location)
    End Sub

    ''' <summary>A text that is not a number leaves the field and puts a broken rule on it.</summary>
    <Fact>
    Public Sub ATextThatIsNotANumberLeavesTheFieldAndBreaksARule()
        ' From here on the business object is driven directly, with no web host involved.
        Dim Customers As New ExampleWeb.CustomersBO
        Customers.FillAll()
        Customers.Edit()
        Dim Credit As New Web.TextBox With {.ID = "txtCredit", .BusinessObjectName = "Customers", .BindingField = "credit", .Text = "abc"}
        ' "abc" cannot be converted, so the field keeps 1200 and a rule breaks instead.
        Customers.BindDataFromWebControl(Credit, Credit)
        Assert.Equal(1200D, Customers.Item("credit"))
        Assert.False(Customers.CheckRulesOnRow())
        ' Binding back marks the control in error, keeps the message and shows the stored value
        ' again.
        Customers.BindDataToWebControlPrimary(Credit)
        Assert.True(Credit.InError)
        Assert.Equal("'abc' is not a valid value.", Credit.ErrorMessage)
        Assert.Equal("1200", Credit.Text)
        ' Posting the value shown again is valid: the rule goes.
        Customers.BindDataFromWebControl(Credit, Credit)
        Assert.True(Customers.CheckRulesOnRow())
        ' A control that only shows the field is not where the rule is mended.
        Dim Shown As New Web.Label With {.BusinessObjectName = "Customers", .BindingField = "credit", .BindingDirection = BindingDirections.BoToUi}
        Customers.BindDataToWebControlPrimary(Shown)
        Assert.False(Shown.InError)
    End Sub

    ''' <summary>A control that still shows what it was shown writes nothing back; a changed one does.</summary>
    <Fact>
    Public Sub AControlThatStillShowsItsFieldLeavesTheRowUnchanged()
        Dim Customers As New ExampleWeb.CustomersBO
        Customers.FillAll()
        ' The label shows the credit as formatted currency, so reading that text back must not
        ' count as a change.
        Dim Shown As New Web.Label With {.ID = "lblCredit", .BusinessObjectName = "Customers", .BindingField = "credit", .BindingFormat = "{0:C}"}
        Customers.BindDataToWebControlPrimary(Shown)
        Customers.BindDataFromWebControl(Shown, Shown)
        Assert.Equal(DataRowState.Unchanged, Customers.CurrentRow.RowState)
        Dim Edited As New Web.TextBox With {.ID = "txtCredit", .BusinessObjectName = "Customers", .BindingField = "credit", .Text = "1,250.5"}
        Customers.BindDataFromWebControl(Edited, Edited)
        ' The label still shows the old text, so binding from it again must leave the edited
        ' 1250.5 in place.
        Customers.BindDataFromWebControl(Shown, Shown)
        Assert.Equal(1250.5D, Customers.Item("credit"))
        Assert.Equal(DataRowState.Modified, Customers.CurrentRow.RowState)
    End Sub

    ''' <summary>A write that moves the current row in the sorted object leaves it current.</summary>
    <Fact>
    Public Sub AWriteThatResortsTheObjectKeepsTheCurrentRecord()
        Dim Customers As New ExampleWeb.CustomersBO
        Customers.FillAll()
        Customers.Sort = "name"
        Dim Id As Object = Customers.Item("id")
        ' The "Zz " prefix moves the row to the end of the name order; the write to credit then
        ' has to reach the same record.
        Customers.Item("name") = "Zz " & CStr(Customers.Item("name"))
        Customers.Item("credit") = 1D
        Assert.Equal(Id, Customers.Item("id"))
        Assert.Equal(1D, Customers.Item("credit"))
        Assert.Equal(Customers.Count - 1, Customers.CurrentRowIndex)
    End Sub

    ''' <summary>Bound controls are editable only while the object edits, unless they ignore it.</summary>
    <Fact>
    Public Sub ControlsAreEditableOnlyWhileTheObjectEditsUnlessTheyIgnoreIt()
        Dim Customers As New ExampleWeb.CustomersBO
        Customers.FillAll()
        Dim Name As New Web.TextBox With {.BusinessObjectName = "Customers", .BindingField = "name"}
        ' A hyperlink stays enabled without Edit, while the text box is enabled only after Edit.
        Dim Link As New Web.HyperLink With {.BusinessObjectName = "Customers", .BindingField = "email"}
        Customers.BindDataToWebControlPrimary(Name)
        Customers.BindDataToWebControlPrimary(Link)
        Assert.False(Name.Enabled)
        Assert.True(Link.Enabled)
        Assert.Equal("ada@example.org", Link.Text)
        Customers.Edit()
        Customers.BindDataToWebControlPrimary(Name)
        Assert.True(Name.Enabled)
    End Sub

End Class
