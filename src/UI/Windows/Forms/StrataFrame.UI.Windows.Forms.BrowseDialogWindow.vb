' A tool strip for the browse dialog whose Clear and Search buttons pass their clicks to the
' owning BrowseDialogWindow. BrowseForm must be set before either button is clicked, because both
' handlers call straight into the stored window.
Option Explicit On
Option Strict On

Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Data
Imports VelmeNex.StrataFrame.UI.Windows.Forms.Design

Namespace UI.Windows.Forms
    Friend Class BrowseDialogSearchToolStrip
        Inherits System.Windows.Forms.ToolStrip

        ''' <summary>
        ''' Set through BrowseForm; both click handlers use it without checking for Nothing.
        ''' </summary>
        Private _BrowseForm As BrowseDialogWindow

#Region "Construction / Destruction "
        Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub
#End Region

#Region "Public Properties "

        Friend Property BrowseForm() As BrowseDialogWindow
            Get
                Return _BrowseForm
            End Get
            Set(ByVal Value As BrowseDialogWindow)
                _BrowseForm = Value

            End Set
        End Property

#End Region   'Public Properties 

#Region "Event Handlers "

        ''' <summary>
        ''' All clearing work is left to the window's ClearControls.
        ''' </summary>
        Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
            _BrowseForm.ClearControls()

        End Sub

        ''' <summary>
        ''' The search itself runs in the window's ExecuteSearch.
        ''' </summary>
        Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
            _BrowseForm.ExecuteSearch()

        End Sub

#End Region

    End Class
End Namespace
