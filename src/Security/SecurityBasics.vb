Namespace Security

    ''' <summary>
    ''' The user that the framework asks for permissions.
    ''' </summary>
    ''' <remarks>
    ''' There is no security module in this framework (no users, roles or stored permissions):
    ''' CurrentUser is a plain stand-in user to whom every permission key is allowed, so that
    ''' controls that check a permission key (such as the ListView's add, edit and delete keys)
    ''' work without one.
    ''' </remarks>
    Public NotInheritable Class SecurityBasics

        Private Shared ReadOnly _CurrentUser As New SecurityUser

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property CurrentUser As SecurityUser
            Get
                Return _CurrentUser
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The stand-in user of SecurityBasics: every permission key is allowed.
    ''' </summary>
    Public Class SecurityUser

        ''' <summary>
        ''' The permission of the user for the key: always Allow.
        ''' </summary>
        Public Function GetPermission(ByVal permissionKey As String) As PermissionInfo
            Return New PermissionInfo With {.PermissionKey = If(permissionKey, ""), .Action = PermissionAction.Allow}
        End Function

    End Class

End Namespace
