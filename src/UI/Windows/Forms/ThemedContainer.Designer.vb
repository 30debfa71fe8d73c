Namespace UI.Windows.Forms
  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class ThemedContainer
    Inherits StrataUserControlBase

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">A <see cref="Boolean"/> indicating if the object is being disposed explicitly (<c>True</c>) or by the garbage collector.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        If disposing Then
          Me._ObjectsToInit.Clear()
          Me._PreInitObjects.Clear()
        End If
      Catch ex As Exception
      End Try
      If disposing AndAlso (Not Me._components Is Nothing) Then
        Me._components.Dispose()
      End If
      If _ScrollBodyCache IsNot Nothing Then
        _ScrollBodyCache.Dispose()
      End If
      _ImageAttr.Dispose()
      MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Will store the required designer variable.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.SuspendLayout()
      '
      'ThemedContainer
      '
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
      Me.Name = "ThemedContainer"
      Me.ResumeLayout(False)

    End Sub

  End Class
End Namespace
