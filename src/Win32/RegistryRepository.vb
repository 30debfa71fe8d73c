Imports Microsoft.Win32

Namespace Win32

    ''' <summary>
    ''' Per-user settings kept in the registry, under a key of HKEY_CURRENT_USER (on Mono, the
    ''' file-backed registry in the user's profile). Each read or write opens the key and closes it
    ''' again, so nothing stays open between calls.
    ''' </summary>
    Public Class RegistryRepository
        Implements IDisposable

        Private Const CurrentUserPrefix As String = "HKEY_CURRENT_USER\"
        Private Const CurrentUserShortPrefix As String = "HKCU\"

        Private _RegistryKey As String = ""
        Private _Disposed As Boolean

        ''' <summary>
        ''' The path of the key under HKEY_CURRENT_USER (for example "Software\Company\App\Browse");
        ''' a leading "HKEY_CURRENT_USER\" or "HKCU\" is dropped.
        ''' </summary>
        Public Property RegistryKey As String
            Get
                Return _RegistryKey
            End Get
            Set(ByVal value As String)
                Dim Path As String = If(value, "").Replace("/"c, "\"c).Trim("\"c)
                If Path.StartsWith(CurrentUserPrefix, StringComparison.OrdinalIgnoreCase) Then
                    Path = Path.Substring(CurrentUserPrefix.Length)
                ElseIf Path.StartsWith(CurrentUserShortPrefix, StringComparison.OrdinalIgnoreCase) Then
                    Path = Path.Substring(CurrentUserShortPrefix.Length)
                End If
                _RegistryKey = Path.Trim("\"c)
            End Set
        End Property

        ''' <summary>
        ''' The Int32 stored under the name; the default when the key or value is missing or does
        ''' not hold a whole number.
        ''' </summary>
        Public Function ReadInt32(ByVal name As String, ByVal defaultValue As Integer) As Integer
            Dim Value As Object = ReadValue(name)
            If Value Is Nothing Then Return defaultValue
            If TypeOf Value Is Integer Then Return CInt(Value)
            Dim Number As Integer
            If Integer.TryParse(Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, Number) Then Return Number
            Return defaultValue
        End Function

        ''' <summary>
        ''' The strings stored under the name (a multi-string value; a single string gives an array
        ''' of one); the default when the key or value is missing.
        ''' </summary>
        Public Function ReadStringArray(ByVal name As String, ByVal defaultValue() As String) As String()
            Dim Value As Object = ReadValue(name)
            If TypeOf Value Is String() Then Return CType(Value, String())
            If TypeOf Value Is String Then Return New String() {CStr(Value)}
            Return defaultValue
        End Function

        ''' <summary>
        ''' Stores the value under the name, creating the key when needed: an Int32 as a DWORD, a
        ''' string array as a multi-string, a Byte array as binary, anything else as its text.
        ''' Nothing removes the value.
        ''' </summary>
        Public Sub WriteValue(ByVal name As String, ByVal value As Object)
            Using Key As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey(CheckedKey())
                If value Is Nothing Then
                    Key.DeleteValue(name, False)
                ElseIf TypeOf value Is Integer OrElse TypeOf value Is String() OrElse TypeOf value Is Byte() OrElse TypeOf value Is String Then
                    Key.SetValue(name, value)
                Else
                    Key.SetValue(name, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the key with all its values and subkeys; nothing happens when it is missing.
        ''' </summary>
        Public Sub DeleteKey()
            Registry.CurrentUser.DeleteSubKeyTree(CheckedKey(), False)
        End Sub

        ''' <summary>
        ''' Ends the use of the repository; later calls throw ObjectDisposedException.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _Disposed = True
        End Sub

        Private Function ReadValue(ByVal name As String) As Object
            Dim Path As String = CheckedKey()
            Using Key As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey(Path)
                If Key Is Nothing Then Return Nothing
                Return Key.GetValue(name)
            End Using
        End Function

        Private Function CheckedKey() As String
            If _Disposed Then Throw New ObjectDisposedException(GetType(RegistryRepository).Name)
            If _RegistryKey.Length = 0 Then Throw New InvalidOperationException("The RegistryKey of the repository is not set.")
            Return _RegistryKey
        End Function

    End Class

End Namespace
