Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' A child form over a customers business object of its own, opened from the bound controls
''' page through a ChildFormDialog that replaces that object by the main form's: the name typed
''' here lands in the main form's current customer. It opens in the Edit state.
''' </summary>
Public Class CustomerChildForm
    Inherits StandardForm

    Friend WithEvents Customers As New CustomerBO
    Friend ReadOnly NameBox As New Textbox With {.BindingField = "cust_name", .Bounds = New Rectangle(16, 36, 260, 24)}
    Friend ReadOnly CloseButton As New System.Windows.Forms.Button With {.Text = "Close", .Bounds = New Rectangle(196, 76, 80, 28), .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "Customer (child form)"
        ClientSize = New Size(300, 120)
        StartPosition = FormStartPosition.CenterParent
        PrimaryBusinessObject = Customers
        Customers.ParentContainer = Me
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Name of the customer", .AutoSize = True, .Location = New Point(16, 14)})
        Controls.Add(NameBox)
        Controls.Add(CloseButton)
        NameBox.BusinessObject = Customers
        AcceptButton = CloseButton
    End Sub

    Private Sub CustomerChildForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Edit()
    End Sub

End Class
