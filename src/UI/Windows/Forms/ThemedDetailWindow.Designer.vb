Namespace UI.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ThemedDetailWindow
    Inherits System.Windows.Forms.Control

#Region " Windows Form Designer generated code "
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ThemedDetailWindow
        '
        Me.SuspendLayout()
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.Name = "ThemedDetailWindow"
        Me.Size = New System.Drawing.Size(464, 118)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
End Namespace
