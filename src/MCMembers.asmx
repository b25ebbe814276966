<%@ WebService Language="vb" CodeBehind="MCMembers.asmx.vb" Class="SelleVo.mcmembers" %>
