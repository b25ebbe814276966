Imports System.ComponentModel
Imports System.IO
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

<System.Web.Services.WebService(Namespace:="http://mailcenter.example/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class mcImageHost
  Inherits System.Web.Services.WebService

  <WebMethod()> _
  Public Function CreateMCHost(MCuName As String) As String
    Dim rslt As String = ""
    Dim p As String = Server.MapPath("~/host/" + MCuName + "/")
    If Not imagelist.IsInsideFolder(Server.MapPath("~/host/"), p) Then Return rslt
    If Not FileIO.FileSystem.DirectoryExists(p) Then   ' new directory under host
      Try
        FileIO.FileSystem.CreateDirectory(p)
      Catch ex As Exception
        rslt = ex.Message
        Return rslt
      End Try

      Dim dectypes() As String = Split("picture,background,button,logo,line", ",")
      Dim f As FileStream
      For Each i As String In dectypes
        f = New FileStream(p + i + ".txt", FileMode.Create, FileAccess.Write)
        f.Close()
      Next
      f = Nothing
      rslt = "ok"
    Else
      rslt = "Directory Exist."
    End If
    Return rslt
  End Function

  '~ get the status report for a mailshake for a user
  <WebMethod()> _
  Public Function GetMailStatus(username As String, mailID As String) As DataSet

    Dim ds As New DataSet                                               ' create new DB
    ds.Tables.Add("MailStatus")                                         ' create table
    Dim arr() As String = Split("SenderName,MailID,EmailAddress,RepIP,DateID,TimeID", ",")
    For Each c As String In arr                                         ' create table columns
      ds.Tables("MailStatus").Columns.Add(c)
    Next
    Dim spath As String = Server.MapPath("~/MailStatus/" + username + "/MailStatus.txt")
    If Not imagelist.IsInsideFolder(Server.MapPath("~/MailStatus/"), spath) Then Return Nothing
    Try
      ' Create an instance of StreamReader to read from a file.
      Using sr As New StreamReader(spath)
        Dim line As String
        ' Read the lines from the file until the end 
        ' of the file is reached.
        Do
          line = sr.ReadLine()
          If line Is Nothing Then Exit Do     ' end of file
          ' get the values from the tilde delimited line
          Dim astr() As String = Split(line, "~")
          If astr.Length < 6 Then Continue Do
          If (astr(1) = mailID) Then                                      ' status file for the specified mailshake
            Dim dr As DataRow = ds.Tables("MailStatus").NewRow()          ' create table row
            dr.BeginEdit()
            dr.Item(0) = astr(0)
            dr.Item(1) = astr(1)
            dr.Item(2) = astr(2)
            dr.Item(3) = astr(3)
            dr.Item(4) = astr(4)
            dr.Item(5) = astr(5)
            dr.EndEdit()
            ds.Tables("MailStatus").Rows.Add(dr)                         ' add row to the table
          End If
        Loop Until line Is Nothing
      End Using
    Catch ex As Exception
      Return Nothing
    End Try
    Return ds
  End Function

  '~ get the unsubscribed emails
  <WebMethod()> _
  Public Function GetUnSubscribe(username As String) As DataSet
    Dim ds As New DataSet                                               ' create new DB
    ds.Tables.Add("Unsubscribe")                                        ' create table
    Dim arr() As String = Split("SenderName,MailID,EmailAddress,RepIP,DateID,TimeID", ",")
    For Each c As String In arr                                         ' create table columns
      ds.Tables("Unsubscribe").Columns.Add(c)
    Next
    Dim spath As String = Server.MapPath("~/MailStatus/" + username + "/Unsubscribe.txt")
    If Not imagelist.IsInsideFolder(Server.MapPath("~/MailStatus/"), spath) Then Return Nothing
    Try
      ' Create an instance of StreamReader to read from a file.
      Using sr As New StreamReader(spath)
        Dim line As String
        ' Read the lines from the file until the end 
        ' of the file is reached.
        Do
          line = sr.ReadLine()
          If line Is Nothing Then Exit Do     ' end of file
          ' get the values from the tilde delimited line
          Dim astr() As String = Split(line, "~")
          If astr.Length < 6 Then Continue Do
          Dim dr As DataRow = ds.Tables("Unsubscribe").NewRow()          ' create table row
          dr.BeginEdit()
          dr.Item(0) = astr(0)
          dr.Item(1) = astr(1)
          dr.Item(2) = astr(2)
          dr.Item(3) = astr(3)
          dr.Item(4) = astr(4)
          dr.Item(5) = astr(5)
          dr.EndEdit()
          ds.Tables("Unsubscribe").Rows.Add(dr)                         ' add row to the table
        Loop Until line Is Nothing
      End Using
    Catch ex As Exception
      Return Nothing
    End Try
    Return ds
  End Function

  <WebMethod()> _
  Public Function TryMCHost() As String
    Return "ok"
  End Function

End Class
