<%@ Page AutoEventWireup="false" Inherits="SelleVo.imagelist" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>imagelist</title></head>
<body>
    <form id="form1" runat="server">
        <div id="ImageListBox" runat="server"></div>
        <input type="hidden" id="il" value="<%: il %>" />
    </form>
</body>
</html>
