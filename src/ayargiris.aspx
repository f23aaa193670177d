<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ayargiris.aspx.vb" Inherits="ElreVo.ayargiris" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>ElreVo - Ayarlar Girişi</title>
    <link rel="stylesheet" href="site.css" />
</head>
<body>
    <form id="Form1" runat="server" class="girisform">
        <asp:Image ID="Image2" runat="server" ImageUrl="data:image/gif;base64,R0lGODlhAQABAIAAAAAAAP///yH5BAEAAAAALAAAAAABAAEAAAIBRAA7" AlternateText="" Width="64" Height="64" />
        <h2>Ayarlar</h2>
        <p>Yönetici şifresi<br /><asp:TextBox ID="password" runat="server" TextMode="Password" /></p>
        <p><asp:Button ID="Button1" runat="server" Text="Giriş" /></p>
    </form>
</body>
</html>
