Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Public Class imagelist
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Comma-joined file names from the final list, built in Page_Load; for example, entries
    ''' "a.jpg" and "b.jpg" give "a.jpg,b.jpg".
    ''' </summary>
    Public il As String = String.Empty


    ''' <summary>
    ''' Loads the listing file for the folder and user, optionally deletes one entry, fills il and
    ''' adds the matching table to ImageListBox.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here


        Response.Expires = 0

        Dim dir As String = "banner"
        Dim img_list() As String

        ' Only a missing folder value keeps the "banner" default; an empty value replaces it.
        If (Not Request("folder") Is Nothing) Then
            dir = Request("folder")
        End If

        Dim username As String
        username = Request("uname")
        ' A missing or empty uname falls back to "banner", so the listing read is banner.txt.
        If (String.IsNullOrEmpty(username)) Then
            username = "banner"
        End If
        img_list = ImageFilesList(dir, username)


        ' The list returned by RemoveFile replaces img_list, so the table and il shown below
        ' already leave out the deleted name.
        If (Request("cmnd") = "del") Then
            img_list = RemoveFile(img_list, dir, Request("fln"), username)
        End If

        Dim c As Integer

        For c = 0 To img_list.Length - 1
            il = il + img_list(c) + ","
        Next

        ' Trim removes every leading and trailing comma, including those left by empty entries.
        il = il.Trim(",")
        ' The "banner" folder gets large one-per-row previews; any other folder gets the
        ' three-column thumbnail grid.
        Select Case dir
            Case "banner"
                ImageListBox.Controls.Add(BannerTable(img_list))
            Case Else
                ImageListBox.Controls.Add(ImageTable(dir, img_list))
        End Select

    End Sub
    ''' <summary>
    ''' Builds a grid of 100-wide thumbnails, three per row, and skips blank names; for example,
    ''' four names give one full row and then one image with two empty cells.
    ''' </summary>
    Public Function ImageTable(ByVal fldr As String, ByVal imglist() As String) As HtmlControls.HtmlTable
        Dim imgTable As New HtmlTable()

        imgTable.CellSpacing = "5"
        imgTable.CellPadding = "3"
        imgTable.Width = "380"
        imgTable.Border = "1"
        imgTable.BgColor = "beige"

        Dim imgtr As New HtmlTableRow
        Dim imgcnt As Integer = 0
        Dim imgtd As New HtmlTableCell

        Dim imgrc As Integer
        For imgrc = 0 To UBound(imglist)
            If Trim(imglist(imgrc)).Length > 0 Then

                imgtd = New HtmlTableCell
                imgtd.BgColor = "white"
                imgtd.Align = "center"

                Dim img1 As New HtmlImage

                img1.Src = "images/"

                ' "picture" images sit directly in images/; every other folder maps to
                ' images/<folder>/.
                If fldr <> "picture" Then
                    img1.Src += fldr + "/"
                End If

                img1.Src += imglist(imgrc)

                img1.Alt = imglist(imgrc)
                img1.Width = "100"
                ' Clicking passes the bare file name to SelectBanner on the host's window.external
                ' object.
                img1.Attributes.Add("onclick", "window.external.SelectBanner('" + imglist(imgrc) + "')")
                img1.Attributes.Add("onmouseover", "style.cursor='pointer'")
                imgtd.Controls.Add(img1)
                imgtr.Cells.Add(imgtd)

                imgcnt += 1
                ' A row is added to the table only when it holds three cells; a partial row is
                ' handled after the loop.
                If imgcnt = 3 Then
                    imgTable.Rows.Add(imgtr)
                    imgtr = New HtmlTableRow
                    imgcnt = 0
                End If

            End If

        Next

        If imgcnt > 0 Then
            ' The last row is padded to three cells; imgcnt 1 adds two empty cells.
            For imgrc = 1 To 3 - imgcnt
                imgtd = New HtmlTableCell
                imgtr.Cells.Add(imgtd)

            Next
            imgTable.Rows.Add(imgtr)
        End If

        Return imgTable

    End Function

    ''' <summary>
    ''' For each non-blank name, adds a caption row and then a 350-wide image row, both taken from
    ''' images/banner.
    ''' </summary>
    Public Function BannerTable(ByVal bnnrlst() As String) As HtmlTable
        Dim bnrTable As New HtmlTable()

        bnrTable.CellSpacing = "5"
        bnrTable.CellPadding = "3"
        bnrTable.Width = "380"
        bnrTable.Border = "1"
        bnrTable.BgColor = "beige"

        Dim c As Integer
        For c = 0 To UBound(bnnrlst)
            If Trim(bnnrlst(c)).Length > 0 Then
                Dim tr As New HtmlTableRow()
                Dim td As New HtmlTableCell()
                td.BgColor = "white"
                td.Align = "center"
                td.InnerText = bnnrlst(c)
                tr.Cells.Add(td)
                bnrTable.Rows.Add(tr)

                tr = New HtmlTableRow()
                td = New HtmlTableCell()
                td.BgColor = "white"
                td.Align = "center"
                Dim img As New HtmlImage()
                img.Src = ("images/banner/" + bnnrlst(c))
                img.Alt = bnnrlst(c)
                img.Width = "350"
                img.Attributes.Add("onclick", "window.external.SelectBanner('" + bnnrlst(c) + "')")

                img.Attributes.Add("onmouseover", "style.cursor='pointer'")
                td.Controls.Add(img)
                tr.Cells.Add(td)
                bnrTable.Rows.Add(tr)

            End If

        Next

        Return bnrTable


    End Function

    ''' <summary>
    ''' Drops every entry equal to img, including duplicates, and keeps the others in order. It
    ''' deletes the disk file only if its mapped path stays under images, then rewrites the listing.
    ''' </summary>
    Public Function RemoveFile(ByVal imgflst() As String, ByVal folder As String, ByVal img As String, ByVal uname As String) As String()
        Dim count As Integer = 0
        Dim fileList(count) As String
        Dim im As Integer
        For im = 0 To UBound(imgflst)

            If imgflst(im) = img Then
                Dim ifilepath As String = "~/images/"
                If folder <> "picture" Then
                    ifilepath += folder + "/"
                End If
                ifilepath = Server.MapPath(ifilepath + imgflst(im))
                If IsInsideFolder(Server.MapPath("~/images/"), ifilepath) Then
                    System.IO.File.Delete(ifilepath)
                End If
            Else
                ' Each kept name grows the array by one; the first one fills the initial empty
                ' slot.
                ReDim Preserve fileList(count)
                fileList(count) = imgflst(im)
                count += 1
            End If
        Next
        ' The listing is rewritten even when no entry matched.
        UpdateFileList(folder, fileList, uname)
        Return fileList

    End Function


    ''' <summary>
    ''' Reads images/[folder/]uname.txt, one name per line. Exceptions from mapping or reading are
    ''' swallowed, so the result is the lines read so far. When nothing is read, the result is a
    ''' one-element array holding Nothing, which the table builders skip as blank.
    ''' </summary>
    Public Function ImageFilesList(ByVal folder As String, ByVal uname As String) As String()
        Dim count As Integer = 0
        Dim fileList(0) As String

        Dim ifilepath As String = "~/images/"
        If folder <> "picture" Then
            ifilepath += folder + "/"
        End If
        ifilepath += uname + ".txt"

        Try
            Dim path As String = Server.MapPath(ifilepath)
            If Not IsInsideFolder(Server.MapPath("~/images/"), path) Then
                Return fileList
            End If
            Using sr As New System.IO.StreamReader(path)
                While True
                    Dim ln As String = sr.ReadLine()
                    If ln Is Nothing Then Exit While
                    ReDim Preserve fileList(count)
                    fileList(count) = ln
                    count += 1
                End While
            End Using
        Catch ex As Exception

        End Try
        Return fileList

    End Function

    ''' <summary>
    ''' Writes each non-blank name on its own line. FileMode.Create creates the file or truncates an
    ''' existing one.
    ''' </summary>
    Public Sub UpdateFileList(ByVal folder As String, ByVal nwfile() As String, ByVal uname As String)
        Dim ifilepath As String = Server.MapPath("~/images/")
        If folder <> "picture" Then
            ifilepath += folder + "/"
        End If
        ifilepath += uname + ".txt"

        If Not IsInsideFolder(Server.MapPath("~/images/"), ifilepath) Then
            Return
        End If

        Dim fs As New System.IO.FileStream(ifilepath, IO.FileMode.Create, IO.FileAccess.Write)
        Dim sw As New IO.StreamWriter(fs)
        Dim fc As Integer
        For fc = 0 To UBound(nwfile)
            If Trim(nwfile(fc)).Length > 0 Then
                sw.WriteLine(nwfile(fc))
            End If
        Next

        ' Closing the writer flushes it and also closes the FileStream.
        sw.Close()
        sw = Nothing
        fs = Nothing
    End Sub

    ''' <summary>
    ''' Resolves ".." segments in both paths, then does a case-insensitive prefix test. The added
    ''' separator means a sibling such as images2 does not count as inside images. For example,
    ''' images\banner\..\..\x.txt resolves outside the root and returns False.
    ''' </summary>
    Friend Shared Function IsInsideFolder(ByVal baseDir As String, ByVal fullPath As String) As Boolean
        Dim root As String = System.IO.Path.GetFullPath(baseDir)
        If Not root.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            root += System.IO.Path.DirectorySeparatorChar
        End If
        Return System.IO.Path.GetFullPath(fullPath).StartsWith(root, System.StringComparison.OrdinalIgnoreCase)
    End Function


End Class
