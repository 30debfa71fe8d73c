Namespace Tools

    Public NotInheritable Class Exceptions

        ''' <summary>
        ''' The private constructor stops the class being instantiated, so callers use the shared
        ''' CreateExceptionDetails.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The type, message, source and stack trace of the exception and of each inner exception.
        ''' </summary>
        Public Shared Function CreateExceptionDetails(ByVal ex As Exception) As String
            Dim Details As New Text.StringBuilder
            Dim Level As Integer = 0
            ' Follows the InnerException chain until it ends, so passing Nothing returns an empty
            ' string.
            While ex IsNot Nothing
                ' Level counts the exceptions already written: the outermost gets no heading, and
                ' the first inner exception is headed "Inner exception 1".
                If Level > 0 Then Details.AppendLine().AppendLine("---- Inner exception " & Level & " ----")
                Details.AppendLine("Exception Type: " & ex.GetType().FullName)
                Details.AppendLine("Message: " & ex.Message)
                Details.AppendLine("Source: " & ex.Source)
                Details.AppendLine("Stack Trace:")
                Details.AppendLine(ex.StackTrace)
                ex = ex.InnerException
                Level += 1
            End While
            Return Details.ToString()
        End Function

    End Class

End Namespace
