Imports Microsoft.Data.SqlClient
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms
Imports SWF = System.Windows.Forms

''' <summary>
''' The browse dialog against PostgreSQL (the database of DataAccessTests): search, results,
''' information panel, OK/Cancel, the user's window size, and the WHERE clause of each operator.
''' </summary>
Public Class BrowseDialogTests

    ''' <summary>A business object over browse_people(person_pk serial, person_name, person_city, person_age).</summary>
    Public Class PersonBO
        Inherits BusinessLayer
        Public Overrides ReadOnly Property TableName As String
            Get
                Return "browse_people"
            End Get
        End Property
        Public Overrides ReadOnly Property PrimaryKeyFields As String()
            Get
                Return New String() {"person_pk"}
            End Get
        End Property
        ''' <summary>
        ''' These columns match the browse_people table created in CreatePeopleTable. Their order
        ''' matters to any code that reads the row positionally.
        ''' </summary>
        Protected Overrides Function CreateTableSchema() As DataColumn()
            Return New DataColumn() {New DataColumn("person_pk", GetType(Integer)), New DataColumn("person_name", GetType(String)), New DataColumn("person_city", GetType(String)), New DataColumn("person_age", GetType(Integer))}
        End Function
        Public Sub FillByCity(ByVal city As String)
            ' ORDER BY person_pk returns rows in insertion order: Anna, Hanna, An_x. The list
            ' field test relies on this, and it refers to this method by the text
            ' "FillByCity;System.String", so renaming it or changing its parameter breaks that
            ' test.
            FillDataTable("SELECT * FROM [browse_people] WHERE [person_city] = @city ORDER BY [person_pk]", New SqlParameter("@city", city))
        End Sub
    End Class

    ''' <summary>An information panel that records the name of each row it is shown.</summary>
    Public Class NamePanel
        Inherits BrowseDialogInformationPanel
        ''' <summary>
        ''' This is Shared because the dialog creates the panel from a type name, so the test never
        ''' holds the instance. The first test clears it before browsing.
        ''' </summary>
        Public Shared ReadOnly Shown As New List(Of String)
        Public Sub New()
            ' RowChanged fires for each row the panel is shown, and the handler stores that row's
            ' person_name.
            AddHandler RowChanged, Sub(e) Shown.Add(CStr(e.BusinessObject("person_name")))
        End Sub
    End Class

    Shared Sub New()
        ' A shared constructor runs once, before the class is first used, so the table exists
        ' before any test here touches it.
        CreatePeopleTable()
    End Sub

    ''' <summary>Creates browse_people when it is missing (MaintenanceToolStripTests uses it too).</summary>
    Friend Shared Sub CreatePeopleTable()
        ' IF NOT EXISTS lets every test run and every other caller repeat this without failing.
        ' The serial key lets inserts leave person_pk out.
        DataAccessTests.Execute("CREATE TABLE IF NOT EXISTS browse_people (person_pk serial PRIMARY KEY, person_name text NOT NULL, person_city text NOT NULL, person_age integer NOT NULL)")
    End Sub

    ''' <summary>Adds Anna (30), Hanna (40) and An_x (50) in a city of their own, and returns the city.</summary>
    Private Shared Function AddPeople() As String
        ' "c" plus a GUID in the N format, which is 32 hex digits, gives a city no earlier run or
        ' other test uses. Each test filters on it, so it sees only its own three rows.
        Dim City As String = "c" & Guid.NewGuid().ToString("N")
        ' The underscore in An_x matters. The Contains case searches "n_" and expects only An_x.
        ' If the underscore acted as a LIKE wildcard, Anna and Hanna ("nn") would match too.
        For Each Person In {Tuple.Create("Anna", 30), Tuple.Create("Hanna", 40), Tuple.Create("An_x", 50)}
            DataAccessTests.Execute("INSERT INTO browse_people (person_name, person_city, person_age) VALUES (@n, @c, @a)", New SqlParameter("@n", Person.Item1), New SqlParameter("@c", City), New SqlParameter("@a", Person.Item2))
        Next
        Return City
    End Function

    ''' <summary>
    ''' Shows the dialog; once its window is open, runs the user's steps on it (which end with OK
    ''' or Cancel). A failed step cancels the window and is thrown here.
    ''' </summary>
    Private Shared Function Browse(ByVal dialog As BrowseDialog, ByVal steps As Action(Of BrowseDialogWindow)) As DialogResult
        Dim Failure As Exception = Nothing
        ' ShowDialog blocks the test, so the steps are driven by a timer whose ticks run inside
        ' the dialog's modal message loop. It polls every 100 ms until the window is visible.
        Dim Driver As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler Driver.Tick, Sub()
                                    Dim Window As BrowseDialogWindow = System.Windows.Forms.Application.OpenForms.OfType(Of BrowseDialogWindow)().FirstOrDefault()
                                    If Window Is Nothing OrElse Not Window.Visible Then Return
                                    ' The timer stops before the steps run, so they run only once
                                    ' even if they pump messages or take longer than an interval.
                                    Driver.Stop()
                                    Try
                                        steps(Window)
                                    Catch ex As Exception
                                        ' The exception is kept rather than thrown out of the Tick
                                        ' handler. It is rethrown, wrapped, only after ShowDialog
                                        ' has returned.
                                        Failure = ex
                                    End Try
                                    ' Setting DialogResult on a modal form closes it. So steps
                                    ' that end without OK or Cancel still let ShowDialog return
                                    ' instead of hanging the test.
                                    If Window.DialogResult = DialogResult.None Then Window.DialogResult = DialogResult.Cancel
                                End Sub
        Dim Result As DialogResult = dialog.ShowDialog()
        Driver.Dispose()
        If Failure IsNot Nothing Then Throw New Exception("A step in the browse window failed.", Failure)
        Return Result
    End Function

    Private Shared Function Find(Of T As Control)(ByVal window As Form, ByVal name As String) As T
        ' This searches nested controls. Single requires exactly one control with the name, and
        ' DirectCast fails if it has another type.
        Return DirectCast(window.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Function ResultNames(ByVal window As Form) As String()
        ' Item text is the first display column, which in these tests is person_name.
        Return Find(Of SWF.ListView)(window, "lstResults").Items.Cast(Of SWF.ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub SearchingListsTheMatchesAndOkMovesTheFormsBusinessObjectToTheChosenRecord()
        Dim City As String = AddPeople()
        Dim FormBo As New PersonBO
        FormBo.FillByCity(City)
        ' FormBo holds the city's three rows and starts on the first one. The OK step later
        ' changes both its contents and its position.
        FormBo.MoveFirst()
        ' The panel is given as a type name. The registry key includes the city, so the window
        ' size saved in this run belongs to it alone.
        Dim Dialog As New BrowseDialog With {.BusinessObjectToPopulate = FormBo, .InformationPanel = GetType(NamePanel).FullName, .RegistryKey = "Software\VelmeNexTests\Browse" & City, .OrderBy = "person_pk"}
        Dialog.SearchFields.Add("person_name", "Name", SearchFieldDataType.Text)
        ' The city field starts with this test's city, so each search is limited to the three rows
        ' AddPeople inserted.
        Dialog.SearchFields.Add("person_city", "City", SearchFieldDataType.Text).InitialValue = City
        Dialog.BrowseResultsLayout.DisplayFieldNames.AddRange({"person_name", "person_age"})
        Dim Populated As New List(Of String)
        AddHandler Dialog.RowPopulating, Sub(e) Populated.Add(CStr(e.BusinessObject("person_name")))
        Dim Queries As New List(Of QueryInformation)
        ' This captures the QueryInformation of each search, so its WHERE statements can be
        ' counted after the dialog closes.
        AddHandler Dialog.BeforeSearchExecuted, Sub(s, e) Queries.Add(e.QueryInfo)
        NamePanel.Shown.Clear()

        Assert.Equal(DialogResult.OK, Browse(Dialog, Sub(Window)
                                                         Find(Of SWF.TextBox)(Window, "SearchValue_person_name").Text = "An"
                                                         Window.ExecuteSearch()
                                                         ' Results come in person_pk order, so Anna precedes
                                                         ' An_x, although an ordinal sort would put An_x
                                                         ' first.
                                                         Assert.Equal({"Anna", "An_x"}, ResultNames(Window))
                                                         Find(Of SWF.ListView)(Window, "lstResults").Items(1).Selected = True
                                                         ' The panel first showed Anna, the current row after
                                                         ' the search, and then An_x when the second item was
                                                         ' selected.
                                                         Assert.Equal({"Anna", "An_x"}, NamePanel.Shown.ToArray())
                                                         ' The size is changed before OK so that the dialog
                                                         ' stores it under RegistryKey. The second browse
                                                         ' checks that it is restored.
                                                         Window.Size = New Size(777, 555)
                                                         Find(Of SWF.Button)(Window, "cmdOK").PerformClick()
                                                     End Sub))
        Assert.Equal({"Anna", "An_x"}, Populated.ToArray())
        ' There was one search with two WHERE statements, one for the name value and one for the
        ' city value.
        Assert.Equal(2, Queries.Single().WhereStatements.Count)
        ' After OK, FormBo holds the two search results instead of its three rows, and it is
        ' positioned on the chosen row.
        Assert.Equal(2, FormBo.Count)
        Assert.Equal("An_x", FormBo("person_name"))

        ' Cancel leaves the business object where it is; the window opens at the size left.
        Assert.Equal(DialogResult.Cancel, Browse(Dialog, Sub(Window)
                                                             ' The window reopens at the size saved when the
                                                             ' first browse closed.
                                                             Assert.Equal(New Size(777, 555), Window.Size)
                                                             Find(Of SWF.TextBox)(Window, "SearchValue_person_name").Text = "Hanna"
                                                             Window.ExecuteSearch()
                                                             Assert.Equal({"Hanna"}, ResultNames(Window))
                                                             Find(Of SWF.Button)(Window, "cmdCancel").PerformClick()
                                                         End Sub))
        ' Cancel left FormBo with the same two rows and the same current record.
        Assert.Equal(2, FormBo.Count)
        Assert.Equal("An_x", FormBo("person_name"))
        ' This keeps the stored window size from carrying over into later runs.
        Dialog.ResetSavedFormDimensions()
    End Sub

    <Fact>
    Public Sub AListFieldIsFilledThroughComboListPopulatingAndSearchesOnTheChosenValue()
        Dim City As String = AddPeople()
        ' A type name replaces an instance here, so the dialog creates its own business object to
        ' search with.
        Dim Dialog As New BrowseDialog With {.BusinessObjectType = GetType(PersonBO).FullName}
        Dialog.BrowseResultsLayout.DisplayFieldNames.Add("person_name")
        Dim Person As SearchFieldItem = Dialog.SearchFields.Add("person_pk", "Person", SearchFieldDataType.BusinessObjectList)
        Person.ListBusinessObjectType = GetType(PersonBO).FullName
        ' The text names the list method and its parameter type, separated by a semicolon. It must
        ' match FillByCity(String).
        Person.ListMethodToExecute = "FillByCity;System.String"
        Person.ListDisplayField = "person_name"
        Person.ListValueField = "person_pk"
        ' The handler fills the method's first parameter with this test's city, so the list holds
        ' exactly its three people.
        AddHandler Dialog.ComboListPopulating, Sub(field, e) e.Parameters(0).Value = City
        Browse(Dialog, Sub(Window)
                           Dim List As SWF.ComboBox = Find(Of SWF.ComboBox)(Window, "SearchValue_person_pk")
                           ' The list starts with a "<Not Used>" entry, followed by the rows in
                           ' person_pk order.
                           Assert.Equal({"<Not Used>", "Anna", "Hanna", "An_x"}, List.Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray())
                           ' Index 2 is Hanna because index 0 is the placeholder, so the search
                           ' runs on Hanna's person_pk.
                           List.SelectedIndex = 2
                           Window.ExecuteSearch()
                           Assert.Equal({"Hanna"}, ResultNames(Window))
                       End Sub)
    End Sub

    <Fact>
    Public Sub ANumberFieldWithTextReportsItAndDoesNotSearch()
        Dim Dialog As New BrowseDialog With {.BusinessObjectType = GetType(PersonBO).FullName}
        Dialog.SearchFields.Add("person_age", "Age", SearchFieldDataType.Numeric)
        Dim Searched As Boolean = False
        AddHandler Dialog.Searching, Sub(s, e) Searched = True
        Browse(Dialog, Sub(Window)
                           Find(Of SWF.TextBox)(Window, "SearchValue_person_age").Text = "forty"
                           Window.ExecuteSearch()
                           ' The error appears as text in the first item of the window's status
                           ' strip.
                           Assert.Contains("'forty' is not a number", Window.Controls.OfType(Of StatusStrip)().Single().Items(0).Text)
                       End Sub)
        ' Searching was never raised, so the numeric check runs and stops the search before that
        ' event.
        Assert.False(Searched)
    End Sub

    <Fact>
    Public Sub CancellingSearchingRunsNoQuery()
        Dim Dialog As New BrowseDialog With {.BusinessObjectType = GetType(PersonBO).FullName}
        Dim Queried As Boolean = False
        ' Cancelling Searching must stop the search before any query is built.
        AddHandler Dialog.Searching, Sub(s, e) e.Cancel = True
        AddHandler Dialog.BeforeSearchExecuted, Sub(s, e) Queried = True
        ' The steps only search. Browse then cancels the window, because no step chose a result.
        Browse(Dialog, Sub(Window) Window.ExecuteSearch())
        Assert.False(Queried)
    End Sub

    ''' <summary>The rows of the city that the WHERE clause of one operator keeps, by name.</summary>
    <Theory>
    <InlineData("person_name", SearchFieldOperator.Default, "Ha", Nothing, False, "Hanna")>
    <InlineData("person_name", SearchFieldOperator.BeginsWith, "An", Nothing, False, "An_x,Anna")>
    <InlineData("person_name", SearchFieldOperator.Contains, "n_", Nothing, False, "An_x")>
    <InlineData("person_name", SearchFieldOperator.EndsWith, "nna", Nothing, False, "Anna,Hanna")>
    <InlineData("person_name", SearchFieldOperator.Equals, "Anna", Nothing, False, "Anna")>
    <InlineData("person_name", SearchFieldOperator.Equals, "anna", Nothing, True, "Anna")>
    <InlineData("person_name", SearchFieldOperator.DoesNotEqual, "Anna", Nothing, False, "An_x,Hanna")>
    <InlineData("person_age", SearchFieldOperator.GreaterThan, 40, Nothing, False, "An_x")>
    <InlineData("person_age", SearchFieldOperator.GreaterThanOrEqualTo, 40, Nothing, False, "An_x,Hanna")>
    <InlineData("person_age", SearchFieldOperator.LessThan, 40, Nothing, False, "Anna")>
    <InlineData("person_age", SearchFieldOperator.LessThanOrEqualTo, 40, Nothing, False, "Anna,Hanna")>
    <InlineData("person_age", SearchFieldOperator.Between, 35, 50, False, "An_x,Hanna")>
    Public Sub EachOperatorBuildsAWhereClauseThatKeepsTheMatchingRows(ByVal field As String, ByVal op As SearchFieldOperator, ByVal value As Object, ByVal upper As Object, ByVal caseInsensitive As Boolean, ByVal expected As String)
        ' Each case adds its own three rows. For example, Between 35 and 50 keeps Hanna (40) and
        ' An_x (50), so the upper bound is inclusive. The "anna" case finds Anna only with
        ' ForceCaseInsensitive set.
        Dim City As String = AddPeople()
        Dim Query As New QueryInformation With {.TableName = "browse_people", .ForceCaseInsensitive = caseInsensitive}
        ' The city condition keeps out rows from other runs, so only the operator's own condition
        ' decides which names remain.
        Query.WhereStatements.Add("person_city", SearchFieldOperator.Equals, City)
        ' Only Between passes an upper bound, through the four-argument constructor.
        Query.WhereStatements.Add(If(upper Is Nothing, New WhereStatement(field, op, value), New WhereStatement(field, op, value, upper)))
        Dim Command As SqlCommand = Query.CreateCommand()
        ' There is one parameter for the city plus one per value: 1 + 1 = 2, or 1 + 2 = 3 for
        ' Between.
        Assert.Equal(If(upper Is Nothing, 2, 3), Command.Parameters.Count)
        Dim Bo As New PersonBO
        Bo.FillDataTable(Command, 0)
        Dim Names As New List(Of String)
        For Index As Integer = 0 To Bo.Count - 1
            Bo.MoveAbsolute(Index)
            Names.Add(CStr(Bo("person_name")))
        Next
        ' An ordinal sort makes the check independent of row order. Since '_' (0x5F) sorts before
        ' 'n' (0x6E), the expected text lists "An_x,Anna".
        Names.Sort(StringComparer.Ordinal)
        Assert.Equal(expected, String.Join(",", Names))
    End Sub

End Class
