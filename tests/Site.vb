Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

' Calls the running site (test.sh starts it) as the desktop client does: pages by GET, web services by HTTP POST forms.
Public Module Site
    ' src/, the site root, where the site keeps its files.
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../src"))
    Private ReadOnly client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    ' A name that no earlier run has used.
    Public Function NewName() As String
        Return "t" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    Public Function GetPage(url As String) As String
        Dim response As HttpResponseMessage = client.GetAsync(url).Result
        Assert.Equal(Net.HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ' The hidden field il: the comma-separated file list for the client.
    Public Function FileList(page As String) As String
        Return Regex.Match(page, "id=""il"" value=""([^""]*)""").Groups(1).Value
    End Function

    ' fields: name, value, name, value, ...
    Public Function Post(service As String, method As String, ParamArray fields() As String) As XElement
        Dim form As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Dim response As HttpResponseMessage = client.PostAsync(service & "/" & method, New FormUrlEncodedContent(form)).Result
        Assert.Equal(Net.HttpStatusCode.OK, response.StatusCode)
        Return XDocument.Parse(response.Content.ReadAsStringAsync().Result).Root
    End Function

    ' The values of the elements named name anywhere in a web service's answer.
    Public Function Values(answer As XElement, name As String) As String()
        Return answer.Descendants().Where(Function(e) e.Name.LocalName = name).Select(Function(e) e.Value).ToArray()
    End Function

    Public Sub WriteLines(relativePath As String, ParamArray lines() As String)
        Dim full As String = Path.Combine(Root, relativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(full))
        File.WriteAllLines(full, lines)
    End Sub
End Module
