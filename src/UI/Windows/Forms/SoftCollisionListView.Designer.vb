Namespace UI.Windows.Forms

    Partial Class SoftCollisionListView

#Region " Component Designer generated code "

        'NOTE: The following procedure is required by the Windows.Forms Form Designer
        'It can be modified using the Windows.Forms Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'SoftCollisionListView
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.Name = "SoftCollisionListView"
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
