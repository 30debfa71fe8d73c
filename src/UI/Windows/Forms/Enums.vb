Namespace UI.Windows.Forms

    Public Enum BorderToDraw
        Left = 0
        Right = 1
        Bottom = 2
    End Enum

    Public Enum RedrawOptions
        All = 0
        Title = 1
        Body = 2
        CloseButton = 3
        MinimizeButton = 4
        Symbols = 5
    End Enum

    Public Enum ListViewChildFormAction
        Add = 0
        Edit = 1
    End Enum

    Public Enum ListViewCancelChildFormExecutionAction
        None = 0
        StopAction = 1
    End Enum

    Public Enum ListViewImageKeyOrIndex
        ''' <summary>
        ''' Unassigned is the zero value, so a field of this enum holds it until something else is
        ''' set.
        ''' </summary>
        Unassigned = 0
        Key = 1
        ''' <summary>
        ''' UseKey and Key share the value 1, so they compare equal, and turning the value back into
        ''' a name may give either one.
        ''' </summary>
        UseKey = 1
        Index = 2
        UseIndex = 2
    End Enum

End Namespace
