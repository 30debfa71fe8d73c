Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>A small business object of people, filled in memory.</summary>
Public Class PersonBO
    Inherits BusinessLayer

    ''' <summary>
    ''' The members follow the schema columns, and the descriptor keys use the same names.
    ''' </summary>
    Public Enum PersonFields
        p_pk
        p_name
        p_active
        p_level
        p_ip
        p_photo
    End Enum

    ''' <summary>
    ''' This is shared by all instances and filled once by the shared constructor.
    ''' </summary>
    Private Shared ReadOnly _Descriptors As New PropertyDescriptorDictionary(5)

    Shared Sub New()
        ' Each key is the column name that FieldDescriptor reads and writes through Name, so a key
        ' must match its column in CreateTableSchema.
        _Descriptors.Add("p_pk", New FieldDescriptor(PersonFields.p_pk, GetType(Integer)))
        _Descriptors.Add("p_name", New FieldDescriptor(PersonFields.p_name, GetType(String)))
        _Descriptors.Add("p_active", New FieldDescriptor(PersonFields.p_active, GetType(Boolean)))
        _Descriptors.Add("p_level", New FieldDescriptor(PersonFields.p_level, GetType(Integer)))
        _Descriptors.Add("p_ip", New FieldDescriptor(PersonFields.p_ip, GetType(String)))
        _Descriptors.Add("p_photo", New FieldDescriptor(PersonFields.p_photo, GetType(Byte())))
    End Sub

    Public Sub New()
        ' p_name is required. A blank name then fails CheckRulesOnRow, as the broken rules test
        ' shows.
        RequiredFields.Add(New RequiredField With {.FieldName = "p_name"})
    End Sub

    Public Overrides ReadOnly Property TableName As String
        Get
            Return "people"
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryKeyFields As String()
        Get
            Return New String() {"p_pk"}
        End Get
    End Property

    Protected Overrides Function CreateTableSchema() As DataColumn()
        ' The column order fixes the order of the values passed to Rows.Add in Filled.
        Return New DataColumn() {New DataColumn("p_pk", GetType(Integer)), New DataColumn("p_name", GetType(String)),
                                 New DataColumn("p_active", GetType(Boolean)), New DataColumn("p_level", GetType(Integer)),
                                 New DataColumn("p_ip", GetType(String)), New DataColumn("p_photo", GetType(Byte()))}
    End Function

    Protected Overrides ReadOnly Property PropertyDescriptors As PropertyDescriptorDictionary
        Get
            Return _Descriptors
        End Get
    End Property

    ''' <summary>Two unchanged rows: 1 Ann (active, level 2) and 2 Bob.</summary>
    Public Shared Function Filled() As PersonBO
        Dim Bo As New PersonBO
        ' The photos are 4 and 8 pixels wide, which lets the bound PictureBox test tell Ann's row
        ' from Bob's.
        Bo.CurrentDataTable.Rows.Add(1, "Ann", True, 2, "10.0.0.1", Png(4))
        Bo.CurrentDataTable.Rows.Add(2, "Bob", False, 1, "10.0.0.2", Png(8))
        ' AcceptChanges marks both rows unchanged, so IsDirty starts False and Undo has nothing of
        ' Filled's to revert.
        Bo.CurrentDataTable.AcceptChanges()
        ' Moving to the first row makes Ann current for every caller.
        Bo.MoveFirst()
        Return Bo
    End Function

    ''' <summary>A PNG image of size x size pixels.</summary>
    Public Shared Function Png(ByVal size As Integer) As Byte()
        Using Image As New Bitmap(size, size), Stream As New IO.MemoryStream
            Image.Save(Stream, Imaging.ImageFormat.Png)
            ' ToArray runs before Using disposes the stream, so the bytes are returned intact.
            Return Stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' This reads and writes a field of the business object's current row by column name. A change
    ''' of row therefore changes the value seen through the descriptor.
    ''' </summary>
    Private Class FieldDescriptor
        Inherits FieldPropertyDescriptor(Of PersonFields)

        Public Sub New(ByVal field As PersonFields, ByVal fieldType As Type)
            MyBase.New(field, fieldType)
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return DirectCast(component, PersonBO).CurrentRow(Name)
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            DirectCast(component, PersonBO).CurrentRow(Name) = value
        End Sub

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(PersonBO)
            End Get
        End Property
    End Class
End Class

