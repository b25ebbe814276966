<%@ Page AutoEventWireup="false" Inherits="SelleVo._Default" %>
<!DOCTYPE html>
<html>
<head><title>SelleVo</title></head>
<body>
    <h1>SelleVo</h1>
    <p>Image lists, image hosting, mail status and membership for the mail-sending desktop client.</p>
    <p><a href="About.aspx">About</a></p>
</body>
</html>
