<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ayar.aspx.vb" Inherits="ElreVo.ayar" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>ElreVo - Ayarlar</title>
    <link rel="stylesheet" href="site.css" />
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <ul class="menu"><%= menustr %></ul>
        <div class="giris"><%= girisbilgi %></div>
        <h3>Kullanıcılar</h3>
        <table class="liste">
            <tr><th></th><th>Kullanıcı</th><th>Şifre</th><th>Yetkiler</th><th>Mağazalar</th></tr>
            <tr><td>1</td><td><asp:TextBox ID="user1" runat="server" /></td><td><asp:TextBox ID="pas1" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>2</td><td><asp:TextBox ID="user2" runat="server" /></td><td><asp:TextBox ID="pas2" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist2" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist2" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>3</td><td><asp:TextBox ID="user3" runat="server" /></td><td><asp:TextBox ID="pas3" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist3" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist3" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>4</td><td><asp:TextBox ID="user4" runat="server" /></td><td><asp:TextBox ID="pas4" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist4" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist4" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>5</td><td><asp:TextBox ID="user5" runat="server" /></td><td><asp:TextBox ID="pas5" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist5" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist5" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>6</td><td><asp:TextBox ID="user6" runat="server" /></td><td><asp:TextBox ID="pas6" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist6" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist6" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>7</td><td><asp:TextBox ID="user7" runat="server" /></td><td><asp:TextBox ID="pas7" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist7" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist7" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>8</td><td><asp:TextBox ID="user8" runat="server" /></td><td><asp:TextBox ID="pas8" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist8" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist8" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>9</td><td><asp:TextBox ID="user9" runat="server" /></td><td><asp:TextBox ID="pas9" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist9" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist9" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
            <tr><td>10</td><td><asp:TextBox ID="user10" runat="server" /></td><td><asp:TextBox ID="pas10" runat="server" TextMode="Password" /></td><td><asp:CheckBoxList ID="yetkilist10" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td><td><asp:CheckBoxList ID="mgzlist10" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
        </table>
        <h3>Mağazalar</h3>
        <p>
            1. <asp:TextBox ID="mgz1" runat="server" /><br />
            2. <asp:TextBox ID="mgz2" runat="server" /><br />
            3. <asp:TextBox ID="mgz3" runat="server" /><br />
            4. <asp:TextBox ID="mgz4" runat="server" /><br />
            5. <asp:TextBox ID="mgz5" runat="server" /><br />
        </p>
        <h3>SQL Server</h3>
        <table>
            <tr><td>Sunucu</td><td><asp:TextBox ID="tServer" runat="server" /></td></tr>
            <tr><td>Kullanıcı</td><td><asp:TextBox ID="tServerUser" runat="server" /></td></tr>
            <tr><td>Şifre</td><td><asp:TextBox ID="tServerPass" runat="server" /></td></tr>
            <tr><td>Program veritabanı</td><td><asp:TextBox ID="tRstDatabase" runat="server" /></td></tr>
            <tr><td>Muhasebe veritabanı</td><td><asp:TextBox ID="tEtaDatabase" runat="server" /></td></tr>
            <tr><td>Alış fiyatı no</td><td><asp:TextBox ID="alisfiyattex" runat="server" /></td></tr>
            <tr><td>Satış fiyatı no</td><td><asp:TextBox ID="satisfiyattex" runat="server" /></td></tr>
            <tr><td>Liste satır sayısı</td><td><asp:TextBox ID="listesatir" runat="server" /></td></tr>
        </table>
        <h3>Renkler</h3>
        <table>
            <tr><td>Liste kolon zemini</td><td><input type="color" data-hedef="bgcolor1" /><asp:HiddenField ID="bgcolor1" runat="server" /></td></tr>
            <tr><td>Liste kolon yazısı</td><td><input type="color" data-hedef="bgcolor2" /><asp:HiddenField ID="bgcolor2" runat="server" /></td></tr>
            <tr><td>Mağaza1 zemini</td><td><input type="color" data-hedef="mgz1color" /><asp:HiddenField ID="mgz1color" runat="server" /></td></tr>
            <tr><td>Mağaza1 yazısı</td><td><input type="color" data-hedef="mgz1colorap" /><asp:HiddenField ID="mgz1colorap" runat="server" /></td></tr>
            <tr><td>Mağaza2 zemini</td><td><input type="color" data-hedef="mgz2color" /><asp:HiddenField ID="mgz2color" runat="server" /></td></tr>
            <tr><td>Mağaza2 yazısı</td><td><input type="color" data-hedef="mgz2colorap" /><asp:HiddenField ID="mgz2colorap" runat="server" /></td></tr>
            <tr><td>Mağaza3 zemini</td><td><input type="color" data-hedef="mgz3color" /><asp:HiddenField ID="mgz3color" runat="server" /></td></tr>
            <tr><td>Mağaza3 yazısı</td><td><input type="color" data-hedef="mgz3colorap" /><asp:HiddenField ID="mgz3colorap" runat="server" /></td></tr>
            <tr><td>Mağaza4 zemini</td><td><input type="color" data-hedef="mgz4color" /><asp:HiddenField ID="mgz4color" runat="server" /></td></tr>
            <tr><td>Mağaza4 yazısı</td><td><input type="color" data-hedef="mgz4colorap" /><asp:HiddenField ID="mgz4colorap" runat="server" /></td></tr>
            <tr><td>Mağaza5 zemini</td><td><input type="color" data-hedef="mgz5color" /><asp:HiddenField ID="mgz5color" runat="server" /></td></tr>
            <tr><td>Mağaza5 yazısı</td><td><input type="color" data-hedef="mgz5colorap" /><asp:HiddenField ID="mgz5colorap" runat="server" /></td></tr>
            <tr><td>Tüm mağazalar zemini</td><td><input type="color" data-hedef="mgztum" /><asp:HiddenField ID="mgztum" runat="server" /></td></tr>
            <tr><td>Tüm mağazalar yazısı</td><td><input type="color" data-hedef="mgztumap" /><asp:HiddenField ID="mgztumap" runat="server" /></td></tr>
            <tr><td>Alınan satır</td><td><input type="color" data-hedef="alimrenk" /><asp:HiddenField ID="alimrenk" runat="server" /></td></tr>
        </table>
        <p>
            <asp:Button ID="kaydetButton" runat="server" Text="Kaydet" />
            <asp:Button ID="cikisbutton" runat="server" Text="Çıkış" />
        </p>
    </form>
    <script type="text/javascript">
        document.querySelectorAll('input[data-hedef]').forEach(function (secici) {
            var gizli = document.getElementById(secici.getAttribute('data-hedef'));
            if (/^#[0-9a-fA-F]{6}$/.test(gizli.value)) { secici.value = gizli.value; }
            secici.onchange = function () { gizli.value = secici.value; };
        });
    </script>
</body>
</html>
