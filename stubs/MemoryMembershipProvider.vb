' Stand-in for SQL Server's membership database (SqlMembershipProvider), which can't run here:
' keeps users (name, password, e-mail) in memory for as long as the site runs.
' The members that the site calls work; the others throw NotSupportedException.
Imports System.Web.Security

Public Class MemoryMembershipProvider
    Inherits MembershipProvider

    Private ReadOnly users As New Dictionary(Of String, MembershipUser)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly passwords As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Unlike SqlMembershipProvider, this stub checks neither the name nor the password, so it
    ''' never answers InvalidUserName or InvalidPassword, and it sets ProviderUserKey to the user
    ''' name where SqlMembershipProvider uses a Guid.
    ''' </summary>
    Public Overrides Function CreateUser(username As String, password As String, email As String, passwordQuestion As String, passwordAnswer As String, isApproved As Boolean, providerUserKey As Object, ByRef status As MembershipCreateStatus) As MembershipUser
        SyncLock users
            If users.ContainsKey(username) Then
                status = MembershipCreateStatus.DuplicateUserName
                Return Nothing
            End If
            Dim created As DateTime = DateTime.Now
            Dim user As New MembershipUser(Name, username, username, email, passwordQuestion, Nothing, isApproved, False, created, created, created, created, DateTime.MinValue)
            users.Add(username, user)
            passwords.Add(username, password)
            status = MembershipCreateStatus.Success
            Return user
        End SyncLock
    End Function

    ''' <summary>
    ''' Unlike SqlMembershipProvider, this ignores approval and lock-out and counts no failed
    ''' attempts.
    ''' </summary>
    Public Overrides Function ValidateUser(username As String, password As String) As Boolean
        SyncLock users
            Dim stored As String = Nothing
            Return passwords.TryGetValue(username, stored) AndAlso stored = password
        End SyncLock
    End Function

    ''' <summary>
    ''' deleteAllRelatedData is ignored: SqlMembershipProvider given True also drops the user's role
    ''' memberships, but those held by MemoryRoleProvider stay.
    ''' </summary>
    Public Overrides Function DeleteUser(username As String, deleteAllRelatedData As Boolean) As Boolean
        SyncLock users
            passwords.Remove(username)
            Return users.Remove(username)
        End SyncLock
    End Function

    Public Overrides Function GetAllUsers(pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Dim page As New MembershipUserCollection()
        SyncLock users
            totalRecords = users.Count
            For Each user As MembershipUser In users.Values.Skip(pageIndex * pageSize).Take(pageSize)
                page.Add(user)
            Next
        End SyncLock
        Return page
    End Function

    Public Overloads Overrides Function GetUser(username As String, userIsOnline As Boolean) As MembershipUser
        SyncLock users
            Dim user As MembershipUser = Nothing
            users.TryGetValue(username, user)
            Return user
        End SyncLock
    End Function

    Public Overrides Property ApplicationName As String = "/"

    Public Overloads Overrides Function GetUser(providerUserKey As Object, userIsOnline As Boolean) As MembershipUser
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ChangePassword(username As String, oldPassword As String, newPassword As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ChangePasswordQuestionAndAnswer(username As String, password As String, newPasswordQuestion As String, newPasswordAnswer As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByEmail(emailToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByName(usernameToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetNumberOfUsersOnline() As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetPassword(username As String, answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUserNameByEmail(email As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ResetPassword(username As String, answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function UnlockUser(userName As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub UpdateUser(user As MembershipUser)
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' This and the settings below throw, where SqlMembershipProvider returns the values from its
    ''' configuration.
    ''' </summary>
    Public Overrides ReadOnly Property EnablePasswordReset As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property EnablePasswordRetrieval As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property MaxInvalidPasswordAttempts As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property MinRequiredNonAlphanumericCharacters As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property MinRequiredPasswordLength As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordAttemptWindow As Integer
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordFormat As MembershipPasswordFormat
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordStrengthRegularExpression As String
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresQuestionAndAnswer As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresUniqueEmail As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property
End Class
