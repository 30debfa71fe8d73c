Namespace Security

    Public Enum PermissionAction
        Deny = 0
        Allow = 1
    End Enum

    ''' <summary>
    ''' The permission that a user has for one permission key.
    ''' </summary>
    Public Class PermissionInfo
        Public Property PermissionKey As String = ""
        Public Property Action As PermissionAction = PermissionAction.Deny
    End Class

End Namespace
