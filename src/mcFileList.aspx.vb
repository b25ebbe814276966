Imports System.IO
Imports System.Web.UI.HtmlControls
Public Class mcFileList
	Inherits System.Web.UI.Page
	''' <summary>
	''' Comma-separated list of file names built in Page_Load, exposed as a public field of the
	''' page.
	''' </summary>
	Public il As String = String.Empty
  Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
    ' Expires = 0 makes the response expire at once, so each request rebuilds the list instead of
    ' coming from a cache.
    Response.Expires = 0
    Dim fldr As String = Request.Item("folder")
    Dim usr As String = Request.Item("uname")
    Dim fileList() As String
    ' Requests without a uname use the "guest" folder under host.
    If String.IsNullOrEmpty(usr) Then
      usr = "guest"
    End If

    ' The list is loaded before the delete command so RemoveFile can filter it; everything after
    ' works on the filtered result.
    fileList = ImageFilesList(fldr, usr)
    If (Request.Item("cmnd") = "del") Then   ' remove file
      fileList = RemoveFile(fileList, fldr, Request.Item("fln"), usr)
    End If
    For i As Integer = 0 To fileList.Length - 1
      il += fileList(i) + ","
    Next    ' send file list to MC
    ' The loop leaves a trailing comma: {"a.jpg","b.jpg"} gives "a.jpg,b.jpg," and Trim makes it
    ' "a.jpg,b.jpg". Trim also strips commas left by blank entries at either end, but not those in
    ' the middle.
    il = il.Trim(","c)
    ' The "banner" folder gets one banner per row with its name; every other folder value gets a
    ' three-column thumbnail grid.
    Select Case fldr
      Case "banner"
        '~ send to user mc to display list of images
        ImageListBox.Controls.Add(BannerTable(fileList, usr))
      Case Else
        ImageListBox.Controls.Add(ImageTable(fldr, fileList, usr))
    End Select
  End Sub

  Function ImageTable(ByVal fldr As String, imglist As String(), ByVal lgname As String) As HtmlTable
    Dim itbl As New HtmlTable
    Dim irow As Integer
    Dim iCell As HtmlTableCell
    itbl.CellSpacing = "5"
    itbl.CellPadding = "3"
    itbl.Width = "380"
    itbl.Border = "1"
    itbl.BgColor = "beige"
    Dim tr As New HtmlTableRow
    irow = 0
    iCell = New HtmlTableCell
    For i As Integer = 0 To UBound(imglist)
      ' Blank and Nothing entries are skipped, since VB Trim treats Nothing as empty; the single
      ' empty slot ImageFilesList can return therefore adds no image.
      If (Trim(imglist(i)).Length > 0) Then
        iCell = New HtmlTableCell
        iCell.BgColor = "white"
        iCell.Align = "center"
        Dim imcntrl As New HtmlImage
        imcntrl.Src = "host/" + lgname + "/" + imglist(i)
        imcntrl.Alt = imglist(i)
        imcntrl.Width = "100"
        ' Clicking calls SelectBanner on window.external, the object supplied by the application
        ' hosting the page, passing the file name.
        imcntrl.Attributes.Add("onclick", "window.external.SelectBanner('" + imglist(i) + "')")
        imcntrl.Attributes.Add("onmouseover", "style.cursor='pointer'")
        iCell.Controls.Add(imcntrl)
        tr.Cells.Add(iCell)
        irow = irow + 1
        ' After every third image the row is appended and a new one begun.
        If (irow = 3) Then
          itbl.Rows.Add(tr)
          tr = New HtmlTableRow
          irow = 0
        End If
      End If
    Next
    ' A partial last row is padded to three cells: five images leave irow = 2, so one empty cell
    ' is added before the row is appended.
    If (irow > 0) Then
      For j As Integer = 1 To 3 - irow
        iCell = New HtmlTableCell
        tr.Cells.Add(iCell)
      Next
      itbl.Rows.Add(tr)
    End If
    Return itbl
  End Function

  '~ create the table containing list of banners
  Function BannerTable(bnnrlst As String(), ByVal lgname As String) As HtmlTable
    Dim btbl As New HtmlTable
    Dim brow As Integer
    Dim ibnr As HtmlImage
    Dim iCell As HtmlTableCell
    Dim bRw As HtmlTableRow
    btbl.CellSpacing = "5"
    btbl.CellPadding = "3"
    btbl.Width = "380"
    btbl.Border = "1"
    btbl.BgColor = "beige"
    ' Each nonblank entry yields two rows: the file name as text, then the image at width 350.
    For brow = 0 To UBound(bnnrlst)
      If (Trim(bnnrlst(brow)).Length > 0) Then
        bRw = New HtmlTableRow
        iCell = New HtmlTableCell
        iCell.BgColor = "white"
        iCell.Align = "center"
        iCell.InnerText = bnnrlst(brow)
        bRw.Cells.Add(iCell)
        btbl.Rows.Add(bRw)
        bRw = New HtmlTableRow
        iCell = New HtmlTableCell
        iCell.BgColor = "white"
        iCell.Align = "center"
        ibnr = New HtmlImage
        ibnr.Src = "host/" + lgname + "/" + bnnrlst(brow)
        ibnr.Alt = bnnrlst(brow)
        ibnr.Width = "350"
        ibnr.Attributes.Add("onclick", "window.external.SelectBanner('" + bnnrlst(brow) + "')")
        ibnr.Attributes.Add("onmouseover", "style.cursor='pointer'")
        iCell.Controls.Add(ibnr)
        bRw.Cells.Add(iCell)
        btbl.Rows.Add(bRw)

      End If
    Next   '~ for
    Return btbl
  End Function

  ' remove a selected file from the list
  Function RemoveFile(imgflst As String(), ByVal folder As String, img As String, ByVal uname As String) As String()
    Dim i As Integer = 0
    ' fileList starts with one slot (index 0), so if no entry survives, the returned array holds a
    ' single Nothing.
    Dim fileList(i) As String
    For j As Integer = 0 To UBound(imgflst)
      ' Every entry equal to img is dropped, so duplicates all go: {"a","b","c"} with img "b"
      ' gives {"a","c"}. The file is deleted only when imagelist.IsInsideFolder accepts its mapped
      ' path against the host root.
      If (imgflst(j) = img) Then  ' remove file
        Dim banpath As String = "~/host/" + uname + "/"
        banpath = Server.MapPath(banpath + imgflst(j))
        If imagelist.IsInsideFolder(Server.MapPath("~/host/"), banpath) Then File.Delete(banpath)
      Else
        ReDim Preserve fileList(0 To i)
        fileList(i) = imgflst(j)
        i = i + 1
      End If
    Next
    ' The list file is rewritten from the survivors even when img matched nothing.
    UpdateFileList(folder, fileList, uname)
    Return fileList
  End Function

  '~ Make a list of the banners folder
  Function ImageFilesList(ByVal folder As String, ByVal uname As String) As String()
    Dim f As Integer = 0
    Dim bannerpath As String = "~/host/" + uname + "/"
    ' bannerlist starts with one Nothing slot, which is what comes back when the list file is
    ' rejected, missing or empty.
    Dim bannerlist(0) As String
    bannerpath = Server.MapPath(bannerpath)
    Try
      Dim filePath As String = bannerpath + folder + ".txt"
      ' The list file is opened only if its mapped path passes imagelist.IsInsideFolder against
      ' the host root.
      If Not imagelist.IsInsideFolder(Server.MapPath("~/host/"), filePath) Then Return bannerlist
      ' Create an instance of StreamReader to read from a file.
      Using sr As New StreamReader(filePath)
        Dim line As String
        ' Read the lines from the file until the end 
        ' of the file is reached.
        Do
          line = sr.ReadLine()
          ' Exit Do stops before the end-of-file Nothing is stored, so the Loop Until test never
          ' ends the loop.
          If line Is Nothing Then Exit Do     ' end of file
          ' save the line in an array
          ReDim Preserve bannerlist(0 To f)
          bannerlist(f) = line
          f = f + 1
        Loop Until line Is Nothing
      End Using
    Catch ex As Exception
    End Try
    ' Because the Catch is empty, a read failure returns whatever lines were read before it, or
    ' the single empty slot.
    Return bannerlist
  End Function

  '~ Update the list of file in te specified folder
  Public Sub UpdateFileList(ByVal folder As String, nwfile As String(), ByVal uname As String)
    Dim bannerpath As String = "~/host/" + uname + "/"
    bannerpath = Server.MapPath(bannerpath)
    If Not imagelist.IsInsideFolder(Server.MapPath("~/host/"), bannerpath + folder + ".txt") Then Return
    ' FileMode.Create truncates an existing list file or creates a new one, so the file ends up
    ' holding only the entries written below.
    Dim filest As New FileStream(bannerpath + folder + ".txt", FileMode.Create, FileAccess.Write)
    Dim fsw As New StreamWriter(filest)
    For i As Integer = 0 To UBound(nwfile)
      ' Blank and Nothing entries are not written, so the empty slot from RemoveFile or
      ' ImageFilesList never reaches the file.
      If (Trim(nwfile(i)).Length > 0) Then
        fsw.WriteLine(nwfile(i))
      End If
    Next
    ' Closing the writer flushes the buffered lines and closes the underlying FileStream.
    fsw.Close()
    fsw = Nothing
    filest = Nothing
  End Sub


End Class
