Namespace Data

    ''' <summary>
    ''' The event arguments of a business object's AfterSave (and after-undo) events.
    ''' </summary>
    Public Class AfterSaveUndoEventArgs
        Inherits EventArgs
    End Class

End Namespace
