' Wizard page that keeps the user from leaving in either direction while the current
' ApplicationData row breaks its rules: the Back and Next handlers both pass their event arguments
' to one helper, which cancels the move when CheckRulesOnRow returns False.
Option Strict On
Option Explicit On

Imports VelmeNex.StrataFrame.UI.Windows.Forms

Namespace Data

    Public Class ApplicationConnectionSettingsPage
        Inherits WizardPage

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        Private Sub ApplicationConnectionSettingsPage_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) _
         Handles MyBase.BackClicked
            CheckRulesBeforeNavigate(e)
        End Sub

        Private Sub ApplicationConnectionSettingsPage_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) _
         Handles MyBase.NextClicked
            CheckRulesBeforeNavigate(e)
        End Sub

        Private Sub CheckRulesBeforeNavigate(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs)
            ' The helper only ever sets the cancel flag; when the rules pass, the arguments are
            ' left untouched and the wizard moves as usual.
            If ApplicationData.CheckRulesOnRow(True) = False Then
                e.CancelNavigation = True
            End If
        End Sub

    End Class

End Namespace
