' A status strip on the browse dialog that shows a results message; SetStatusText puts the given
' string into its lblResults label.
Option Explicit On
Option Strict On

Imports System.Drawing

Namespace UI.Windows.Forms
    Friend Class BrowseDialogResultsStatusBar
        Inherits System.Windows.Forms.StatusStrip

#Region "Construction / Destruction "
        Public Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub
#End Region

#Region "Public Methods "

        ''' <summary>
        ''' Replaces any earlier message, so callers pass the full text each time.
        ''' </summary>
        Public Sub SetStatusText(ByVal Message As String)
            lblResults.Text = Message
        End Sub

#End Region

    End Class
End Namespace
