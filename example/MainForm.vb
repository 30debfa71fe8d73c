Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The example's main form.
''' </summary>
Public Class MainForm
    Inherits Form

    Private ReadOnly Header As New GradientFormHeader

    Public Sub New()
        Text = "VelmeNex StrataFrame example"
        ClientSize = New Size(800, 560)
        Header.Dock = DockStyle.Top
        Header.Title = "StrataFrame example"
        Header.DetailText = "The framework's controls at work."
        Controls.Add(Header)
    End Sub

End Class
