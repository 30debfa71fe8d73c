' Blocks wizard navigation in either direction while the application row breaks its rules, with
' the Back and Next handlers both routed through one check.
Namespace Data
Public Class ApplicationConnectionSettingsPage
    Inherits UI.Windows.Forms.WizardPage

    Private Sub ApplicationConnectionSettingsPage_BackClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles MyBase.BackClicked
        CheckRulesBeforeNavigate(e)
    End Sub

    Private Sub ApplicationConnectionSettingsPage_NextClicked(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs) Handles MyBase.NextClicked
        CheckRulesBeforeNavigate(e)
    End Sub

    Private Sub CheckRulesBeforeNavigate(ByVal e As VelmeNex.StrataFrame.UI.Windows.Forms.NextBackEventArgs)
        ' When CheckRulesOnRow(True) returns False, setting CancelNavigation keeps the wizard on
        ' this page; a passing row lets the move go ahead unchanged.
        If Not ApplicationData.CheckRulesOnRow(True) Then
            e.CancelNavigation = True
        End If
    End Sub
End Class
End Namespace
