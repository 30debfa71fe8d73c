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
            If Not TryWin32(Sub() Win32CreateCaret(handle, IntPtr.Zero, width, height)) Then CallDriver("CreateCaret", handle, width, height)
        End Sub

        ''' <summary>
        ''' Moves the caret to the point of the client area of its window.
        ''' </summary>
        Public Shared Sub SetPosition(ByVal x As Integer, ByVal y As Integer)
            If Not TryWin32(Sub() Win32SetCaretPos(x, y)) AndAlso _CaretHandle <> IntPtr.Zero Then CallDriver("SetCaretPos", _CaretHandle, x, y)
        End Sub

        ''' <summary>
        ''' Shows (True) or hides (False) the caret of the window.
        ''' </summary>
        Public Shared Sub SetVisible(ByVal handle As IntPtr, ByVal visible As Boolean)
            If Not TryWin32(Sub()
                                If visible Then Win32ShowCaret(handle) Else Win32HideCaret(handle)
                            End Sub) Then CallDriver("CaretVisible", handle, visible)
        End Sub

        ''' <summary>
        ''' Makes the user32 call; False, and user32 is not tried again, where it is missing.
        ''' </summary>
        Private Shared Function TryWin32(ByVal win32Call As Action) As Boolean
            If _Win32Missing Then Return False
            Try
                win32Call()
                Return True
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                _Win32Missing = True
                Return False
            End Try
        End Function

        Private Shared Sub CallDriver(ByVal name As String, ByVal ParamArray args() As Object)
            Dim Driver As Type = GetType(Control).Assembly.GetType(DriverTypeName)
            If Driver Is Nothing Then Return
            Dim Method As MethodInfo = Driver.GetMethod(name, Flags)
            If Method IsNot Nothing Then Method.Invoke(Nothing, args)
        End Sub

    End Class

End Namespace
