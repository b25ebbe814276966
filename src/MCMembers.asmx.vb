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

  ''' <summary>
  ''' Membership.ValidateUser checks the name and password against the configured membership
  ''' provider and returns only True or False, so a failed login gives the caller no reason.
  ''' </summary>
  <WebMethod()> _
  Public Function ValidateLogin(UserName As String, Password As String) As Boolean

    Return Membership.ValidateUser(UserName, Password)
  End Function


  <WebMethod()> _
  Public Function CreateNewUser(UserName As String, Password As String, UserEmail As String) As String
    Dim status As System.Web.Security.MembershipCreateStatus

    ' Membership.CreateUser without a status argument reports failure by throwing, so the Catch
    ' block produces the result; success returns the literal "ok", which callers must compare
    ' against exactly.
    Try
      Dim newUser As MembershipUser = _
                  Membership.CreateUser(UserName, Password, UserEmail)

      If (newUser Is Nothing) Then
        Return GetErrorMessage(status)
      Else
        Return "ok"
      End If
    Catch e As Exception
      ' The exception message is returned as the result instead of reaching the client as a SOAP
      ' fault.
      Return e.Message
    End Try
  End Function

  ''' <summary>
  ''' Same "ok"-or-message convention as CreateNewUser: any error from the role provider, such as an
  ''' unknown role, comes back as text.
  ''' </summary>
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
    ' The provider's Boolean is returned directly; nothing is caught here, so a provider exception
    ' reaches the client as a SOAP fault.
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
    ' Unlike the string-returning role methods, errors here are not caught.
    Return Roles.GetRolesForUser(UserName)
  End Function

  <WebMethod()> _
  Public Function GetAllRoles() As String()
    Return Roles.GetAllRoles()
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
    ' Starts from a zero-length array, so a store with no users returns an empty array rather than
    ' Nothing.
    Dim users() As String = New String(-1) {}
    For Each m As MembershipUser In _
            Membership.GetAllUsers()
      ' ReDim Preserve grows the array by one per user, copying it each time: with three users the
      ' length goes 0, 1, 2, 3, and each name lands in the newest last slot.
      ReDim Preserve users(users.Length)
      users(UBound(users)) = m.UserName
    Next
    Return users

  End Function

  <WebMethod()> _
  Public Function GetUserInfo(UserName As String) As String()
    ' info(3) declares four slots (indices 0 to 3); only the first three are filled, so index 3
    ' stays Nothing.
    Dim info(3) As String
    ' Passing False reads the user without updating their last-activity time or marking them
    ' online.
    Dim member As MembershipUser = Membership.GetUser(UserName, False)
    ' An unknown user name yields Nothing instead of an array.
    If member Is Nothing Then Return Nothing
    info(0) = member.UserName
    ' The second slot holds the fixed text "Password", not the user's password.
    info(1) = "Password"
    info(2) = member.Email
    Return info
  End Function


  ''' <summary>
  ''' Maps each MembershipCreateStatus value to a user-facing sentence; any value not listed,
  ''' including Success, falls to the generic text. It is public but not a WebMethod, so clients
  ''' cannot call it.
  ''' </summary>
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
