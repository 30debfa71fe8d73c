Namespace Data
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenericOLEDBConnectionPage
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage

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
        Me.components = New System.ComponentModel.Container
        Me.tgDatabaseFile = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.cmdBrowse = New VelmeNex.StrataFrame.UI.Windows.Forms.Button
        Me.txtFile = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
        Me.ConnectionData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData(Me.components)
        Me.OpenSharedFile = New System.Windows.Forms.OpenFileDialog
        Me.tgSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.pnlSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.cmdBrowseSharedFolder = New System.Windows.Forms.Button
        Me.txtSharedFolder = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
        Me.OpenDBFile = New System.Windows.Forms.OpenFileDialog
        Me.grpProvider = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.cboProvider = New VelmeNex.StrataFrame.UI.Windows.Forms.ComboBox
        CType(Me.tgDatabaseFile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tgDatabaseFile.SuspendLayout()
        CType(Me.tgSharedSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tgSharedSettings.SuspendLayout()
        CType(Me.pnlSharedSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSharedSettings.SuspendLayout()
        CType(Me.grpProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpProvider.SuspendLayout()
        Me.SuspendLayout()
        '
        'tgDatabaseFile
        '
        Me.tgDatabaseFile.Controls.Add(Me.cmdBrowse)
        Me.tgDatabaseFile.Controls.Add(Me.txtFile)
        Me.tgDatabaseFile.Location = New System.Drawing.Point(171, 93)
        Me.tgDatabaseFile.Name = "tgDatabaseFile"
        Me.tgDatabaseFile.ParentContainer = Me
        Me.tgDatabaseFile.Size = New System.Drawing.Size(455, 56)
        Me.tgDatabaseFile.TabIndex = 1
        Me.tgDatabaseFile.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Default
        Me.tgDatabaseFile.Title = "Database File"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(415, 22)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.ParentContainer = Me
        Me.cmdBrowse.Size = New System.Drawing.Size(26, 22)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "..."
        '
        'txtFile
        '
        Me.txtFile.BindingEditable = True
        Me.txtFile.BindingField = "cs_initialcatalog"
        Me.txtFile.BusinessObject = Me.ConnectionData
        Me.txtFile.BusinessObjectEvaluated = True
        Me.txtFile.Location = New System.Drawing.Point(10, 23)
        Me.txtFile.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(398, 20)
        Me.txtFile.TabIndex = 0
        '
        'ConnectionData
        '
        Me.ConnectionData.CheckCurrentRowBeforeNavigate = False
        Me.ConnectionData.ParentContainer = Me
        Me.ConnectionData.PrimaryKeyIsAutoIncremented = False
        Me.ConnectionData.SynchronizingObject = Me
        '
        'OpenSharedFile
        '
        Me.OpenSharedFile.DefaultExt = "ssf"
        Me.OpenSharedFile.Filter = "Shared Settings File|*.ssf"
        Me.OpenSharedFile.Title = "Select Shared Settings File"
        '
        'tgSharedSettings
        '
        Me.tgSharedSettings.Controls.Add(Me.pnlSharedSettings)
        Me.tgSharedSettings.Controls.Add(Me.chkSharedSettings)
        Me.tgSharedSettings.Location = New System.Drawing.Point(171, 8)
        Me.tgSharedSettings.Name = "tgSharedSettings"
        Me.tgSharedSettings.ParentContainer = Me
        Me.tgSharedSettings.Size = New System.Drawing.Size(455, 79)
        Me.tgSharedSettings.TabIndex = 0
        Me.tgSharedSettings.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Default
        Me.tgSharedSettings.Title = "Shared Settings"
        '
        'pnlSharedSettings
        '
        Me.pnlSharedSettings.Controls.Add(Me.cmdBrowseSharedFolder)
        Me.pnlSharedSettings.Controls.Add(Me.txtSharedFolder)
        Me.pnlSharedSettings.Controls.Add(Me.Label7)
        Me.pnlSharedSettings.Enabled = False
        Me.pnlSharedSettings.Location = New System.Drawing.Point(8, 41)
        Me.pnlSharedSettings.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.pnlSharedSettings.Name = "pnlSharedSettings"
        Me.pnlSharedSettings.ParentContainer = Me
        Me.pnlSharedSettings.Size = New System.Drawing.Size(439, 29)
        Me.pnlSharedSettings.TabIndex = 3
        Me.pnlSharedSettings.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Default
        Me.pnlSharedSettings.Title = ""
        '
        'cmdBrowseSharedFolder
        '
        Me.cmdBrowseSharedFolder.Location = New System.Drawing.Point(407, 3)
        Me.cmdBrowseSharedFolder.Name = "cmdBrowseSharedFolder"
        Me.cmdBrowseSharedFolder.Size = New System.Drawing.Size(26, 23)
        Me.cmdBrowseSharedFolder.TabIndex = 2
        Me.cmdBrowseSharedFolder.Text = "..."
        '
        'txtSharedFolder
        '
        Me.txtSharedFolder.BindingEditable = True
        Me.txtSharedFolder.BindingField = "cs_sharedsettingsfile"
        Me.txtSharedFolder.BusinessObject = Me.ConnectionData
        Me.txtSharedFolder.BusinessObjectEvaluated = True
        Me.txtSharedFolder.Location = New System.Drawing.Point(67, 5)
        Me.txtSharedFolder.Name = "txtSharedFolder"
        Me.txtSharedFolder.Size = New System.Drawing.Size(333, 20)
        Me.txtSharedFolder.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(3, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 14)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Shared File:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSharedSettings
        '
        Me.chkSharedSettings.AutoSize = True
        Me.chkSharedSettings.BindingField = "cs_sharedsettings"
        Me.chkSharedSettings.BusinessObject = Me.ConnectionData
        Me.chkSharedSettings.BusinessObjectEvaluated = True
        Me.chkSharedSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSharedSettings.Location = New System.Drawing.Point(12, 19)
        Me.chkSharedSettings.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.chkSharedSettings.Name = "chkSharedSettings"
        Me.chkSharedSettings.ParentContainer = Me
        Me.chkSharedSettings.Size = New System.Drawing.Size(197, 18)
        Me.chkSharedSettings.TabIndex = 0
        Me.chkSharedSettings.Text = "Use a Network Shared Settings File"
        '
        'OpenDBFile
        '
        Me.OpenDBFile.DefaultExt = "dbc"
        Me.OpenDBFile.Filter = "Visual FoxPro Database|*.dbc"
        Me.OpenDBFile.Title = "Select Visual FoxPro Database"
        '
        'grpProvider
        '
        Me.grpProvider.Controls.Add(Me.cboProvider)
        Me.grpProvider.Location = New System.Drawing.Point(171, 155)
        Me.grpProvider.Name = "grpProvider"
        Me.grpProvider.ParentContainer = Me
        Me.grpProvider.Size = New System.Drawing.Size(455, 56)
        Me.grpProvider.TabIndex = 2
        Me.grpProvider.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Default
        Me.grpProvider.Title = "OLE DB Provider"
        Me.grpProvider.Visible = False
        '
        'cboProvider
        '
        Me.cboProvider.BusinessObjectEvaluated = True
        Me.cboProvider.FormattingEnabled = True
        Me.cboProvider.Items.AddRange(New Object() {"MicroSoft.Jet.OLEDB.4.0", "VFPOLEDB"})
        Me.cboProvider.Location = New System.Drawing.Point(10, 23)
        Me.cboProvider.Name = "cboProvider"
        Me.cboProvider.ParentContainer = Me
        Me.cboProvider.Size = New System.Drawing.Size(431, 21)
        Me.cboProvider.TabIndex = 0
        '
        'GenericOLEDBConnectionPage
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.grpProvider)
        Me.Controls.Add(Me.tgSharedSettings)
        Me.Controls.Add(Me.tgDatabaseFile)
        Me.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.Name = "GenericOLEDBConnectionPage"
        Me.PageDescription = "SQL Server Connection Page"
        Me.PageType = VelmeNex.StrataFrame.UI.WizardPageType.EditData
        Me.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.Size = New System.Drawing.Size(634, 343)
        CType(Me.tgDatabaseFile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tgDatabaseFile.ResumeLayout(False)
        Me.tgDatabaseFile.PerformLayout()
        CType(Me.tgSharedSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tgSharedSettings.ResumeLayout(False)
        Me.tgSharedSettings.PerformLayout()
        CType(Me.pnlSharedSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSharedSettings.ResumeLayout(False)
        Me.pnlSharedSettings.PerformLayout()
        CType(Me.grpProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpProvider.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
   Friend WithEvents tgDatabaseFile As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
   Friend WithEvents txtFile As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
   Friend WithEvents OpenSharedFile As System.Windows.Forms.OpenFileDialog
   Friend WithEvents ConnectionData As VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData
   Friend WithEvents cmdBrowse As VelmeNex.StrataFrame.UI.Windows.Forms.Button
   Friend WithEvents tgSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
   Friend WithEvents chkSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
   Friend WithEvents OpenDBFile As System.Windows.Forms.OpenFileDialog
   Friend WithEvents pnlSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
   Friend WithEvents cmdBrowseSharedFolder As System.Windows.Forms.Button
   Friend WithEvents txtSharedFolder As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
   Friend WithEvents Label7 As System.Windows.Forms.Label
   Friend WithEvents grpProvider As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
   Friend WithEvents cboProvider As VelmeNex.StrataFrame.UI.Windows.Forms.ComboBox

End Class
End Namespace
