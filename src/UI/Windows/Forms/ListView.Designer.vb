Namespace UI.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListView
    Inherits System.Windows.Forms.ListView

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            'Get rid of the events, prevent possible memory leaks
            Try
                Me.RemoveBusinessObjectHandlers()
            Catch ex As Exception
                'Nothing to do
            End Try

            Try
                If Me._AddObject IsNot Nothing Then
                    Me.RemoveClickEventHandler(Me._AddObject)
                End If

                If Me._EditObject IsNot Nothing Then
                    Me.RemoveClickEventHandler(Me._EditObject)
                End If

                If Me._DeleteObject IsNot Nothing Then
                    Me.RemoveClickEventHandler(Me._DeleteObject)
                End If
            Catch ex As Exception
                'Nothing to do
            End Try
        End If

        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer.  Do not modify it
    'using the code editor.
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ListView
        '
        Me.CausesValidation = False
        Me.FullRowSelect = True
        Me.HideSelection = False
        Me.MultiSelect = False
        Me.View = System.Windows.Forms.View.Details
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
