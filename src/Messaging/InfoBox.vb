Namespace Messaging

    ''' <summary>
    ''' Message boxes of a fixed kind, shown through MessageForm.
    ''' </summary>
    Public NotInheritable Class InfoBox

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Shows an error message with an OK button and the error icon and sound, modal over the
        ''' owner (the active window when Nothing), and returns the button chosen (OK).
        ''' </summary>
        Public Shared Function ErrorBox(ByVal title As String, ByVal message As String, Optional ByVal owner As IWin32Window = Nothing) As MessageFunctionType
            Return MessageForm.ShowMessage(New MessageItem With {
                .Title = title,
                .Text = message,
                .MessageFunctionality = MessageFunction.OK,
                .MessageIcon = MessagingIcon.Error,
                .MessageSound = MessagingSounds.Default}, owner)
        End Function

    End Class

End Namespace
