Namespace UI

    ''' <summary>
    ''' An error of a framework control, such as a list that could not fill itself.
    ''' </summary>
    Public Class UIException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