''' <summary>A parent form whose people business object a child form borrows.</summary>
Public Class PersonParentForm
    Inherits StandardForm
    ''' <summary>
    ''' The parent starts with Filled's two rows, which the child form edits through the dialog's
    ''' translation.
    ''' </summary>
    Friend WithEvents People As PersonBO = PersonBO.Filled()
    Friend ReadOnly NameBox As New Textbox With {.BindingField = "p_name"}

    Public Sub New()
        PrimaryBusinessObject = People
        Controls.Add(NameBox)
        NameBox.BusinessObject = People
    End Sub
End Class

''' <summary>
''' A child form with a people business object of its own, which ChildFormDialog replaces by the
''' parent's: when shown it edits the name, checks the rules and closes.
''' </summary>
Public Class PersonChildForm
    Inherits StandardForm
    Friend WithEvents People As New PersonBO
    Friend ReadOnly NameBox As New Textbox With {.BindingField = "p_name"}
    ''' <summary>
    ''' This is Shared because ChildFormDialog creates the child from its type name, so the test
    ''' counts through the type. The test resets it before each dialog.
    ''' </summary>
    Public Shared RulesChecked As Integer

    Public Sub New()
        PrimaryBusinessObject = People
        Controls.Add(NameBox)
        NameBox.BusinessObject = People
        ' This ties the business object to this form, so it follows the form's events.
        People.ParentContainer = Me
    End Sub

    Private Sub People_CheckRulesOnCurrentRow(ByVal e As CheckRulesEventArgs) Handles People.CheckRulesOnCurrentRow
        ' This counts each rules check raised on the child's People. Once the child has closed,
        ' the count must not grow.
        RulesChecked += 1
    End Sub

    Private Sub PersonChildForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' The sequence is: edit, type through the bound box (which writes p_name), check the
        ' rules, then close. Closing lets ShowDialog in the test return.
        Edit()
        NameBox.Text = "Edited in child"
        People.CheckRulesOnRow()
        Close()
    End Sub
End Class

''' <summary>A user control that hosts a people business object, filled when its form loads.</summary>
Public Class PersonPanel
    Inherits UserControl
    Friend ReadOnly People As New PersonBO
    Friend ReadOnly NameBox As New Textbox With {.BindingField = "p_name"}

    Public Sub New()
        People.ParentContainer = Me
        Controls.Add(NameBox)
        NameBox.BusinessObject = People
        ' When the parent form loads, the object's contents are replaced by Filled's two rows.
        ' Before that, the panel's object is empty.
        AddHandler People.ParentFormLoading, Sub() People.CopyDataFrom(PersonBO.Filled(), BusinessCloneDataType.ClearAndFillFromCompleteTable)
    End Sub
End Class

Public Class BusinessLayerTests

    <Fact>
    Public Sub BoundControlsShowTheCurrentRowWriteEditsAndFollowTheEditingState()
        Dim Bo As New PersonBO
        Dim Form As New BaseForm With {.PrimaryBusinessObject = Bo}
        Dim Loads As Integer = 0
        ' This handler must run exactly once when the form loads. The count is checked against 1.
        AddHandler Bo.ParentFormLoading, Sub()
                                             Loads += 1
                                             Bo.CopyDataFrom(PersonBO.Filled(), BusinessCloneDataType.ClearAndFillFromCompleteTable)
                                         End Sub
        ' The handler is attached before ParentContainer is set, so it is in place when the form
        ' loads.
        Bo.ParentContainer = Form
        Dim Name As New Textbox With {.BindingField = "p_name"}
        Dim Masked As New MaskedTextbox With {.BindingField = "p_name"}
        Dim Active As New CheckBox With {.BindingField = "p_active"}
        Dim Level As New NumericUpDown With {.BindingField = "p_level"}
        ' The group's Value follows the buttons' order. The first button gives 1 and the second
        ' gives 2, so level 2 checks "Two".
        Dim Group As New RadioButtonGroup With {.BindingField = "p_level"}
        Group.Controls.Add(New RadioButton With {.Text = "One"})
        Group.Controls.Add(New RadioButton With {.Text = "Two", .Top = 24})
        Dim Caption As New Label With {.BindingField = "p_name"}
        Dim Link As New LinkLabel With {.BindingField = "p_name"}
        Dim Box As New GroupBox With {.BindingField = "p_name"}
#Disable Warning BC40000 ' The IP control is obsolete, and still one of the bound controls.
        Dim Ip As New IPControl With {.BindingField = "p_ip"}
