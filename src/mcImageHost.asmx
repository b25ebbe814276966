<%@ WebService Language="vb" CodeBehind="mcImageHost.asmx.vb" Class="SelleVo.mcImageHost" %>
