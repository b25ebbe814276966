Imports System.IO

Public Class ImageHostTests
    Private Const Service As String = "mcImageHost.asmx"

    <Fact>
    Public Sub TryMCHostAnswersOk()
        Assert.Equal("ok", Post(Service, "TryMCHost").Value)
    End Sub

    <Fact>
    Public Sub CreateMCHostMakesEmptyListsOnce()
        Dim user As String = NewName()
        Assert.Equal("ok", Post(Service, "CreateMCHost", "MCuName", user).Value)
        ' CreateMCHost must make all five list files in host/<user>/, each empty, so a length of 0
        ' is expected for every one.
        For Each list As String In {"picture", "background", "button", "logo", "line"}
            Assert.Equal(0, New FileInfo(Path.Combine(Root, "host", user, list & ".txt")).Length)
        Next
        ' A second call for the same user finds the folder and answers this text instead of ok.
        Assert.Equal("Directory Exist.", Post(Service, "CreateMCHost", "MCuName", user).Value)
    End Sub

    ' A user made by CreateMCHost whose logo list holds x.png and y.png.
    Private Shared Function HostWithLogoList() As String
        Dim user As String = NewName()
        Post(Service, "CreateMCHost", "MCuName", user)
        ' Overwrites the empty logo.txt that CreateMCHost made.
        WriteLines("host/" & user & "/logo.txt", "x.png", "y.png")
        Return user
    End Function

    <Fact>
    Public Sub FileListShowsHostedList()
        Dim user As String = HostWithLogoList()
        Dim page As String = GetPage("mcFileList.aspx?folder=logo&uname=" & user)
        ' Logo images are 100 wide; il lists the names comma-joined in file order.
        Assert.Contains("<img src=""host/" & user & "/y.png"" alt=""y.png"" width=""100""", page)
        Assert.Equal("x.png,y.png", FileList(page))
        ' CreateMCHost made no banner.txt, but the page still reads it when folder names it, and
        ' shows banner images 350 wide with each name in its own cell.
        WriteLines("host/" & user & "/banner.txt", "top.png")
        page = GetPage("mcFileList.aspx?folder=banner&uname=" & user)
        Assert.Contains(">top.png</td>", page)
        Assert.Contains("<img src=""host/" & user & "/top.png"" alt=""top.png"" width=""350""", page)
    End Sub

    <Fact>
    Public Sub FileListDeleteRemovesFileAndListEntry()
        Dim user As String = HostWithLogoList()
        ' With no lines this makes an empty x.png, so the delete has a real file to remove.
        WriteLines("host/" & user & "/x.png")
        Dim page As String = GetPage("mcFileList.aspx?folder=logo&uname=" & user & "&cmnd=del&fln=x.png")
        Assert.False(File.Exists(Path.Combine(Root, "host", user, "x.png")))
        Assert.Equal({"y.png"}, File.ReadAllLines(Path.Combine(Root, "host", user, "logo.txt")))
        Assert.Equal("y.png", FileList(page))
    End Sub

    <Fact>
    Public Sub GetMailStatusReturnsRowsOfTheMailAsked()
        Dim user As String = NewName()
        ' Fields are split by ~, the second being the mail ID and the third the address, so rows
        ' one and three match ID 7.
        WriteLines("MailStatus/" & user & "/MailStatus.txt", "Ann~7~a@example.com~127.0.0.1~20261215~1000",
                   "Ann~8~b@example.com~127.0.0.1~20261215~1001", "Ann~7~c@example.com~127.0.0.1~20261215~1002")
        Assert.Equal({"a@example.com", "c@example.com"}, Values(Post(Service, "GetMailStatus", "username", user, "mailID", "7"), "EmailAddress"))
        ' A user with no MailStatus.txt gets an empty answer, not an error.
        Assert.Empty(Post(Service, "GetMailStatus", "username", NewName(), "mailID", "7").Elements())
    End Sub

    <Fact>
    Public Sub GetUnSubscribeReturnsEveryRow()
        Dim user As String = NewName()
        WriteLines("MailStatus/" & user & "/Unsubscribe.txt", "Ann~7~a@example.com~127.0.0.1~20261215~1000",
                   "Ann~8~b@example.com~127.0.0.1~20261215~1001")
        ' No mailID filter here: both rows come back, in file order.
        Assert.Equal({"7", "8"}, Values(Post(Service, "GetUnSubscribe", "username", user), "MailID"))
    End Sub
End Class
