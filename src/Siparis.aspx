<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Siparis.aspx.vb" Inherits="ElreVo.siparis" %>
<!DOCTYPE html>
<html>
<head id="Head2" runat="server">
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>ElreVo - Sipariş</title>
    <link rel="stylesheet" href="site.css" />
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
        <ul class="menu"><%= menustr %></ul>
        <div class="giris"><%= girisbilgi %></div>
        <div>
            <asp:DropDownList ID="ozkodlist1" runat="server" />
            <asp:DropDownList ID="ozkodlist2" runat="server" />
            <asp:DropDownList ID="ozkodlist3" runat="server" />
            <asp:DropDownList ID="ozkodlist4" runat="server" />
            <asp:DropDownList ID="ozkodlist5" runat="server" />
            Mağaza <asp:DropDownList ID="filtremagaza" runat="server" />
            <asp:CheckBox ID="alimcek" runat="server" Text="Alınmayanlar" />
            <asp:Button ID="Button1" runat="server" Text="Ara" OnClientClick="filtreara(); return false;" />
            <asp:Button ID="Button2" runat="server" Text="Temizle" OnClientClick="filtretemizle('tumunutemizle'); return false;" />
        </div>
        <div>
            <asp:TextBox ID="aramatex" runat="server" placeholder="Barkod, kod, ad veya listede aranacak metin" />
            <button type="button" onclick="urunara()">Ürün Ara / Ekle</button>
            <button type="button" onclick="metinara()">Listede Bul</button>
            <button type="button" onclick="metintemizle()">Bulmayı Temizle</button>
        </div>
        <div>
            Sıralama
            <asp:DropDownList ID="odercombo1" runat="server"><asp:ListItem Value="" Text="" /><asp:ListItem Value="1" Text="Durum" /><asp:ListItem Value="2" Text="Kod" /><asp:ListItem Value="3" Text="Cinsi" /><asp:ListItem Value="4" Text="Özel Kod1" /><asp:ListItem Value="5" Text="Özel Kod2" /><asp:ListItem Value="6" Text="Özel Kod3" /><asp:ListItem Value="7" Text="Özel Kod4" /><asp:ListItem Value="8" Text="Özel Kod5" /></asp:DropDownList>
            <asp:DropDownList ID="odercombo2" runat="server"><asp:ListItem Value="" Text="" /><asp:ListItem Value="1" Text="Durum" /><asp:ListItem Value="2" Text="Kod" /><asp:ListItem Value="3" Text="Cinsi" /><asp:ListItem Value="4" Text="Özel Kod1" /><asp:ListItem Value="5" Text="Özel Kod2" /><asp:ListItem Value="6" Text="Özel Kod3" /><asp:ListItem Value="7" Text="Özel Kod4" /><asp:ListItem Value="8" Text="Özel Kod5" /></asp:DropDownList>
            <asp:DropDownList ID="odercombo3" runat="server"><asp:ListItem Value="" Text="" /><asp:ListItem Value="1" Text="Durum" /><asp:ListItem Value="2" Text="Kod" /><asp:ListItem Value="3" Text="Cinsi" /><asp:ListItem Value="4" Text="Özel Kod1" /><asp:ListItem Value="5" Text="Özel Kod2" /><asp:ListItem Value="6" Text="Özel Kod3" /><asp:ListItem Value="7" Text="Özel Kod4" /><asp:ListItem Value="8" Text="Özel Kod5" /></asp:DropDownList>
            <asp:DropDownList ID="odercombo4" runat="server"><asp:ListItem Value="" Text="" /><asp:ListItem Value="1" Text="Durum" /><asp:ListItem Value="2" Text="Kod" /><asp:ListItem Value="3" Text="Cinsi" /><asp:ListItem Value="4" Text="Özel Kod1" /><asp:ListItem Value="5" Text="Özel Kod2" /><asp:ListItem Value="6" Text="Özel Kod3" /><asp:ListItem Value="7" Text="Özel Kod4" /><asp:ListItem Value="8" Text="Özel Kod5" /></asp:DropDownList>
            <asp:DropDownList ID="siralamatipi" runat="server"><asp:ListItem Value="1" Text="Artan" /><asp:ListItem Value="2" Text="Azalan" /></asp:DropDownList>
            <button type="button" onclick="sirala()">Sırala</button>
        </div>
        <div>
            <asp:CheckBoxList ID="tablecolonlist" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" />
            <asp:Button ID="TableColonAyarTamamButon" runat="server" Text="Kolonları Kaydet" />
        </div>
        <div id="listemesaj"></div>
        <table id="listetablo" class="liste"></table>
        <div id="satirpencere" class="pencere" style="display: none">
            <asp:HiddenField ID="HiddenField1" runat="server" />
            <asp:HiddenField ID="HiddenField2" runat="server" />
            <asp:HiddenField ID="Hiddenyer" runat="server" />
            <b id="satirbilgi"></b><br />
            Miktar <asp:TextBox ID="miktartext" runat="server" />
            Açıklama <asp:TextBox ID="acktex" runat="server" />
            <button type="button" onclick="satirkaydet()">Kaydet</button>
            <button type="button" onclick="pencere('satirpencere', false)">Kapat</button>
            <%= siparisisilmebutonu %>
            <asp:Label ID="onaymesajlabel" runat="server" />
        </div>
        <div id="urunpencere" class="pencere" style="display: none">
            <table id="uruntablo" class="liste"></table>
            <button type="button" onclick="secilenurunler()">Seçilenleri Ekle</button>
            <button type="button" onclick="pencere('urunpencere', false)">Kapat</button>
        </div>
        <div id="barkodpencere" class="pencere" style="display: none">
            <asp:HiddenField ID="varyok" runat="server" />
            <asp:HiddenField ID="HiddenField3" runat="server" />
            <b id="barkodbilgi"></b><br />
            Miktar <asp:TextBox ID="barkodsipmiktartex" runat="server" />
            Açıklama <asp:TextBox ID="barkodsipack" runat="server" />
            <button type="button" onclick="barkodkaydet()">Ekle</button>
            <button type="button" onclick="pencere('barkodpencere', false)">Kapat</button>
        </div>
    </form>
    <script type="text/javascript" src="liste.js"></script>
    <script type="text/javascript">
        var ayar = { <%= colonayarla() %> };
        var kolonlar = ayar.columns;
        var siralamadegerleri = ['<%= ordervalue(0) %>', '<%= ordervalue(1) %>', '<%= ordervalue(2) %>', '<%= ordervalue(3) %>', '<%= ordervalue(4) %>'];
        function filtreara() {
            cagir('aramatamamclick', ozelkodlar().concat([String(el('alimcek').checked), el('filtremagaza').value]), sonuc);
        }
        function satirsec(r) {
            el('HiddenField1').value = r.ID;
            el('HiddenField2').value = r.KOD;
            el('satirbilgi').textContent = r.KOD + ' - ' + r.CINSI;
            el('miktartext').value = '';
            el('acktex').value = r.ACK;
            el('onaymesajlabel').textContent = '';
            pencere('satirpencere', true);
        }
        function satirkaydet() {
            cagir('SaveData', [el('miktartext').value, el('acktex').value, el('HiddenField1').value], function (c) { pencere('satirpencere', false); sonuc(c); });
        }
        function siparissilbuttontamam() {
            if (!confirm('Mağazanın siparişi silinsin mi?')) { return; }
            cagir('SiparisiSil', [el('HiddenField1').value], function (c) { pencere('satirpencere', false); sonuc(c); });
        }
        function barkodbulundu(kod, cinsi) {
            el('HiddenField3').value = kod;
            el('varyok').value = 'var';
            el('barkodbilgi').textContent = kod + ' - ' + cinsi;
            pencere('barkodpencere', true);
            el('barkodsipmiktartex').focus();
        }
        function barkodkaydet() {
            barkodekle(el('HiddenField3').value, function (id) {
                cagir('SaveData', [el('barkodsipmiktartex').value, el('barkodsipack').value, id], function (c) { pencere('barkodpencere', false); sonuc(c); });
            });
        }
        siralamayukle();
        listeyukle();
    </script>
</body>
</html>
