Namespace UI.Windows.Forms

    ''' <summary>
    ''' The syntax a SyntaxEditor colours. Custom: the key words the developer puts in Keywords.
    ''' </summary>
    Public Enum SyntaxEditorLanguage
        Custom = 0
    End Enum

End Namespace
