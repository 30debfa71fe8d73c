Namespace UI.Windows.Forms

    Partial Public Class IPControl

        ''' <summary>
        ''' Moves the system caret where the platform has user32's caret (Windows). Elsewhere (Mono
        ''' on Linux, which has no such entry point) the caret stays where the text box keeps it,
        ''' and painting goes on.
        ''' </summary>
        Private Shared Function SetCaretPos(ByVal x As Integer, ByVal y As Integer) As Integer
            Try
                Return NativeSetCaretPos(x, y)
            Catch ex As EntryPointNotFoundException
                Return 0
            Catch ex As DllNotFoundException
                Return 0
            End Try
        End Function

    End Class

End Namespace
