Imports System.IO

Public Class ImageListTests
    <Fact>
    Public Sub BannerListShowsEachNameAndImage()
        Dim user As String = NewName()
        ' Without a folder parameter the page reads images/banner/<uname>.txt and shows each
        ' banner 350 wide beside its name.
        WriteLines("images/banner/" & user & ".txt", "a.png", "b.png")
        Dim page As String = GetPage("imagelist.aspx?uname=" & user)
        Assert.Contains(">a.png</td>", page)
        Assert.Contains("<img src=""images/banner/b.png"" alt=""b.png"" width=""350""", page)
        Assert.Equal("a.png,b.png", FileList(page))
    End Sub

    <Theory>
    <InlineData("logo", "images/logo/")>
    <InlineData("picture", "images/")>
    Public Sub OtherFolderShowsImageGrid(folder As String, imageFolder As String)
        Dim user As String = NewName()
        ' The list and its images sit in the same folder: images/logo/ for logo, but images/
        ' itself for picture.
        WriteLines(imageFolder & user & ".txt", "a.png", "b.png", "c.png", "d.png")
        Dim page As String = GetPage("imagelist.aspx?folder=" & folder & "&uname=" & user)
        Assert.Contains("<img src=""" & imageFolder & "d.png"" alt=""d.png"" width=""100""", page)
        ' Split gives one more piece than there are separators, so this counts exactly two <tr>
        ' tags in the whole page for four images.
        Assert.Equal(2, page.Split("<tr>").Length - 1)
        Assert.Equal("a.png,b.png,c.png,d.png", FileList(page))
    End Sub

    <Fact>
    Public Sub DeleteRemovesFileAndRewritesList()
        Dim user As String = NewName()
        ' images/logo/ holds every user's files side by side, so the unique user name prefixes
        ' these file names too.
        WriteLines("images/logo/" & user & ".txt", user & "a.png", user & "b.png")
        WriteLines("images/logo/" & user & "a.png")
        Dim page As String = GetPage("imagelist.aspx?folder=logo&uname=" & user & "&cmnd=del&fln=" & user & "a.png")
        Assert.False(File.Exists(Path.Combine(Root, "images/logo/" & user & "a.png")))
        Assert.Equal({user & "b.png"}, File.ReadAllLines(Path.Combine(Root, "images/logo/" & user & ".txt")))
        Assert.DoesNotContain("alt=""" & user & "a.png""", page)
        Assert.Equal(user & "b.png", FileList(page))
    End Sub

    <Fact>
    Public Sub MissingListOrFolderOutsideImagesReadsNothing()
        Dim user As String = NewName()
        Dim page As String = GetPage("imagelist.aspx?folder=logo&uname=" & user)
        Assert.DoesNotContain("<img", page)
        ' A missing list still gives status 200, with no images and an empty il field.
        Assert.Equal("", FileList(page))
        WriteLines("host/" & user & ".txt", "secret.png")
        ' ../host would reach host/<user>.txt written above; the page must not show its entry.
        page = GetPage("imagelist.aspx?folder=../host&uname=" & user)
        Assert.DoesNotContain("secret.png", page)
    End Sub
End Class
