Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The maintenance tool strip on a StandardForm over browse_people (see BrowseDialogTests).
''' </summary>
Public Class MaintenanceToolStripTests

    Shared Sub New()
        ' Creates the browse_people table that every test here writes to.
        BrowseDialogTests.CreatePeopleTable()
    End Sub

    Private Shared Sub Click(ByVal strip As ToolStrip, ByVal name As String)
        strip.Items(name).PerformClick()
        ' Lets queued window messages run, so the strip's button states are updated before the
        ' test checks them.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>The names of the strip's enabled buttons, in order.</summary>
    Private Shared Function Enabled(ByVal strip As ToolStrip) As String
        ' Only buttons that are both available and enabled are listed, in strip order, with the
        ' three-letter "cmd" prefix removed, so cmdNew becomes New.
        Return String.Join(",", strip.Items.OfType(Of ToolStripButton)().Where(Function(b) b.Available AndAlso b.Enabled).Select(Function(b) b.Name.Substring(3)))
    End Function

    ''' <summary>
    ''' The form's primary object is filled only with this test's city, and the strip is returned
    ''' through the ByRef argument.
    ''' </summary>
    Private Shared Function NewForm(ByVal city As String, ByRef strip As MaintenanceFormToolStrip) As StandardForm
        Dim Bo As New BrowseDialogTests.PersonBO
        Bo.FillByCity(city)
        Dim Form As New StandardForm With {.PrimaryBusinessObject = Bo}
        strip = New MaintenanceFormToolStrip With {.ParentContainer = Form, .Dock = DockStyle.Top}
        Form.Controls.Add(strip)
        Return Form
    End Function

    <Fact>
    Public Sub NewAndSaveWriteARecordAndTheButtonsFollowTheEditingState()
        ' No rows have this city yet, so the strip starts on an empty set where only New is
        ' enabled.
        Dim City As String = "c" & Guid.NewGuid().ToString("N")
        Dim Strip As MaintenanceFormToolStrip = Nothing
        Dim Form As StandardForm = NewForm(City, Strip)
        Dim Bo As BrowseDialogTests.PersonBO = DirectCast(Form.PrimaryBusinessObject, BrowseDialogTests.PersonBO)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                   Assert.Equal("New", Enabled(Strip))
                                                   Click(Strip, "cmdNew")
                                                   ' In add mode only Save and Undo are enabled, until
                                                   ' the new record is saved.
                                                   Assert.Equal("Save,Undo", Enabled(Strip))
                                                   Bo("person_name") = "Zoe"
                                                   Bo("person_city") = City
                                                   Bo("person_age") = 20
                                                   Click(Strip, "cmdSave")
                                                   Assert.Equal("New,Edit,Delete", Enabled(Strip))
                                               End Sub)
        ' Checked on the server after the form has closed, to show that Save wrote the new record.
        Assert.Equal(20, CInt(DataAccessTests.Execute("SELECT person_age FROM browse_people WHERE person_city = @c AND person_name = 'Zoe'", New Microsoft.Data.SqlClient.SqlParameter("@c", City))))
    End Sub

    <Fact>
    Public Sub NavigationAndEditButtonsFollowThePositionAndTheChangesAndDeleteRemovesTheRecord()
        Dim City As String = "c" & Guid.NewGuid().ToString("N")
        For Each Name As String In {"First", "Second"}
            DataAccessTests.Execute("INSERT INTO browse_people (person_name, person_city, person_age) VALUES (@n, @c, 1)", New Microsoft.Data.SqlClient.SqlParameter("@n", Name), New Microsoft.Data.SqlClient.SqlParameter("@c", City))
        Next
        Dim Strip As MaintenanceFormToolStrip = Nothing
        Dim Form As StandardForm = NewForm(City, Strip)
        ' With this on, the strip follows IsDirty: Edit alone enables nothing, and the first
        ' change enables Save and Undo.
        Strip.AutoManageIsDirtyChangedEvent = True
        Dim Bo As BrowseDialogTests.PersonBO = DirectCast(Form.PrimaryBusinessObject, BrowseDialogTests.PersonBO)
        ' Another business object of the form, over the same rows: Delete leaves it alone.
        Dim Other As New BrowseDialogTests.PersonBO With {.ParentContainer = Form}
        Other.FillByCity(City)
        UiFoundationTests.WithShownForm(Form, Sub()
                                                   ' Two rows are loaded and the first is current, so
                                                   ' First and Prior are off while Next and Last are
                                                   ' on.
                                                   Assert.Equal("New,Edit,Delete,Next,Last", Enabled(Strip))
                                                   Click(Strip, "cmdNext")
                                                   Assert.Equal("Second", Bo("person_name"))
                                                   Assert.Equal("New,Edit,Delete,First,Prior", Enabled(Strip))
                                                   Click(Strip, "cmdEdit")
                                                   Assert.Equal("", Enabled(Strip))
                                                   Bo("person_age") = 5
                                                   Assert.Equal("Save,Undo", Enabled(Strip))
                                                   Click(Strip, "cmdUndo")
                                                   ' Undo restores the age of 1 that was inserted.
                                                   Assert.Equal(1, Bo("person_age"))
                                                   Assert.Equal("New,Edit,Delete,First,Prior", Enabled(Strip))
                                                   Dim Asked As Integer = 0
                                                   Dim Answer As EventHandler = Sub(sender, e)
                                                                                    Asked += 1
                                                                                    DirectCast(sender, VelmeNex.StrataFrame.Messaging.MessageForm).Choose(VelmeNex.StrataFrame.Messaging.MessageFunctionType.Yes)
                                                                                End Sub
                                                   AddHandler VelmeNex.StrataFrame.Messaging.MessageForm.MessageShown, Answer
                                                   Try
                                                       Click(Strip, "cmdDelete")
                                                   Finally
                                                       RemoveHandler VelmeNex.StrataFrame.Messaging.MessageForm.MessageShown, Answer
                                                   End Try
                                                   ' Delete asks one question, which is answered Yes,
                                                   ' and then moves to the remaining record, First.
                                                   Assert.Equal(1, Asked)
                                                   Assert.Equal("First", Bo("person_name"))
                                               End Sub)
        ' Only one of the two rows for this city is left on the server.
        Assert.Equal(1L, CLng(DataAccessTests.Execute("SELECT COUNT(*) FROM browse_people WHERE person_city = @c", New Microsoft.Data.SqlClient.SqlParameter("@c", City))))
    End Sub

End Class
