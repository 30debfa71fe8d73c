Namespace UI.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardControl
    Inherits UserControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardControl))
        Me.grdHeader = New VelmeNex.StrataFrame.UI.Windows.Forms.GradientFormHeader(Me.components)
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.WizardNavigation1 = New VelmeNex.StrataFrame.UI.Windows.Forms.WizardNavigation()
        Me.pnlPageArea = New System.Windows.Forms.Panel()
        Me.pnlHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdHeader
        '
        Me.grdHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdHeader.HeaderImage = CType(resources.GetObject("grdHeader.HeaderImage"), System.Drawing.Image)
        Me.grdHeader.HeaderImageLocation = VelmeNex.StrataFrame.UI.HeaderImagePosition.AutomaticTopRight
        Me.grdHeader.Location = New System.Drawing.Point(0, 0)
        Me.grdHeader.Name = "grdHeader"
        Me.grdHeader.ParentContainer = Me
        Me.grdHeader.PropertyToLocalize = "Title"
        Me.grdHeader.Size = New System.Drawing.Size(517, 60)
        Me.grdHeader.TabIndex = 0
        Me.grdHeader.TabStop = False
        Me.grdHeader.Title = "Wizard Title..."
        '
        'pnlHeader
        '
        Me.pnlHeader.Controls.Add(Me.grdHeader)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(517, 60)
        Me.pnlHeader.TabIndex = 1
        '
        'WizardNavigation1
        '
        Me.WizardNavigation1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WizardNavigation1.Location = New System.Drawing.Point(0, 326)
        Me.WizardNavigation1.Name = "WizardNavigation1"
        Me.WizardNavigation1.ParentContainer = Me
        Me.WizardNavigation1.Size = New System.Drawing.Size(517, 45)
        Me.WizardNavigation1.TabIndex = 1
        '
        'pnlPageArea
        '
        Me.pnlPageArea.BackColor = System.Drawing.Color.Transparent
        Me.pnlPageArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPageArea.Location = New System.Drawing.Point(0, 60)
        Me.pnlPageArea.Name = "pnlPageArea"
        Me.pnlPageArea.Size = New System.Drawing.Size(517, 266)
        Me.pnlPageArea.TabIndex = 2
        '
        'WizardControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.pnlPageArea)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.WizardNavigation1)
        Me.DoubleBuffered = True
        Me.Name = "WizardControl"
        Me.Size = New System.Drawing.Size(517, 371)
        Me.pnlHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grdHeader As GradientFormHeader
    Friend WithEvents WizardNavigation1 As WizardNavigation
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents pnlPageArea As Panel
End Class
End Namespace
