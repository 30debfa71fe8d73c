Namespace UI.Windows.Forms

    Partial Class RadioButtonGroup

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'RadioButtonGroup
            '
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
