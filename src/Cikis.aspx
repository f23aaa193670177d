<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Cikis.aspx.vb" Inherits="ElreVo.cikis" %>
<!DOCTYPE html>
<html>
<head><title>Çıkış</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
