Namespace Data
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ConnectionReviewPage
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.WizardPage

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
            DeleteTempPage()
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.webReview = New System.Windows.Forms.WebBrowser
        Me.ConnectionData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeConnectionData(Me.components)
        Me.ApplicationData = New VelmeNex.StrataFrame.Data.BusinessObjects.DbeApplicationData(Me.components)
        Me.ThemedGroupBox3 = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
        Me.lnkSave = New System.Windows.Forms.LinkLabel
        Me.SaveSettingsDlg = New System.Windows.Forms.SaveFileDialog
        Me.Panel1.SuspendLayout()
        Me.ThemedGroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.webReview)
        Me.Panel1.Location = New System.Drawing.Point(7, 17)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(441, 287)
        Me.Panel1.TabIndex = 2
        '
        'webReview
        '
        Me.webReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.webReview.IsWebBrowserContextMenuEnabled = False
        Me.webReview.Location = New System.Drawing.Point(0, 0)
        Me.webReview.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webReview.Name = "webReview"
        Me.webReview.Size = New System.Drawing.Size(439, 285)
        Me.webReview.TabIndex = 1
        '
        'ConnectionData
        '
        Me.ConnectionData.CheckCurrentRowBeforeNavigate = False
        Me.ConnectionData.ParentContainer = Me
        Me.ConnectionData.PrimaryKeyIsAutoIncremented = False
        Me.ConnectionData.SynchronizingObject = Me
        '
        'ApplicationData
        '
        Me.ApplicationData.ParentContainer = Me
        Me.ApplicationData.PrimaryKeyIsAutoIncremented = False
        Me.ApplicationData.SynchronizingObject = Me
        '
        'ThemedGroupBox3
        '
        Me.ThemedGroupBox3.Controls.Add(Me.lnkSave)
        Me.ThemedGroupBox3.Controls.Add(Me.Panel1)
        Me.ThemedGroupBox3.Location = New System.Drawing.Point(171, 8)
        Me.ThemedGroupBox3.Name = "ThemedGroupBox3"
        Me.ThemedGroupBox3.ParentContainer = Me
        Me.ThemedGroupBox3.Size = New System.Drawing.Size(455, 329)
        Me.ThemedGroupBox3.TabIndex = 0
        Me.ThemedGroupBox3.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Off
        Me.ThemedGroupBox3.Title = "Connection Settings"
        '
        'lnkSave
        '
        Me.lnkSave.AutoSize = True
        Me.lnkSave.Location = New System.Drawing.Point(7, 309)
        Me.lnkSave.Name = "lnkSave"
        Me.lnkSave.Size = New System.Drawing.Size(71, 13)
        Me.lnkSave.TabIndex = 3
        Me.lnkSave.TabStop = True
        Me.lnkSave.Text = "Save Review"
        '
        'SaveSettingsDlg
        '
        Me.SaveSettingsDlg.DefaultExt = "html"
        Me.SaveSettingsDlg.Filter = "HTML Documents|*.html"
        Me.SaveSettingsDlg.Title = "Save Connection Settings"
        '
        'ConnectionReviewPage
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ThemedGroupBox3)
        Me.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
        Me.Name = "ConnectionReviewPage"
        Me.PageDescription = "SQL Server Connection Page"
        Me.PageType = VelmeNex.StrataFrame.UI.WizardPageType.FinishPage
        Me.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
        Me.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
        Me.Size = New System.Drawing.Size(634, 343)
        Me.Panel1.ResumeLayout(False)
        Me.ThemedGroupBox3.ResumeLayout(False)
        Me.ThemedGroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ConnectionData As BusinessObjects.DbeConnectionData
    Friend WithEvents ApplicationData As BusinessObjects.DbeApplicationData
    Friend WithEvents webReview As System.Windows.Forms.WebBrowser
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ThemedGroupBox3 As VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
    Friend WithEvents SaveSettingsDlg As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lnkSave As System.Windows.Forms.LinkLabel

End Class
End Namespace
