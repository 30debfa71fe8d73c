Namespace Messaging

    ''' <summary>
    ''' A message to show with MessageForm.ShowMessage: its texts, buttons, icon and sound.
    ''' </summary>
    Public Class MessageItem

        ''' <summary>
        ''' An identifier of the message, shown small under the text so that a user can quote it;
        ''' empty shows none.
        ''' </summary>
        Public Property EventID As String = ""

        ''' <summary>
        ''' The buttons offered.
        ''' </summary>
        Public Property MessageFunctionality As MessageFunction = MessageFunction.OK

        ''' <summary>
        ''' The icon shown beside the text.
        ''' </summary>
        Public Property MessageIcon As MessagingIcon = MessagingIcon.None

        ''' <summary>
        ''' The sound played when the message appears.
        ''' </summary>
        Public Property MessageSound As MessagingSounds = MessagingSounds.Default

        ''' <summary>
        ''' The message text.
        ''' </summary>
        Public Property Text As String = ""

        ''' <summary>
        ''' The caption of the message window.
        ''' </summary>
        Public Property Title As String = ""

    End Class

End Namespace
