Option Explicit On
Option Strict On

Namespace UI.Windows.Forms
    Partial Class BrowseDialogSearchToolStrip

#Region " Windows Form Designer generated code "
        Private components As System.ComponentModel.IContainer

        Friend WithEvents cmdSearch As System.Windows.Forms.ToolStripButton
        Friend WithEvents cmdClear As System.Windows.Forms.ToolStripButton

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BrowseDialogSearchToolStrip))
            Me.cmdSearch = New System.Windows.Forms.ToolStripButton()
            Me.cmdClear = New System.Windows.Forms.ToolStripButton()
            Me.SuspendLayout()
            '
            'cmdSearch
            '
            Me.cmdSearch.Image = CType(resources.GetObject("cmdSearch.Image"), System.Drawing.Image)
            Me.cmdSearch.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdSearch.Name = "cmdSearch"
            Me.cmdSearch.Text = "Search"
            '
            'cmdClear
            '
            Me.cmdClear.Image = CType(resources.GetObject("cmdClear.Image"), System.Drawing.Image)
            Me.cmdClear.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.cmdClear.Name = "cmdClear"
            Me.cmdClear.Text = "Clear"
            Me.cmdClear.ToolTipText = "Clear contents of search fields"
            '
            'BrowseDialogSearchToolStrip
            '
            Me.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
            Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdSearch, Me.cmdClear})
            Me.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
            Me.Stretch = True
            Me.ResumeLayout(False)

        End Sub
#End Region

    End Class
End Namespace
