Namespace UI.Windows.Forms
''' <summary>
''' Enumerated values used to describe part of a UI Control.
''' </summary>
''' <remarks>
''' </remarks>
Public Enum UIRectanglePart
    ''' <summary>
    ''' Top is 0, so it is the default rather than Full.
    ''' </summary>
    Top
    Bottom
    Full
End Enum
End Namespace
