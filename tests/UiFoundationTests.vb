Imports VelmeNex.StrataFrame.Application
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

Public Class UiFoundationTests

    ''' <summary>
    ''' Registers one form type, with a one-item argument list, while the application initializes,
    ''' so that RunApplication has a form to start with; the test attaches this handler only around
    ''' that run.
    ''' </summary>
    Private Sub AddClosingForm(ByVal e As InitializingApplicationEventArgs)
        e.Forms.Add(GetType(ApplicationTests.ClosingForm), New ArrayList From {"x"})
    End Sub

    ''' <summary>Shows the form (so that it loads), lets it paint, and hands it to the check.</summary>
    Friend Shared Sub WithShownForm(ByVal form As Form, ByVal check As Action)
        Try
            form.Show()
            ' Show raises the form's Load, and DoEvents then pumps the queued messages, such as
            ' paint, so the check sees the controls in the state they reach once loaded.
            System.Windows.Forms.Application.DoEvents()
            check()
        Finally
            form.Close()
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RunApplicationRegistersMessageResourcesAndControlsTakeTheirTextByKey()
        ' InitializingApplication is a shared event, so the handler is removed in Finally;
        ' otherwise every later RunApplication in the same process would add the form again.
        AddHandler StrataFrameApplication.InitializingApplication, AddressOf AddClosingForm
        Try
            StrataFrameApplication.RunApplication()
        Finally
            RemoveHandler StrataFrameApplication.InitializingApplication, AddressOf AddClosingForm
        End Try
        ' The locale is set after the run, so the expected caption shows that the run itself
        ' registered the message resources; a key with no entry falls back to the given default.
        Localization.MessageLocaleID = 1033
        Assert.Equal("Localized caption", Localization.RetrieveTextValue("Tests_Caption", "default"))
        Assert.Equal("default", Localization.RetrieveTextValue("Tests_NoSuchKey", "default"))

        Dim Form As New BaseForm
        ' The header starts with the literal title "Title" and is expected to show the text stored
        ' under its key once the form it names as ParentContainer is shown.
        Dim Header As New GradientFormHeader With {.Title = "Title", .LocalizationKey = "Tests_Header", .ParentContainer = Form}
        Form.Controls.Add(Header)
        WithShownForm(Form, Sub() Assert.Equal("Localized header", Header.Title))
    End Sub

    <Fact>
    Public Sub ClickingALinkItemRaisesItsEventsAndSwitchesTheLinkedPage()
        Dim Pages As New PanelManager
        Dim First As New PanelManagerPage With {.Name = "First"}
        Dim Second As New PanelManagerPage With {.Name = "Second"}
        Pages.PageCollection.Add(First)
        Pages.PageCollection.Add(Second)
        Dim Menu As New ThemedLinkMenu With {.LinkedPanelManager = Pages}
        Menu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "a", .Title = "A", .PanelManagerPageName = "First"})
        ' The page name is written in lower case while the page is named "Second", yet Second is
        ' expected to become current, so the lookup is expected to ignore case.
        Menu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "b", .Title = "B", .PanelManagerPageName = "second"})
        Dim Changed As New List(Of String)
        AddHandler Menu.ActiveItemChanged, Sub(s, e) Changed.Add(e.Item.Key)
        Dim Form As New Form
        Form.Controls.Add(Pages)
        Form.Controls.Add(Menu)
        WithShownForm(Form, Sub()
                                ' Selecting by index is expected to raise ActiveItemChanged for
                                ' "a", which is why Changed later holds both keys in order.
                                Menu.SetActiveItem(0)
                                Assert.Same(First, Pages.CurrentPage)
                                ' SetActiveItem returns True here because the active item changes;
                                ' calling it again with the same item returns False.
                                Assert.True(Menu.SetActiveItem(Menu.ItemCollection(1)))
                                Assert.Same(Second, Pages.CurrentPage)
                                Assert.True(Second.Visible)
                                Assert.False(First.Visible)
                                Assert.Equal(New String() {"a", "b"}, Changed.ToArray())
                                ' The active item again changes nothing.
                                Assert.False(Menu.SetActiveItem(Menu.ItemCollection(1)))
                                ' Each move raises PageActivated once, with the page left behind.
                                Dim Left As New List(Of PanelManagerPage)
                                ' The handler is attached only now, so only the next two moves are
                                ' recorded: setting index 0 leaves Second, and MoveToNextPage then
                                ' leaves First, giving {Second, First}.
                                AddHandler Pages.PageActivated, Sub(e) Left.Add(e.PreviousPage)
                                Pages.CurrentPageIndex = 0
                                Pages.MoveToNextPage()
                                Assert.Equal(New PanelManagerPage() {Second, First}, Left.ToArray())
                            End Sub)
        ' The item collection is used on its own, with no menu, to check group and key lookups.
        Dim Grouped As New ThemedLinkMenuItemCollection
        Grouped.Add(New ThemedLinkMenuItem With {.Key = "c", .GroupKey = "g", .Enabled = False})
        ' "G" is expected to match the group key "g", and Contains("C") to find the key "c", so
        ' both lookups ignore case.
        Grouped.SetByGroupKey("G", ThemedLinkMenuItemGroupAction.Enable)
        Assert.True(Grouped(0).Enabled)
        Grouped.SetByGroupKey("g", ThemedLinkMenuItemGroupAction.Disable)
        Assert.False(Grouped(0).Enabled)
        Assert.True(Grouped.Contains("C"))
    End Sub

    <Fact>
    Public Sub ControlsOnAnUnopenedTabPageInitializeWhenTheFormLoads()
        ' Registering the embedded file here keeps this test from depending on another test having
        ' run RunApplication first.
        Localization.RegisterEmbeddedXmlFile(GetType(UiFoundationTests).Assembly, "Tests.Messages_1033.xml")
        Localization.MessageLocaleID = 1033
        Dim Form As New BaseForm
        Dim Tabs As New TabControl With {.ParentContainer = Form}
        Dim Opened As New TabPage With {.Text = "Opened", .ParentContainer = Form}
        Dim Unopened As New TabPage With {.Text = "Unopened", .LocalizationKey = "Tests_Caption", .ParentContainer = Form}
        Dim Header As New GradientFormHeader With {.Title = "Title", .LocalizationKey = "Tests_Header", .ParentContainer = Form}
        Unopened.Controls.Add(Header)
        Tabs.TabPages.Add(Opened)
        Tabs.TabPages.Add(Unopened)
        ' The tabs are loaded before the control joins the form; the second page is never selected
        ' (SelectedIndex stays 0), yet its text and the header inside it must still be localized
        ' when the form loads.
        Tabs.LoadTabsIntoControl()
        Form.Controls.Add(Tabs)
        WithShownForm(Form, Sub()
                                Assert.Equal(0, Tabs.SelectedIndex)
                                Assert.Equal("Localized caption", Unopened.Text)
                                Assert.Equal("Localized header", Header.Title)
                            End Sub)
    End Sub

    <Fact>
    Public Sub ThemedContainerCollapsesToItsTitleAndRestores()
        Dim Form As New BaseForm
        ' Jump is the chosen minimize behavior; the 300 by 200 bounds set next are the height the
        ' container must return to after ShowBody.
        Dim Container As New ThemedContainer With {.Title = "Box", .MinimizeBodyBehavior = MinimizeBodyBehaviorType.Jump, .ParentContainer = Form}
        Container.SetBounds(0, 0, 300, 200)
        ' Top = 60 places the label in the body area, so hiding the body is expected to hide it
        ' and restoring it to show it again.
        Dim Body As New Label With {.Text = "body", .Top = 60}
        Container.Controls.Add(Body)
        Form.Controls.Add(Container)
        Dim Events As New List(Of String)
        AddHandler Container.BodyHidden, Sub() Events.Add("hidden")
        AddHandler Container.BodyRestored, Sub() Events.Add("restored")
        WithShownForm(Form, Sub()
                                Container.HideBody()
                                Assert.False(Container.IsBodyVisible)
                                ' When collapsed, the container keeps only its title strip, so its
                                ' height equals TitleHeight.
                                Assert.Equal(Container.TitleHeight, Container.Height)
                                Container.ShowBody()
                                Assert.True(Container.IsBodyVisible)
                                Assert.Equal(200, Container.Height)
                                Assert.True(Body.Visible)
                                Assert.Equal(New String() {"hidden", "restored"}, Events.ToArray())
                            End Sub)
    End Sub

    <Fact>
    Public Sub AThemedContainersBusinessObjectAndBoundControlsInitializeWhenTheFormLoads()
        Dim Form As New BaseForm
        Dim Container As New ThemedContainer With {.ParentContainer = Form}
        ' The business object names the container, not the form, as its parent; the check expects
        ' it to reach the form's BusinessObjects list anyway and to receive ParentFormLoading.
        Dim People As New PersonBO With {.ParentContainer = Container}
        ' The data is copied in only as the parent form loads, so the bound textbox showing "Ann",
        ' the first row of Filled, proves the binding ran after that fill.
        AddHandler People.ParentFormLoading, Sub() People.CopyDataFrom(PersonBO.Filled(), Business.BusinessCloneDataType.ClearAndFillFromCompleteTable)
        ' A user control may be left without a container.
        Dim Plain As New UI.Windows.Forms.UserControl With {.ParentContainer = Nothing}
        Dim NameBox As New Textbox With {.BindingField = "p_name", .BusinessObject = People}
        Container.Controls.Add(NameBox)
        Form.Controls.Add(Container)
        WithShownForm(Form, Sub()
                                Assert.Contains(People, Form.BusinessObjects)
                                Assert.Equal("Ann", NameBox.Text)
                            End Sub)
    End Sub

    <Fact>
    Public Sub DetailWindowRowsTakeTheirValuesThroughDataBinding()
        Dim People As PersonBO = PersonBO.Filled()
        Dim Details As New ThemedDetailWindow
        Details.Items.Add(New DetailWindowItem("Name", "") With {.Name = "NameRow"})
        Details.Items.Add(New DetailWindowItem("Fixed", "unchanged") With {.Name = "FixedRow"})
        ' Bindings are keyed by the item's Name, so "NameRow" follows p_name of the current row
        ' while "FixedRow", which has no binding, keeps the value it was built with.
        Details.zDataBindings.Add("NameRow", People, "p_name")
        Dim Form As New Form
        Form.Controls.Add(Details)
        WithShownForm(Form, Sub()
                                Assert.Equal("Ann", Details.Items("NameRow").Value)
                                ' Moving to the next row is expected to update the bound item,
                                ' from "Ann" to "Bob".
                                People.MoveNext()
                                Assert.Equal("Bob", Details.Items("NameRow").Value)
                                Assert.Equal("unchanged", Details.Items("FixedRow").Value)
                            End Sub)
    End Sub

    <Fact>
    Public Sub ThemedControlsPaintWithTheApplicationThemeAndFollowItsChanges()
        Dim Panel As New ThemedPanel With {.RenderAsSolidBackground = True, .BaseColor = Color.Green}
        Panel.SetBounds(0, 0, 40, 40)
        Dim Form As New Form
        Form.Controls.Add(Panel)
        ' Renders the panel off screen into a 40 by 40 bitmap and returns the center pixel's color
        ' as an ARGB integer, so colors compare as plain numbers.
        Dim Painted = Function()
                          Using Image As New Bitmap(40, 40)
                              Panel.DrawToBitmap(Image, New Rectangle(0, 0, 40, 40))
                              Return Image.GetPixel(20, 20).ToArgb()
                          End Using
                      End Function
        ' The application theme is shared state; it is saved here and restored in Finally so later
        ' tests paint with the theme they expect.
        Dim OldTheme As ApplicationThemeName = ApplicationTheme.Theme
        WithShownForm(Form, Sub()
                                Try
                                    ' With theme None the panel is expected to use its own
                                    ' BaseColor; switching the component to CoolBreeze is then
                                    ' expected to change what the panel paints, so the component's
                                    ' setting acts on the application theme.
                                    Dim Component As New DefaultApplicationTheme With {.Theme = ApplicationThemeName.None}
                                    Assert.Equal(Color.Green.ToArgb(), Painted())
                                    Component.Theme = ApplicationThemeName.CoolBreeze
                                    Assert.Equal(New CoolBreezeTheme().SolidBackground.ToArgb(), Painted())
                                    ' Replacing ThemeProperties directly with a changed
                                    ' SolidBackground must also reach the panel on its next paint.
                                    ApplicationTheme.ThemeProperties = New CoolBreezeTheme With {.SolidBackground = Color.Red}
                                    Assert.Equal(Color.Red.ToArgb(), Painted())
                                    ' Under full support a group box's own title offset and height
                                    ' give way to the theme's, in the tab and in the heading effect.
                                    ApplicationTheme.ThemeProperties = New CoolBreezeTheme With {.GroupTitleStyle = ThemedGroupBoxTitleType.Tabbed, .GroupTitleXOffset = 40}
                                    ' Full pixel arrays are compared: boxes set to offsets 40 and
                                    ' 10 must paint identically because the theme's offset of 40
                                    ' overrides both.
                                    Assert.Equal(PaintedGroupBox(New ThemedGroupBox With {.TitleXOffset = 40}), PaintedGroupBox(New ThemedGroupBox With {.TitleXOffset = 10}))
                                    ApplicationTheme.ThemeProperties = New CoolBreezeTheme With {.GroupSpecialEffect = ApplicationThemeEffects.RefractedLight, .GroupTitleHeight = 40}
                                    ' Likewise a box with TitleHeight 40 and one with the default
                                    ' height must match under a theme height of 40.
                                    Assert.Equal(PaintedGroupBox(New ThemedGroupBox With {.TitleHeight = 40}), PaintedGroupBox(New ThemedGroupBox))
                                Finally
                                    ApplicationTheme.Theme = OldTheme
                                End Try
                            End Sub)
        ' A list less than one row tall still paints.
        Dim List As New ThemedListView With {.Height = 50}
        List.Columns.Add("Name", 100)
        List.Items.Add("a")
        ' Nothing is asserted; drawing must simply complete for a list shorter than one row.
        Using Image As New Bitmap(List.Width, 50)
            List.DrawToBitmap(Image, New Rectangle(0, 0, List.Width, 50))
        End Using
        ' A column wider than the list shows its rows' text.
        Dim Wide As New ThemedListView With {.Width = 200, .Height = 100}
        Wide.Columns.Add("Name", 300)
        Wide.Items.Add("Text")
        Using Image As New Bitmap(200, 100)
            Wide.DrawToBitmap(Image, New Rectangle(0, 0, 200, 100))
            ' Scans a 150 by 40 block from (5, 30) for any dark pixel; index i maps to x = 5 + i
            ' Mod 150 and y = 30 + i \ 150, so i = 151 checks (6, 31).
            Assert.Contains(Enumerable.Range(0, 150 * 40), Function(i) Image.GetPixel(5 + i Mod 150, 30 + i \ 150).GetBrightness() < 0.3)
        End Using
        ' With grid lines and a vertical scrollbar, a last column narrower than the scrollbar paints.
        Dim Narrow As New ThemedListView With {.Width = 200, .Height = 80, .GridLines = True}
        Narrow.Columns.Add("Name", 175)
        Narrow.Columns.Add("Tiny", 10)
        For Row As Integer = 1 To 20
            Narrow.Items.Add("a")
        Next
        Using Image As New Bitmap(200, 80)
            Narrow.DrawToBitmap(Image, New Rectangle(0, 0, 200, 80))
        End Using
    End Sub

    ''' <summary>
    ''' Returns every pixel of a 200 by 100 rendering in row order, index y * 200 + x, so two boxes
    ''' can be compared whole; CreateControl gives the box a handle before it is drawn.
    ''' </summary>
    Private Shared Function PaintedGroupBox(ByVal Box As ThemedGroupBox) As Integer()
        Box.SetBounds(0, 0, 200, 100)
        Box.Title = "Title"
        Box.CreateControl()
        Using Image As New Bitmap(200, 100)
            Box.DrawToBitmap(Image, New Rectangle(0, 0, 200, 100))
            Return Enumerable.Range(0, 200 * 100).Select(Function(i) Image.GetPixel(i Mod 200, i \ 200).ToArgb()).ToArray()
        End Using
    End Function

End Class
