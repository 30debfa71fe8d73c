Namespace Data
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OracleConnectionPage
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage

    'UserControl overrides dispose to clean up the component list.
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
        Me.tgSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox()
        Me.pnlSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox()
        Me.cmdBrowseSharedFolder = New System.Windows.Forms.Button()
        Me.txtSharedFolder = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
        Me.ConnectionData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData(Me.components)
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkSharedSettings = New VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox()
        Me.tgConnectionType = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox()
        Me.rgConnectionType = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButtonGroup()
        Me.RadioTNS = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton()
        Me.RadioButton2 = New VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton()
        Me.tgUserAuth = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox()
        Me.pnlSQLLoginInfo = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox()
        Me.Label2 = New VelmeNex.StrataFrame.UI.Windows.Forms.Label()
        Me.Label1 = New VelmeNex.StrataFrame.UI.Windows.Forms.Label()
        Me.txtUsername = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
        Me.txtpword = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
        Me.chkWindowsAuthentication = New VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox()
        Me.tgServerName = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox()
        Me.txtServerName = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
        Me.OpenSharedFile = New System.Windows.Forms.OpenFileDialog()
        Me.tgServerParms = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox()
        Me.Label5 = New VelmeNex.StrataFrame.UI.Windows.Forms.Label()
        Me.txtServiceName = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
        Me.txtPort = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
        Me.txtHost = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
        Me.Label4 = New VelmeNex.StrataFrame.UI.Windows.Forms.Label()
        Me.Label3 = New VelmeNex.StrataFrame.UI.Windows.Forms.Label()
        Me.MyWaitWindow = New VelmeNex.StrataFrame.Messaging.WaitWindow(Me.components)
        Me.tgSharedSettings.SuspendLayout
        Me.pnlSharedSettings.SuspendLayout
        Me.tgConnectionType.SuspendLayout
        Me.rgConnectionType.SuspendLayout
        Me.tgUserAuth.SuspendLayout
        Me.pnlSQLLoginInfo.SuspendLayout
        Me.tgServerName.SuspendLayout
        Me.tgServerParms.SuspendLayout
        Me.SuspendLayout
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
        Me.tgSharedSettings.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.None
        Me.tgSharedSettings.Title = "Shared Settings"
        '
        'pnlSharedSettings
        '
        Me.pnlSharedSettings.Controls.Add(Me.cmdBrowseSharedFolder)
        Me.pnlSharedSettings.Controls.Add(Me.txtSharedFolder)
        Me.pnlSharedSettings.Controls.Add(Me.Label7)
        Me.pnlSharedSettings.Enabled = false
        Me.pnlSharedSettings.Location = New System.Drawing.Point(8, 41)
        Me.pnlSharedSettings.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.pnlSharedSettings.Name = "pnlSharedSettings"
        Me.pnlSharedSettings.ParentContainer = Me
        Me.pnlSharedSettings.Size = New System.Drawing.Size(439, 29)
        Me.pnlSharedSettings.TabIndex = 2
        Me.pnlSharedSettings.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.None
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
        Me.txtSharedFolder.BindingEditable = true
        Me.txtSharedFolder.BindingField = "cs_sharedsettingsfile"
        Me.txtSharedFolder.BusinessObject = Me.ConnectionData
        Me.txtSharedFolder.BusinessObjectEvaluated = true
        Me.txtSharedFolder.Location = New System.Drawing.Point(67, 5)
        Me.txtSharedFolder.Name = "txtSharedFolder"
        Me.txtSharedFolder.Size = New System.Drawing.Size(333, 20)
        Me.txtSharedFolder.TabIndex = 1
        '
        'ConnectionData
        '
        Me.ConnectionData.CheckCurrentRowBeforeNavigate = false
        Me.ConnectionData.ParentContainer = Me
        Me.ConnectionData.PrimaryKeyIsAutoIncremented = false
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
        Me.chkSharedSettings.AutoSize = true
        Me.chkSharedSettings.BindingField = "cs_sharedsettings"
        Me.chkSharedSettings.BusinessObject = Me.ConnectionData
        Me.chkSharedSettings.BusinessObjectEvaluated = true
        Me.chkSharedSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSharedSettings.Location = New System.Drawing.Point(12, 19)
        Me.chkSharedSettings.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.chkSharedSettings.Name = "chkSharedSettings"
        Me.chkSharedSettings.ParentContainer = Me
        Me.chkSharedSettings.Size = New System.Drawing.Size(197, 18)
        Me.chkSharedSettings.TabIndex = 0
        Me.chkSharedSettings.Text = "Use a Network Shared Settings File"
        '
        'tgConnectionType
        '
        Me.tgConnectionType.Controls.Add(Me.rgConnectionType)
        Me.tgConnectionType.Location = New System.Drawing.Point(171, 93)
        Me.tgConnectionType.Name = "tgConnectionType"
        Me.tgConnectionType.ParentContainer = Me
        Me.tgConnectionType.Size = New System.Drawing.Size(220, 65)
        Me.tgConnectionType.TabIndex = 1
        Me.tgConnectionType.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.None
        Me.tgConnectionType.Title = "Connection Type"
        '
        'rgConnectionType
        '
        Me.rgConnectionType.BindingField = "cs_oracletype"
        Me.rgConnectionType.BusinessObject = Me.ConnectionData
        Me.rgConnectionType.BusinessObjectEvaluated = true
        Me.rgConnectionType.Controls.Add(Me.RadioTNS)
        Me.rgConnectionType.Controls.Add(Me.RadioButton2)
        Me.rgConnectionType.Location = New System.Drawing.Point(11, 18)
        Me.rgConnectionType.Name = "rgConnectionType"
        Me.rgConnectionType.Size = New System.Drawing.Size(203, 40)
        Me.rgConnectionType.TabIndex = 0
        Me.rgConnectionType.Value = CType(0,Short)
        '
        'RadioTNS
        '
        Me.RadioTNS.AutoSize = true
        Me.RadioTNS.Checked = true
        Me.RadioTNS.Location = New System.Drawing.Point(0, 20)
        Me.RadioTNS.MyValue = CType(0,Short)
        Me.RadioTNS.MyValueInitialized = true
        Me.RadioTNS.Name = "RadioTNS"
        Me.RadioTNS.ParentContainer = Me
        Me.RadioTNS.Size = New System.Drawing.Size(204, 17)
        Me.RadioTNS.TabIndex = 1
        Me.RadioTNS.TabStop = true
        Me.RadioTNS.Text = "Transparent Network Substrate (TNS)"
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = true
        Me.RadioButton2.Location = New System.Drawing.Point(0, 0)
        Me.RadioButton2.MyValue = CType(1,Short)
        Me.RadioButton2.MyValueInitialized = true
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.ParentContainer = Me
        Me.RadioButton2.Size = New System.Drawing.Size(112, 17)
        Me.RadioButton2.TabIndex = 0
        Me.RadioButton2.TabStop = true
        Me.RadioButton2.Text = "Server Parameters"
        '
        'tgUserAuth
        '
        Me.tgUserAuth.Controls.Add(Me.pnlSQLLoginInfo)
        Me.tgUserAuth.Controls.Add(Me.chkWindowsAuthentication)
        Me.tgUserAuth.Location = New System.Drawing.Point(406, 164)
        Me.tgUserAuth.Name = "tgUserAuth"
        Me.tgUserAuth.ParentContainer = Me
        Me.tgUserAuth.Size = New System.Drawing.Size(220, 118)
        Me.tgUserAuth.TabIndex = 4
        Me.tgUserAuth.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.None
        Me.tgUserAuth.Title = "User Authentication"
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
        Me.pnlSQLLoginInfo.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.None
        Me.pnlSQLLoginInfo.Title = ""
        '
        'Label2
        '
        Me.Label2.IgnoreManageUIReadOnlyState = true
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
        Me.Label1.IgnoreManageUIReadOnlyState = true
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
        Me.txtUsername.BindingEditable = true
        Me.txtUsername.BindingField = "cs_username"
        Me.txtUsername.BusinessObject = Me.ConnectionData
        Me.txtUsername.BusinessObjectEvaluated = true
        Me.txtUsername.Location = New System.Drawing.Point(76, 13)
        Me.txtUsername.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(120, 20)
        Me.txtUsername.TabIndex = 1
        '
        'txtpword
        '
        Me.txtpword.BindingEditable = true
        Me.txtpword.BindingField = "cs_password"
        Me.txtpword.BusinessObject = Me.ConnectionData
        Me.txtpword.BusinessObjectEvaluated = true
        Me.txtpword.Location = New System.Drawing.Point(76, 36)
        Me.txtpword.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.txtpword.Name = "txtpword"
        Me.txtpword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtpword.Size = New System.Drawing.Size(120, 20)
        Me.txtpword.TabIndex = 3
        '
        'chkWindowsAuthentication
        '
        Me.chkWindowsAuthentication.AutoSize = true
        Me.chkWindowsAuthentication.BindingField = "cs_windowsauthentication"
        Me.chkWindowsAuthentication.BusinessObject = Me.ConnectionData
        Me.chkWindowsAuthentication.BusinessObjectEvaluated = true
        Me.chkWindowsAuthentication.Checked = true
        Me.chkWindowsAuthentication.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWindowsAuthentication.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWindowsAuthentication.Location = New System.Drawing.Point(10, 21)
        Me.chkWindowsAuthentication.Name = "chkWindowsAuthentication"
        Me.chkWindowsAuthentication.ParentContainer = Me
        Me.chkWindowsAuthentication.Size = New System.Drawing.Size(139, 18)
        Me.chkWindowsAuthentication.TabIndex = 0
        Me.chkWindowsAuthentication.Text = "Use Integrated Security"
        '
        'tgServerName
        '
        Me.tgServerName.Controls.Add(Me.txtServerName)
        Me.tgServerName.Location = New System.Drawing.Point(406, 96)
        Me.tgServerName.Name = "tgServerName"
        Me.tgServerName.ParentContainer = Me
        Me.tgServerName.Size = New System.Drawing.Size(220, 62)
        Me.tgServerName.TabIndex = 2
        Me.tgServerName.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.None
        Me.tgServerName.Title = "TNS Data Source Name"
        '
        'txtServerName
        '
        Me.txtServerName.BindingEditable = true
        Me.txtServerName.BindingField = "cs_server"
        Me.txtServerName.BusinessObject = Me.ConnectionData
        Me.txtServerName.BusinessObjectEvaluated = true
        Me.txtServerName.Location = New System.Drawing.Point(11, 26)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(197, 20)
        Me.txtServerName.TabIndex = 0
        '
        'OpenSharedFile
        '
        Me.OpenSharedFile.DefaultExt = "ssf"
        Me.OpenSharedFile.Filter = "Shared Settings File|*.ssf"
        Me.OpenSharedFile.Title = "Select Shared Settings File"
        '
        'tgServerParms
        '
        Me.tgServerParms.Controls.Add(Me.Label5)
        Me.tgServerParms.Controls.Add(Me.txtServiceName)
        Me.tgServerParms.Controls.Add(Me.txtPort)
        Me.tgServerParms.Controls.Add(Me.txtHost)
        Me.tgServerParms.Controls.Add(Me.Label4)
        Me.tgServerParms.Controls.Add(Me.Label3)
        Me.tgServerParms.Location = New System.Drawing.Point(171, 164)
        Me.tgServerParms.Name = "tgServerParms"
        Me.tgServerParms.ParentContainer = Me
        Me.tgServerParms.Size = New System.Drawing.Size(220, 118)
        Me.tgServerParms.TabIndex = 3
        Me.tgServerParms.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.None
        Me.tgServerParms.Title = "Server Parameters"
        '
        'Label5
        '
        Me.Label5.IgnoreManageUIReadOnlyState = true
        Me.Label5.Location = New System.Drawing.Point(12, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.ParentContainer = Me
        Me.Label5.Size = New System.Drawing.Size(70, 14)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Port:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtServiceName
        '
        Me.txtServiceName.BindingEditable = true
        Me.txtServiceName.BindingField = "cs_servicename"
        Me.txtServiceName.BusinessObject = Me.ConnectionData
        Me.txtServiceName.BusinessObjectEvaluated = true
        Me.txtServiceName.Location = New System.Drawing.Point(83, 84)
        Me.txtServiceName.Name = "txtServiceName"
        Me.txtServiceName.Size = New System.Drawing.Size(129, 20)
        Me.txtServiceName.TabIndex = 8
        '
        'txtPort
        '
        Me.txtPort.BindingEditable = true
        Me.txtPort.BindingField = "cs_port"
        Me.txtPort.BusinessObject = Me.ConnectionData
        Me.txtPort.BusinessObjectEvaluated = true
        Me.txtPort.Location = New System.Drawing.Point(83, 53)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(65, 20)
        Me.txtPort.TabIndex = 7
        '
        'txtHost
        '
        Me.txtHost.BindingEditable = true
        Me.txtHost.BindingField = "cs_host"
        Me.txtHost.BusinessObject = Me.ConnectionData
        Me.txtHost.BusinessObjectEvaluated = true
        Me.txtHost.Location = New System.Drawing.Point(83, 22)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(129, 20)
        Me.txtHost.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.IgnoreManageUIReadOnlyState = true
        Me.Label4.Location = New System.Drawing.Point(4, 87)
        Me.Label4.Name = "Label4"
        Me.Label4.ParentContainer = Me
        Me.Label4.Size = New System.Drawing.Size(78, 14)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Service Name:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.IgnoreManageUIReadOnlyState = true
        Me.Label3.Location = New System.Drawing.Point(12, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.ParentContainer = Me
        Me.Label3.Size = New System.Drawing.Size(70, 14)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Host / IP:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MyWaitWindow
        '
        Me.MyWaitWindow.AutoSizeForm = true
        Me.MyWaitWindow.DisplayTitle = true
        Me.MyWaitWindow.Message = ""
        Me.MyWaitWindow.MessageFont = New System.Drawing.Font("Arial", 9!)
        Me.MyWaitWindow.ShowInScreen = false
        Me.MyWaitWindow.SynchronizingObject = Me
        Me.MyWaitWindow.Title = ""
        Me.MyWaitWindow.TitleFont = New System.Drawing.Font("Arial", 10!, System.Drawing.FontStyle.Bold)
        Me.MyWaitWindow.WaitWindowLocation = VelmeNex.StrataFrame.Messaging.MessagingCardinalPosition.East
        '
        'OracleConnectionPage
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.tgServerParms)
        Me.Controls.Add(Me.tgServerName)
        Me.Controls.Add(Me.tgUserAuth)
        Me.Controls.Add(Me.tgConnectionType)
        Me.Controls.Add(Me.tgSharedSettings)
        Me.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.Name = "OracleConnectionPage"
        Me.PageDescription = "SQL Server Connection Page"
        Me.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Initial
        Me.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.Size = New System.Drawing.Size(634, 343)
        Me.tgSharedSettings.ResumeLayout(false)
        Me.tgSharedSettings.PerformLayout
        Me.pnlSharedSettings.ResumeLayout(false)
        Me.pnlSharedSettings.PerformLayout
        Me.tgConnectionType.ResumeLayout(false)
        Me.rgConnectionType.ResumeLayout(false)
        Me.rgConnectionType.PerformLayout
        Me.tgUserAuth.ResumeLayout(false)
        Me.tgUserAuth.PerformLayout
        Me.pnlSQLLoginInfo.ResumeLayout(false)
        Me.pnlSQLLoginInfo.PerformLayout
        Me.tgServerName.ResumeLayout(false)
        Me.tgServerName.PerformLayout
        Me.tgServerParms.ResumeLayout(false)
        Me.tgServerParms.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents tgSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents chkSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
    Friend WithEvents tgConnectionType As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents tgUserAuth As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents tgServerName As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents txtpword As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents txtUsername As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents chkWindowsAuthentication As VelmeNex.StrataFrame.UI.Windows.Forms.CheckBox
    Friend WithEvents OpenSharedFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ConnectionData As VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData
    Friend WithEvents pnlSQLLoginInfo As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents Label2 As VelmeNex.StrataFrame.UI.Windows.Forms.Label
    Friend WithEvents Label1 As VelmeNex.StrataFrame.UI.Windows.Forms.Label
    Friend WithEvents rgConnectionType As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButtonGroup
    Friend WithEvents RadioTNS As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As VelmeNex.StrataFrame.UI.Windows.Forms.RadioButton
    Friend WithEvents txtServerName As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents tgServerParms As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents txtHost As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents txtServiceName As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents txtPort As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents Label4 As VelmeNex.StrataFrame.UI.Windows.Forms.Label
    Friend WithEvents Label3 As VelmeNex.StrataFrame.UI.Windows.Forms.Label
    Friend WithEvents Label5 As VelmeNex.StrataFrame.UI.Windows.Forms.Label
    Friend WithEvents MyWaitWindow As VelmeNex.StrataFrame.Messaging.WaitWindow
    Friend WithEvents pnlSharedSettings As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents cmdBrowseSharedFolder As System.Windows.Forms.Button
    Friend WithEvents txtSharedFolder As VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
End Namespace
