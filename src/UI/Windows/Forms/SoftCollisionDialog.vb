' Dialog form that shows a row collision and lets the user accept or cancel it. The caller sets
' Collision, which is passed straight to lvCollisions, shows the form, then reads the DialogResult
' set by the OK or Cancel button.
Imports VelmeNex.StrataFrame.Data

Namespace UI.Windows.Forms
''' -----------------------------------------------------------------------------
''' Class	 : SoftCollisionDialog
''' -----------------------------------------------------------------------------
Public Class SoftCollisionDialog
    Inherits StandardForm

#Region " Constructors "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Hidden stops the designer from serializing this value; the form keeps no copy and reads and
    ''' writes lvCollisions directly.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Collision() As RowCollision
        Get
            Return lvCollisions.Collision
        End Get
        Set(ByVal Value As RowCollision)
            lvCollisions.Collision = Value
        End Set
    End Property

#End Region

#Region " Event Handlers "

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' On a form shown with ShowDialog, setting DialogResult closes it and returns OK to the
        ' caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

End Class
End Namespace
