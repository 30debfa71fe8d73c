Imports System.ComponentModel

Namespace UI.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.VelmeNex.StrataFrame.Extensibility.HideFromExtensibility()> _
Partial Class SoftCollisionDialog
#Region "Windows Form Designer generated code "
<System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents GradientFormHeader1 As VelmeNex.StrataFrame.UI.Windows.Forms.GradientFormHeader
    Friend WithEvents lvCollisions As SoftCollisionListView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    'This subroutine is needed by the Windows Form Designer.
    'You can modify it using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SoftCollisionDialog))
        Me.GradientFormHeader1 = New VelmeNex.StrataFrame.UI.Windows.Forms.GradientFormHeader(Me.components)
        Me.lvCollisions = New VelmeNex.StrataFrame.UI.Windows.Forms.SoftCollisionListView()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.lvCollisions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GradientFormHeader1
        '
        Me.GradientFormHeader1.DetailFont = New System.Drawing.Font("Arial", 8.0!)
        Me.GradientFormHeader1.DetailText = "Another user made changes to the same record.  Choose the changes to accept below" &
    "."
        Me.GradientFormHeader1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GradientFormHeader1.HeaderImage = CType(resources.GetObject("GradientFormHeader1.HeaderImage"), System.Drawing.Image)
        Me.GradientFormHeader1.Location = New System.Drawing.Point(0, 0)
        Me.GradientFormHeader1.Name = "GradientFormHeader1"
        Me.GradientFormHeader1.ParentContainer = Me
        Me.GradientFormHeader1.PrimaryGradient = System.Drawing.SystemColors.ActiveCaption
        Me.GradientFormHeader1.PropertyToLocalize = "Title"
        Me.GradientFormHeader1.Size = New System.Drawing.Size(523, 60)
        Me.GradientFormHeader1.TabIndex = 0
        Me.GradientFormHeader1.Title = "Data Collision"
        Me.GradientFormHeader1.TitleFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        '
        'lvCollisions
        '
        Me.lvCollisions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvCollisions.FirstColumnSpecial = True
        Me.lvCollisions.GridLines = True
        Me.lvCollisions.HeaderHeight = 22
        Me.lvCollisions.Location = New System.Drawing.Point(0, 60)
        Me.lvCollisions.Name = "lvCollisions"
        Me.lvCollisions.ParentContainer = Me
        Me.lvCollisions.RowHeight = 30
        Me.lvCollisions.SelectionType = VelmeNex.StrataFrame.UI.ListViewItemSelectionType.Row
        Me.lvCollisions.Size = New System.Drawing.Size(523, 323)
        Me.lvCollisions.TabIndex = 1
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(329, 394)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(88, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&Save"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(423, 394)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel Save"
        '
        'SoftCollisionDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(523, 429)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lvCollisions)
        Me.Controls.Add(Me.GradientFormHeader1)
        Me.DoubleBuffered = True
        Me.ErrorProviderBlinkStyle = System.Windows.Forms.ErrorBlinkStyle.BlinkIfDifferentError
        Me.ErrorProviderIconAlignment = System.Windows.Forms.ErrorIconAlignment.MiddleRight
        Me.Name = "SoftCollisionDialog"
        Me.Text = ChrW(160)
        Me.TopMost = True
        CType(Me.lvCollisions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
End Namespace
