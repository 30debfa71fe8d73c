Namespace UI.Windows.Forms
Partial Class SoftCollisionListView

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'SoftCollisionListView
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "SoftCollisionListView"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
