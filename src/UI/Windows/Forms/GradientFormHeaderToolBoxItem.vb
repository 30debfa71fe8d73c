' Toolbox item that, when dropped on a form in the designer, creates a GradientFormHeader in the
' host's container, docked to the top at 100 by 60 pixels and left out of tab navigation.
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design


Namespace UI.Windows.Forms
  Friend Class GradientFormHeaderToolBoxItem
    Inherits ToolboxItem


    Public Sub New()
      MyBase.New()
    End Sub

    Protected Overrides Function CreateComponentsCore(ByVal host As IDesignerHost) As IComponent()
      Dim Header As New GradientFormHeader(host.Container)
      Header.Dock = DockStyle.Top
      Header.Size = New Size(100, 60)
      Header.TabStop = False

      Return New IComponent() {Header}
    End Function

  End Class
End Namespace
