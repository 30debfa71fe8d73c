Imports System.Reflection
Imports System.Text.RegularExpressions
Imports VelmeNex.StrataFrame.Messaging
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The stand-alone controls: wizard, progress indicator, date box, calendars, rich text and
''' syntax editing, tab order, checked tree and popup. Keys and clicks reach the controls through
''' the protected handlers that Windows Forms calls for them (Xvfb has no window manager, so real
''' key events do not reach an inactive form).
''' </summary>
Public Class StandAloneControlTests

#Region " Input helpers "

    ''' <summary>Calls a protected input handler of the control, as Windows Forms does.</summary>
    Private Shared Function Send(ByVal target As Control, ByVal method As String, ByVal ParamArray args() As Object) As Object
        ' GetMethod with the NonPublic flag also finds protected handlers inherited from Windows
        ' Forms base types. The result is the handler's return value, for example ProcessCmdKey's
        ' Boolean, or Nothing for a Sub.
        Return target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    ''' <summary>Types the characters: command keys first (ProcessCmdKey), then the key press.</summary>
    Private Shared Sub Type(ByVal target As Control, ByVal text As String)
        For Each Character As Char In text
            ' The key code is the upper-case character code, so 't' becomes Keys.T and '0' becomes
            ' Keys.D0. If ProcessCmdKey reports the key handled, no key press follows.
            If Not CBool(Send(target, "ProcessCmdKey", New Message(), CType(Asc(Char.ToUpper(Character)), Keys))) Then
                Send(target, "OnKeyPress", New KeyPressEventArgs(Character))
            End If
        Next
    End Sub

    Private Shared Sub Press(ByVal target As Control, ByVal key As Keys)
        ' Sends only the command-key step, as used for F6, End, Enter and Ctrl+B.
        Send(target, "ProcessCmdKey", New Message(), key)
    End Sub

    Private Shared Sub KeyDown(ByVal target As Control, ByVal key As Keys)
        ' The tab-order tests use this path, since their keys arrive as KeyDown.
        Send(target, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    ''' <summary>Moves onto the point, presses and releases the left button there.</summary>
    Private Shared Sub Click(ByVal target As Control, ByVal point As Point)
        ' The mouse is moved to the point first, so controls that track the pointer see it there
        ' before the button press.
        Send(target, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, point.X, point.Y, 0))
        Send(target, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0))
        Send(target, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0))
    End Sub

    ''' <summary>Clicks the day cell of the date (in the month shown) on the calendar.</summary>
    Private Shared Sub ClickDay(ByVal calendar As CalendarControl, ByVal day As Date)
        ' Reads the calendar's private list of day cells. The cell must belong to the current
        ' month, so that a date also drawn in a neighbouring month's overflow is not picked; the
        ' click goes to the cell's centre, for example X = 40 + 20 / 2 = 50.
        Dim Buttons As IEnumerable = CType(GetType(CalendarControl).GetField("_DateButtons", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(calendar), IEnumerable)
        Dim Cell As CalendarControl.DateButtonItem = Buttons.Cast(Of CalendarControl.DateButtonItem)().First(Function(Item) Item.ButtonType = CalendarControl.DateButtonType.CurrentMonth AndAlso Item.ButtonDate = day)
        Click(calendar, New Point(CInt(Cell.Bounds.Left + Cell.Bounds.Width / 2), CInt(Cell.Bounds.Top + Cell.Bounds.Height / 2)))
    End Sub

    ''' <summary>
    ''' Searches depth first, in Controls order, collecting nested children as well; the root itself
    ''' is never included.
    ''' </summary>
    Private Shared Function FindAll(Of T As Control)(ByVal root As Control) As List(Of T)
        Dim Found As New List(Of T)
        For Each Child As Control In root.Controls
            If TypeOf Child Is T Then Found.Add(CType(Child, T))
            Found.AddRange(FindAll(Of T)(Child))
        Next
        Return Found
    End Function

    Private Shared Function NewForm(ByVal ParamArray controls() As Control) As Form
        ' A fixed client size and a position at 0,0 keep the pixel positions the tests compute the
        ' same from run to run.
        Dim Form As New Form With {.ClientSize = New Size(640, 480), .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
        Form.Controls.AddRange(controls)
        Return Form
    End Function

#End Region

#Region " Wizard, progress indicator "

    Private Shared Function NewWizard(ByVal progress As ProgressIndicator, ByVal ParamArray titles() As String) As WizardControl
        Dim Wizard As New WizardControl With {.Dock = DockStyle.Fill, .ProgressIndicatorInstance = progress}
        For Each Title As String In titles
            Wizard.PageCollection.Add(New WizardPage With {.Name = Title, .HeaderTitle = Title})
            ' A progress item is added for each page with the same key, but only when a progress
            ' indicator is given.
            progress?.ItemCollection.Add(New ProgressIndicatorItem With {.Key = Title, .Title = Title})
        Next
        Return Wizard
    End Function

    <Fact>
    Public Sub WizardStepsWithNextAndBackMovingItsProgressIndicatorAndFinishes()
        Dim Progress As New ProgressIndicator
        Dim Wizard As WizardControl = NewWizard(Progress, "Choose", "Confirm")
        Dim Finished As Integer = 0
        AddHandler Wizard.FinishClicked, Sub() Finished += 1
        Dim Nav As WizardNavigation = Wizard.Navigation
        Dim Header As GradientFormHeader = FindAll(Of GradientFormHeader)(Wizard).Single()
        UiFoundationTests.WithShownForm(NewForm(Wizard),
            Sub()
                Assert.Equal("Choose", Wizard.CurrentPage.Name)
                Assert.Equal("Choose", Header.Title)
                ' The progress indicator is moved onto whichever page is current.
                Assert.Same(Wizard.CurrentPage, Progress.Parent)
                Assert.Equal(ProgressIndicatorItemStatus.Active, Progress.ItemCollection(0).Status)
                Assert.True(Nav.cmdNext.Visible AndAlso Nav.cmdNext.Enabled)
                Assert.False(Nav.cmdBack.Enabled)
                Assert.False(Nav.cmdFinish.Visible)

                Nav.cmdNext.PerformClick()
                Assert.Equal("Confirm", Wizard.CurrentPage.Name)
                Assert.Equal("Confirm", Header.Title)
                Assert.Same(Wizard.CurrentPage, Progress.Parent)
                ' Moving on marks the page left as Completed and the new one as Active; Back turns
                ' them into Active and Waiting again.
                Assert.Equal(ProgressIndicatorItemStatus.Completed, Progress.ItemCollection(0).Status)
                Assert.Equal(ProgressIndicatorItemStatus.Active, Progress.ItemCollection(1).Status)
                Assert.True(Nav.cmdFinish.Visible)
                Assert.False(Nav.cmdNext.Visible)
                Assert.True(Nav.cmdBack.Enabled)

                Nav.cmdBack.PerformClick()
                Assert.Equal("Choose", Wizard.CurrentPage.Name)
                Assert.Equal(ProgressIndicatorItemStatus.Active, Progress.ItemCollection(0).Status)
                Assert.Equal(ProgressIndicatorItemStatus.Waiting, Progress.ItemCollection(1).Status)

                Nav.cmdNext.PerformClick()
                Nav.cmdFinish.PerformClick()
                Assert.Equal(1, Finished)
            End Sub)
    End Sub

    <Fact>
    Public Sub APageVetoesOrRedirectsTheNextStep()
        Dim Wizard As WizardControl = NewWizard(Nothing, "One", "Two", "Three")
        Dim Veto As Boolean = True
        Dim Raised As New List(Of String)
        AddHandler Wizard.PageCollection(0).NextClicked, Sub(e)
                                                            e.CancelNavigation = Veto
                                                            ' When the step is allowed, the handler sends it on
                                                            ' to page Three instead of Two.
                                                            If Not Veto Then e.NextPageToLoad = Wizard.PageCollection(2)
                                                        End Sub
        AddHandler Wizard.NextClicked, Sub(e) Raised.Add(e.NextPageToLoad.Name)
        UiFoundationTests.WithShownForm(NewForm(Wizard),
            Sub()
                Wizard.Navigation.cmdNext.PerformClick()
                Assert.Equal("One", Wizard.CurrentPage.Name)
                ' A vetoed step does not reach the wizard's own NextClicked.
                Assert.Empty(Raised)

                Veto = False
                Wizard.Navigation.cmdNext.PerformClick()
                Assert.Equal("Three", Wizard.CurrentPage.Name)
                Assert.Equal(New String() {"Three"}, Raised.ToArray())
                ' Back goes to the page before the current one, not to the page left.
                Wizard.Navigation.cmdBack.PerformClick()
                Assert.Equal("Two", Wizard.CurrentPage.Name)
            End Sub)
    End Sub

    Private Class DerivedWizard
        Inherits WizardControl
    End Class

    <Fact>
    Public Sub ADerivedWizardStepsAndAnActivatedPageCanMoveOn()
        Dim Wizard As New DerivedWizard With {.Dock = DockStyle.Fill}
        For Each Title As String In {"One", "Two", "Three"}
            Wizard.PageCollection.Add(New WizardPage With {.Name = Title})
        Next
        UiFoundationTests.WithShownForm(NewForm(Wizard),
            Sub()
                Wizard.Navigation.cmdNext.PerformClick()
                Assert.Equal("Two", Wizard.CurrentPage.Name)
                ' A PageActivated handler moving on leaves the index at the page shown.
                AddHandler Wizard.PageCollection(1).PageActivated, Sub() Wizard.CurrentPageIndex += 1
                ' Two is already shown, yet assigning its index again raises PageActivated. The
                ' handler then moves to index 2, and the wizard ends on page Three.
                Wizard.CurrentPageIndex = 1
                Assert.Equal(2, Wizard.CurrentPageIndex)
                Assert.True(Wizard.PageCollection(2).Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ProgressIndicatorStepsOverHeadersAndTracksItemStatus()
        Dim Progress As New ProgressIndicator
        Progress.ItemCollection.Add(New ProgressIndicatorItem With {.Key = "head", .Title = "Setup", .ItemType = ProgressIndicatorItemType.Header})
        Progress.ItemCollection.Add(New ProgressIndicatorItem With {.Key = "a", .Title = "A", .ItemType = ProgressIndicatorItemType.Item})
        Progress.ItemCollection.Add(New ProgressIndicatorItem With {.Key = "b", .Title = "B", .ItemType = ProgressIndicatorItemType.Item})

        ' The first step passes over the header item, which stays Waiting, and makes "a" current.
        Progress.PerformStep(True)
        Assert.Equal("a", Progress.CurrentItem.Key)
        Assert.Equal(ProgressIndicatorItemStatus.Waiting, Progress.ItemCollection(0).Status)
        Progress.PerformStep(True)
        Assert.Equal("b", Progress.CurrentItem.Key)
        ' The second step completes "a" and makes "b" current.
        Assert.Equal(ProgressIndicatorItemStatus.Completed, Progress.ItemCollection(1).Status)

        ' A failed last step leaves nothing in progress, so there is no current item.
        Progress.SetItemStatus("b", ProgressIndicatorItemStatus.Error)
        Assert.Equal(ProgressIndicatorItemStatus.Error, Progress.ItemCollection(2).Status)
        Assert.Null(Progress.CurrentItem)
        ' Keys are matched ignoring case.
        Progress.SetItemStatus("B", ProgressIndicatorItemStatus.Completed)
        Assert.Equal(ProgressIndicatorItemStatus.Completed, Progress.ItemCollection(2).Status)

        ' A reset sets every item back to Waiting, and the next step starts again from the first
        ' non-header item, "a".
        Progress.ResetProgress()
        Assert.All(Progress.ItemCollection.ToArray(), Sub(Item) Assert.Equal(ProgressIndicatorItemStatus.Waiting, Item.Status))
        Assert.Null(Progress.CurrentItem)
        Progress.PerformStep(True)
        Assert.Equal("a", Progress.CurrentItem.Key)
    End Sub

#End Region

#Region " Date box "

    <Fact>
    Public Sub DateBoxTakesTypedDatesShortcutKeysAndAPickFromItsCalendar()
        ' Typed digits are read as month, day and year, so "07042025" gives 4 July 2025.
        Dim Box As New DateBox With {.Location = New Point(10, 10), .UseGlobalizationDateSeparator = False}
        Dim Changes As Integer = 0
        AddHandler Box.ValueChanged, Sub() Changes += 1
        UiFoundationTests.WithShownForm(NewForm(Box, New System.Windows.Forms.TextBox With {.Location = New Point(10, 60)}),
            Sub()
                Box.Focus()
                Type(Box, "07042025")
                Assert.Equal(New Date(2025, 7, 4), Box.Value)
                Assert.True(Changes > 0)

                Dim Today As Date = Date.Today
                Type(Box, "t")
                Assert.Equal(Today, Box.Value)
                Type(Box, "r")
                ' The letter "r" gives the last day of the current year, and "m" the first day of
                ' the current month.
                Assert.Equal(New Date(Today.Year, 12, 31), Box.Value)
                Type(Box, "m")
                Assert.Equal(New Date(Today.Year, Today.Month, 1), Box.Value)
                Press(Box, Keys.F6)
                Assert.Equal(Box.EmptyValue, Box.Value)
                ' A day past the end of the month is clamped to its last day.
                Type(Box, "04312025")
                Assert.Equal(New Date(2025, 4, 30), Box.Value)
                Press(Box, Keys.F6)

                ' The drop-down button opens the calendar (on today, the box being empty).
                Dim DropDowns As Integer = 0
                AddHandler Box.DropDownClicked, Sub() DropDowns += 1
                ' The point 5 px from the right edge is on the drop-down button, which raises
                ' DropDownClicked and opens the calendar popup.
                Click(Box, New Point(Box.Width - 5, 5))
                Assert.Equal(1, DropDowns)
                Dim Calendar As CalendarControl = CType(GetType(DateBox).GetField("_CalendarControl", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Box), CalendarControl)
                Dim Drop As Popup = CType(GetType(DateBox).GetField("_Popup", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Box), Popup)
                Assert.True(Drop.Visible)
                Assert.Equal(Today, Calendar.CurrentDate)

                ' Picks the 1st of the month, or the 2nd when today is the 1st, so the picked day
                ' is never the calendar's current date.
                Dim Pick As New Date(Today.Year, Today.Month, If(Today.Day = 1, 2, 1))
                ClickDay(Calendar, Pick)
                ' Clicking a day sets the value and closes the popup.
                Assert.Equal(Pick, Box.Value)
                Assert.False(Drop.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub DateBoxExpandsAShortYearWhenItLosesFocus()
        Dim Box As New DateBox With {.Location = New Point(10, 10), .UseGlobalizationDateSeparator = False}
        Dim Other As New System.Windows.Forms.TextBox With {.Location = New Point(10, 60)}
        UiFoundationTests.WithShownForm(NewForm(Box, Other),
            Sub()
                Box.Focus()
                Press(Box, Keys.F6)
                ' 3 fills the month (03) and 4 the day (04) at once; the year is committed only
                ' when the box is left, 19 becoming 2019 and 25 becoming 1925.
                Type(Box, "3419")
                Assert.Equal(Box.EmptyValue, Box.Value)
                Other.Focus()
                ' Lets the focus change run the box's leave handling, which commits the short
                ' year.
                System.Windows.Forms.Application.DoEvents()
                Assert.Equal(New Date(2019, 3, 4), Box.Value)

                Box.Focus()
                System.Windows.Forms.Application.DoEvents()
                ' End puts the caret on the year, so only the year is retyped while month 3 and
                ' day 4 stay.
                Press(Box, Keys.End)
                Type(Box, "25")
                Other.Focus()
                System.Windows.Forms.Application.DoEvents()
                Assert.Equal(New Date(1925, 3, 4), Box.Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub VerifyDatesAsksBeforeAcceptingAFutureDate()
        ' The value is three days ahead, so validation asks first. A Cancel answer fails
        ' validation, and an OK answer lets it pass.
        Dim Box As New DateBox With {.VerifyDates = True, .Value = Date.Today.AddDays(3)}
        Dim Form As Form = NewForm(Box)
        Dim Answer As MessageFunctionType = MessageFunctionType.Cancel
        Dim Shown As New List(Of String)
        Dim Answerer As EventHandler = Sub(s, e)
                                           Dim Message As MessageForm = CType(s, MessageForm)
                                           Shown.Add(Message.Text)
                                           Message.Choose(Answer)
                                       End Sub
        AddHandler MessageForm.MessageShown, Answerer
        Try
            UiFoundationTests.WithShownForm(Form,
                Sub()
                    Assert.False(Form.ValidateChildren())
                    Answer = MessageFunctionType.OK
                    Assert.True(Form.ValidateChildren())
                    Assert.Equal(2, Shown.Count)
                    ' A date within the last 30 days is taken without a question.
                    Box.Value = Date.Today.AddDays(-10)
                    Assert.True(Form.ValidateChildren())
                    Assert.Equal(2, Shown.Count)
                End Sub)
        Finally
            RemoveHandler MessageForm.MessageShown, Answerer
        End Try
    End Sub

#End Region

#Region " Calendars "

    <Fact>
    Public Sub CalendarManagerLaysOutMonthsAndSharesTheClickedDate()
        Dim Panel As New Panel With {.Dock = DockStyle.Fill}
        ' Two columns with three months starting at January 2026, so January and February fill the
        ' first row and March starts the second.
        Dim Manager As New ExtendedCalendarManager With {.Columns = 2, .BeginDate = New Date(2026, 1, 15), .ParentControl = Panel}
        Manager.MonthsToDisplay = 3
        Dim Picked As New List(Of Date)
        AddHandler Manager.DateChanged, Sub(s, e) Picked.Add(e.CalendarDate)
        UiFoundationTests.WithShownForm(NewForm(Panel),
            Sub()
                Dim Calendars As List(Of CalendarControl) = FindAll(Of CalendarControl)(Panel)
                Assert.Equal(3, Calendars.Count)
                Assert.Equal(New Integer() {1, 2, 3}, Calendars.Select(Function(C) C.RenderDate.Month).ToArray())
                ' Two columns: the third month starts the second row.
                Assert.Equal(New Point(Manager.CalendarWidth, 0), Calendars(1).Location)
                Assert.Equal(New Point(0, Manager.CalendarHeight), Calendars(2).Location)

                ' A click on one calendar sets the shared date on all of them and raises the
                ' manager's DateChanged once.
                ClickDay(Calendars(1), New Date(2026, 2, 10))
                Assert.Equal(New Date(2026, 2, 10), Manager.CurrentDate)
                Assert.Equal(New Date() {New Date(2026, 2, 10)}, Picked.ToArray())
                Assert.All(Calendars, Sub(C) Assert.Equal(New Date(2026, 2, 10), C.CurrentDate))
                ' The managed calendars keep their months.
                Assert.Equal(3, Calendars(2).RenderDate.Month)
            End Sub)
    End Sub

    <Fact>
    Public Sub CalendarChangeCanBeCancelledAndArrowsTurnTheMonth()
        Dim Calendar As New CalendarControl With {.RenderDate = New Date(2026, 5, 1), .CurrentDate = New Date(2026, 5, 20)}
        Dim Changed As New List(Of Date)
        Dim ByClick As Integer = 0
        Dim Refuse As Boolean = True
        ' While Refuse is True, every date change is cancelled before it happens.
        AddHandler Calendar.DateChanging, Sub(s, e) e.Cancel = Refuse
        AddHandler Calendar.DateChanged, Sub(s, e) Changed.Add(e.CalendarDate)
        AddHandler Calendar.DateChangedByClick, Sub(s, e) ByClick += 1
        UiFoundationTests.WithShownForm(NewForm(Calendar),
            Sub()
                ClickDay(Calendar, New Date(2026, 5, 3))
                Assert.Equal(New Date(2026, 5, 20), Calendar.CurrentDate)
                Assert.Empty(Changed)

                Refuse = False
                ' The next-month arrow sits at the right of the title row.
                Click(Calendar, New Point(Calendar.Width - 12, 12))
                ' The arrow moves from May 20 to 1 June and turns the shown month to June.
                Assert.Equal(New Date(2026, 6, 1), Calendar.CurrentDate)
                Assert.Equal(6, Calendar.RenderDate.Month)
                Assert.Equal(New Date() {New Date(2026, 6, 1)}, Changed.ToArray())
                ' Only day cells count as picks (the refused one too), not the arrows.
                Assert.Equal(1, ByClick)
                ' With other-month days hidden, the previous arrow turns July back to June.
                Calendar.ShowDatesInOtherMonths = False
                Click(Calendar, New Point(Calendar.Width - 12, 12))
                ' The next arrow moves to July, and the arrow at the left of the title row then
                ' brings the date back to 1 June.
                Click(Calendar, New Point(8, 12))
                Assert.Equal(New Date(2026, 6, 1), Calendar.CurrentDate)
                ' Unsynced, an arrow turns the month shown and keeps the date.
                Calendar.SyncCurrentAndRenderDate = False
                Click(Calendar, New Point(Calendar.Width - 12, 12))
                ' The month shown moves from June to July, while CurrentDate stays on 1 June.
                Assert.Equal(7, Calendar.RenderDate.Month)
                Assert.Equal(New Date(2026, 6, 1), Calendar.CurrentDate)
            End Sub)
    End Sub

#End Region

#Region " Rich text, syntax editor "

    <Fact>
    Public Sub ToolStripBoldsTheSelectionAndTheSyntaxEditorColoursKeywordsBesideItsLineNumbers()
        Dim Strip As New RichTextToolStrip With {.Dock = DockStyle.Top}
        Dim Rich As New RichTextbox With {.Location = New Point(10, 40), .Size = New Size(300, 80), .FormattingToolStrip = Strip}
        Dim Editor As New SyntaxEditor With {.Location = New Point(60, 140), .Size = New Size(300, 120)}
        Editor.Keywords.Add(New ColorizedKeyWords With {.Regex = New Regex("\b(Dim|As)\b"), .ForeColor = Color.Blue})
        Dim Numbers As New SyntaxEditorLineNumbers With {.Width = 30}
        UiFoundationTests.WithShownForm(NewForm(Rich, Strip, Editor, Numbers),
            Sub()
                Rich.Text = "plain bold plain"
                Rich.Focus()
                ' Characters 6 to 9 are the word "bold"; only that selection is bolded, so the
                ' first word is not.
                Rich.Select(6, 4)
                ' The strip works on the rich text box that has focus.
                Assert.Same(Rich, Strip.ActiveRichTextControl)
                Strip.Items("cmdBold").PerformClick()
                Assert.True(Rich.SelectionFont.Bold)
                Rich.Select(0, 5)
                Assert.False(Rich.SelectionFont.Bold)

                Editor.Text = "Dim x As Integer" & vbLf & "x = 1"
                Editor.Select(0, 3)
                ' The regex matches "Dim" at 0 to 2, so that text is blue, while "x" at 4 is not a
                ' keyword.
                Assert.Equal(Color.Blue.ToArgb(), Editor.SelectionColor.ToArgb())
                Editor.Select(4, 1)
                Assert.NotEqual(Color.Blue.ToArgb(), Editor.SelectionColor.ToArgb())

                Numbers.Editor = Editor
                ' Attaching the editor puts the numbers directly to its left (60 - 30 = 30), with
                ' the same top and height, and keeps their width of 30.
                Assert.Equal(New Rectangle(30, 140, 30, 120), Numbers.Bounds)
            End Sub)
    End Sub

    <Fact>
    Public Sub FormattingShortcutTogglesAndEnterKeepsTheIndentOfTheLine()
        Dim Strip As New RichTextToolStrip With {.Dock = DockStyle.Top}
        Dim Rich As New RichTextbox With {.Location = New Point(10, 40), .Size = New Size(300, 80), .FormattingToolStrip = Strip, .Text = "word"}
        Dim Editor As New SyntaxEditor With {.Location = New Point(10, 140), .Size = New Size(300, 120)}
        UiFoundationTests.WithShownForm(NewForm(Rich, Strip, Editor),
            Sub()
                Rich.Focus()
                Rich.SelectAll()
                ' Ctrl+B is handled as a command key and toggles bold on the selection each time.
                Press(Rich, Keys.Control Or Keys.B)
                Assert.True(Rich.SelectionFont.Bold)
                Press(Rich, Keys.Control Or Keys.B)
                Assert.False(Rich.SelectionFont.Bold)

                Editor.Keywords.Add(New ColorizedKeyWords With {.Regex = New Regex("\bDim\b"), .ForeColor = Color.Blue})
                Editor.Text = vbTab & "  If x Then"
                Editor.Select(Editor.TextLength, 0)
                Press(Editor, Keys.Enter)
                ' Enter copies the line's leading whitespace, a tab and two spaces, onto the new
                ' line; the text uses vbLf line ends.
                Assert.Equal(vbTab & "  If x Then" & vbLf & vbTab & "  ", Editor.Text)
                ' An edit colours the line it is on.
                Editor.SelectedText = "Dim y"
                ' "Dim y" ends the text, so TextLength - 5 is where "Dim" starts.
                Editor.Select(Editor.TextLength - 5, 3)
                Assert.Equal(Color.Blue.ToArgb(), Editor.SelectionColor.ToArgb())
            End Sub)
    End Sub

    <Fact>
    Public Sub ColorizedTextBoxColoursTheKeywordsOfItsRawText()
#Disable Warning BC40000 ' The control is marked obsolete in favour of SyntaxEditor.
        Dim Box As New ColorizedTextBox With {.Size = New Size(300, 80)}
#Enable Warning BC40000
        Box.Keywords.Add(New ColorizedKeyWords With {.Regex = New Regex("\bSELECT\b"), .ForeColor = Color.Red})
        Dim Changed As Integer = 0
        AddHandler Box.PropertyChanged, Sub(s, e) Changed += 1
        UiFoundationTests.WithShownForm(NewForm(Box),
            Sub()
                ' Setting RawText both sets the text and applies the keyword colours.
                Box.RawText = "SELECT a FROM b"
                Box.Select(0, 6)
                Assert.Equal(Color.Red.ToArgb(), Box.SelectionColor.ToArgb())
                Box.Select(7, 1)
                Assert.NotEqual(Color.Red.ToArgb(), Box.SelectionColor.ToArgb())
                Assert.StartsWith("SELECT a FROM b", Box.RawText)
                Assert.True(Changed > 0)
            End Sub)
    End Sub

#End Region

#Region " Tab order "

    <Fact>
    Public Sub EnterAdvancesThroughTheTabOrderAndWrapsAtTheEnd()
        Dim Boxes As System.Windows.Forms.TextBox() = Enumerable.Range(0, 3).Select(Function(i) New System.Windows.Forms.TextBox With {.Location = New Point(10, 10 + i * 30)}).ToArray()
        Dim Controller As New TabOrderController With {.EnterAdvances = True}
        ' The orders 3, 1 and 2 give the sequence Boxes(1), Boxes(2), Boxes(0).
        Controller.SetTabOrder(Boxes(0), 3)
        Controller.SetTabOrder(Boxes(1), 1)
        Controller.SetTabOrder(Boxes(2), 2)
        Dim Stops As Integer = 0
        AddHandler Controller.TabOrderStopReached, Sub(s, e) Stops += 1
        UiFoundationTests.WithShownForm(NewForm(Boxes),
            Sub()
                Boxes(1).Focus()
                KeyDown(Boxes(1), Keys.Enter)
                Assert.True(Boxes(2).Focused)
                KeyDown(Boxes(2), Keys.Enter)
                ' Enter from Boxes(2) reaches Boxes(0), the last stop, without raising
                ' TabOrderStopReached.
                Assert.True(Boxes(0).Focused)
                Assert.Equal(0, Stops)
                KeyDown(Boxes(0), Keys.Enter)
                Assert.True(Boxes(1).Focused)
                ' Enter on the last stop wraps to the first and raises TabOrderStopReached once.
                Assert.Equal(1, Stops)
            End Sub)
    End Sub

    <Fact>
    Public Sub TabOrderSkipsDisabledControlsAndACancelledStartKeepsFocus()
        Dim Boxes As System.Windows.Forms.TextBox() = Enumerable.Range(0, 3).Select(Function(i) New System.Windows.Forms.TextBox With {.Location = New Point(10, 10 + i * 30)}).ToArray()
        Dim Controller As New TabOrderController
        For i As Integer = 0 To 2
            Controller.SetTabOrder(Boxes(i), i)
        Next
        AddHandler Controller.TabOrderStartReached, Sub(s, e) e.Cancel = True
        UiFoundationTests.WithShownForm(NewForm(Boxes),
            Sub()
                Boxes(1).Enabled = False
                Boxes(0).Focus()
                ' Enter does nothing unless EnterAdvances is on; Tab does.
                KeyDown(Boxes(0), Keys.Enter)
                Assert.True(Boxes(0).Focused)
                KeyDown(Boxes(0), Keys.Tab)
                ' Tab from Boxes(0) skips the disabled Boxes(1) and lands on Boxes(2); Shift+Tab
                ' skips it on the way back too.
                Assert.True(Boxes(2).Focused)
                KeyDown(Boxes(2), Keys.Shift Or Keys.Tab)
                Assert.True(Boxes(0).Focused)
                KeyDown(Boxes(0), Keys.Shift Or Keys.Tab)
                ' Shift+Tab at the first stop would wrap, but the cancelled TabOrderStartReached
                ' keeps focus where it is.
                Assert.True(Boxes(0).Focused)
                ' A negative tab order takes the control out of the sequence.
                Controller.SetTabOrder(Boxes(2), -1)
                Assert.Equal(-1, Controller.GetTabOrder(Boxes(2)))
            End Sub)
    End Sub

#End Region

#Region " Checked tree view "

    <Fact>
    Public Sub CheckingANodeCascadesDownAndMarksItsParentsPartlyChecked()
        Dim Tree As New CheckedTreeView With {.Location = New Point(10, 10), .Size = New Size(300, 300)}
        Dim Root As New TreeNode("Root")
        Dim Sales As TreeNode = Root.Nodes.Add("Sales")
        Sales.Nodes.Add("By region")
        Sales.Nodes.Add("By month")
        Dim Stock As TreeNode = Root.Nodes.Add("Stock")
        Root.ExpandAll()
        Tree.Nodes.Add(Root)
        ' Clears the whole tree before the handlers are attached, so the setup raises nothing the
        ' test counts.
        Tree.SetNodeState(Root, False)
        Dim Changed As New List(Of String)
        Dim Done As Integer = 0
        AddHandler Tree.NodeStateChanged, Sub(s, e) Changed.Add(e.Node.Text)
        AddHandler Tree.NodeStateChangingDone, Sub() Done += 1
        ' The point is 10 px left of the node's text bounds, at half its height, which is where
        ' the tests click the node's check box.
        Dim CheckBoxOf As Func(Of TreeNode, Point) = Function(Node) New Point(Node.Bounds.Left - 10, Node.Bounds.Top + Node.Bounds.Height \ 2)
        UiFoundationTests.WithShownForm(NewForm(Tree),
            Sub()
                Send(Tree, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, CheckBoxOf(Sales).X, CheckBoxOf(Sales).Y, 0))
                Assert.Equal(CheckState.Checked, Tree.GetNodeState(Sales.Nodes(1)))
                Assert.Equal(CheckState.Unchecked, Tree.GetNodeState(Stock))
                Assert.Equal(CheckState.Indeterminate, Tree.GetNodeState(Root))
                ' Checking Sales checks its two children and then makes Root partly checked, and
                ' the events come in that order. NodeStateChangingDone is raised once for the
                ' whole cascade.
                Assert.Equal(New String() {"Sales", "By region", "By month", "Root"}, Changed.ToArray())
                Assert.Equal(1, Done)

                ' A click on the text, not the box, changes nothing; a partly checked node becomes checked.
                Send(Tree, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, Root.Bounds.Left + 5, CheckBoxOf(Root).Y, 0))
                Assert.Equal(1, Done)
                Send(Tree, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, CheckBoxOf(Root).X, CheckBoxOf(Root).Y, 0))
                ' Clicking the box of the partly checked Root checks all five nodes: Root, Sales,
                ' its two children and Stock.
                Assert.Equal(5, Tree.GetListOfNodesAtState(CheckState.Checked).Length)

                Tree.SetNodeState(Sales.Nodes(0), False)
                ' Unchecking "By region" leaves Sales and Root partly checked, listed Root first.
                Assert.Equal(New String() {"Root", "Sales"}, Tree.GetListOfNodesAtState(CheckState.Indeterminate).Select(Function(Node) Node.Text).ToArray())
            End Sub)
    End Sub

#End Region

#Region " Popup "

    <Fact>
    Public Sub PopupDropsBelowItsOwnerAndStaysOnTheScreen()
        Dim Owner As New System.Windows.Forms.Button With {.Location = New Point(10, 10), .Size = New Size(80, 24)}
        Dim Content As New Panel With {.Size = New Size(200, 150)}
        Dim Drop As New Popup(Content)
        Dim Form As Form = NewForm(Owner)
        UiFoundationTests.WithShownForm(Form,
            Sub()
                Drop.Show(Owner)
                Assert.True(Drop.Visible)
                ' The popup opens at the owner's bottom-left corner in screen coordinates, at the
                ' size of its content.
                Assert.Equal(Owner.PointToScreen(New Point(0, Owner.Height)), Drop.Location)
                Assert.Equal(New Size(200, 150), Drop.Size)
                Drop.Close()

                ' At the bottom right corner of the screen it opens above the owner, moved left.
                Dim Area As Rectangle = Screen.FromControl(Owner).WorkingArea
                ' Moving the form to the bottom-right corner of the working area, and the owner to
                ' the form's bottom-right corner, leaves no room below or to the right of the
                ' owner.
                Form.Location = New Point(Area.Right - Form.Width, Area.Bottom - Form.Height)
                Owner.Location = New Point(Form.ClientSize.Width - Owner.Width, Form.ClientSize.Height - Owner.Height)
                Drop.Show(Owner)
                Assert.True(Area.Contains(Drop.Bounds))
                ' The popup opens above the owner, its top being the owner's top minus its 150 px
                ' height, and is shifted left so that it stays inside the working area.
                Assert.Equal(Owner.PointToScreen(Point.Empty).Y - 150, Drop.Top)
                Drop.Close()
            End Sub)
    End Sub

#End Region

End Class
