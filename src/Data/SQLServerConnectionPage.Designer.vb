Namespace Data
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SQLServerConnectionPage
    Inherits Global.VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tgSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.pnlSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.cmdBrowseSharedFolder = New System.Windows.Forms.Button
        Me.txtSharedFolder = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
        Me.ConnectionData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData(Me.components)
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
        Me.tgSQLServer = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.cboServers = New VelmeNex.StrataFrame.UI.Windows.Forms.ComboBox
        Me.tgLoginInformation = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.pnlSQLLoginInfo = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.Label2 = New VelmeNex.StrataFrame.UI.Windows.Forms.Label
        Me.Label1 = New VelmeNex.StrataFrame.UI.Windows.Forms.Label
        Me.txtUsername = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
        Me.txtpword = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
        Me.chkWindowsAuthentication = New VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
        Me.tgDatabase = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.cboDatabase = New VelmeNex.StrataFrame.UI.Windows.Forms.ComboBox
        Me.OpenSharedFile = New System.Windows.Forms.OpenFileDialog
        Me.bwLoadServers = New System.ComponentModel.BackgroundWorker
        Me.MyWaitWindow = New VelmeNex.StrataFrame.Messaging.WaitWindow(Me.components)
        Me.tgSharedSettings.SuspendLayout()
        Me.pnlSharedSettings.SuspendLayout()
        Me.tgSQLServer.SuspendLayout()
        Me.tgLoginInformation.SuspendLayout()
        Me.pnlSQLLoginInfo.SuspendLayout()
        Me.tgDatabase.SuspendLayout()
        Me.SuspendLayout()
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
        Me.tgSharedSettings.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Inherit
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
        Me.pnlSharedSettings.TabIndex = 1
        Me.pnlSharedSettings.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Inherit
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
        'ConnectionData
        '
        Me.ConnectionData.CheckCurrentRowBeforeNavigate = False
        Me.ConnectionData.ParentContainer = Me
        Me.ConnectionData.PrimaryKeyIsAutoIncremented = False
        Me.ConnectionData.SynchronizingObject = Me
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
        'tgSQLServer
        '
        Me.tgSQLServer.Controls.Add(Me.cboServers)
        Me.tgSQLServer.Location = New System.Drawing.Point(171, 93)
        Me.tgSQLServer.Name = "tgSQLServer"
        Me.tgSQLServer.ParentContainer = Me
        Me.tgSQLServer.Size = New System.Drawing.Size(220, 56)
        Me.tgSQLServer.TabIndex = 1
        Me.tgSQLServer.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Inherit
        Me.tgSQLServer.Title = "SQL Server"
        '
        'cboServers
        '
        Me.cboServers.BindingField = "cs_server"
        Me.cboServers.BindingProperty = "Text"
        Me.cboServers.BusinessObject = Me.ConnectionData
        Me.cboServers.BusinessObjectEvaluated = True
        Me.cboServers.FormattingEnabled = True
        Me.cboServers.IgnoreManageUIReadOnlyState = True
        Me.cboServers.Location = New System.Drawing.Point(10, 22)
        Me.cboServers.Name = "cboServers"
        Me.cboServers.ParentContainer = Me
        Me.cboServers.Size = New System.Drawing.Size(198, 21)
        Me.cboServers.TabIndex = 0
        '
        'tgLoginInformation
        '
        Me.tgLoginInformation.Controls.Add(Me.pnlSQLLoginInfo)
        Me.tgLoginInformation.Controls.Add(Me.chkWindowsAuthentication)
        Me.tgLoginInformation.Location = New System.Drawing.Point(406, 93)
        Me.tgLoginInformation.Name = "tgLoginInformation"
        Me.tgLoginInformation.ParentContainer = Me
        Me.tgLoginInformation.Size = New System.Drawing.Size(220, 118)
        Me.tgLoginInformation.TabIndex = 2
        Me.tgLoginInformation.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Inherit
        Me.tgLoginInformation.Title = "Login Information"
        '
        'pnlSQLLoginInfo
        '
        Me.pnlSQLLoginInfo.Controls.Add(Me.Label2)
        Me.pnlSQLLoginInfo.Controls.Add(Me.Label1)
        Me.pnlSQLLoginInfo.Controls.Add(Me.txtUsername)
        Me.pnlSQLLoginInfo.Controls.Add(Me.txtpword)
        Me.pnlSQLLoginInfo.Location = New System.Drawing.Point(7, 43)
        Me.pnlSQLLoginInfo.Name = "pnlSQLLoginInfo"
        Me.pnlSQLLoginInfo.ParentContainer = Me
        Me.pnlSQLLoginInfo.Size = New System.Drawing.Size(206, 68)
        Me.pnlSQLLoginInfo.TabIndex = 1
        Me.pnlSQLLoginInfo.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Inherit
        Me.pnlSQLLoginInfo.Title = ""
        '
        'Label2
        '
        Me.Label2.IgnoreManageUIReadOnlyState = True
        Me.Label2.Location = New System.Drawing.Point(4, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.ParentContainer = Me
        Me.Label2.Size = New System.Drawing.Size(70, 14)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Password:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.IgnoreManageUIReadOnlyState = True
        Me.Label1.Location = New System.Drawing.Point(4, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.ParentContainer = Me
        Me.Label1.Size = New System.Drawing.Size(70, 14)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "User Name:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUsername
        '
        Me.txtUsername.BindingEditable = True
        Me.txtUsername.BindingField = "cs_username"
        Me.txtUsername.BusinessObject = Me.ConnectionData
        Me.txtUsername.BusinessObjectEvaluated = True
        Me.txtUsername.Location = New System.Drawing.Point(76, 13)
        Me.txtUsername.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(120, 20)
        Me.txtUsername.TabIndex = 1
        '
        'txtpword
        '
        Me.txtpword.BindingEditable = True
        Me.txtpword.BindingField = "cs_password"
        Me.txtpword.BusinessObject = Me.ConnectionData
        Me.txtpword.BusinessObjectEvaluated = True
        Me.txtpword.Location = New System.Drawing.Point(76, 36)
        Me.txtpword.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.txtpword.Name = "txtpword"
        Me.txtpword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtpword.Size = New System.Drawing.Size(120, 20)
        Me.txtpword.TabIndex = 3
        '
        'chkWindowsAuthentication
        '
        Me.chkWindowsAuthentication.AutoSize = True
        Me.chkWindowsAuthentication.BindingField = "cs_windowsauthentication"
        Me.chkWindowsAuthentication.BusinessObject = Me.ConnectionData
        Me.chkWindowsAuthentication.BusinessObjectEvaluated = True
        Me.chkWindowsAuthentication.Checked = True
        Me.chkWindowsAuthentication.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWindowsAuthentication.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWindowsAuthentication.Location = New System.Drawing.Point(10, 20)
        Me.chkWindowsAuthentication.Name = "chkWindowsAuthentication"
        Me.chkWindowsAuthentication.ParentContainer = Me
        Me.chkWindowsAuthentication.Size = New System.Drawing.Size(188, 18)
        Me.chkWindowsAuthentication.TabIndex = 0
        Me.chkWindowsAuthentication.Text = "Use Windows Integrated Security"
        '
        'tgDatabase
        '
        Me.tgDatabase.Controls.Add(Me.cboDatabase)
        Me.tgDatabase.Location = New System.Drawing.Point(171, 155)
        Me.tgDatabase.Name = "tgDatabase"
        Me.tgDatabase.ParentContainer = Me
        Me.tgDatabase.Size = New System.Drawing.Size(220, 56)
        Me.tgDatabase.TabIndex = 3
        Me.tgDatabase.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Inherit
        Me.tgDatabase.Title = "Database"
        '
        'cboDatabase
        '
        Me.cboDatabase.BindingField = "cs_initialcatalog"
        Me.cboDatabase.BindingProperty = "Text"
        Me.cboDatabase.BusinessObject = Me.ConnectionData
        Me.cboDatabase.BusinessObjectEvaluated = True
        Me.cboDatabase.FormattingEnabled = True
        Me.cboDatabase.IgnoreManageUIReadOnlyState = True
        Me.cboDatabase.Location = New System.Drawing.Point(10, 22)
        Me.cboDatabase.Name = "cboDatabase"
        Me.cboDatabase.ParentContainer = Me
        Me.cboDatabase.Size = New System.Drawing.Size(198, 21)
        Me.cboDatabase.TabIndex = 0
        '
        'OpenSharedFile
        '
        Me.OpenSharedFile.DefaultExt = "ssf"
        Me.OpenSharedFile.Filter = "Shared Settings File|*.ssf"
        Me.OpenSharedFile.Title = "Select Shared Settings File"
        '
        'bwLoadServers
        '
        '
        'MyWaitWindow
        '
        Me.MyWaitWindow.AutoSizeForm = True
        Me.MyWaitWindow.DisplayTitle = True
        Me.MyWaitWindow.Message = ""
        Me.MyWaitWindow.MessageFont = New System.Drawing.Font("Arial", 9.0!)
        Me.MyWaitWindow.ShowInScreen = False
        Me.MyWaitWindow.SynchronizingObject = Me
        Me.MyWaitWindow.Title = ""
        Me.MyWaitWindow.TitleFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.MyWaitWindow.WaitWindowLocation = VelmeNex.StrataFrame.Messaging.MessagingCardinalPosition.SouthEast
        '
        'SQLServerConnectionPage
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.tgDatabase)
        Me.Controls.Add(Me.tgLoginInformation)
        Me.Controls.Add(Me.tgSQLServer)
        Me.Controls.Add(Me.tgSharedSettings)
        Me.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.Name = "SQLServerConnectionPage"
        Me.PageDescription = "SQL Server Connection Page"
        Me.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Middle
        Me.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.Size = New System.Drawing.Size(634, 343)
        Me.tgSharedSettings.ResumeLayout(False)
        Me.tgSharedSettings.PerformLayout()
        Me.pnlSharedSettings.ResumeLayout(False)
        Me.pnlSharedSettings.PerformLayout()
        Me.tgSQLServer.ResumeLayout(False)
        Me.tgLoginInformation.ResumeLayout(False)
        Me.tgLoginInformation.PerformLayout()
        Me.pnlSQLLoginInfo.ResumeLayout(False)
        Me.pnlSQLLoginInfo.PerformLayout()
        Me.tgDatabase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tgSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents pnlSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents cmdBrowseSharedFolder As System.Windows.Forms.Button
    Friend WithEvents txtSharedFolder As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
    Friend WithEvents tgSQLServer As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents cboServers As VelmeNex.StrataFrame.UI.Windows.Forms.ComboBox
    Friend WithEvents tgLoginInformation As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents tgDatabase As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents txtpword As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents txtUsername As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents chkWindowsAuthentication As VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
    Friend WithEvents cboDatabase As VelmeNex.StrataFrame.UI.Windows.Forms.ComboBox
    Friend WithEvents OpenSharedFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents bwLoadServers As System.ComponentModel.BackgroundWorker
    Friend WithEvents MyWaitWindow As VelmeNex.StrataFrame.Messaging.WaitWindow
    Friend WithEvents ConnectionData As VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData
    Friend WithEvents pnlSQLLoginInfo As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents Label2 As VelmeNex.StrataFrame.UI.Windows.Forms.Label
    Friend WithEvents Label1 As VelmeNex.StrataFrame.UI.Windows.Forms.Label

End Class
End Namespace
