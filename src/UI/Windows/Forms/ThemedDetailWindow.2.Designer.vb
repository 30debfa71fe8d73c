Namespace UI.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ThemedDetailWindow
    Inherits System.Windows.Forms.Control

    'Required by the Component Designer

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    'Do not modify the following code
    'You may modify it using the Component Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        SuspendLayout()
        Font = New System.Drawing.Font("Tahoma", 8.25!)
        Name = "ThemedDetailWindow"
        Size = New System.Drawing.Size(464, 118)
        ResumeLayout(False)
    End Sub

End Class

End Namespace
