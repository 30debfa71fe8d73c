Imports System.Globalization
Imports VelmeNex.StrataFrame.UI

Namespace Messaging

    ''' <summary>
    ''' The modal message window of the framework: a text, an optional icon and the buttons of a
    ''' MessageFunction. ShowMessage and ShowMessageByKey show it with ShowDialog and return the
    ''' button chosen. Closing the window without a button (Esc, the close box) answers as the
    ''' last button does: Cancel, or No for Yes/No, or OK for OK alone.
    ''' </summary>
    ''' <remarks>
    ''' MessageShown is raised each time a message window has been shown, so that code with no user
    ''' in front of it (a unit test, for example) can answer it through Choose.
    ''' </remarks>
    Public Class MessageForm
        Inherits Form

        Private Const Spacing As Integer = 12
        Private Const IconSize As Integer = 32
        Private Const MaxTextWidth As Integer = 420
        Private Const ButtonWidth As Integer = 80
        Private Const ButtonHeight As Integer = 26
        Private Const ButtonGap As Integer = 6

        ''' <summary>
        ''' The built-in texts of the framework's own message keys (title, text, buttons), used
        ''' when the application registers no text for them.
        ''' </summary>
        Private Shared ReadOnly _BuiltInMessages As New Dictionary(Of String, MessageItem)(StringComparer.OrdinalIgnoreCase) From {
            {"DateTimePicker_DateGreaterThanNow", New MessageItem With {
                .Title = "Verify Date",
                .Text = "The date entered is {0} day(s) after today ({1:d}). Do you want to keep it?",
                .MessageFunctionality = MessageFunction.OKCancel}},
            {"DateTimePicker_DateLessThan30DaysPrevious", New MessageItem With {
                .Title = "Verify Date",
                .Text = "The date entered is {0} days before today ({1:d}). Do you want to keep it?",
                .MessageFunctionality = MessageFunction.OKCancel}}}

        ''' <summary>
        ''' Raised on the UI thread each time a message window has been shown; the sender is the
        ''' MessageForm, which the handler may answer with Choose.
        ''' </summary>
        Public Shared Event MessageShown As EventHandler

        Private ReadOnly _Message As MessageItem
        Private _Result As MessageFunctionType

        Private Sub New(ByVal message As MessageItem)
            _Message = message
            Text = If(message.Title, "")
            Font = SystemFonts.MessageBoxFont
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            KeyPreview = True

            Dim Picture As Image = IconImage(message.MessageIcon)
            Dim TextLeft As Integer = Spacing
            Dim ContentBottom As Integer = Spacing
            If Picture IsNot Nothing Then
                Controls.Add(New PictureBox With {.Image = Picture, .SizeMode = PictureBoxSizeMode.Zoom, .Bounds = New Rectangle(Spacing, Spacing, IconSize, IconSize)})
                TextLeft += IconSize + Spacing
                ContentBottom = Spacing + IconSize
            End If

            Dim MessageText As String = If(message.Text, "")
            Dim TextSize As Size = TextRenderer.MeasureText(MessageText, Font, New Size(MaxTextWidth, 0), TextFormatFlags.WordBreak)
            TextSize.Width += 4
            Controls.Add(New Label With {.Text = MessageText, .AutoSize = False, .UseMnemonic = False, .Bounds = New Rectangle(New Point(TextLeft, Spacing), TextSize)})
            ContentBottom = Math.Max(ContentBottom, Spacing + TextSize.Height)

            ' The buttons, in reading order; the last one answers a close without a choice.
            Dim Answers As New List(Of MessageFunctionType)
            Select Case message.MessageFunctionality
                Case MessageFunction.OKCancel
                    Answers.AddRange({MessageFunctionType.OK, MessageFunctionType.Cancel})
                Case MessageFunction.YesNo
                    Answers.AddRange({MessageFunctionType.Yes, MessageFunctionType.No})
                Case MessageFunction.YesNoCancel
                    Answers.AddRange({MessageFunctionType.Yes, MessageFunctionType.No, MessageFunctionType.Cancel})
                Case Else
                    Answers.Add(MessageFunctionType.OK)
            End Select
            _Result = Answers(Answers.Count - 1)

            Dim ButtonsTop As Integer = ContentBottom + Spacing + 4
            Dim ButtonsWidth As Integer = Answers.Count * ButtonWidth + (Answers.Count - 1) * ButtonGap
            Dim EventLabel As Label = Nothing
            Dim EventWidth As Integer = 0
            If Not String.IsNullOrEmpty(message.EventID) Then
                EventLabel = New Label With {.Text = RetrieveTextValue("MessageForm_EventID", "Event") & " " & message.EventID, .AutoSize = True, .ForeColor = SystemColors.GrayText, .UseMnemonic = False}
                EventWidth = TextRenderer.MeasureText(EventLabel.Text, Font).Width + Spacing
            End If
            Dim FormWidth As Integer = Math.Max(TextLeft + TextSize.Width + Spacing, Math.Max(Spacing + EventWidth + ButtonsWidth + Spacing, 220))
            ClientSize = New Size(FormWidth, ButtonsTop + ButtonHeight + Spacing)

            Dim ButtonLeft As Integer = FormWidth - Spacing - ButtonsWidth
            For Each Answer As MessageFunctionType In Answers
                Dim Choice As MessageFunctionType = Answer
                Dim AnswerButton As New Button With {.Text = ButtonText(Answer), .Bounds = New Rectangle(ButtonLeft, ButtonsTop, ButtonWidth, ButtonHeight), .Tag = Answer}
                AddHandler AnswerButton.Click, Sub() Choose(Choice)
                Controls.Add(AnswerButton)
                If AcceptButton Is Nothing Then AcceptButton = AnswerButton
                CancelButton = AnswerButton
                ButtonLeft += ButtonWidth + ButtonGap
            Next
            If EventLabel IsNot Nothing Then
                EventLabel.Location = New Point(Spacing, ButtonsTop + (ButtonHeight - EventLabel.PreferredHeight) \ 2)
                Controls.Add(EventLabel)
            End If
        End Sub

        ''' <summary>
        ''' The message shown.
        ''' </summary>
        Public ReadOnly Property Message As MessageItem
            Get
                Return _Message
            End Get
        End Property

        ''' <summary>
        ''' The button chosen; until one is, the answer a close without a choice gives.
        ''' </summary>
        Public ReadOnly Property Result As MessageFunctionType
            Get
                Return _Result
            End Get
        End Property

        ''' <summary>
        ''' Answers the message as the button of the answer does and closes the window. An answer
        ''' the message offers no button for throws ArgumentException.
        ''' </summary>
        Public Sub Choose(ByVal answer As MessageFunctionType)
            Dim Offered As Boolean = False
            For Each Item As Control In Controls
                If TypeOf Item Is Button AndAlso answer.Equals(Item.Tag) Then Offered = True
            Next
            If Not Offered Then Throw New ArgumentException("The message offers no " & answer.ToString() & " button.", "answer")
            _Result = answer
            Close()
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            PlaySound()
            RaiseEvent MessageShown(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Shows the message as a modal window over the owner (the active window when Nothing)
        ''' and returns the button chosen.
        ''' </summary>
        Public Shared Function ShowMessage(ByVal message As MessageItem, Optional ByVal owner As IWin32Window = Nothing) As MessageFunctionType
            If message Is Nothing Then Throw New ArgumentNullException("message")
            Dim OwnerControl As Control = TryCast(owner, Control)
            If OwnerControl IsNot Nothing AndAlso (OwnerControl.IsDisposed OrElse Not OwnerControl.Visible) Then owner = Nothing
            Using Dialog As New MessageForm(message)
                If owner Is Nothing Then
                    Dialog.StartPosition = FormStartPosition.CenterScreen
                    Dialog.ShowDialog()
                Else
                    Dialog.StartPosition = FormStartPosition.CenterParent
                    Dialog.ShowDialog(owner)
                End If
                Return Dialog.Result
            End Using
        End Function

        ''' <summary>
        ''' Shows the message registered under the key (see UI.Localization) and returns the button
        ''' chosen. The text is that of the key, formatted with the arguments when there are any
        ''' ({0}, {1}, ...). The caption is the text of the key followed by "_Title", and the buttons
        ''' are named (OK, OKCancel, YesNo, YesNoCancel) by the text of the key followed by
        ''' "_Function". Without a "_Function" text, a text ending in "?" gets Yes and No, any
        ''' other OK and Cancel. The framework's own keys have built-in English texts; an unknown
        ''' key shows the key itself.
        ''' </summary>
        Public Shared Function ShowMessageByKey(ByVal key As String, ByVal ParamArray args() As Object) As MessageFunctionType
            Dim BuiltIn As MessageItem = Nothing
            If key IsNot Nothing Then _BuiltInMessages.TryGetValue(key, BuiltIn)
            Dim Item As New MessageItem
            Item.Text = RetrieveTextValue(key, If(BuiltIn IsNot Nothing, BuiltIn.Text, key))
            If args IsNot Nothing AndAlso args.Length > 0 Then
                Try
                    Item.Text = String.Format(CultureInfo.CurrentCulture, Item.Text, args)
                Catch ex As FormatException
                    ' A text with no valid placeholders is shown as it is.
                End Try
            End If
            Item.Title = RetrieveTextValue(key & "_Title", If(BuiltIn IsNot Nothing, BuiltIn.Title, ""))

            Dim FunctionName As String = RetrieveTextValue(key & "_Function", "").Trim()
            Dim Functionality As MessageFunction
            If FunctionName.Length > 0 AndAlso [Enum].TryParse(FunctionName, True, Functionality) AndAlso [Enum].IsDefined(GetType(MessageFunction), Functionality) Then
                Item.MessageFunctionality = Functionality
            ElseIf BuiltIn IsNot Nothing Then
                Item.MessageFunctionality = BuiltIn.MessageFunctionality
            ElseIf Item.Text.TrimEnd().EndsWith("?") Then
                Item.MessageFunctionality = MessageFunction.YesNo
            Else
                Item.MessageFunctionality = MessageFunction.OKCancel
            End If

            Select Case Item.MessageFunctionality
                Case MessageFunction.YesNo, MessageFunction.YesNoCancel
                    Item.MessageIcon = MessagingIcon.Question
                Case MessageFunction.OKCancel
                    Item.MessageIcon = MessagingIcon.Warning
                Case Else
                    Item.MessageIcon = MessagingIcon.Information
            End Select
            Return ShowMessage(Item)
        End Function

        Private Shared Function IconImage(ByVal icon As MessagingIcon) As Image
            Select Case icon
                Case MessagingIcon.Information
                    Return SystemIcons.Information.ToBitmap()
                Case MessagingIcon.Question
                    Return SystemIcons.Question.ToBitmap()
                Case MessagingIcon.Warning
                    Return SystemIcons.Warning.ToBitmap()
                Case MessagingIcon.Error
                    Return SystemIcons.Error.ToBitmap()
                Case Else
                    Return Nothing
            End Select
        End Function

        Private Shared Function ButtonText(ByVal answer As MessageFunctionType) As String
            Select Case answer
                Case MessageFunctionType.Yes
                    Return RetrieveTextValue("MessageForm_Yes", "&Yes")
                Case MessageFunctionType.No
                    Return RetrieveTextValue("MessageForm_No", "&No")
                Case MessageFunctionType.Cancel
                    Return RetrieveTextValue("MessageForm_Cancel", "Cancel")
                Case Else
                    Return RetrieveTextValue("MessageForm_OK", "OK")
            End Select
        End Function

        Private Sub PlaySound()
            Dim Sound As Media.SystemSound = Nothing
            Select Case _Message.MessageSound
                Case MessagingSounds.ConfirmFailure
                    Sound = Media.SystemSounds.Exclamation
                Case MessagingSounds.Default
                    Select Case _Message.MessageIcon
                        Case MessagingIcon.Information
                            Sound = Media.SystemSounds.Asterisk
                        Case MessagingIcon.Question
                            Sound = Media.SystemSounds.Question
                        Case MessagingIcon.Warning
                            Sound = Media.SystemSounds.Exclamation
                        Case MessagingIcon.Error
                            Sound = Media.SystemSounds.Hand
                    End Select
            End Select
            If Sound Is Nothing Then Return
            Try
                Sound.Play()
            Catch ex As Exception
                ' A machine without sound shows the message silently.
            End Try
        End Sub

    End Class

End Namespace
