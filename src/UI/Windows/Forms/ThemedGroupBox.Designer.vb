Namespace UI.Windows.Forms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ThemedGroupBox
        Inherits StrataUserControlBase

        Private components As System.ComponentModel.IContainer

        <DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso Not _Background Is Nothing Then
                    _Background.Dispose()
                End If
            Catch ex As Exception
            Finally
                _Background = Nothing
            End Try

            If disposing AndAlso Not components Is Nothing Then
                Try
                    RemoveParentHandlers()
                Catch ex As Exception
                End Try

                components.Dispose()
            End If

            MyBase.Dispose(disposing)
        End Sub

        <DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'ThemedGroupBox
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.Name = "ThemedGroupBox"
            Me.Size = New System.Drawing.Size(268, 123)
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
