Namespace UI.Windows.Forms

    ''' <summary>
    ''' One formatting change to make to a rich text box: the range of text (StartIndex, Length)
    ''' and the colours and font to give it. Only the parts whose Change... flag is True are
    ''' applied.
    ''' </summary>
    Public Class FormattingChange

        ''' <summary>
        ''' The index of the first character of the range.
        ''' </summary>
        Public Property StartIndex As Integer

        ''' <summary>
        ''' The number of characters in the range.
        ''' </summary>
        Public Property Length As Integer

        ''' <summary>
        ''' True to give the range ForeColor.
        ''' </summary>
        Public Property ChangeForeColor As Boolean

        ''' <summary>
        ''' The text colour of the range.
        ''' </summary>
        Public Property ForeColor As Color

        ''' <summary>
        ''' True to give the range BackColor.
        ''' </summary>
        Public Property ChangeBackColor As Boolean

        ''' <summary>
        ''' The background colour of the range.
        ''' </summary>
        Public Property BackColor As Color

        ''' <summary>
        ''' True to give the range Font.
        ''' </summary>
        Public Property ChangeFont As Boolean

        ''' <summary>
        ''' The font of the range.
        ''' </summary>
        Public Property Font As Font

    End Class

End Namespace
