' Stand-in for SQL Server's membership database (SqlRoleProvider), which can't run here:
' keeps the roles and which user is in which role in memory for as long as the site runs.
' The members that the site calls work; the others throw NotSupportedException.
Imports System.Configuration.Provider
Imports System.Web.Security

Public Class MemoryRoleProvider
    Inherits RoleProvider

    Private ReadOnly members As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Public Overrides Sub CreateRole(roleName As String)
        SyncLock members
            If members.ContainsKey(roleName) Then Throw New ProviderException("The role '" & roleName & "' already exists.")
            members.Add(roleName, New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
        End SyncLock
    End Sub

    Public Overrides Function GetAllRoles() As String()
        SyncLock members
            Return members.Keys.ToArray()
        End SyncLock
    End Function

    ''' <summary>
    ''' Unlike SqlRoleProvider, which throws ProviderException when a user is already in a role, a
    ''' repeat add is absorbed by the set.
    ''' </summary>
    Public Overrides Sub AddUsersToRoles(usernames() As String, roleNames() As String)
        SyncLock members
            For Each roleName As String In roleNames
                Role(roleName).UnionWith(usernames)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Likewise a user not in the role is ignored here, where SqlRoleProvider throws.
    ''' </summary>
    Public Overrides Sub RemoveUsersFromRoles(usernames() As String, roleNames() As String)
        SyncLock members
            For Each roleName As String In roleNames
                Role(roleName).ExceptWith(usernames)
            Next
        End SyncLock
    End Sub

    Public Overrides Function GetRolesForUser(username As String) As String()
        SyncLock members
            Return members.Where(Function(r) r.Value.Contains(username)).Select(Function(r) r.Key).ToArray()
        End SyncLock
    End Function

    Private Function Role(roleName As String) As HashSet(Of String)
        Dim users As HashSet(Of String) = Nothing
        If Not members.TryGetValue(roleName, users) Then Throw New ProviderException("The role '" & roleName & "' was not found.")
        Return users
    End Function

    Public Overrides Property ApplicationName As String = "/"

    Public Overrides Function DeleteRole(roleName As String, throwOnPopulatedRole As Boolean) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersInRole(roleName As String, usernameToMatch As String) As String()
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUsersInRole(roleName As String) As String()
        Throw New NotSupportedException()
    End Function

    Public Overrides Function IsUserInRole(username As String, roleName As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function RoleExists(roleName As String) As Boolean
        Throw New NotSupportedException()
    End Function
End Class
