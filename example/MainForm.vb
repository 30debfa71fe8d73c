Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The example's main form: the framework's themed controls, on a StandardForm that initializes
''' them when it loads.
''' </summary>
Public Class MainForm
    Inherits StandardForm

    Friend ReadOnly Theme As New DefaultApplicationTheme
    Friend ReadOnly Header As New GradientFormHeader
    Friend ReadOnly LinkMenu As New ThemedLinkMenu
    Friend ReadOnly Pages As New PanelManager
    Friend ReadOnly ControlsPage As New PanelManagerPage
    Friend ReadOnly ContainerPage As New PanelManagerPage
    Friend ReadOnly Tabs As New TabControl
    Friend ReadOnly GroupTab As New TabPage
    Friend ReadOnly DetailTab As New TabPage
    Friend ReadOnly Group As New ThemedGroupBox
    Friend ReadOnly Details As New ThemedDetailWindow
    Friend ReadOnly Container As New ThemedContainer
    Friend ReadOnly CollapseButton As New System.Windows.Forms.Button
    Friend WithEvents Customers As New CustomerBO
    Friend ReadOnly Toolbar As New MaintenanceFormToolStrip

    Public Sub New()
        Text = "VelmeNex StrataFrame example"
        ClientSize = New Size(820, 560)
        ' Set before the Details items are built, because one of them shows this value as text:
        ' CoolBreeze.
        Theme.Theme = ApplicationThemeName.CoolBreeze

        Header.Dock = DockStyle.Top
        Header.Title = "StrataFrame example"
        Header.LocalizationKey = "Example_HeaderTitle"
        Header.DetailText = "The framework's controls at work."
        Header.ParentContainer = Me

        LinkMenu.Dock = DockStyle.Left
        LinkMenu.Width = 170
        LinkMenu.LinkedPanelManager = Pages
        ' Each item opens the page whose Name equals its PanelManagerPageName. ControlsPage and
        ' ContainerPage get their names below, and ListsPage sets its own. The order in which
        ' items are added decides which one is index 0 at the end.
        LinkMenu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "controls", .Title = "Themed controls", .PanelManagerPageName = "ControlsPage"})
        LinkMenu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "container", .Title = "Container", .PanelManagerPageName = "ContainerPage"})
        LinkMenu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "lists", .Title = "Lists", .PanelManagerPageName = "ListsPage"})
        LinkMenu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "editors", .Title = "Editing controls", .PanelManagerPageName = "ControlsDemoPage"})

        ControlsPage.Name = "ControlsPage"
        ContainerPage.Name = "ContainerPage"
        ControlsPage.Dock = DockStyle.Fill
        ContainerPage.Dock = DockStyle.Fill
        Pages.Dock = DockStyle.Fill
        Pages.PageCollection.Add(ControlsPage)
        Pages.PageCollection.Add(ContainerPage)
        ' Customers is the form's primary business object. It is also the one handed below to the
        ' maintenance tool strip, the browse dialog and BrowsePage.
        PrimaryBusinessObject = Customers
        Customers.ParentContainer = Me
        LinkMenu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "bound", .Title = "Business object", .PanelManagerPageName = "BoundControlsPage"})
        Pages.PageCollection.Add(New BoundControlsPage(Me))
        ' The form is passed so the page can bind in the form's BindingContext and open its child
        ' form over this form.
        Pages.PageCollection.Add(New ListsPage(Me))
        Pages.PageCollection.Add(New ControlsDemoPage)

        GroupTab.Text = "Group box"
        GroupTab.ParentContainer = Me
        DetailTab.Text = "Details"
        DetailTab.LocalizationKey = "Example_DetailsTab"
        DetailTab.ParentContainer = Me
        Tabs.Dock = DockStyle.Fill
        Tabs.TabPages.Add(GroupTab)
        Tabs.TabPages.Add(DetailTab)
        Tabs.LoadTabsIntoControl()
        Tabs.ParentContainer = Me
        ControlsPage.Controls.Add(Tabs)

        Group.Title = "Themed group box"
        Group.SetBounds(16, 16, 360, 180)
        GroupTab.Controls.Add(Group)

        Details.SetBounds(16, 16, 380, 120)
        Details.Items.Add(New DetailWindowItem("Framework", "VelmeNex StrataFrame"))
        Details.Items.Add(New DetailWindowItem("Runtime", "Mono, net48"))
        ' Reads the theme set above, so the item shows CoolBreeze.
        Details.Items.Add(New DetailWindowItem("Theme", Theme.Theme.ToString()))
        Details.ParentContainer = Me
        DetailTab.Controls.Add(Details)

        Container.Title = "Collapsible container"
        Container.SetBounds(16, 16, 400, 200)
        Container.ParentContainer = Me
        Container.Controls.Add(New Label With {.Text = "The body of the container.", .AutoSize = True, .Location = New Point(12, 40)})
        ContainerPage.Controls.Add(Container)
        CollapseButton.Text = "Collapse / restore"
        CollapseButton.SetBounds(16, 230, 160, 28)
        ' Toggles the body: it is hidden when visible and shown otherwise.
        AddHandler CollapseButton.Click, Sub() If Container.IsBodyVisible Then Container.HideBody() Else Container.ShowBody()
        ContainerPage.Controls.Add(CollapseButton)

        ' WinForms docks controls from the last added to the first. Header therefore takes the top
        ' first, LinkMenu takes the left edge below it, and Pages fills what remains. Reversing
        ' these adds would let Pages cover the others.
        Controls.Add(Pages)
        Controls.Add(LinkMenu)
        Controls.Add(Header)

        ' The maintenance tool strip works on the customers; its Browse button finds one.
        If CustomerBO.DatabaseAvailable Then Customers.FillAll()
        Toolbar.ParentContainer = Me
        Toolbar.AutoManageIsDirtyChangedEvent = True
        ' Without a database, Customers is never filled above, so the browse dialog and BrowsePage
        ' start over an unfilled object.
        Toolbar.BrowseDialog = BrowsePage.CreateBrowseDialog(Customers)
        BrowsePage.ShowNavigationCaptions(Toolbar)
        LinkMenu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "customers", .Title = "Customers", .PanelManagerPageName = "BrowsePage"})
        Pages.PageCollection.Add(New BrowsePage(Customers))
        LinkMenu.ItemCollection.Add(New ThemedLinkMenuItem With {.Key = "connections", .Title = "Connections", .PanelManagerPageName = "ConnectionsPage"})
        Pages.PageCollection.Add(New ConnectionsPage)
        Controls.Add(Toolbar)
        ' Index 0 is the first item added, Themed controls, so the form opens on ControlsPage. The
        ' call runs only after every item has been added.
        LinkMenu.SetActiveItem(0)
    End Sub

End Class
