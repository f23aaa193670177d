<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Giris.aspx.vb" Inherits="ElreVo.Giris" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>ElreVo - Giriş</title>
    <link rel="stylesheet" href="site.css" />
</head>
<body>
    <form id="form1" runat="server" class="girisform">
        <h2>ElreVo Giriş</h2>
        <p>Kullanıcı<br /><asp:TextBox ID="kullanicitex" runat="server" /></p>
        <p>Şifre<br /><asp:TextBox ID="sifretex" runat="server" TextMode="Password" /></p>
        <p>Mağaza<br /><asp:DropDownList ID="magazalist" runat="server" /></p>
        <p><asp:Button ID="girisbuton" runat="server" Text="Giriş" /></p>
        <p><asp:Label ID="mesajlabel" runat="server" CssClass="hata" /></p>
    </form>
</body>
</html>
