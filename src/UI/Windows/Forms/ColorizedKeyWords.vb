Imports System.Text.RegularExpressions

Namespace UI.Windows.Forms

    ''' <summary>
    ''' A set of key words that a SyntaxEditor or ColorizedTextBox formats alike: every match of
    ''' Regex takes the colours and font whose Change... flag is True.
    ''' </summary>
    Public Class ColorizedKeyWords

        ''' <summary>
        ''' The expression that finds the key words, for example "\b(Dim|As|End)\b".
        ''' </summary>
        Public Property Regex As Regex

        ''' <summary>
        ''' The text colour of the key words.
        ''' </summary>
        Public Property ForeColor As Color = Color.Blue

        ''' <summary>
        ''' The background colour of the key words.
        ''' </summary>
        Public Property BackColor As Color = Color.White

        ''' <summary>
        ''' The font of the key words.
        ''' </summary>
        Public Property Font As Font

        ''' <summary>
        ''' True to colour the key words with ForeColor.
        ''' </summary>
        Public Property ChangeForeColor As Boolean = True

        ''' <summary>
        ''' True to give the key words BackColor.
        ''' </summary>
        Public Property ChangeBackColor As Boolean

        ''' <summary>
        ''' True to give the key words Font.
        ''' </summary>
        Public Property ChangeFont As Boolean

    End Class

End Namespace
