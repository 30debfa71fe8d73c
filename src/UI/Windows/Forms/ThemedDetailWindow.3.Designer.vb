Namespace UI.Windows.Forms

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ThemedDetailWindow

        'Control overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Control Designer

        ' NOTE: The following procedure is required by the Component Designer
        ' It can be modified using the Component Designer.  Do not modify it
        ' using the code editor.
        <DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'ThemedDetailWindow
            '
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
            Me.Name = "ThemedDetailWindow"
            Me.Size = New System.Drawing.Size(464, 118)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