#Enable Warning BC40000
        Dim Photo As New PictureBox With {.BindingField = "p_photo"}
        Dim Colorized As New ColorizedTextBox With {.BindingField = "p_name"}
        Dim Bound As Control() = {Name, Masked, Active, Level, Group, Caption, Link, Box, Ip, Photo, Colorized}
        ' Bound on a page that is shown only after the form loads.
        Dim Pages As New PanelManager With {.Dock = DockStyle.Fill}
        Dim Page As New PanelManagerPage With {.AutoScroll = True}
        Pages.PageCollection.Add(New PanelManagerPage)
        Pages.PageCollection.Add(Page)
        Form.Controls.Add(Pages)
        For Each Ctl As Control In Bound
            ' Each control is placed 30 pixels below the previous one, based on the page's control
            ' count.
            Ctl.Top = Page.Controls.Count * 30
            ' The IP control is bound on the form itself, while the business object has no row.
            If Ctl Is Ip Then Form.Controls.Add(Ctl) Else Page.Controls.Add(Ctl)
            ' Every control in the array implements IBusinessBindable, so one cast binds them all.
            DirectCast(Ctl, IBusinessBindable).BusinessObject = Bo
        Next
        UiFoundationTests.WithShownForm(Form,
            Sub()
                Pages.SetActivePage(Page)
                Assert.Equal({"Ann", "Ann", "Ann", "Ann", "10.0.0.1"}, {Name.Text, Masked.Text, Caption.Text, Box.Text, Ip.IPText})
                Assert.True(Active.Checked)
                Assert.Equal(2D, Level.Value)
                Assert.Equal(2, Group.Value)
                Assert.Equal(4, Photo.Image.Width)
                Assert.False(Bo.IsDirty)
                Assert.Equal(1, Loads)
                ' While the object is not editing, the editable controls are disabled.
                Assert.False(Name.Enabled OrElse Active.Enabled OrElse Level.Enabled OrElse Group.Enabled OrElse Ip.Enabled OrElse Photo.Enabled)
                Bo.Edit()
                ' The page is refreshed after Edit, before the controls' enabled state is checked.
                Page.Refresh()
                Assert.True(Name.Enabled AndAlso Masked.Enabled AndAlso Active.Enabled AndAlso Level.Enabled AndAlso Group.Enabled AndAlso Ip.Enabled AndAlso Photo.Enabled)
                Name.Text = "Anna"
                ' Typing in Name writes p_name, and the Label and LinkLabel bound to the same
                ' field show the new value.
                Assert.Equal({"Anna", "Anna", "Anna"}, {Bo("p_name"), Caption.Text, Link.Text})
                Active.Checked = False
                Assert.Equal(False, Bo("p_active"))
                DirectCast(Group.Controls(0), RadioButton).Checked = True
                Assert.Equal(1, Bo("p_level"))
                Level.Value = 5
                ' NumericUpDown writes an Integer, so the field equals 5 and not 5D.
                Assert.Equal(5, Bo("p_level"))
                Ip.IPText = "192.168.1.9"
                Assert.Equal("192.168.1.9", Bo("p_ip"))
                ' A second change also reaches the field, not only the first one.
                Ip.IPText = "192.168.1.10"
                Assert.Equal("192.168.1.10", Bo("p_ip"))
                ' Delete with the caret after the last digit of the fourth octet changes nothing.
                For Each Key As Keys In Enumerable.Repeat(Keys.Right, 12).Append(Keys.Delete)
                    ' &H100 is the Windows key-down message. Twelve Right keys move the caret to
                    ' the end of the text, then Delete is sent.
                    Ip.PreProcessMessage(Message.Create(Ip.Handle, &H100, New IntPtr(Key), IntPtr.Zero))
                Next
                Assert.Equal("192.168.1.10", Ip.IPText)
                ' Moving to Bob must show Bob's values in every bound control, including his
                ' 8-pixel photo.
                Assert.True(Bo.MoveNext())
                Assert.Equal({"Bob", "Bob", "Bob", "Bob", "10.0.0.2"}, {Name.Text, Masked.Text, Caption.Text, Box.Text, Ip.IPText})
                Assert.False(Active.Checked)
                Assert.Equal(1, Group.Value)
                Assert.Equal(8, Photo.Image.Width)
                ' Undoing all rows ends editing, so the controls are disabled again.
                Bo.Undo(BusinessUndoType.AllRows)
                Assert.False(Name.Enabled)
                Assert.True(Bo.MovePrevious())
                Assert.Equal("Ann", Name.Text)
                ' Undo restored Ann's name and active flag, which had been changed to "Anna" and
                ' False.
                Assert.True(Active.Checked)
            End Sub)
    End Sub

    <Fact>
    Public Sub ABoundControlGivenASecondBusinessObjectShowsThatObjectsValue()
        Dim Second As PersonBO = PersonBO.Filled()
        ' Second is on Bob, while a freshly filled object is on Ann.
        Second.MoveLast()
        Dim Name As New Textbox With {.BindingField = "p_name"}
        Dim Caption As New Label With {.BindingField = "p_name"}
        Dim Form As New BaseForm
        Form.Controls.AddRange({Name, Caption})
        UiFoundationTests.WithShownForm(Form,
            Sub()
                For Each Ctl As IBusinessBindable In {Name, Caption}
                    Ctl.BusinessObject = PersonBO.Filled()
                    ' The control first gets another object on Ann and is then switched. It must
                    ' show Second's value and not the first object's.
                    Ctl.BusinessObject = Second
                Next
                Assert.Equal({"Bob", "Bob"}, {Name.Text, Caption.Text})
            End Sub)
    End Sub

    <Fact>
    Public Sub AnEditInARichTextboxReachesTheFieldAndIsNotPushedBackIntoIt()
        Dim Bo As PersonBO = PersonBO.Filled()
        ' The field holds RTF markup. AcceptChanges keeps the object clean before the form is
        ' shown.
        Bo.CurrentDataTable.Rows(0)("p_ip") = "{\rtf1\ansi First\par}"
        Bo.CurrentDataTable.AcceptChanges()
        Dim Form As New BaseForm With {.PrimaryBusinessObject = Bo}
        Dim Rich As New RichTextbox With {.BindingField = "p_ip"}
        Form.Controls.Add(Rich)
        Rich.BusinessObject = Bo
        UiFoundationTests.WithShownForm(Form,
            Sub()
                Assert.False(Bo.IsDirty)
                Bo.Edit()
                Dim Before As String = Rich.Text
                ' This places the caret at the end of the text, so both inserts append.
                Rich.Select(Rich.TextLength, 0)
                Rich.SelectedText = "A"
                ' The two inserts are separate. The second must follow the first without the
                ' field's value being written back over the box's text.
                Rich.SelectedText = "B"
                Assert.Equal(Before & "AB", Rich.Text)
                ' The field holds RTF, so the check only requires that it contains the typed text.
                Assert.Contains("AB", CStr(Bo("p_ip")))
            End Sub)
    End Sub

    <Fact>
    Public Sub ChildFormDialogLetsTheChildFormEditTheParentsBusinessObject()
        Dim Parent As New PersonParentForm
        Dim Dialog As New ChildFormDialog With {.ChildForm = GetType(PersonChildForm).FullName, .ParentForm = Parent}
        ' The translation maps the parent's People to the child's People, given as "form
        ' type.field" names, so the child edits the parent's object.
        Dialog.BusinessObjectTranslations.Add(New BusinessObjectTranslationItem With {.SourceBusinessObject = "PersonParentForm.People", .DestinationBusinessObject = "PersonChildForm.People"})
        PersonChildForm.RulesChecked = 0
        UiFoundationTests.WithShownForm(Parent,
            Sub()
                ' This returns once the child form, shown modally, has closed itself.
                Dialog.ShowDialog()
                Assert.Equal("Edited in child", Parent.People("p_name"))
                ' The parent's own bound box shows the child's edit, because both forms share one
                ' object.
                Assert.Equal("Edited in child", Parent.NameBox.Text)
                Assert.Equal(1, PersonChildForm.RulesChecked)
                ' Closed: the child's handlers and controls are gone from the parent's object.
                Parent.People.CheckRulesOnRow()
                Assert.Equal(1, PersonChildForm.RulesChecked)
            End Sub)
    End Sub

    <Fact>
    Public Sub AUserControlsBusinessObjectAndBoundControlsInitializeWhenTheFormLoads()
        Dim Form As New BaseForm
        Dim Panel As New PersonPanel
        ' The panel's ParentContainer links it to the form, so the form's load reaches the panel's
        ' business object.
        Panel.ParentContainer = Form
        Form.Controls.Add(Panel)
        UiFoundationTests.WithShownForm(Form,
            Sub()
                Assert.Equal("Ann", Panel.NameBox.Text)
                ' The form reaches the user control's business object.
                Assert.Contains(Panel.People, Form.BusinessObjects)
                Panel.People.Edit()
                Panel.NameBox.Text = "Changed"
                ' The form's Undo also reverts the user control's business object.
                Form.Undo()
                Assert.Equal("Ann", Panel.NameBox.Text)
                Assert.False(Panel.NameBox.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub BrokenRequiredFieldsAreReportedAndKeepTheRowCurrent()
        Dim Form As New PersonParentForm
        Dim Bo As PersonBO = Form.People
        Dim Shown As New List(Of String)
        Dim Answer As EventHandler = Sub(sender, e)
                                         ' Each message's text is recorded and answered with OK,
                                         ' so no message window waits for input.
                                         Shown.Add(DirectCast(sender, MessageForm).Message.Text)
                                         DirectCast(sender, MessageForm).Choose(MessageFunctionType.OK)
                                     End Sub
        AddHandler MessageForm.MessageShown, Answer
        Try
            UiFoundationTests.WithShownForm(Form,
                Sub()
                    Form.Edit()
                    ' A name made only of a space counts as missing, as the broken rule on p_name
                    ' shows.
                    Form.NameBox.Text = " "
                    ' With True, the failed check also shows a message, which is the single entry
                    ' recorded.
                    Assert.False(Bo.CheckRulesOnRow(True))
                    Assert.Equal("p_name", Bo.BrokenRules.Single().FieldName)
                    Assert.Equal("This field is required.", Form.GetBrokenRuleText(Form.NameBox))
                    Assert.Equal({"The record could not be saved because it breaks 1 rule(s)."}, Shown.ToArray())
                    ' The changed row that breaks a rule may not be left.
                    Assert.False(Bo.MoveNext())
                    Assert.Equal(0, Bo.CurrentRowIndex)
                    Assert.Equal(2, Shown.Count)
                    Form.NameBox.Text = "Ann B"
                    Assert.True(Bo.CheckRulesOnRow(True))
                    Assert.Equal("", Form.GetBrokenRuleText(Form.NameBox))
                    ' Once the rule holds, moving to the next row succeeds.
                    Assert.True(Bo.MoveNext())
                End Sub)
        Finally
            RemoveHandler MessageForm.MessageShown, Answer
        End Try
    End Sub

    <Fact>
    Public Sub NavigationAddUndoAndDeleteKeepAValidCurrentRow()
        Dim Form As New PersonParentForm
        Dim Bo As PersonBO = Form.People
        ' The first message is answered No and the second Yes. A third message would make Dequeue
        ' throw.
        Dim Answers As New Queue(Of MessageFunctionType)({MessageFunctionType.No, MessageFunctionType.Yes})
        Dim Answer As EventHandler = Sub(sender, e) DirectCast(sender, MessageForm).Choose(Answers.Dequeue())
        AddHandler MessageForm.MessageShown, Answer
        Try
            UiFoundationTests.WithShownForm(Form,
                Sub()
                    Assert.False(Bo.MovePrevious())
                    Assert.True(Bo.MoveLast())
                    ' At the last row MoveNext returns False, just as MovePrevious does at the
                    ' first.
                    Assert.False(Bo.MoveNext())
                    Assert.Equal("Bob", Form.NameBox.Text)
                    Form.Add()
                    Assert.Equal(BusinessEditingState.Add, Bo.EditingState)
                    ' The new row gets the key -1, and the bound box shows an empty name.
                    Assert.Equal({3, -1}, {Bo.Count, CInt(Bo("p_pk"))})
                    Assert.Equal("", Form.NameBox.Text)
                    ' Undoing the add removes the new row and ends editing, and nothing is dirty.
                    Form.Undo()
                    Assert.Equal(2, Bo.Count)
                    Assert.Equal(BusinessEditingState.None, Bo.EditingState)
                    Assert.False(Bo.IsDirty)
                    ' With the filter, Bob is the only visible row and the bound box follows it.
                    Bo.Filter = "p_name = 'Bob'"
                    Assert.Equal("Bob", Form.NameBox.Text)
                    Bo.Filter = ""
                    ' The first confirmation is answered No, so Delete returns False and both rows
                    ' remain.
                    Assert.False(Form.Delete())
                    Assert.Equal(2, Bo.Count)
                    Assert.True(Form.Delete())
                    ' The second is answered Yes. One row, Ann, is left, at index 0.
                    Assert.Equal({1, 0}, {Bo.Count, Bo.CurrentRowIndex})
                    Assert.Equal("Ann", Form.NameBox.Text)
                    ' Undo brings back the deleted row.
                    Form.Undo()
                    Assert.Equal(2, Bo.Count)
                End Sub)
        Finally
            RemoveHandler MessageForm.MessageShown, Answer
        End Try
    End Sub

End Class
