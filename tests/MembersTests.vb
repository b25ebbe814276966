''' <summary>
''' Drives the user and role methods of MCMembers.asmx on the running site, giving each test fresh
''' names so runs and tests don't collide. NewUser creates a user whose password is pw- plus the
''' name and whose e-mail is the name at example.com, failing the test unless the answer is ok;
''' later checks rely on those values. Answers are XML, read either as the root's text or as the
''' values of its string elements.
''' </summary>
Public Class MembersTests
    Private Const Service As String = "MCMembers.asmx"

    Private Shared Function NewUser() As String
        Dim user As String = NewName()
        Assert.Equal("ok", Post(Service, "CreateNewUser", "UserName", user, "Password", "pw-" & user, "UserEmail", user & "@example.com").Value)
        Return user
    End Function

    Private Shared Function Valid(user As String, password As String) As Boolean
        ' The service answers true or false as text, which Boolean.Parse reads.
        Return Boolean.Parse(Post(Service, "ValidateLogin", "UserName", user, "Password", password).Value)
    End Function

    <Fact>
    Public Sub CreateNewUserRefusesDuplicateName()
        Dim user As String = NewUser()
        Dim answer As String = Post(Service, "CreateNewUser", "UserName", user, "Password", "other", "UserEmail", "o@example.com").Value
        ' A duplicate still gets HTTP 200; the refusal shows as a message other than ok.
        Assert.NotEqual("ok", answer)
        Assert.NotEmpty(answer)
    End Sub

    <Fact>
    Public Sub ValidateLoginChecksPassword()
        Dim user As String = NewUser()
        Assert.True(Valid(user, "pw-" & user))
        Assert.False(Valid(user, "wrong"))
    End Sub

    <Fact>
    Public Sub CreatedRoleIsListed()
        Dim role As String = NewName()
        Assert.Equal("ok", Post(Service, "CreateRole", "roleName", role).Value)
        Assert.Contains(role, Values(Post(Service, "GetAllRoles"), "string"))
    End Sub

    <Fact>
    Public Sub UserRolesFollowAddAndRemove()
        Dim user As String = NewUser()
        Dim role As String = NewName()
        Post(Service, "CreateRole", "roleName", role)
        ' Both add and remove name the role in a field called newrole.
        Assert.Equal("ok", Post(Service, "AddUserToRole", "UserName", user, "newrole", role).Value)
        Assert.Equal({role}, Values(Post(Service, "GetUserRoles", "UserName", user), "string"))
        Assert.Equal("ok", Post(Service, "RemoveUserFromRole", "UserName", user, "newrole", role).Value)
        Assert.Empty(Values(Post(Service, "GetUserRoles", "UserName", user), "string"))
    End Sub

    <Fact>
    Public Sub GetAllUsersListsCreatedUsers()
        Dim first As String = NewUser()
        Dim second As String = NewUser()
        Dim users() As String = Values(Post(Service, "GetAllUsers"), "string")
        Assert.Contains(first, users)
        Assert.Contains(second, users)
        Assert.DoesNotContain("", users)
    End Sub

    <Fact>
    Public Sub GetUserInfoAnswersNameAndEmail()
        Dim user As String = NewUser()
        Dim info() As String = Values(Post(Service, "GetUserInfo", "UserName", user), "string")
        ' GetUserInfo answers the literal text Password, not the password, between name and
        ' e-mail; any further strings are not checked, and an unknown name gives none.
        Assert.Equal({user, "Password", user & "@example.com"}, info.Take(3))
        Assert.Empty(Values(Post(Service, "GetUserInfo", "UserName", NewName()), "string"))
    End Sub

    <Fact>
    Public Sub DeletedUserNoLongerValidates()
        Dim user As String = NewUser()
        Assert.Equal("true", Post(Service, "DeleteUser", "UserName", user).Value)
        Assert.False(Valid(user, "pw-" & user))
    End Sub
End Class
