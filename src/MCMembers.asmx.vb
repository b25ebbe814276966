Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web.UI

Imports System.Web
Imports System.Security.Permissions
Imports System.Web.Security

<WebService(Namespace:="http://mailcenter.example/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class mcmembers
  Inherits System.Web.Services.WebService

  <WebMethod()> _
  Public Function ValidateLogin(UserName As String, Password As String) As Boolean

    Dim valid As Boolean = Membership.ValidateUser(UserName, Password)
    Return valid
  End Function


  <WebMethod()> _
  Public Function CreateNewUser(UserName As String, Password As String, UserEmail As String) As String
    Dim status As System.Web.Security.MembershipCreateStatus

    Try
      Dim newUser As MembershipUser = _
                  Membership.CreateUser(UserName, Password, UserEmail)

      If (newUser Is Nothing) Then
        Return GetErrorMessage(status)
      Else
        Return "ok"
      End If
    Catch e As Exception
      Return e.Message
    End Try
  End Function

  <WebMethod()> _
  Public Function AddUserToRole(UserName As String, newrole As String) As String
    Try
      Roles.AddUserToRole(UserName, newrole)
      Return "ok"
    Catch e As Exception
      Return e.Message
    End Try
  End Function

  <WebMethod()> _
  Public Function DeleteUser(UserName As String) As Boolean
    Return Membership.DeleteUser(UserName)
  End Function

  <WebMethod()> _
  Public Function RemoveUserFromRole(UserName As String, newrole As String) As String
    Try
      Roles.RemoveUserFromRole(UserName, newrole)
      Return "ok"
    Catch e As Exception
      Return e.Message
    End Try
  End Function

  <WebMethod()> _
  Public Function GetUserRoles(UserName As String) As String()
    Dim userRoles() As String = Roles.GetRolesForUser(UserName)
    Return userRoles
  End Function

  <WebMethod()> _
  Public Function GetAllRoles() As String()
    Dim roleList() As String = Roles.GetAllRoles()
    Return roleList
  End Function

  <WebMethod()> _
  Public Function CreateRole(roleName As String) As String
    Try
      Roles.CreateRole(roleName)
      Return "ok"
    Catch e As Exception
      Return e.Message
    End Try
  End Function

  <WebMethod()> _
  Public Function GetAllUsers() As String()
    Dim roles() As String = New String(-1) {}
    For Each m As MembershipUser In _
            Membership.GetAllUsers()
      ReDim Preserve roles(roles.Length)
      roles(UBound(roles)) = m.UserName
    Next
    Return roles

  End Function

  <WebMethod()> _
  Public Function GetUserInfo(UserName As String) As String()
    Dim roles(3) As String
    Dim roleInfo As MembershipUser = Membership.GetUser(UserName, False)
    If roleInfo Is Nothing Then Return Nothing
    roles(0) = roleInfo.UserName
    roles(1) = "Password"
    roles(2) = roleInfo.Email
    Return roles
  End Function


  Public Function GetErrorMessage(ByVal status As MembershipCreateStatus) As String
    Select Case status
      Case MembershipCreateStatus.DuplicateUserName
        Return "Username already exists. Please enter a different user name."

      Case MembershipCreateStatus.DuplicateEmail
        Return "A username for that e-mail address already exists. Please enter a different e-mail address."

      Case MembershipCreateStatus.InvalidPassword
        Return "The password provided is invalid. Please enter a valid password value."

      Case MembershipCreateStatus.InvalidEmail
        Return "The e-mail address provided is invalid. Please check the value and try again."

      Case MembershipCreateStatus.InvalidAnswer
        Return "The password retrieval answer provided is invalid. Please check the value and try again."

      Case MembershipCreateStatus.InvalidQuestion
        Return "The password retrieval question provided is invalid. Please check the value and try again."

      Case MembershipCreateStatus.InvalidUserName
        Return "The user name provided is invalid. Please check the value and try again."

      Case MembershipCreateStatus.ProviderError
        Return "The authentication provider returned an error. Please verify your entry and try again. If the problem persists, please contact your system administrator."

      Case MembershipCreateStatus.UserRejected
        Return "The user creation request has been canceled. Please verify your entry and try again. If the problem persists, please contact your system administrator."

      Case Else
        Return "An unknown error occurred. Please verify your entry and try again. If the problem persists, please contact your system administrator."
    End Select
  End Function

End Class              ' end of class
