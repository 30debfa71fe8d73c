Namespace Messaging

    ''' <summary>
    ''' The buttons a message offers.
    ''' </summary>
    Public Enum MessageFunction
        ''' <summary>An OK button.</summary>
        OK = 0
        ''' <summary>OK and Cancel buttons.</summary>
        OKCancel = 1
        ''' <summary>Yes and No buttons.</summary>
        YesNo = 2
        ''' <summary>Yes, No and Cancel buttons.</summary>
        YesNoCancel = 3
    End Enum

    ''' <summary>
    ''' The button the user chose on a message.
    ''' </summary>
    Public Enum MessageFunctionType
        OK = 0
        Cancel = 1
        Yes = 2
        No = 3
    End Enum

    ''' <summary>
    ''' The icon shown beside the text of a message.
    ''' </summary>
    Public Enum MessagingIcon
        None = 0
        Information = 1
        Question = 2
        Warning = 3
        [Error] = 4
    End Enum

    ''' <summary>
    ''' The sound played when a message is shown.
    ''' </summary>
    Public Enum MessagingSounds
        ''' <summary>The system sound that goes with the message's icon (none for no icon).</summary>
        [Default] = 0
        ''' <summary>No sound.</summary>
        None = 1
        ''' <summary>The system exclamation sound, for asking to confirm an action that cannot be undone.</summary>
        ConfirmFailure = 2
    End Enum

    ''' <summary>
    ''' Where a window is placed inside its reference area (the screen's working area or a form):
    ''' the middle, or the middle of an edge, or a corner.
    ''' </summary>
    Public Enum MessagingCardinalPosition
        Center = 0
        North = 1
        NorthEast = 2
        East = 3
        SouthEast = 4
        South = 5
        SouthWest = 6
        West = 7
        NorthWest = 8
    End Enum

End Namespace
