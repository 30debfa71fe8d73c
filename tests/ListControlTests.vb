Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Public Class ListControlTests

    Public Enum Shade
        Red = 1
        DarkGreen = 2
        SkyBlue3 = 3
        Black = 4
    End Enum

    ''' <summary>An in-memory business object of parts: pk, name, city and ref (another part's pk).</summary>
    Public Class PartBO
        Inherits BusinessLayer

        Public Shared ReadOnly Source As DataTable = MakeSource()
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
            CopyDataFrom(New DataView(Source, "city = '" & city.Replace("'", "''") & "'", "", DataViewRowState.CurrentRows).ToTable(), BusinessCloneDataType.ClearAndFillFromCompleteTable)
        End Sub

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
        Dim Settings As New ListPopulationSettings With {.BusinessObjectType = GetType(PartBO).FullName, .MethodToExecute = method, .ValueMember = "pk", .FormatString = "{0} ({1})"}
        Settings.DisplayFieldNames.AddRange({"name", "city"})
        Return Settings
    End Function

    Private Shared Function Texts(ByVal list As System.Windows.Forms.ListControl, ByVal items As IList) As String()
        Return items.Cast(Of Object).Select(Function(i) list.GetItemText(i)).ToArray()
    End Function

    ''' <summary>
    ''' W3: a combo box on a form fills itself from a business object method when the form loads,
    ''' and its SelectedValue follows the bound field and writes it back.
    ''' </summary>
    <Fact>
    Public Sub ComboBoxFillsFromABusinessObjectMethodOnLoadAndItsSelectedValueBindsToTheField()
        Dim Form As New BaseForm
        Dim Bound As New PartBO With {.ParentContainer = Form}
        Bound.FillAll()
        Dim Combo As New ComboBox With {.Name = "Parts", .PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillAll;"), .ParentContainer = Form}
        Dim Idle As New ComboBox With {.Name = "Idle", .PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillAll;"), .PopulateOnLoad = PopulateOnLoadOptions.DoNotPopulate, .ParentContainer = Form}
        Form.Controls.Add(Combo)
        Form.Controls.Add(Idle)
        Combo.BindingField = "ref"
        Combo.BusinessObject = Bound
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  Assert.Equal({"Anvil (Paris)", "Bolt (Rome)", "Chisel (Paris)"}, Texts(Combo, Combo.Items))
                                                  Assert.Equal(0, Idle.Items.Count)
                                                  Assert.Equal(3, Combo.SelectedValue)
                                                  Bound.MoveNext()
                                                  Assert.Equal("Anvil (Paris)", Combo.Text)
                                                  Bound.Edit()
                                                  Combo.SelectedValue = 2
                                                  Assert.Equal(2, Bound("ref"))
                                              End Sub)
    End Sub

    <Fact>
    Public Sub EnumPopulationSeparatesTheNamesOmitsItemsAndGivesValuesOfTheValueType()
        Dim List As New VelmeNex.StrataFrame.UI.Windows.Forms.ListBox With {.PopulationType = ListPopulationType.Enum, .PopulationEnumName = GetType(Shade).FullName,
            .EnumSeparatePascalCase = True, .EnumTreatNumberAsCap = True, .EnumItemsToOmit = {"black"}, .ValueMemberDataType = ListValueMemberDataType.Int32}
        Dim Form As New Form
        Form.Controls.Add(List)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  List.Requery()
                                                  Assert.Equal({"Dark Green", "Red", "Sky Blue 3"}, Texts(List, List.Items))
                                                  List.SelectedIndex = 0
                                                  Assert.Equal(2, List.SelectedValue)
                                                  List.PopulationEnumName = "No.Such.Enum"
                                                  List.Requery()
                                                  Assert.Equal(3, List.Items.Count)
                                              End Sub)
    End Sub

    <Fact>
    Public Sub MethodParametersComeFromRequeryElseFromListPopulating()
        Dim List As New VelmeNex.StrataFrame.UI.Windows.Forms.CheckedListBox With {.PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillByCity;System.String")}
        Dim Asked As New List(Of Type)
        AddHandler List.ListPopulating, Sub(e)
                                            Asked.AddRange(e.Parameters.Select(Function(p) p.ParameterType))
                                            e.Parameters(0).Value = "Rome"
                                        End Sub
        Dim Form As New Form
        Form.Controls.Add(List)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  List.Requery("Paris")
                                                  Assert.Equal({"Anvil (Paris)", "Chisel (Paris)"}, Texts(List, List.Items))
                                                  Assert.Empty(Asked)
                                                  List.Requery()
                                                  Assert.Equal({"Bolt (Rome)"}, Texts(List, List.Items))
                                                  Assert.Equal({GetType(String)}, Asked.ToArray())
                                              End Sub)
    End Sub

    <Fact>
    Public Sub TopMostItemStaysFirstWithItsValueInTheFieldTypeAndFillsTheMultiColumnDropDown()
        Dim Settings As ListPopulationSettings = PartSettings("FillAll;")
        Settings.DropDownFormatString = "{0}|{1}"
        Dim Combo As New ComboBox With {.PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = Settings, .SortDirection = SortOrder.Descending,
            .TopMostItem = New TopMostListItem("(none)", "0"), .UseMultiColumns = True}
        Dim Form As New Form
        Form.Controls.Add(Combo)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                  Combo.Requery()
                                                  Assert.Equal({"(none)", "Chisel (Paris)", "Bolt (Rome)", "Anvil (Paris)"}, Texts(Combo, Combo.Items))
                                                  Combo.SelectedIndex = 0
                                                  Assert.IsType(Of Integer)(Combo.SelectedValue)
                                                  Assert.Equal(DrawMode.OwnerDrawFixed, Combo.DrawMode)
                                                  Dim Table As DataTable = DirectCast(Combo.DataSource, DataTable)
                                                  Assert.Equal({"(none)", "Chisel|Paris"}, {Table.Rows(0)("dropdown"), Table.Rows(1)("dropdown")})
                                              End Sub)
    End Sub

    <Fact>
    Public Sub AnUnknownFillMethodFailsTheRequery()
        Dim Combo As New ComboBox With {.PopulationType = ListPopulationType.BusinessObjectMethod, .PopulationDataSourceSettings = PartSettings("FillEverything;")}
        Dim Form As New Form
        Form.Controls.Add(Combo)
        UiFoundationTests.WithShownForm(Form, Sub() Assert.ThrowsAny(Of Exception)(Sub() Combo.Requery()))
    End Sub

End Class
