<%@ Application Inherits="SelleVo.Global_asax" %>
