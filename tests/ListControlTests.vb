Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Public Class ListControlTests

    ''' <summary>
    ''' These names test the display options: DarkGreen and SkyBlue3 need Pascal-case splitting and
    ''' a separated number, and Black is the item the test omits.
    ''' </summary>
    Public Enum Shade
        Red = 1
        DarkGreen = 2
        SkyBlue3 = 3
        Black = 4
    End Enum

    ''' <summary>An in-memory business object of parts: pk, name, city and ref (another part's pk).</summary>
    Public Class PartBO
        Inherits BusinessLayer

        ''' <summary>
        ''' One shared table feeds every PartBO. In the ref column Anvil points to 3 (Chisel), Bolt
        ''' to 1 (Anvil) and Chisel to 2 (Bolt), which the combo box test relies on.
        ''' </summary>
        Public Shared ReadOnly Source As DataTable = MakeSource()
        ''' <summary>
        ''' These are the four fields exposed as properties, keyed by field name;
        ''' PropertyDescriptors returns this same dictionary for every instance.
        ''' </summary>
        Private Shared ReadOnly Descriptors As New PropertyDescriptorDictionary(4) From {
            {"pk", New Field("pk", GetType(Integer))}, {"name", New Field("name", GetType(String))},
            {"city", New Field("city", GetType(String))}, {"ref", New Field("ref", GetType(Integer))}}

        Private Shared Function MakeSource() As DataTable
            Dim Table As New DataTable("parts")
            Table.Columns.Add("pk", GetType(Integer))
            Table.Columns.Add("name", GetType(String))
            Table.Columns.Add("city", GetType(String))
            Table.Columns.Add("ref", GetType(Integer))
            Table.Rows.Add(1, "Anvil", "Paris", 3)
            Table.Rows.Add(2, "Bolt", "Rome", 1)
            Table.Rows.Add(3, "Chisel", "Paris", 2)
            ' Marks the three rows as unchanged, so the source table holds no pending additions.
            Table.AcceptChanges()
            Return Table
        End Function

        Public Overrides ReadOnly Property TableName As String
            Get
                Return "parts"
            End Get
        End Property

        Public Overrides ReadOnly Property PrimaryKeyFields As String()
            Get
                Return {"pk"}
            End Get
        End Property

        Protected Overrides Function CreateTableSchema() As DataColumn()
            ' Builds new columns with the same names and types, because a DataColumn can belong to
            ' only one table and Source's columns are already in use.
            Return Source.Columns.Cast(Of DataColumn).Select(Function(c) New DataColumn(c.ColumnName, c.DataType)).ToArray()
        End Function

        Protected Overrides ReadOnly Property PropertyDescriptors As PropertyDescriptorDictionary
            Get
                Return Descriptors
            End Get
        End Property

        Public Sub FillAll()
            CopyDataFrom(Source, BusinessCloneDataType.ClearAndFillFromCompleteTable)
        End Sub

        Public Sub FillByCity(ByVal city As String)
            ' Single quotes are doubled so that the city stays one string literal in the filter;
            ' for example, O'Neil becomes 'O''Neil'. With "Paris", ToTable copies the Anvil and
            ' Chisel rows.
            CopyDataFrom(New DataView(Source, "city = '" & city.Replace("'", "''") & "'", "", DataViewRowState.CurrentRows).ToTable(), BusinessCloneDataType.ClearAndFillFromCompleteTable)
        End Sub

        ''' <summary>The rows of another business object, as it shows them.</summary>
        Public Sub FillFrom(ByVal source As BusinessLayer)
            ' Copies from the other object's default view, so only the rows that object currently
            ' shows, in its order, are taken.
            CopyDataFrom(source, BusinessCloneDataType.ClearAndFillFromDefaultView)
        End Sub

        ''' <summary>
        ''' A property descriptor that reads and writes a field of the current row through the
        ''' business object's indexer; the field's type is fixed when it is created.
        ''' </summary>
        Private Class Field
            Inherits FieldPropertyDescriptor
            Private ReadOnly _Type As Type
            Public Sub New(ByVal name As String, ByVal type As Type)
                MyBase.New(name)
                _Type = type
            End Sub
            Public Overrides Function GetValue(ByVal component As Object) As Object
                Return DirectCast(component, BusinessLayer)(Name)
            End Function
            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                DirectCast(component, BusinessLayer)(Name) = value
            End Sub
            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return GetType(PartBO)
                End Get
            End Property
            Public Overrides ReadOnly Property PropertyType As Type
                Get
                    Return _Type
                End Get
            End Property
        End Class
    End Class

    Private Shared Function PartSettings(ByVal method As String) As ListPopulationSettings
        ' With display fields name and city, "{0} ({1})" shows a part as, for example, "Anvil
        ' (Paris)", and pk is the value. The method text is the method name, then after a
        ' semicolon its parameter type names, so "FillAll;" takes no parameters.
        Dim Settings As New ListPopulationSettings With {.BusinessObjectType = GetType(PartBO).FullName, .MethodToExecute = method, .ValueMember = "pk", .FormatString = "{0} ({1})"}
        Settings.DisplayFieldNames.AddRange({"name", "city"})
        Return Settings
    End Function

    Private Shared Function Texts(ByVal list As System.Windows.Forms.ListControl, ByVal items As IList) As String()
        ' GetItemText applies the control's own formatting, so this returns the text the list
        ' shows rather than the raw item.
        Return items.Cast(Of Object).Select(Function(i) list.GetItemText(i)).ToArray()
    End Function

    ''' <summary>
    ''' A combo box on a form fills itself from a business object method when the form loads,
    ''' and its SelectedValue follows the bound field and writes it back.
    ''' </summary>
    <Fact>
    Public Sub ComboBoxFillsFromABusinessObjectMethodOnLoadAndItsSelectedValueBindsToTheField()
        Dim Form As New BaseForm
        Dim Bound As New PartBO With {.ParentContainer = Form}
        Bound.FillAll()
        ' Setting ParentContainer to the form lets the form populate this combo box when it loads;
        ' Idle is set the same way but opts out through PopulateOnLoad.
        Dim Combo As New ComboBox With {.Name = "Parts", .PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillAll;"), .ParentContainer = Form}
        Dim Idle As New ComboBox With {.Name = "Idle", .PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillAll;"), .PopulateOnLoad = PopulateOnLoadOptions.DoNotPopulate, .ParentContainer = Form}
        Form.Controls.Add(Combo)
        Form.Controls.Add(Idle)
        Combo.BindingField = "ref"
        Combo.BusinessObject = Bound
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  Assert.Equal({"Anvil (Paris)", "Bolt (Rome)", "Chisel (Paris)"}, Texts(Combo, Combo.Items))
                                                  Assert.Equal(0, Idle.Items.Count)
                                                  ' The bound object is on Anvil, whose ref is 3, so
                                                  ' the combo box selects the part whose pk is 3.
                                                  Assert.Equal(3, Combo.SelectedValue)
                                                  Bound.MoveNext()
                                                  ' Moving to Bolt, whose ref is 1, makes the combo
                                                  ' box show the part whose pk is 1, Anvil.
                                                  Assert.Equal("Anvil (Paris)", Combo.Text)
                                                  Bound.Edit()
                                                  ' The object is put in edit mode first, and the new
                                                  ' selection is then written back to the bound ref
                                                  ' field.
                                                  Combo.SelectedValue = 2
                                                  Assert.Equal(2, Bound("ref"))
                                              End Sub)
    End Sub

    <Fact>
    Public Sub EnumPopulationSeparatesTheNamesOmitsItemsAndGivesValuesOfTheValueType()
        ' The omitted name is given in lower case and Black is still left out, so the names are
        ' matched ignoring case. The Int32 value type makes SelectedValue an Integer rather than a
        ' Shade.
        Dim List As New VelmeNex.StrataFrame.UI.Windows.Forms.ListBox With {.PopulationType = ListPopulationType.Enum, .PopulationEnumName = GetType(Shade).FullName,
            .EnumSeparatePascalCase = True, .EnumTreatNumberAsCap = True, .EnumItemsToOmit = {"black"}, .ValueMemberDataType = ListValueMemberDataType.Int32}
        Dim Form As New Form
        Form.Controls.Add(List)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  List.Requery()
                                                  ' The items come out in alphabetical order of their
                                                  ' display text, so index 0 is Dark Green, with value
                                                  ' 2.
                                                  Assert.Equal({"Dark Green", "Red", "Sky Blue 3"}, Texts(List, List.Items))
                                                  List.SelectedIndex = 0
                                                  Assert.Equal(2, List.SelectedValue)
                                                  List.PopulationEnumName = "No.Such.Enum"
                                                  List.Requery()
                                                  ' An enum name that cannot be found leaves the
                                                  ' earlier three items in place.
                                                  Assert.Equal(3, List.Items.Count)
                                              End Sub)
    End Sub

    <Fact>
    Public Sub MethodParametersComeFromRequeryElseFromListPopulating()
        ' FillByCity needs one String argument, which comes either from Requery or from a
        ' ListPopulating handler.
        Dim List As New VelmeNex.StrataFrame.UI.Windows.Forms.CheckedListBox With {.PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillByCity;System.String")}
        Dim Asked As New List(Of Type)
        AddHandler List.ListPopulating, Sub(e)
                                            Asked.AddRange(e.Parameters.Select(Function(p) p.ParameterType))
                                            e.Parameters(0).Value = "Rome"
                                        End Sub
        Dim Form As New Form
        Form.Controls.Add(List)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  ' Requery's argument fills the parameter, so
                                                  ' ListPopulating is not raised and the handler
                                                  ' records nothing.
                                                  List.Requery("Paris")
                                                  Assert.Equal({"Anvil (Paris)", "Chisel (Paris)"}, Texts(List, List.Items))
                                                  Assert.Empty(Asked)
                                                  ' With no argument, ListPopulating is raised with
                                                  ' one parameter of type String, and the handler
                                                  ' supplies "Rome".
                                                  List.Requery()
                                                  Assert.Equal({"Bolt (Rome)"}, Texts(List, List.Items))
                                                  Assert.Equal({GetType(String)}, Asked.ToArray())
                                              End Sub)
    End Sub

    <Fact>
    Public Sub TopMostItemStaysFirstWithItsValueInTheFieldTypeAndFillsTheMultiColumnDropDown()
        Dim Settings As ListPopulationSettings = PartSettings("FillAll;")
        Settings.DropDownFormatString = "{0}|{1}"
        ' The sort is descending by display text, but the top-most item is placed above the sorted
        ' items regardless.
        Dim Combo As New ComboBox With {.PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = Settings, .SortDirection = SortOrder.Descending,
            .TopMostItem = New TopMostListItem("(none)", "0"), .UseMultiColumns = True}
        Dim Form As New Form
        Form.Controls.Add(Combo)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  Combo.Requery()
                                                  Assert.Equal({"(none)", "Chisel (Paris)", "Bolt (Rome)", "Anvil (Paris)"}, Texts(Combo, Combo.Items))
                                                  Combo.SelectedIndex = 0
                                                  ' The top-most item's value is given as the string
                                                  ' "0" but comes back as an Integer, the type of pk.
                                                  Assert.IsType(Of Integer)(Combo.SelectedValue)
                                                  Assert.Equal(DrawMode.OwnerDrawFixed, Combo.DrawMode)
                                                  Dim Table As DataTable = DirectCast(Combo.DataSource, DataTable)
                                                  ' Multi-column mode makes the box owner-drawn and
                                                  ' fills a dropdown column: "{0}|{1}" gives
                                                  ' "Chisel|Paris", while the top-most row keeps its
                                                  ' own text.
                                                  Assert.Equal({"(none)", "Chisel|Paris"}, {Table.Rows(0)("dropdown"), Table.Rows(1)("dropdown")})
                                              End Sub)
    End Sub

    <Fact>
    Public Sub AnUnknownFillMethodFailsTheRequery()
        ' PartBO has no FillEverything method, so the requery throws.
        Dim Combo As New ComboBox With {.PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillEverything;")}
        Dim Form As New Form
        Form.Controls.Add(Combo)
        UiFoundationTests.WithShownForm(Form, Sub() Assert.ThrowsAny(Of Exception)(Sub() Combo.Requery()))
    End Sub

    ''' <summary>A form that lists its parts in a ListView.</summary>
    Public Class PartListForm
        Inherits BaseForm
        ''' <summary>
        ''' The ChildFormDialog translation names this field as "PartListForm.Parts".
        ''' </summary>
        Friend Parts As New PartBO
        Friend ReadOnly List As New VelmeNex.StrataFrame.UI.Windows.Forms.ListView
        Friend ReadOnly AddButton As New Button
        Friend ReadOnly EditButton As New Button
        Friend ReadOnly DeleteButton As New Button
    End Class

    ''' <summary>A child form that renames the current part of its (translated) business object and closes.</summary>
    Public Class PartChildForm
        Inherits BaseForm
        Friend Parts As New PartBO
        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            ' This changes the name of the current row of whatever object Parts refers to when the
            ' form is shown, which is what the list then shows after its requery.
            Parts("name") = "Drill"
            ' Setting DialogResult closes a form shown as a dialog, and returns OK to the caller.
            DialogResult = DialogResult.OK
        End Sub
    End Class

    ''' <summary>
    ''' The ListView fills from a business object method, shapes rows through RowPopulating,
    ''' and its add and edit buttons open the child form through ChildFormDialog, requery and
    ''' reselect; delete asks and removes.
    ''' </summary>
    <Fact>
    Public Sub ListViewFillsShapesRowsAndAddsEditsAndDeletesThroughItsChildForm()
        Dim Form As New PartListForm
        Form.Parts.FillAll()
        Dim List As VelmeNex.StrataFrame.UI.Windows.Forms.ListView = Form.List
        ' The fill method takes a BusinessLayer, which the ListPopulating handler supplies as the
        ' form's own Parts.
        Dim Settings As New ListViewPopulationSettings With {.BusinessObjectType = GetType(PartBO).FullName, .MethodToExecute = "FillFrom;VelmeNex.StrataFrame.Business.BusinessLayer", .ValueMember = "pk"}
        Settings.DisplayFieldNames.AddRange({"name", "city"})
        Settings.FormatColumns.Add(New ListViewPopulationColumn With {.FormatString = "{0} ({1})"})
        ' Column 1 is filled per row from the business object; the RowPopulating handler sets its
        ' text to "P" followed by the pk.
        Settings.FormatColumns.Add(New ListViewPopulationColumn With {.PopulationType = ListViewColumnPopulationType.BusinessObject})
        List.PopulationDataSourceSettings = Settings
        List.Columns.Add("Part")
        List.Columns.Add("Code")
        AddHandler List.ListPopulating, Sub(e) e.Parameters(0).Value = Form.Parts
        AddHandler List.RowPopulating, Sub(e)
                                           e.Values.ItemByColumnIndex(1).DisplayValue = "P" & e.BusinessObject("pk").ToString()
                                           If e.BusinessObject("city").Equals("Rome") Then e.RowForeColor = Color.Red
                                       End Sub
        Dim Child As New ChildFormDialog With {.ChildForm = GetType(PartChildForm).FullName, .ParentForm = Form}
        Child.BusinessObjectTranslations.Add(New BusinessObjectTranslationItem With {.SourceBusinessObject = "PartListForm.Parts", .DestinationBusinessObject = "PartChildForm.Parts"})
        List.ChildForm = Child
        List.BusinessObject = Form.Parts
        List.AddObject = Form.AddButton
        List.EditObject = Form.EditButton
        List.DeleteObject = Form.DeleteButton
        List.DeleteMessageKey = "Delete this part?"
        List.ParentContainer = Form
        ' Only an OK result from the child form triggers a requery of the list.
        AddHandler List.ChildFormResults, Sub(s, e) e.Requery = (e.Results = DialogResult.OK)
        Dim Asked As New List(Of String)
        Dim Answer As EventHandler = Sub(s, e)
                                         Asked.Add(DirectCast(s, MessageForm).Message.Text)
                                         DirectCast(s, MessageForm).Choose(MessageFunctionType.Yes)
                                     End Sub
        Form.Controls.AddRange({List, Form.AddButton, Form.EditButton, Form.DeleteButton})
        Dim Rows = Function() List.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "/" & i.SubItems(1).Text).ToArray()
        ' MessageShown is a shared event, so it is removed in Finally to keep this answering
        ' handler out of other tests.
        AddHandler MessageForm.MessageShown, Answer
        Try
            UiFoundationTests.WithShownForm(Form, Sub()
                                                      Assert.Equal({"Anvil (Paris)/P1", "Bolt (Rome)/P2", "Chisel (Paris)/P3"}, Rows())
                                                      Assert.Equal(Color.Red, List.Items(1).ForeColor)
                                                      ' Nothing is selected yet, so the edit button starts
                                                      ' disabled.
                                                      Assert.False(Form.EditButton.Enabled)
                                                      List.Items(1).Selected = True
                                                      Form.EditButton.PerformClick()
                                                      ' Editing Bolt opens the child form, which renames
                                                      ' it to Drill; the requery then shows "Drill
                                                      ' (Rome)". Parts stays in edit mode, because nothing
                                                      ' saved it.
                                                      Assert.Equal("Drill (Rome)/P2", Rows()(1))
                                                      Assert.Equal(BusinessEditingState.Edit, Form.Parts.EditingState)
                                                      Assert.True(List.Items(1).Selected)
                                                      Form.AddButton.PerformClick()
                                                      ' The added row gets pk -1 and no city, so it shows
                                                      ' "Drill ()" and "P-1", and it is selected after the
                                                      ' requery.
                                                      Assert.Equal("Drill ()/P-1", Rows()(3))
                                                      Assert.True(List.Items(3).Selected)
                                                      List.Items(0).Selected = True
                                                      Form.DeleteButton.PerformClick()
                                                      Assert.Equal({"Delete this part?"}, Asked.ToArray())
                                                      ' Deleting Anvil asks once, then removes it and
                                                      ' leaves the other three rows in order.
                                                      Assert.Equal({"Drill (Rome)/P2", "Chisel (Paris)/P3", "Drill ()/P-1"}, Rows())
                                                  End Sub)
        Finally
            RemoveHandler MessageForm.MessageShown, Answer
        End Try
    End Sub

    <Fact>
    Public Sub ListViewReportsAnUnknownFillMethodAsAUIException()
        ' The list is never placed on a form, and requerying with an unknown method throws a
        ' UIException whose message names the business object type.
        Dim List As New VelmeNex.StrataFrame.UI.Windows.Forms.ListView With {.PopulationDataSourceSettings = New ListViewPopulationSettings With {.BusinessObjectType = GetType(PartBO).FullName, .MethodToExecute = "FillEverything;", .ValueMember = "pk"}}
        Dim Failure As UIException = Assert.Throws(Of UIException)(Sub() List.Requery())
        Assert.Contains(GetType(PartBO).FullName, Failure.Message)
    End Sub

End Class
