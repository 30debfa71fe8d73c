Imports System.Runtime.InteropServices

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Stops a window from redrawing while a control changes several things at once (such as
    ''' selecting and formatting text), to hide the flicker. One window is locked at a time.
    ''' Where the Windows API is not there (Mono on Linux) the window simply keeps redrawing.
    ''' </summary>
    Public NotInheritable Class LockScreen

        <DllImport("user32.dll")>
        Private Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
        End Function

        Private Shared _Unavailable As Boolean = False

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Stops the window of the handle from redrawing until Unlock.
        ''' </summary>
        Public Shared Sub Lock(ByVal handle As IntPtr)
            CallLockWindowUpdate(handle)
        End Sub

        ''' <summary>
        ''' Lets the locked window redraw again.
        ''' </summary>
        Public Shared Sub Unlock()
            CallLockWindowUpdate(IntPtr.Zero)
        End Sub

        Private Shared Sub CallLockWindowUpdate(ByVal handle As IntPtr)
            If _Unavailable Then Return
            Try
                LockWindowUpdate(handle)
            Catch ex As DllNotFoundException
                _Unavailable = True
            Catch ex As EntryPointNotFoundException
                _Unavailable = True
            End Try
        End Sub

    End Class

End Namespace
