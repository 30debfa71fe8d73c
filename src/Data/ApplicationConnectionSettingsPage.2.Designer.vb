Namespace Data

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ApplicationConnectionSettingsPage

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.ThemedGroupBox3 = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
            Me.txtTitle = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox()
            Me.ApplicationData = New BusinessObjects.DbeApplicationData(Me.components)
            Me.txtDesc = New VelmeNex.StrataFrame.UI.Windows.Forms.Textbox
            Me.ThemedGroupBox6 = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
            Me.Label1 = New System.Windows.Forms.Label
            Me.ThemedGroupBox2 = New VelmeNex.StrataFrame.UI.Windows.Forms.ThemedGroupBox
            Me.ThemedGroupBox3.SuspendLayout()
            Me.ThemedGroupBox6.SuspendLayout()
            Me.ThemedGroupBox2.SuspendLayout()
            Me.SuspendLayout()
            '
            'ThemedGroupBox3
            '
            Me.ThemedGroupBox3.Controls.Add(Me.txtTitle)
            Me.ThemedGroupBox3.Location = New System.Drawing.Point(171, 8)
            Me.ThemedGroupBox3.Name = "ThemedGroupBox3"
            Me.ThemedGroupBox3.ParentContainer = Me
            Me.ThemedGroupBox3.Size = New System.Drawing.Size(455, 56)
            Me.ThemedGroupBox3.TabIndex = 0
            Me.ThemedGroupBox3.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Settings
            Me.ThemedGroupBox3.Title = "Title"
            '
            'txtTitle
            '
            Me.txtTitle.BindingEditable = True
            Me.txtTitle.BindingField = "app_title"
            Me.txtTitle.BusinessObject = Me.ApplicationData
            Me.txtTitle.BusinessObjectEvaluated = True
            Me.txtTitle.Location = New System.Drawing.Point(10, 23)
            Me.txtTitle.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
            Me.txtTitle.Name = "txtTitle"
            Me.txtTitle.Size = New System.Drawing.Size(435, 20)
            Me.txtTitle.TabIndex = 0
            '
            'ApplicationData
            '
            Me.ApplicationData.ParentContainer = Me
            Me.ApplicationData.PrimaryKeyIsAutoIncremented = False
            Me.ApplicationData.SynchronizingObject = Me
            '
            'txtDesc
            '
            Me.txtDesc.BindingEditable = True
            Me.txtDesc.BindingField = "app_desc"
            Me.txtDesc.BusinessObject = Me.ApplicationData
            Me.txtDesc.BusinessObjectEvaluated = True
            Me.txtDesc.Location = New System.Drawing.Point(10, 16)
            Me.txtDesc.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
            Me.txtDesc.Multiline = True
            Me.txtDesc.Name = "txtDesc"
            Me.txtDesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.txtDesc.Size = New System.Drawing.Size(433, 74)
            Me.txtDesc.TabIndex = 0
            '
            'ThemedGroupBox6
            '
            Me.ThemedGroupBox6.Controls.Add(Me.Label1)
            Me.ThemedGroupBox6.CornerStyle = VelmeNex.StrataFrame.UI.ThemedGroupBoxCornerType.UpperLeft
            Me.ThemedGroupBox6.GradientBegin = System.Drawing.SystemColors.Info
            Me.ThemedGroupBox6.GradientEnd = System.Drawing.SystemColors.Info
            Me.ThemedGroupBox6.Location = New System.Drawing.Point(171, 293)
            Me.ThemedGroupBox6.Name = "ThemedGroupBox6"
            Me.ThemedGroupBox6.ParentContainer = Me
            Me.ThemedGroupBox6.Size = New System.Drawing.Size(455, 41)
            Me.ThemedGroupBox6.TabIndex = 4
            Me.ThemedGroupBox6.TabStop = False
            Me.ThemedGroupBox6.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Settings
            Me.ThemedGroupBox6.Title = ""
            Me.ThemedGroupBox6.TitleStyle = VelmeNex.StrataFrame.UI.ThemedGroupBoxTitleType.None
            '
            'Label1
            '
            Me.Label1.BackColor = System.Drawing.Color.Transparent
            Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label1.ForeColor = System.Drawing.SystemColors.InfoText
            Me.Label1.Location = New System.Drawing.Point(4, 6)
            Me.Label1.Margin = New System.Windows.Forms.Padding(3, 3, 2, 3)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(429, 38)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "The Title and the Description are for identification purposes only.  Enter a read" & _
                "able title and description to make it easier to identify in a list."
            '
            'ThemedGroupBox2
            '
            Me.ThemedGroupBox2.Controls.Add(Me.txtDesc)
            Me.ThemedGroupBox2.Location = New System.Drawing.Point(171, 70)
            Me.ThemedGroupBox2.Name = "ThemedGroupBox2"
            Me.ThemedGroupBox2.ParentContainer = Me
            Me.ThemedGroupBox2.Size = New System.Drawing.Size(455, 98)
            Me.ThemedGroupBox2.TabIndex = 1
            Me.ThemedGroupBox2.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Settings
            Me.ThemedGroupBox2.Title = "Description"
            '
            'ApplicationConnectionSettingsPage
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.Controls.Add(Me.ThemedGroupBox6)
            Me.Controls.Add(Me.ThemedGroupBox2)
            Me.Controls.Add(Me.ThemedGroupBox3)
            Me.GradientBegin = System.Drawing.SystemColors.GradientInactiveCaption
            Me.Name = "ApplicationConnectionSettingsPage"
            Me.PageDescription = "SQL Server Connection Page"
            Me.PageType = VelmeNex.StrataFrame.UI.WizardPageType.Middle
            Me.SeparatorGradientBegin = System.Drawing.SystemColors.InactiveCaption
            Me.SeparatorGradientEnd = System.Drawing.SystemColors.MenuHighlight
            Me.Size = New System.Drawing.Size(634, 343)
            Me.ThemedGroupBox3.ResumeLayout(False)
            Me.ThemedGroupBox3.PerformLayout()
            Me.ThemedGroupBox6.ResumeLayout(False)
            Me.ThemedGroupBox2.ResumeLayout(False)
            Me.ThemedGroupBox2.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
