''' <summary>
''' Checks that the home page and About.aspx answer 200 with their headings.
''' </summary>
Public Class PagesTests
    <Theory>
    <InlineData("", "<h1>SelleVo</h1>")>
    <InlineData("About.aspx", "<h1>About</h1>")>
    Public Sub PageAnswersOk(url As String, heading As String)
        Assert.Contains(heading, GetPage(url))
    End Sub
End Class
