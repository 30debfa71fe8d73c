Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' A two-page wizard with a progress indicator that steps with Next and Back. Next on the first
''' page is refused until the box is ticked; Finish closes the form with OK.
''' </summary>
Public Class WizardDemoForm
    Inherits StandardForm

    ''' <summary>
    ''' Wizard hosts both pages and takes Progress as its indicator, while AgreeBox and Refused live
    ''' on ChoosePage; ChoosePage_NextClicked reads AgreeBox and writes Refused.
    ''' </summary>
    Friend ReadOnly Wizard As New WizardControl
    Friend ReadOnly Progress As New ProgressIndicator
    Friend ReadOnly ChoosePage As New WizardPage
    Friend ReadOnly ConfirmPage As New WizardPage
    Friend ReadOnly AgreeBox As New System.Windows.Forms.CheckBox
    Friend ReadOnly Refused As New System.Windows.Forms.Label

    Public Sub New()
        Text = "Wizard example"
        ClientSize = New Size(620, 420)
        StartPosition = FormStartPosition.CenterParent

        Progress.Size = New Size(170, 230)
        ' One progress item per page, added in the same order as the pages are added to the wizard
        ' below.
        Progress.ItemCollection.Add(New ProgressIndicatorItem With {.Key = "choose", .Title = "Choose", .Description = "Tick the box to go on."})
        Progress.ItemCollection.Add(New ProgressIndicatorItem With {.Key = "confirm", .Title = "Confirm", .Description = "Finish closes the wizard."})

        ChoosePage.Name = "ChoosePage"
        ChoosePage.HeaderTitle = "Choose"
        ChoosePage.HeaderDetailText = "Step one of two: tick the box, then Next."
        AgreeBox.Text = "I have read the example"
        AgreeBox.SetBounds(200, 30, 250, 24)
        Refused.SetBounds(200, 60, 350, 24)
        Refused.ForeColor = Color.DarkRed
        ' Transparent backgrounds let the page's own background show behind the two controls.
        Refused.BackColor = Color.Transparent
        AgreeBox.BackColor = Color.Transparent
        ChoosePage.Controls.Add(AgreeBox)
        ChoosePage.Controls.Add(Refused)

        ConfirmPage.Name = "ConfirmPage"
        ConfirmPage.HeaderTitle = "Confirm"
        ConfirmPage.HeaderDetailText = "Step two of two: Finish, or Back to change your mind."
        ' The confirm page keeps no reference to this label, since nothing changes it later.
        ConfirmPage.Controls.Add(New System.Windows.Forms.Label With {.Text = "All set.", .AutoSize = True, .Location = New Point(200, 30), .BackColor = Color.Transparent})

        Wizard.Dock = DockStyle.Fill
        Wizard.ShowHelpButton = False
        Wizard.ProgressIndicatorInstance = Progress
        Wizard.ProgressIndicatorLeft = 8
        Wizard.ProgressIndicatorTop = 8
        Wizard.PageCollection.Add(ChoosePage)
        Wizard.PageCollection.Add(ConfirmPage)
        ' Only the first page vetoes Next, so the confirm page can always be finished or left with
        ' Back.
        AddHandler ChoosePage.NextClicked, AddressOf ChoosePage_NextClicked
        ' Setting DialogResult on a form shown with ShowDialog closes it, so Finish and Cancel
        ' both end the dialog with their own result.
        AddHandler Wizard.FinishClicked, Sub() DialogResult = DialogResult.OK
        AddHandler Wizard.CancelClicked, Sub() DialogResult = DialogResult.Cancel
        Controls.Add(Wizard)
    End Sub

    ''' <summary>Vetoes the step while the box is not ticked.</summary>
    Private Sub ChoosePage_NextClicked(ByVal e As NextBackEventArgs)
        ' Next is cancelled while the box is unticked; once it is ticked, the message is cleared
        ' so a stale refusal does not stay.
        e.CancelNavigation = Not AgreeBox.Checked
        Refused.Text = If(e.CancelNavigation, "Tick the box first.", "")
    End Sub

End Class
