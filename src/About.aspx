<%@ Page AutoEventWireup="false" Inherits="SelleVo.About" %>
<!DOCTYPE html>
<html>
<head><title>About SelleVo</title></head>
<body>
    <h1>About</h1>
    <p>SelleVo serves the mail-sending desktop client: the image list pages imagelist.aspx and mcFileList.aspx,
        and the web services mcImageHost.asmx (image hosting, mail status) and MCMembers.asmx (membership).</p>
    <p><a href="Default.aspx">Home</a></p>
</body>
</html>
