Imports System.ComponentModel

Namespace UI.Windows.Forms
Partial Class MaintenanceFormToolStrip
	Inherits ThemedToolStrip

    Friend WithEvents tsiSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsiSep2 As System.Windows.Forms.ToolStripSeparator
	'Required by the Component Designer 
	Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdEdit As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdDelete As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdSave As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdUndo As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdFirst As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdPrior As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdNext As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdLast As System.Windows.Forms.ToolStripButton
	Friend WithEvents tsiSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdBrowse As System.Windows.Forms.ToolStripButton

    'Dispose removes the IsDirtyChanged handlers from the business objects of the parent form.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveIsDirtyHandlers()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaintenanceFormToolStrip))
        Me.tsiSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsiSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsiSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdNew = New System.Windows.Forms.ToolStripButton()
        Me.cmdEdit = New System.Windows.Forms.ToolStripButton()
        Me.cmdDelete = New System.Windows.Forms.ToolStripButton()
        Me.cmdSave = New System.Windows.Forms.ToolStripButton()
        Me.cmdUndo = New System.Windows.Forms.ToolStripButton()
        Me.cmdFirst = New System.Windows.Forms.ToolStripButton()
        Me.cmdPrior = New System.Windows.Forms.ToolStripButton()
        Me.cmdNext = New System.Windows.Forms.ToolStripButton()
        Me.cmdLast = New System.Windows.Forms.ToolStripButton()
        Me.cmdBrowse = New System.Windows.Forms.ToolStripButton()
        Me.SuspendLayout()
        '
        'tsiSep1
        '
        Me.tsiSep1.Name = "tsiSep1"
        Me.tsiSep1.Size = New System.Drawing.Size(6, 6)
        '
        'tsiSep2
        '
        Me.tsiSep2.Name = "tsiSep2"
        Me.tsiSep2.Size = New System.Drawing.Size(6, 6)
        '
        'tsiSep3
        '
        Me.tsiSep3.Name = "tsiSep3"
        Me.tsiSep3.Size = New System.Drawing.Size(6, 6)
        '
        'cmdNew
        '
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(48, 22)
        Me.cmdNew.Text = "New"
        Me.cmdNew.ToolTipText = "New Record"
        '
        'cmdEdit
        '
        Me.cmdEdit.Image = CType(resources.GetObject("cmdEdit.Image"), System.Drawing.Image)
        Me.cmdEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(45, 20)
        Me.cmdEdit.Text = "Edit"
        Me.cmdEdit.ToolTipText = "Edit Record"
        '
        'cmdDelete
        '
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(58, 20)
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.ToolTipText = "Delete Record"
        '
        'cmdSave
        '
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(51, 20)
        Me.cmdSave.Text = "Save"
        Me.cmdSave.ToolTipText = "Save Changes"
        '
        'cmdUndo
        '
        Me.cmdUndo.Image = CType(resources.GetObject("cmdUndo.Image"), System.Drawing.Image)
        Me.cmdUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdUndo.Name = "cmdUndo"
        Me.cmdUndo.Size = New System.Drawing.Size(52, 20)
        Me.cmdUndo.Text = "Undo"
        Me.cmdUndo.ToolTipText = "Undo Changes"
        '
        'cmdFirst
        '
        Me.cmdFirst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFirst.Image = CType(resources.GetObject("cmdFirst.Image"), System.Drawing.Image)
        Me.cmdFirst.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFirst.Name = "cmdFirst"
        Me.cmdFirst.Size = New System.Drawing.Size(23, 4)
        Me.cmdFirst.ToolTipText = "Move to First Record"
        '
        'cmdPrior
        '
        Me.cmdPrior.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPrior.Image = CType(resources.GetObject("cmdPrior.Image"), System.Drawing.Image)
        Me.cmdPrior.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrior.Name = "cmdPrior"
        Me.cmdPrior.Size = New System.Drawing.Size(23, 20)
        Me.cmdPrior.ToolTipText = "Move to Previous Record"
        '
        'cmdNext
        '
        Me.cmdNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNext.Image = CType(resources.GetObject("cmdNext.Image"), System.Drawing.Image)
        Me.cmdNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(23, 20)
        Me.cmdNext.ToolTipText = "Move to Next Record"
        '
        'cmdLast
        '
        Me.cmdLast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdLast.Image = CType(resources.GetObject("cmdLast.Image"), System.Drawing.Image)
        Me.cmdLast.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdLast.Name = "cmdLast"
        Me.cmdLast.Size = New System.Drawing.Size(23, 20)
        Me.cmdLast.ToolTipText = "Move to Last Record"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Image = CType(resources.GetObject("cmdBrowse.Image"), System.Drawing.Image)
        Me.cmdBrowse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(62, 20)
        Me.cmdBrowse.Text = "Browse"
        '
        'MaintenanceFormToolStrip
        '
        Me.AllowMerge = False
        Me.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdNew, Me.cmdBrowse, Me.tsiSep1, Me.cmdEdit, Me.cmdDelete, Me.tsiSep2, Me.cmdSave, Me.cmdUndo, Me.tsiSep3, Me.cmdFirst, Me.cmdPrior, Me.cmdNext, Me.cmdLast})
        Me.UseAlternateThemeColors = True
        Me.ResumeLayout(False)

    End Sub
End Class

End Namespace
