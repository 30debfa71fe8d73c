Namespace Strings

    ''' <summary>
    ''' String helpers.
    ''' </summary>
    Public Module StringBasics

        ''' <summary>
        ''' The path with a directory separator at its end: the path itself when it already ends
        ''' in one ("\" or "/"), else the path followed by Path.DirectorySeparatorChar. An empty
        ''' path (or Nothing) gives an empty string, never a root.
        ''' </summary>
        Public Function AddBS(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Return String.Empty
            Dim Last As Char = path(path.Length - 1)
            If Last = IO.Path.DirectorySeparatorChar OrElse Last = IO.Path.AltDirectorySeparatorChar OrElse Last = "\"c Then Return path
            Return path & IO.Path.DirectorySeparatorChar
        End Function

    End Module

End Namespace
