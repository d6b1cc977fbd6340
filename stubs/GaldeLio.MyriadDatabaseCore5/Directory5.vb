' Stand-in for the maker's user directory (GaldeLio.Directory5): a user with preferences and
' permissions, as the playlist editor is given one.
Namespace Global.GaldeLio.Directory5

    Public Class Preferences
    End Class

    Public Class PermissionsList
        Inherits List(Of String)
    End Class

    Public Class MyriadPermissions
        Friend ReadOnly Granted As New HashSet(Of String)

        Public Sub SyncMyriadPermissionsFromPermissions(permissions As PermissionsList)
            Granted.Clear()
            Granted.UnionWith(permissions)
        End Sub
    End Class

    Public Class MyriadUser
        Public Property Preferences As Preferences
        Public Property PermissionsCollection As PermissionsList
        Public ReadOnly Property MyriadPermissions As New MyriadPermissions
    End Class

End Namespace
