Imports System.Text.RegularExpressions
Imports VelmeNex.StrataFrame.UI.Windows.Forms

''' <summary>
''' The stand-alone editing controls: a date box with its calendar drop-down, a year planner of
''' month calendars, a tree whose check marks cascade, a syntax editor with line numbers, a rich
''' text box with its formatting tool strip, boxes that Enter moves through, and a button that
''' opens a wizard.
''' </summary>
Public Class ControlsDemoPage
    Inherits PanelManagerPage

    Friend ReadOnly DateEntry As New DateBox
    Friend ReadOnly WizardButton As New System.Windows.Forms.Button
    Friend ReadOnly Status As New System.Windows.Forms.Label
    Friend ReadOnly CalendarPanel As New System.Windows.Forms.Panel
    Friend ReadOnly Calendars As New ExtendedCalendarManager
    Friend ReadOnly Tree As New CheckedTreeView
    Friend ReadOnly Editor As New SyntaxEditor
    Friend ReadOnly LineNumbers As New SyntaxEditorLineNumbers
    Friend ReadOnly RichPanel As New System.Windows.Forms.Panel
    Friend ReadOnly Formatting As New RichTextToolStrip
    Friend ReadOnly RichText As New RichTextbox
    Friend ReadOnly TabOrder As New TabOrderController
    Friend ReadOnly OrderBoxes As New List(Of System.Windows.Forms.TextBox)

    Public Sub New()
        Name = "ControlsDemoPage"
        Dock = DockStyle.Fill

        AddLabel("Date (T, M, H, Y, R, F6, C):", 8, 11)
        DateEntry.SetBounds(190, 8, 110, 21)
        ' A cleared box reports EmptyValue, which is shown as "(none)" instead of a date.
        AddHandler DateEntry.ValueChanged, Sub() Status.Text = "Date: " & If(DateEntry.Value = DateEntry.EmptyValue, "(none)", DateEntry.Value.ToLongDateString())
        WizardButton.Text = "Open wizard..."
        WizardButton.SetBounds(320, 6, 110, 25)
        AddHandler WizardButton.Click, AddressOf WizardButton_Click
        Status.SetBounds(440, 11, 200, 18)
        Status.BackColor = Color.Transparent

        ' The panel is 480 wide, the width of the three 160-pixel calendars in a row, and 132
        ' high, one calendar's height.
        CalendarPanel.SetBounds(8, 38, 480, 132)
        Calendars.CalendarWidth = 160
        Calendars.CalendarHeight = 132
        Calendars.Columns = 3
        Calendars.ParentControl = CalendarPanel
        Calendars.MonthsToDisplay = 3
        ' A date picked in any of the calendars is echoed in the status label.
        AddHandler Calendars.DateChanged, Sub(s, e) Status.Text = "Picked: " & e.CalendarDate.ToShortDateString()

        Tree.SetBounds(8, 178, 170, 150)
        ' Color.Empty draws only the outline. The checked state is filled green and the
        ' intermediate state silver.
        Tree.UncheckedImage = StateImage(Color.Empty)
        Tree.CheckedImage = StateImage(Color.SeaGreen)
        Tree.IntermediateImage = StateImage(Color.Silver)
        Dim Root As New TreeNode("All reports")
        Dim Sales As TreeNode = Root.Nodes.Add("Sales")
        Sales.Nodes.Add("By region")
        Sales.Nodes.Add("By month")
        Root.Nodes.Add("Stock")
        ' Expanded before it joins the tree: an expand in the tree makes it ignore the next click.
        Root.ExpandAll()
        Tree.Nodes.Add(Root)
        Tree.SetNodeState(Root, False)

        LineNumbers.Width = 28
        Editor.SetBounds(218, 178, 270, 150)
        ' \b keeps matches to whole words, so "Dim" is blue but the "Dim" in "Dimension" is not.
        Editor.Keywords.Add(New ColorizedKeyWords With {.Regex = New Regex("\b(Dim|As|If|Then|End|Sub|Return)\b"), .ForeColor = Color.Blue})
        ' Colors everything from an apostrophe to the end of its line.
        Editor.Keywords.Add(New ColorizedKeyWords With {.Regex = New Regex("'.*"), .ForeColor = Color.Green})

        AddLabel("Enter moves on:", 500, 178)
        For Index As Integer = 0 To 2
            ' The boxes are named OrderBox0 to OrderBox2 from top to bottom.
            Dim Box As New System.Windows.Forms.TextBox With {.Name = "OrderBox" & Index}
            Box.SetBounds(500, 198 + Index * 28, 140, 21)
            OrderBoxes.Add(Box)
            Controls.Add(Box)
        Next
        ' The tab order runs last, middle, first, so Enter walks the boxes upwards.
        TabOrder.EnterAdvances = True
        TabOrder.SetTabOrder(OrderBoxes(2), 1)
        TabOrder.SetTabOrder(OrderBoxes(1), 2)
        TabOrder.SetTabOrder(OrderBoxes(0), 3)
        ' Raised when Enter passes the last stop of the tab order, here the top box.
        AddHandler TabOrder.TabOrderStopReached, Sub(s, e) Status.Text = "End of the tab order: back to the first box."

        RichPanel.SetBounds(8, 336, 632, 120)
        RichPanel.BorderStyle = BorderStyle.FixedSingle
        Formatting.Dock = DockStyle.Top
        RichText.Dock = DockStyle.Fill
        RichText.BorderStyle = BorderStyle.None
        RichText.FormattingToolStrip = Formatting
        ' The strip's own button images are blank placeholders, so the buttons get captions.
        For Each Caption As String In "cmdBold=B;cmdItalic=I;cmdUnderline=U;cmdStrikeout=S;cmdAlignLeft=L;cmdAlignCenter=C;cmdAlignRight=R;cmdUndo=Undo;cmdRedo=Redo;cmdDecreaseIndent=<;cmdIncreaseIndent=>;cmdBullets=*;cmdColor=Col;cmdPicture=Pic".Split(";"c)
            ' Each entry is "item=caption". For example, "cmdUndo=Undo" gives the strip item
            ' cmdUndo the caption Undo.
            Dim Parts() As String = Caption.Split("="c)
            Formatting.Items(Parts(0)).DisplayStyle = ToolStripItemDisplayStyle.Text
            Formatting.Items(Parts(0)).Text = Parts(1)
        Next
        ' The bold button's caption is itself drawn in bold.
        Formatting.Items("cmdBold").Font = New Font(Formatting.Font, FontStyle.Bold)
        RichText.Text = "Select a word and press the B button (or Ctrl+B) to make it bold."
        ' The Fill control is added before the Top strip. Docking then gives the strip the top
        ' edge first and the text box takes what is left; in the other order the strip would cover
        ' the text's first lines.
        RichPanel.Controls.Add(RichText)
        RichPanel.Controls.Add(Formatting)

        Controls.AddRange(New Control() {DateEntry, WizardButton, Status, CalendarPanel, Tree, LineNumbers, Editor, RichPanel})
        LineNumbers.Editor = Editor
        ' The sample lines are separated by vbLf. The keyword and comment patterns above color the
        ' matching lines.
        Editor.Text = "Sub Greet()" & vbLf & "    Dim Name As String = ""World""" & vbLf & "    ' Keywords are blue" & vbLf & "End Sub"
    End Sub

    Private Sub AddLabel(ByVal text As String, ByVal x As Integer, ByVal y As Integer)
        Controls.Add(New System.Windows.Forms.Label With {.Text = text, .AutoSize = True, .Location = New Point(x, y), .BackColor = Color.Transparent})
    End Sub

    ''' <summary>A 16-pixel check box picture for the tree's states (the framework's own are blank).</summary>
    Private Shared Function StateImage(ByVal fill As Color) As Image
        ' A 16 by 16 picture: a white ground, a gray square outline from 2 to 13 and, when filled,
        ' an 8 by 8 square inset at 4.
        Dim Picture As New Bitmap(16, 16)
        Using Canvas As Graphics = Graphics.FromImage(Picture)
            Canvas.Clear(Color.White)
            Canvas.DrawRectangle(Pens.DimGray, 2, 2, 11, 11)
            ' Color.Empty is not equal to any named or ARGB color, so only an explicit Empty skips
            ' the fill.
            If fill <> Color.Empty Then
                Using Brush As New SolidBrush(fill)
                    Canvas.FillRectangle(Brush, 4, 4, 8, 8)
                End Using
            End If
        End Using
        Return Picture
    End Function

    Private Sub WizardButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using Wizard As New WizardDemoForm
            ' Shows how the wizard closed, for example "Wizard: OK" or "Wizard: Cancel".
            Status.Text = "Wizard: " & Wizard.ShowDialog(FindForm()).ToString()
        End Using
    End Sub

End Class
