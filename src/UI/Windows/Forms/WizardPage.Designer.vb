Namespace UI.Windows.Forms

    Partial Class WizardPage

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            ' Make sure that all disposable members are disposed
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If

            Try
                _ImageAttr.Dispose()
            Catch ex As Exception
                'Do nothing
            End Try

            MyBase.Dispose(disposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'WizardPage
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.DoubleBuffered = True
            Me.Name = "WizardPage"
            Me.Size = New System.Drawing.Size(625, 350)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
