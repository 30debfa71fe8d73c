Namespace UI.Windows.Forms

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ProgressIndicator
        Inherits System.Windows.Forms.UserControl

#Region "Initialize Component"

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'ProgressIndicator
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.Name = "ProgressIndicator"
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
