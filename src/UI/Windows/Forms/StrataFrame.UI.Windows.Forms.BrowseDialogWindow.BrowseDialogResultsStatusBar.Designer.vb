Option Explicit On
Option Strict On

Namespace UI.Windows.Forms
    Partial Class BrowseDialogResultsStatusBar

#Region " Windows Form Designer generated code "

        Friend WithEvents lblResults As System.Windows.Forms.ToolStripStatusLabel

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Me.lblResults = New System.Windows.Forms.ToolStripStatusLabel
            Me.SuspendLayout()
            '
            'lblResults
            '
            Me.lblResults.Name = "lblResults"
            Me.lblResults.Text = "..."
            '
            'ToolStripStatus
            '
            Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblResults})
            Me.SizingGrip = False
            Me.ResumeLayout(False)

        End Sub
#End Region

    End Class
End Namespace
