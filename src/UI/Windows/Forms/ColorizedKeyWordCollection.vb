Namespace UI.Windows.Forms

    ''' <summary>
    ''' The key word sets of a SyntaxEditor or ColorizedTextBox, applied in order: where matches
    ''' of two sets overlap, the later set's formatting wins.
    ''' </summary>
    Public Class ColorizedKeyWordCollection
        Inherits System.Collections.ObjectModel.Collection(Of ColorizedKeyWords)
    End Class

End Namespace
