Namespace UI.Windows.Forms
   <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
   Partial Class ThemedGroupBox
      Inherits StrataUserControlBase

      'UserControl overrides dispose to clean up the component list.
      <System.Diagnostics.DebuggerNonUserCode()> _
      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         Try
            If disposing Then
               If _Background IsNot Nothing Then
                  _Background.Dispose()
               End If
            End If
         Catch ex As Exception
         Finally
            _Background = Nothing
         End Try

         If disposing Then
            If components IsNot Nothing Then
               Try
                  RemoveParentHandlers()
               Catch ex As Exception
               End Try
               components.Dispose()
            End If
         End If
         MyBase.Dispose(disposing)
      End Sub

      'Required by the Windows Form Designer

      'NOTE: The following procedure is required by the Windows Form Designer
      'It can be modified using the Windows Form Designer.
      'Do not modify it using the code editor.
      <System.Diagnostics.DebuggerStepThrough()> _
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
