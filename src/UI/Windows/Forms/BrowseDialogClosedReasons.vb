' Records why a browse dialog closed: the user either cancelled or chose a result.
Namespace UI.Windows.Forms
Public Enum BrowseDialogClosedReasons
    UserCancelled
    UserSelectedResult
End Enum
End Namespace
