Namespace Business

    Partial Public Class BusinessLayer

        Private ReadOnly _PrimaryKeyPostPreSaveValues As New PrimaryKeyPostPreSaveValueCollection

        ''' <summary>
        ''' Raised by Save once the rows are written.
        ''' </summary>
        Public Event AfterSave(ByVal e As Data.AfterSaveUndoEventArgs)

        ''' <summary>
        ''' The temporary primary keys of the rows added since the last save, each with the key
        ''' that the save gave the row; controls that keep keys (the ListView's item tags) update
        ''' them after the save (filled by Save).
        ''' </summary>
        Public ReadOnly Property PrimaryKeyPostPreSaveValues As PrimaryKeyPostPreSaveValueCollection
            Get
                Return _PrimaryKeyPostPreSaveValues
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The temporary (pre-save) primary key values of saved rows, each with its stored
    ''' (post-save) value.
    ''' </summary>
    Public Class PrimaryKeyPostPreSaveValueCollection

        Private ReadOnly _Values As New Dictionary(Of Object, Object)

        Public Sub Add(ByVal preSaveValue As Object, ByVal postSaveValue As Object)
            _Values(preSaveValue) = postSaveValue
        End Sub

        Public Sub Clear()
            _Values.Clear()
        End Sub

        Public Function ContainsPrePkValue(ByVal preSaveValue As Object) As Boolean
            Return preSaveValue IsNot Nothing AndAlso _Values.ContainsKey(preSaveValue)
        End Function

        ''' <summary>
        ''' The stored value of the temporary key; the key itself when it was not replaced.
        ''' </summary>
        Public Function GetPostValue(ByVal preSaveValue As Object) As Object
            Dim PostValue As Object = Nothing
            If preSaveValue IsNot Nothing AndAlso _Values.TryGetValue(preSaveValue, PostValue) Then Return PostValue
            Return preSaveValue
        End Function

    End Class

End Namespace
