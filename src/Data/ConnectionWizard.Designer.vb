Namespace Data
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionWizard
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.StandardForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConnectionWizard))
        Dim ProgressIndicatorItem5 As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem
        Dim ProgressIndicatorItem6 As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem
        Me.ConnectionWizardControl = New VelmeNex.StrataFrame.UI.Windows.Forms.WizardControl
        Me.ApplicationConnectionSettingsPage1 = New VelmeNex.StrataFrame.Data.ApplicationConnectionSettingsPage
        Me.piWizard = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicator
        Me.ApplicationData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeApplicationData(Me.components)
        Me.ConnectionData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData(Me.components)
        CType(Me.ConnectionWizardControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionWizardControl.SuspendLayout()
        CType(Me.ApplicationConnectionSettingsPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ApplicationConnectionSettingsPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConnectionWizardControl
        '
        Me.ConnectionWizardControl.Controls.Add(Me.ApplicationConnectionSettingsPage1)
        Me.ConnectionWizardControl.DefaultHeaderDetailText = "Use the navigation buttons and the on-screen instructions below to connect to the" & _
            " application data sources."
        Me.ConnectionWizardControl.DefaultHeaderImage = CType(resources.GetObject("ConnectionWizardControl.DefaultHeaderImage"), System.Drawing.Image)
        Me.ConnectionWizardControl.DefaultHeaderTitle = "Database Connection Wizard"
        Me.ConnectionWizardControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionWizardControl.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionWizardControl.Name = "ConnectionWizardControl"
        Me.ConnectionWizardControl.PageCollection.AddRange(New VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage() {Me.ApplicationConnectionSettingsPage1})
        Me.ConnectionWizardControl.ParentContainer = Me
        Me.ConnectionWizardControl.ProgressIndicatorInstance = Me.piWizard
        Me.ConnectionWizardControl.ProgressIndicatorLeft = 4
        Me.ConnectionWizardControl.ProgressIndicatorTop = 5
        Me.ConnectionWizardControl.ShowHelpButton = False
        Me.ConnectionWizardControl.ShowPageNumbersInDesigner = True
        Me.ConnectionWizardControl.Size = New System.Drawing.Size(634, 448)
        Me.ConnectionWizardControl.TabIndex = 0
        '
        'ApplicationConnectionSettingsPage1
        '
        Me.ApplicationConnectionSettingsPage1.Controls.Add(Me.piWizard)
        Me.ApplicationConnectionSettingsPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ApplicationConnectionSettingsPage1.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ApplicationConnectionSettingsPage1.Location = New System.Drawing.Point(0, 60)
        Me.ApplicationConnectionSettingsPage1.Name = "ApplicationConnectionSettingsPage1"
        Me.ApplicationConnectionSettingsPage1.PageDescription = "SQL Server Connection Page"
        Me.ApplicationConnectionSettingsPage1.PageType = VelmeNex.StrataFrame.UI.WizardPageType.InteriorPage
        Me.ApplicationConnectionSettingsPage1.ParentContainer = Me
        Me.ApplicationConnectionSettingsPage1.ProgressIndicatorItemKey = "AppSettings"
        Me.ApplicationConnectionSettingsPage1.PropertyToLocalize = "HeaderTitle"
        Me.ApplicationConnectionSettingsPage1.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.ApplicationConnectionSettingsPage1.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.ApplicationConnectionSettingsPage1.Size = New System.Drawing.Size(634, 343)
        Me.ApplicationConnectionSettingsPage1.TabIndex = 0
        Me.ApplicationConnectionSettingsPage1.WelcomePageImage = CType(resources.GetObject("ApplicationConnectionSettingsPage1.WelcomePageImage"), System.Drawing.Image)
        '
        'piWizard
        '
        Me.piWizard.BackgroundStyle = VelmeNex.StrataFrame.UI.ProgressIndicatorBackgroundStyle.Auto
        Me.piWizard.DescriptionBackColor = System.Drawing.SystemColors.ControlLightLight
        Me.piWizard.DescriptionHeight = 120
        ProgressIndicatorItem5.Description = Nothing
        ProgressIndicatorItem5.ItemType = VelmeNex.StrataFrame.UI.ProgressIndicatorItemType.DataItem
        ProgressIndicatorItem5.Key = "CurrentProgress"
        ProgressIndicatorItem5.Status = VelmeNex.StrataFrame.UI.ProgressIndicatorItemStatus.Default
        ProgressIndicatorItem5.Title = "Current Progress"
        ProgressIndicatorItem6.Description = "General settings that relate to the application connections as a whole.  These se" & _
            "ttings are used for identification purposes."
        ProgressIndicatorItem6.ItemType = VelmeNex.StrataFrame.UI.ProgressIndicatorItemType.Default
        ProgressIndicatorItem6.Key = "AppSettings"
        ProgressIndicatorItem6.Status = VelmeNex.StrataFrame.UI.ProgressIndicatorItemStatus.Default
        ProgressIndicatorItem6.Title = "Application Settings"
        Me.piWizard.ItemCollection.AddRange(New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem() {ProgressIndicatorItem5, ProgressIndicatorItem6})
        Me.piWizard.Location = New System.Drawing.Point(4, 5)
        Me.piWizard.Name = "piWizard"
        Me.piWizard.ShowBorder = False
        Me.piWizard.Size = New System.Drawing.Size(150, 334)
        Me.piWizard.TabIndex = 6
        '
        'ApplicationData
        '
        Me.ApplicationData.DeleteConcurrencyType = VelmeNex.StrataFrame.Business.ConcurrencyTypeOptions.NoneSpecified
        Me.ApplicationData.ParentContainer = Me
        Me.ApplicationData.PrimaryKeyIsAutoIncremented = False
        Me.ApplicationData.SynchronizingObject = Me
        Me.ApplicationData.UpdateConcurrencyType = VelmeNex.StrataFrame.Business.ConcurrencyTypeOptions.CheckForChanged
        '
        'ConnectionData
        '
        Me.ConnectionData.CheckCurrentRowBeforeNavigate = False
        Me.ConnectionData.DeleteConcurrencyType = VelmeNex.StrataFrame.Business.ConcurrencyTypeOptions.NoneSpecified
        Me.ConnectionData.ParentContainer = Me
        Me.ConnectionData.PrimaryKeyIsAutoIncremented = False
        Me.ConnectionData.SynchronizingObject = Me
        Me.ConnectionData.UpdateConcurrencyType = VelmeNex.StrataFrame.Business.ConcurrencyTypeOptions.CheckForChanged
        '
        'ConnectionWizard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoShowDeleteConfirmation = False
        Me.AutoShowSaveChangesMessage = False
        Me.ClientSize = New System.Drawing.Size(634, 448)
        Me.ControlBox = False
        Me.Controls.Add(Me.ConnectionWizardControl)
        Me.IsChildForm = True
        Me.Name = "ConnectionWizard"
        Me.PrimaryBusinessObject = Me.ApplicationData
        Me.Text = " "
        CType(Me.ConnectionWizardControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionWizardControl.ResumeLayout(False)
        CType(Me.ApplicationConnectionSettingsPage1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ApplicationConnectionSettingsPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ConnectionWizardControl As VelmeNex.StrataFrame.UI.Windows.Forms.WizardControl
    Friend WithEvents ApplicationConnectionSettingsPage1 As VelmeNex.StrataFrame.Data.ApplicationConnectionSettingsPage
    Friend WithEvents piWizard As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicator
    Friend WithEvents ApplicationData As VelmeNex.StrataFrame.Data.BusinessObjects.DbeApplicationData
    Friend WithEvents ConnectionData As VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData


End Class
End Namespace
