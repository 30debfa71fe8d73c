' Lists the visual states an appointment button can have, including a combined selected-and-hover
' state.
Namespace UI.Windows.Forms
Public Enum AppointmentButtonState
    Normal
    Selected
    Down
    Hover
    Disabled
    SelectedHover
End Enum
End Namespace
