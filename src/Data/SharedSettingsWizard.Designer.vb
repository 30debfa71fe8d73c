Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace Data
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharedSettingsWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SharedSettingsWizard))
        Dim ProgressIndicatorItem1 As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem
        Dim ProgressIndicatorItem2 As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem
        Dim ProgressIndicatorItem3 As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem
        Dim ProgressIndicatorItem4 As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem
        Me.ConnectionWizardControl = New VelmeNex.StrataFrame.UI.Windows.Forms.WizardControl
        Me.WizardPage2 = New VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage
        Me.ProgressIndicator1 = New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicator
        Me.ThemedGroupBox1 = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.cmdImport = New VelmeNex.StrataFrame.UI.Windows.Forms.Button
        Me.ThemedGroupBox2 = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.RadioButtonGroup1 = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButtonGroup
        Me.ApplicationData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeApplicationData(Me.components)
        Me.rbSQLServer = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
        Me.rbVFP = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
        Me.rbAccess = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
        Me.rbOracle = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
        Me.GenericOLEDBConnectionPage1 = New VelmeNex.StrataFrame.Data.GenericOLEDBConnectionPage
        Me.OracleConnectionPage1 = New VelmeNex.StrataFrame.Data.OracleConnectionPage
        Me.SqlServerConnectionPage1 = New VelmeNex.StrataFrame.Data.SQLServerConnectionPage
        Me.ConnectionReviewPage1 = New VelmeNex.StrataFrame.Data.ConnectionReviewPage
        Me.ConnectionData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData(Me.components)
        Me.SSSave = New System.Windows.Forms.SaveFileDialog
        Me.SSFOpen = New System.Windows.Forms.OpenFileDialog
        Me.ConnectionWizardControl.SuspendLayout()
        Me.WizardPage2.SuspendLayout()
        Me.ThemedGroupBox1.SuspendLayout()
        Me.ThemedGroupBox2.SuspendLayout()
        Me.RadioButtonGroup1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConnectionWizardControl
        '
        Me.ConnectionWizardControl.Controls.Add(Me.WizardPage2)
        Me.ConnectionWizardControl.Controls.Add(Me.GenericOLEDBConnectionPage1)
        Me.ConnectionWizardControl.Controls.Add(Me.OracleConnectionPage1)
        Me.ConnectionWizardControl.Controls.Add(Me.SqlServerConnectionPage1)
        Me.ConnectionWizardControl.Controls.Add(Me.ConnectionReviewPage1)
        Me.ConnectionWizardControl.DefaultHeaderDetailText = "Follow the on-screen instructions below to create a Shared Settings File."
        Me.ConnectionWizardControl.DefaultHeaderImage = CType(resources.GetObject("ConnectionWizardControl.DefaultHeaderImage"), System.Drawing.Image)
        Me.ConnectionWizardControl.DefaultHeaderTitle = "Shared Settings Wizard"
        Me.ConnectionWizardControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionWizardControl.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionWizardControl.Name = "ConnectionWizardControl"
        Me.ConnectionWizardControl.PageCollection.AddRange(New VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage() {Me.WizardPage2, Me.SqlServerConnectionPage1, Me.OracleConnectionPage1, Me.GenericOLEDBConnectionPage1, Me.ConnectionReviewPage1})
        Me.ConnectionWizardControl.ParentContainer = Me
        Me.ConnectionWizardControl.ProgressIndicatorInstance = Me.ProgressIndicator1
        Me.ConnectionWizardControl.ProgressIndicatorLeft = 4
        Me.ConnectionWizardControl.ProgressIndicatorTop = 5
        Me.ConnectionWizardControl.ShowHelpButton = False
        Me.ConnectionWizardControl.ShowPageNumbersInDesigner = True
        Me.ConnectionWizardControl.Size = New System.Drawing.Size(634, 448)
        Me.ConnectionWizardControl.TabIndex = 0
        '
        'WizardPage2
        '
        Me.WizardPage2.Controls.Add(Me.ProgressIndicator1)
        Me.WizardPage2.Controls.Add(Me.ThemedGroupBox1)
        Me.WizardPage2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizardPage2.GradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.WizardPage2.Location = New System.Drawing.Point(0, 60)
        Me.WizardPage2.Name = "WizardPage2"
        Me.WizardPage2.PageDescription = "Options"
        Me.WizardPage2.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Datasource
        Me.WizardPage2.ParentContainer = Me
        Me.WizardPage2.PropertyToLocalize = "HeaderTitle"
        Me.WizardPage2.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.WizardPage2.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.WizardPage2.Size = New System.Drawing.Size(634, 343)
        Me.WizardPage2.TabIndex = 0
        Me.WizardPage2.WelcomePageImage = CType(resources.GetObject("WizardPage2.WelcomePageImage"), System.Drawing.Image)
        '
        'ProgressIndicator1
        '
        Me.ProgressIndicator1.BackgroundStyle = VelmeNex.StrataFrame.UI.ProgressIndicatorBackgroundStyle.ClearBackground
        Me.ProgressIndicator1.DescriptionHeight = 100
        ProgressIndicatorItem1.Description = Nothing
        ProgressIndicatorItem1.ItemType = VelmeNex.StrataFrame.UI.ProgressIndicatorItemType.Header
        ProgressIndicatorItem1.Key = "Header"
        ProgressIndicatorItem1.Title = "Current Progress"
        ProgressIndicatorItem2.Description = "Import an existing Shared Settings File or create a new one.  Select from the av" & _
            "ailable options and click the ""Next >"" button."
        ProgressIndicatorItem2.Key = "SelectFileType"
        ProgressIndicatorItem2.Title = "Select File Type"
        ProgressIndicatorItem3.Description = "Modify the Shared Settings details."
        ProgressIndicatorItem3.Key = "ModifyFile"
        ProgressIndicatorItem3.Title = "Modify File Details"
        ProgressIndicatorItem4.Description = "Review the settings and save the Shared Settings File."
        ProgressIndicatorItem4.Key = "ReviewSave"
        ProgressIndicatorItem4.Title = "Review and Save"
        Me.ProgressIndicator1.ItemCollection.AddRange(New VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicatorItem() {ProgressIndicatorItem1, ProgressIndicatorItem2, ProgressIndicatorItem3, ProgressIndicatorItem4})
        Me.ProgressIndicator1.Location = New System.Drawing.Point(4, 5)
        Me.ProgressIndicator1.Name = "ProgressIndicator1"
        Me.ProgressIndicator1.ShowBorder = False
        Me.ProgressIndicator1.Size = New System.Drawing.Size(150, 333)
        Me.ProgressIndicator1.TabIndex = 0
        '
        'ThemedGroupBox1
        '
        Me.ThemedGroupBox1.Controls.Add(Me.cmdImport)
        Me.ThemedGroupBox1.Controls.Add(Me.ThemedGroupBox2)
        Me.ThemedGroupBox1.Location = New System.Drawing.Point(178, 15)
        Me.ThemedGroupBox1.Name = "ThemedGroupBox1"
        Me.ThemedGroupBox1.ParentContainer = Me
        Me.ThemedGroupBox1.Size = New System.Drawing.Size(444, 170)
        Me.ThemedGroupBox1.TabIndex = 2
        Me.ThemedGroupBox1.Title = "Shared Settings File Type"
        '
        'cmdImport
        '
        Me.cmdImport.BusinessObject = Nothing
        Me.cmdImport.Location = New System.Drawing.Point(11, 135)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.ParentContainer = Me
        Me.cmdImport.Size = New System.Drawing.Size(137, 23)
        Me.cmdImport.TabIndex = 2
        Me.cmdImport.Text = "Import Existing File"
        '
        'ThemedGroupBox2
        '
        Me.ThemedGroupBox2.Controls.Add(Me.RadioButtonGroup1)
        Me.ThemedGroupBox2.Location = New System.Drawing.Point(11, 21)
        Me.ThemedGroupBox2.Name = "ThemedGroupBox2"
        Me.ThemedGroupBox2.ParentContainer = Me
        Me.ThemedGroupBox2.Size = New System.Drawing.Size(187, 102)
        Me.ThemedGroupBox2.TabIndex = 3
        Me.ThemedGroupBox2.Title = ""
        '
        'RadioButtonGroup1
        '
        Me.RadioButtonGroup1.BackColor = System.Drawing.Color.Transparent
        Me.RadioButtonGroup1.BusinessObject = Me.ApplicationData
        Me.RadioButtonGroup1.BusinessObjectEvaluated = True
        Me.RadioButtonGroup1.Controls.Add(Me.rbSQLServer)
        Me.RadioButtonGroup1.Controls.Add(Me.rbVFP)
        Me.RadioButtonGroup1.Controls.Add(Me.rbAccess)
        Me.RadioButtonGroup1.Controls.Add(Me.rbOracle)
        Me.RadioButtonGroup1.IgnoreManageUIReadOnlyState = True
        Me.RadioButtonGroup1.Location = New System.Drawing.Point(9, 6)
        Me.RadioButtonGroup1.Name = "RadioButtonGroup1"
        Me.RadioButtonGroup1.Size = New System.Drawing.Size(168, 90)
        Me.RadioButtonGroup1.TabIndex = 1
        Me.RadioButtonGroup1.Value = 1
        '
        'ApplicationData
        '
        Me.ApplicationData.ParentContainer = Me
        Me.ApplicationData.PrimaryKeyIsAutoIncremented = False
        Me.ApplicationData.SynchronizingObject = Me
        '
        'rbSQLServer
        '
        Me.rbSQLServer.AutoSize = True
        Me.rbSQLServer.Checked = True
        Me.rbSQLServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rbSQLServer.Location = New System.Drawing.Point(0, 0)
        Me.rbSQLServer.MyValue = 1
        Me.rbSQLServer.MyValueInitialized = True
        Me.rbSQLServer.Name = "rbSQLServer"
        Me.rbSQLServer.ParentContainer = Me
        Me.rbSQLServer.Size = New System.Drawing.Size(80, 17)
        Me.rbSQLServer.TabIndex = 0
        Me.rbSQLServer.TabStop = True
        Me.rbSQLServer.Text = "SQL Server"
        '
        'rbVFP
        '
        Me.rbVFP.AutoSize = True
        Me.rbVFP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rbVFP.Location = New System.Drawing.Point(0, 24)
        Me.rbVFP.MyValue = 2
        Me.rbVFP.MyValueInitialized = True
        Me.rbVFP.Name = "rbVFP"
        Me.rbVFP.ParentContainer = Me
        Me.rbVFP.Size = New System.Drawing.Size(89, 17)
        Me.rbVFP.TabIndex = 1
        Me.rbVFP.Text = "Visual FoxPro"
        '
        'rbAccess
        '
        Me.rbAccess.AutoSize = True
        Me.rbAccess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rbAccess.Location = New System.Drawing.Point(0, 48)
        Me.rbAccess.MyValue = 3
        Me.rbAccess.MyValueInitialized = True
        Me.rbAccess.Name = "rbAccess"
        Me.rbAccess.ParentContainer = Me
        Me.rbAccess.Size = New System.Drawing.Size(106, 17)
        Me.rbAccess.TabIndex = 2
        Me.rbAccess.Text = "Microsoft Access"
        '
        'rbOracle
        '
        Me.rbOracle.AutoSize = True
        Me.rbOracle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rbOracle.Location = New System.Drawing.Point(0, 72)
        Me.rbOracle.MyValue = 4
        Me.rbOracle.MyValueInitialized = True
        Me.rbOracle.Name = "rbOracle"
        Me.rbOracle.ParentContainer = Me
        Me.rbOracle.Size = New System.Drawing.Size(56, 17)
        Me.rbOracle.TabIndex = 3
        Me.rbOracle.Text = "Oracle"
        '
        'GenericOLEDBConnectionPage1
        '
        Me.GenericOLEDBConnectionPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GenericOLEDBConnectionPage1.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.GenericOLEDBConnectionPage1.Location = New System.Drawing.Point(0, 60)
        Me.GenericOLEDBConnectionPage1.Name = "GenericOLEDBConnectionPage1"
        Me.GenericOLEDBConnectionPage1.PageDescription = "SQL Server Connection Page"
        Me.GenericOLEDBConnectionPage1.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Datasource
        Me.GenericOLEDBConnectionPage1.ParentContainer = Me
        Me.GenericOLEDBConnectionPage1.PropertyToLocalize = "HeaderTitle"
        Me.GenericOLEDBConnectionPage1.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.GenericOLEDBConnectionPage1.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.GenericOLEDBConnectionPage1.SharedSettingsWizard = True
        Me.GenericOLEDBConnectionPage1.Size = New System.Drawing.Size(634, 343)
        Me.GenericOLEDBConnectionPage1.TabIndex = 0
        Me.GenericOLEDBConnectionPage1.WelcomePageImage = CType(resources.GetObject("GenericOLEDBConnectionPage1.WelcomePageImage"), System.Drawing.Image)
        '
        'OracleConnectionPage1
        '
        Me.OracleConnectionPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OracleConnectionPage1.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.OracleConnectionPage1.InitialCatalog = ""
        Me.OracleConnectionPage1.Location = New System.Drawing.Point(0, 60)
        Me.OracleConnectionPage1.Name = "OracleConnectionPage1"
        Me.OracleConnectionPage1.PageDescription = "SQL Server Connection Page"
        Me.OracleConnectionPage1.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Datasource
        Me.OracleConnectionPage1.ParentContainer = Me
        Me.OracleConnectionPage1.PropertyToLocalize = "HeaderTitle"
        Me.OracleConnectionPage1.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.OracleConnectionPage1.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.OracleConnectionPage1.SharedSettingsWizard = True
        Me.OracleConnectionPage1.Size = New System.Drawing.Size(634, 343)
        Me.OracleConnectionPage1.TabIndex = 0
        Me.OracleConnectionPage1.WelcomePageImage = CType(resources.GetObject("OracleConnectionPage1.WelcomePageImage"), System.Drawing.Image)
        '
        'SqlServerConnectionPage1
        '
        Me.SqlServerConnectionPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlServerConnectionPage1.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.SqlServerConnectionPage1.InitialCatalog = ""
        Me.SqlServerConnectionPage1.Location = New System.Drawing.Point(0, 60)
        Me.SqlServerConnectionPage1.Name = "SqlServerConnectionPage1"
        Me.SqlServerConnectionPage1.PageDescription = "SQL Server Connection Page"
        Me.SqlServerConnectionPage1.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Datasource
        Me.SqlServerConnectionPage1.ParentContainer = Me
        Me.SqlServerConnectionPage1.PropertyToLocalize = "HeaderTitle"
        Me.SqlServerConnectionPage1.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.SqlServerConnectionPage1.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.SqlServerConnectionPage1.SharedSettingsWizard = True
        Me.SqlServerConnectionPage1.Size = New System.Drawing.Size(634, 343)
        Me.SqlServerConnectionPage1.TabIndex = 0
        Me.SqlServerConnectionPage1.WelcomePageImage = CType(resources.GetObject("SqlServerConnectionPage1.WelcomePageImage"), System.Drawing.Image)
        '
        'ConnectionReviewPage1
        '
        Me.ConnectionReviewPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionReviewPage1.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ConnectionReviewPage1.Location = New System.Drawing.Point(0, 60)
        Me.ConnectionReviewPage1.Name = "ConnectionReviewPage1"
        Me.ConnectionReviewPage1.PageDescription = "SQL Server Connection Page"
        Me.ConnectionReviewPage1.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Datasource
        Me.ConnectionReviewPage1.ParentContainer = Me
        Me.ConnectionReviewPage1.PropertyToLocalize = "HeaderTitle"
        Me.ConnectionReviewPage1.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.ConnectionReviewPage1.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.ConnectionReviewPage1.SharedSettingsWizard = True
        Me.ConnectionReviewPage1.Size = New System.Drawing.Size(634, 343)
        Me.ConnectionReviewPage1.TabIndex = 0
        Me.ConnectionReviewPage1.WelcomePageImage = CType(resources.GetObject("ConnectionReviewPage1.WelcomePageImage"), System.Drawing.Image)
        '
        'ConnectionData
        '
        Me.ConnectionData.CheckCurrentRowBeforeNavigate = False
        Me.ConnectionData.ParentContainer = Me
        Me.ConnectionData.PrimaryKeyIsAutoIncremented = False
        Me.ConnectionData.SynchronizingObject = Me
        '
        'SSSave
        '
        Me.SSSave.DefaultExt = "ssf"
        Me.SSSave.Filter = "Shared Settings File|*.ssf"
        Me.SSSave.Title = "Enter the Shared Settings File"
        '
        'SSFOpen
        '
        Me.SSFOpen.DefaultExt = "ssf"
        Me.SSFOpen.Filter = "Shared Settings File|*.ssf"
        Me.SSFOpen.Title = "Select Shared Settings File"
        '
        'SharedSettingsWizard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoShowDeleteConfirmation = False
        Me.AutoShowSaveChangesMessage = False
        Me.ClientSize = New System.Drawing.Size(634, 448)
        Me.ControlBox = False
        Me.Controls.Add(Me.ConnectionWizardControl)
        Me.IsChildForm = True
        Me.Name = "SharedSettingsWizard"
        Me.PrimaryBusinessObject = Me.ApplicationData
        Me.Text = Global.Microsoft.VisualBasic.ChrW(160)
        Me.ConnectionWizardControl.ResumeLayout(False)
        Me.WizardPage2.ResumeLayout(False)
        Me.ThemedGroupBox1.ResumeLayout(False)
        Me.ThemedGroupBox2.ResumeLayout(False)
        Me.RadioButtonGroup1.ResumeLayout(False)
        Me.RadioButtonGroup1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ConnectionWizardControl As VelmeNex.StrataFrame.UI.Windows.Forms.WizardControl
    Friend WithEvents ApplicationData As VelmeNex.StrataFrame.Data.BusinessObjects.DbeApplicationData
    Friend WithEvents ConnectionData As VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData
    Friend WithEvents WizardPage2 As VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage
    Friend WithEvents ProgressIndicator1 As VelmeNex.StrataFrame.UI.Windows.Forms.ProgressIndicator
    Friend WithEvents ThemedGroupBox1 As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents RadioButtonGroup1 As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButtonGroup
    Friend WithEvents rbSQLServer As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
    Friend WithEvents rbVFP As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
    Friend WithEvents rbAccess As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
    Friend WithEvents rbOracle As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
    Friend WithEvents cmdImport As VelmeNex.StrataFrame.UI.Windows.Forms.Button
    Friend WithEvents ThemedGroupBox2 As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents ConnectionReviewPage1 As VelmeNex.StrataFrame.Data.ConnectionReviewPage
    Friend WithEvents SqlServerConnectionPage1 As VelmeNex.StrataFrame.Data.SQLServerConnectionPage
    Friend WithEvents OracleConnectionPage1 As VelmeNex.StrataFrame.Data.OracleConnectionPage
    Friend WithEvents GenericOLEDBConnectionPage1 As VelmeNex.StrataFrame.Data.GenericOLEDBConnectionPage
    Friend WithEvents SSSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents SSFOpen As System.Windows.Forms.OpenFileDialog
End Class
End Namespace
