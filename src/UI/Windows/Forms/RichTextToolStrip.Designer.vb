Namespace UI.Windows.Forms
    Partial Class RichTextToolStrip
        Inherits VelmeNex.StrataFrame.UI.Windows.Forms.ThemedToolStrip

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(RichTextToolStrip))
            Me.cmdBold = New System.Windows.Forms.ToolStripButton()
            Me.cmdItalic = New System.Windows.Forms.ToolStripButton()
            Me.cmdUnderline = New System.Windows.Forms.ToolStripButton()
            Me.cmdStrikeout = New System.Windows.Forms.ToolStripButton()
            Me.sepOne = New System.Windows.Forms.ToolStripSeparator()
            Me.cmdAlignLeft = New System.Windows.Forms.ToolStripButton()
            Me.cmdAlignCenter = New System.Windows.Forms.ToolStripButton()
            Me.cmdAlignRight = New System.Windows.Forms.ToolStripButton()
            Me.sepTwo = New System.Windows.Forms.ToolStripSeparator()
            Me.cmdUndo = New System.Windows.Forms.ToolStripButton()
            Me.cmdRedo = New System.Windows.Forms.ToolStripButton()
            Me.sepFive = New System.Windows.Forms.ToolStripSeparator()
            Me.cmdDecreaseIndent = New System.Windows.Forms.ToolStripButton()
            Me.cmdIncreaseIndent = New System.Windows.Forms.ToolStripButton()
            Me.cmdBullets = New System.Windows.Forms.ToolStripButton()
            Me.sepFour = New System.Windows.Forms.ToolStripSeparator()
            Me.cmdColor = New System.Windows.Forms.ToolStripButton()
            Me.cmdPicture = New System.Windows.Forms.ToolStripButton()
            Me.sepThree = New System.Windows.Forms.ToolStripSeparator()
            Me.cboFonts = New System.Windows.Forms.ToolStripComboBox()
            Me.cboSize = New System.Windows.Forms.ToolStripComboBox()
            Me.brwImage = New System.Windows.Forms.OpenFileDialog()
            Me.SuspendLayout()
            '
            'cmdBold
            '
            Me.cmdBold.Enabled = False
            Me.cmdBold.Image = CType(resources.GetObject("cmdBold.Image"), System.Drawing.Image)
            Me.cmdBold.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdBold.Name = "cmdBold"
            Me.cmdBold.Size = New System.Drawing.Size(23, 22)
            Me.cmdBold.ToolTipText = "Bold"
            '
            'cmdItalic
            '
            Me.cmdItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdItalic.Enabled = False
            Me.cmdItalic.Image = CType(resources.GetObject("cmdItalic.Image"), System.Drawing.Image)
            Me.cmdItalic.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdItalic.Name = "cmdItalic"
            Me.cmdItalic.Size = New System.Drawing.Size(23, 22)
            Me.cmdItalic.ToolTipText = "Italic"
            '
            'cmdUnderline
            '
            Me.cmdUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdUnderline.Enabled = False
            Me.cmdUnderline.Image = CType(resources.GetObject("cmdUnderline.Image"), System.Drawing.Image)
            Me.cmdUnderline.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdUnderline.Name = "cmdUnderline"
            Me.cmdUnderline.Size = New System.Drawing.Size(23, 22)
            Me.cmdUnderline.ToolTipText = "Underline"
            '
            'cmdStrikeout
            '
            Me.cmdStrikeout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdStrikeout.Enabled = False
            Me.cmdStrikeout.Image = CType(resources.GetObject("cmdStrikeout.Image"), System.Drawing.Image)
            Me.cmdStrikeout.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdStrikeout.Name = "cmdStrikeout"
            Me.cmdStrikeout.Size = New System.Drawing.Size(23, 20)
            Me.cmdStrikeout.ToolTipText = "Strikethrough"
            '
            'sepOne
            '
            Me.sepOne.Name = "sepOne"
            Me.sepOne.Size = New System.Drawing.Size(6, 6)
            '
            'cmdAlignLeft
            '
            Me.cmdAlignLeft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdAlignLeft.Enabled = False
            Me.cmdAlignLeft.Image = CType(resources.GetObject("cmdAlignLeft.Image"), System.Drawing.Image)
            Me.cmdAlignLeft.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdAlignLeft.Name = "cmdAlignLeft"
            Me.cmdAlignLeft.Size = New System.Drawing.Size(23, 20)
            Me.cmdAlignLeft.ToolTipText = "Align Left"
            '
            'cmdAlignCenter
            '
            Me.cmdAlignCenter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdAlignCenter.Enabled = False
            Me.cmdAlignCenter.Image = CType(resources.GetObject("cmdAlignCenter.Image"), System.Drawing.Image)
            Me.cmdAlignCenter.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdAlignCenter.Name = "cmdAlignCenter"
            Me.cmdAlignCenter.Size = New System.Drawing.Size(23, 20)
            Me.cmdAlignCenter.ToolTipText = "Center"
            '
            'cmdAlignRight
            '
            Me.cmdAlignRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdAlignRight.Enabled = False
            Me.cmdAlignRight.Image = CType(resources.GetObject("cmdAlignRight.Image"), System.Drawing.Image)
            Me.cmdAlignRight.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdAlignRight.Name = "cmdAlignRight"
            Me.cmdAlignRight.Size = New System.Drawing.Size(23, 20)
            Me.cmdAlignRight.ToolTipText = "Align Right"
            '
            'sepTwo
            '
            Me.sepTwo.Name = "sepTwo"
            Me.sepTwo.Size = New System.Drawing.Size(6, 6)
            '
            'cmdUndo
            '
            Me.cmdUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdUndo.Enabled = False
            Me.cmdUndo.Image = CType(resources.GetObject("cmdUndo.Image"), System.Drawing.Image)
            Me.cmdUndo.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdUndo.Name = "cmdUndo"
            Me.cmdUndo.Size = New System.Drawing.Size(23, 20)
            Me.cmdUndo.ToolTipText = "Undo"
            '
            'cmdRedo
            '
            Me.cmdRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdRedo.Enabled = False
            Me.cmdRedo.Image = CType(resources.GetObject("cmdRedo.Image"), System.Drawing.Image)
            Me.cmdRedo.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdRedo.Name = "cmdRedo"
            Me.cmdRedo.Size = New System.Drawing.Size(23, 20)
            Me.cmdRedo.ToolTipText = "Redo"
            '
            'sepFive
            '
            Me.sepFive.Name = "sepFive"
            Me.sepFive.Size = New System.Drawing.Size(6, 6)
            '
            'cmdDecreaseIndent
            '
            Me.cmdDecreaseIndent.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdDecreaseIndent.Enabled = False
            Me.cmdDecreaseIndent.Image = CType(resources.GetObject("cmdDecreaseIndent.Image"), System.Drawing.Image)
            Me.cmdDecreaseIndent.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdDecreaseIndent.Name = "cmdDecreaseIndent"
            Me.cmdDecreaseIndent.Size = New System.Drawing.Size(23, 20)
            Me.cmdDecreaseIndent.ToolTipText = "Decrease Indent"
            '
            'cmdIncreaseIndent
            '
            Me.cmdIncreaseIndent.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdIncreaseIndent.Enabled = False
            Me.cmdIncreaseIndent.Image = CType(resources.GetObject("cmdIncreaseIndent.Image"), System.Drawing.Image)
            Me.cmdIncreaseIndent.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdIncreaseIndent.Name = "cmdIncreaseIndent"
            Me.cmdIncreaseIndent.Size = New System.Drawing.Size(23, 20)
            Me.cmdIncreaseIndent.ToolTipText = "Increase Indent"
            '
            'cmdBullets
            '
            Me.cmdBullets.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdBullets.Enabled = False
            Me.cmdBullets.Image = CType(resources.GetObject("cmdBullets.Image"), System.Drawing.Image)
            Me.cmdBullets.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdBullets.Name = "cmdBullets"
            Me.cmdBullets.Size = New System.Drawing.Size(23, 20)
            Me.cmdBullets.ToolTipText = "Bullets"
            '
            'sepFour
            '
            Me.sepFour.Name = "sepFour"
            Me.sepFour.Size = New System.Drawing.Size(6, 6)
            '
            'cmdColor
            '
            Me.cmdColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdColor.Enabled = False
            Me.cmdColor.Image = CType(resources.GetObject("cmdColor.Image"), System.Drawing.Image)
            Me.cmdColor.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdColor.Name = "cmdColor"
            Me.cmdColor.Size = New System.Drawing.Size(23, 20)
            Me.cmdColor.ToolTipText = "Set text color"
            '
            'cmdPicture
            '
            Me.cmdPicture.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.cmdPicture.Enabled = False
            Me.cmdPicture.Image = CType(resources.GetObject("cmdPicture.Image"), System.Drawing.Image)
            Me.cmdPicture.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdPicture.Name = "cmdPicture"
            Me.cmdPicture.Size = New System.Drawing.Size(23, 20)
            Me.cmdPicture.ToolTipText = "Insert Picture"
            '
            'sepThree
            '
            Me.sepThree.Name = "sepThree"
            Me.sepThree.Size = New System.Drawing.Size(6, 6)
            '
            'cboFonts
            '
            Me.cboFonts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboFonts.DropDownWidth = 150
            Me.cboFonts.Enabled = False
            Me.cboFonts.Name = "cboFonts"
            Me.cboFonts.Size = New System.Drawing.Size(100, 21)
            '
            'cboSize
            '
            Me.cboSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboSize.Enabled = False
            Me.cboSize.Name = "cboSize"
            Me.cboSize.Size = New System.Drawing.Size(75, 21)
            '
            'brwImage
            '
            Me.brwImage.Filter = "Image Files|*.bmp;*.jpg;*.png;*.gif"
            Me.brwImage.Title = "Select Image"
            '
            'RichTextToolStrip
            '
            Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdBold, Me.cmdItalic, Me.cmdUnderline, Me.cmdStrikeout, Me.sepOne, Me.cmdAlignLeft, Me.cmdAlignCenter, Me.cmdAlignRight, Me.sepTwo, Me.cmdUndo, Me.cmdRedo, Me.sepFive, Me.cmdDecreaseIndent, Me.cmdIncreaseIndent, Me.cmdBullets, Me.sepFour, Me.cmdColor, Me.cmdPicture, Me.sepThree, Me.cboFonts, Me.cboSize})
            Me.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents cmdBold As ToolStripButton
        Friend WithEvents cmdItalic As ToolStripButton
        Friend WithEvents cmdUnderline As ToolStripButton
        Friend WithEvents cmdStrikeout As ToolStripButton
        Friend WithEvents sepOne As ToolStripSeparator
        Friend WithEvents cmdColor As ToolStripButton
        Friend WithEvents sepTwo As ToolStripSeparator
        Friend WithEvents cboFonts As ToolStripComboBox
        Friend WithEvents cboSize As ToolStripComboBox
        Friend WithEvents cmdPicture As ToolStripButton
        Friend WithEvents brwImage As OpenFileDialog
        Friend WithEvents sepThree As ToolStripSeparator
        Friend WithEvents cmdAlignLeft As ToolStripButton
        Friend WithEvents cmdAlignCenter As ToolStripButton
        Friend WithEvents cmdAlignRight As ToolStripButton
        Friend WithEvents cmdBullets As ToolStripButton
        Friend WithEvents cmdIncreaseIndent As ToolStripButton
        Friend WithEvents cmdDecreaseIndent As ToolStripButton
        Friend WithEvents sepFour As ToolStripSeparator
        Friend WithEvents cmdUndo As ToolStripButton
        Friend WithEvents cmdRedo As ToolStripButton
        Friend WithEvents sepFive As ToolStripSeparator
    End Class
End Namespace
