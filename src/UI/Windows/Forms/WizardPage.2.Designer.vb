Namespace UI.Windows.Forms
Partial Class WizardPage
    Inherits UserControl

    'Required by the Windows Form Designer

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        Try
            _ImageAttr.Dispose()
        Catch ex As Exception
        End Try


        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    'Do not modify the following code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        SuspendLayout()
        '
        'WizardPage
        '
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        DoubleBuffered = True
        Name = "WizardPage"
        Size = New System.Drawing.Size(625, 350)
        ResumeLayout(False)

    End Sub

End Class
End Namespace
