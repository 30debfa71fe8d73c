Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace UI.Windows.Forms

    ''' <summary>
    ''' The system caret (the blinking bar of a text box) for controls that draw their own text.
    ''' It uses the Windows API; where that is not there (Mono on Linux) it uses the caret of the
    ''' Windows Forms driver, and where neither is there the calls do nothing. As in Windows, a
    ''' thread has one caret: SetPosition moves the caret last created.
    ''' </summary>
    Friend NotInheritable Class NativeCaret

        <DllImport("user32.dll", EntryPoint:="CreateCaret")>
        Private Shared Function Win32CreateCaret(ByVal hwnd As IntPtr, ByVal hBitmap As IntPtr, ByVal nWidth As Int32, ByVal nHeight As Int32) As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="HideCaret")>
        Private Shared Function Win32HideCaret(ByVal hwnd As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="ShowCaret")>
        Private Shared Function Win32ShowCaret(ByVal hwnd As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="SetCaretPos")>
        Private Shared Function Win32SetCaretPos(ByVal x As Int32, ByVal y As Int32) As Boolean
        End Function

        Private Const DriverTypeName As String = "System.Windows.Forms.XplatUI"
        Private Const Flags As BindingFlags = BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

        Private Shared _Win32Missing As Boolean = False
        Private Shared _CaretHandle As IntPtr = IntPtr.Zero

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Creates a solid caret of the size for the window, hidden until Show.
        ''' </summary>
        Public Shared Sub Create(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer)
            _CaretHandle = handle
            If Not _Win32Missing Then
                Try
                    Win32CreateCaret(handle, IntPtr.Zero, width, height)
                    Return
                Catch ex As Exception When IsMissingApi(ex)
                End Try
            End If
            CallDriver("CreateCaret", handle, width, height)
        End Sub

        ''' <summary>
        ''' Moves the caret to the point of the client area of its window.
        ''' </summary>
        Public Shared Sub SetPosition(ByVal x As Integer, ByVal y As Integer)
            If Not _Win32Missing Then
                Try
                    Win32SetCaretPos(x, y)
                    Return
                Catch ex As Exception When IsMissingApi(ex)
                End Try
            End If
            If _CaretHandle <> IntPtr.Zero Then CallDriver("SetCaretPos", _CaretHandle, x, y)
        End Sub

        ''' <summary>
        ''' Shows (True) or hides (False) the caret of the window.
        ''' </summary>
        Public Shared Sub SetVisible(ByVal handle As IntPtr, ByVal visible As Boolean)
            If Not _Win32Missing Then
                Try
                    If visible Then Win32ShowCaret(handle) Else Win32HideCaret(handle)
                    Return
                Catch ex As Exception When IsMissingApi(ex)
                End Try
            End If
            CallDriver("CaretVisible", handle, visible)
        End Sub

        Private Shared Function IsMissingApi(ByVal ex As Exception) As Boolean
            If TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException Then
                _Win32Missing = True
                Return True
            End If
            Return False
        End Function

        Private Shared Sub CallDriver(ByVal name As String, ByVal ParamArray args() As Object)
            Dim Driver As Type = GetType(Control).Assembly.GetType(DriverTypeName)
            If Driver Is Nothing Then Return
            Dim Method As MethodInfo = Driver.GetMethod(name, Flags)
            If Method IsNot Nothing Then Method.Invoke(Nothing, args)
        End Sub

    End Class

End Namespace
