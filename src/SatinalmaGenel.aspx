<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="SatinalmaGenel.aspx.vb" Inherits="ElreVo.SatinalmaGenel" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>ElreVo - Genel Satınalma</title>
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
            <asp:CheckBox ID="alimcek" runat="server" Text="Alınmayanlar" />
            <asp:CheckBox ID="yeniuruncek" runat="server" Text="Yeni ürünler" />
            <asp:CheckBox ID="sipuruncek" runat="server" Text="Sipariş ürünleri" />
            <button type="button" onclick="filtreara()">Ara</button>
            <asp:Button ID="Button2" runat="server" Text="Temizle" OnClientClick="filtretemizle('Filtretumunutemizle'); return false;" />
        </div>
        <div>
            <asp:TextBox ID="aramatex" runat="server" placeholder="Barkod, kod, ad veya listede aranacak metin" />
            <button type="button" onclick="urunara()">Ürün Ara / Ekle</button>
            <button type="button" onclick="metinara()">Listede Bul</button>
            <button type="button" onclick="metintemizle()">Bulmayı Temizle</button>
            <button type="button" onclick="pencere('yenipencere', true)">Yeni Ürün</button>
        </div>
        <div>
            <button type="button" onclick="hepsi('TumAlimTamam', 'Tüm satırlar alındı yapılsın mı?')">Tümü Alındı</button>
            <button type="button" onclick="hepsi('TumAlimTamamdegil', 'Tüm satırlar alınmadı yapılsın mı?')">Tümü Alınmadı</button>
            <button type="button" onclick="hepsi('TumAlimBitti', 'Tüm satırlar bitirilsin mi?')">Tümü Bitti</button>
            <button type="button" onclick="hepsi('Alimyapilanbitti', 'Alınanlar bitirilsin mi?')">Alınanları Bitir</button>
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
            Alım miktarı <asp:TextBox ID="miktartext" runat="server" />
            <button type="button" onclick="satirkaydet()">Kaydet</button>
            <button type="button" onclick="satir('TekAlimTamam')">Alındı</button>
            <button type="button" onclick="satir('TekAlimTamamdegil')">Alınmadı</button>
            <button type="button" onclick="satir('TekAlimbitti')">Bitti</button>
            <button type="button" onclick="if (confirm('Satır silinsin mi?')) { satir('SiparisiSil'); }">Sil</button>
            <button type="button" onclick="gecmis()">Alış Geçmişi</button>
            <button type="button" onclick="pencere('satirpencere', false)">Kapat</button>
            <asp:Label ID="onaymesajlabel" runat="server" />
            <div id="gecmis"></div>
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
            Alım miktarı <asp:TextBox ID="barkodsipmiktartex" runat="server" />
            Açıklama <asp:TextBox ID="barkodsipack" runat="server" />
            <button type="button" onclick="barkodkaydet()">Ekle</button>
            <button type="button" onclick="pencere('barkodpencere', false)">Kapat</button>
        </div>
        <div id="yenipencere" class="pencere" style="display: none">
            <asp:HiddenField ID="HiddenField4" runat="server" />
            Kod <asp:TextBox ID="yeniurunkod" runat="server" />
            Cinsi <asp:TextBox ID="yeniuruncinsi" runat="server" />
            Miktar <asp:TextBox ID="yeniurunmiktar" runat="server" />
            Açıklama <asp:TextBox ID="yeniurunack" runat="server" />
            <button type="button" onclick="yeniurunkaydet()">Kaydet</button>
            <button type="button" onclick="pencere('yenipencere', false)">Kapat</button>
        </div>
    </form>
    <script type="text/javascript" src="liste.js"></script>
    <script type="text/javascript">
        var kolonlar = [{ title: '', data: 'NO' }, { title: '', data: null, defaultContent: '<button type="button">&#8942;</button>' }, <%= colonayarla() %>];
        var siralamadegerleri = ['<%= ordervalue(0) %>', '<%= ordervalue(1) %>', '<%= ordervalue(2) %>', '<%= ordervalue(3) %>', '<%= ordervalue(4) %>'];
        function filtreara() {
            cagir('aramatamamclick', ozelkodlar().concat([String(el('alimcek').checked), String(el('yeniuruncek').checked), String(el('sipuruncek').checked)]), sonuc);
        }
        function hepsi(ad, soru) { if (confirm(soru)) { cagir(ad, [], sonuc); } }
        function satirsec(r) {
            el('HiddenField1').value = r.ID;
            el('HiddenField2').value = r.KOD;
            el('satirbilgi').textContent = r.KOD + ' - ' + r.CINSI;
            el('miktartext').value = r.ALMIKTAR;
            el('onaymesajlabel').textContent = '';
            el('gecmis').innerHTML = '';
            pencere('satirpencere', true);
        }
        function satir(ad) { cagir(ad, [el('HiddenField1').value], function (c) { pencere('satirpencere', false); sonuc(c); }); }
        function satirkaydet() {
            cagir('SaveData', [el('miktartext').value, el('HiddenField1').value], function (c) { pencere('satirpencere', false); sonuc(c); });
        }
        function gecmis() { cagir('satinalmayukle', [el('HiddenField2').value], function (c) { el('gecmis').innerHTML = c || 'Alış kaydı yok.'; }); }
        function barkodbulundu(kod, cinsi) {
            el('HiddenField3').value = kod;
            el('varyok').value = 'var';
            el('barkodbilgi').textContent = kod + ' - ' + cinsi;
            pencere('barkodpencere', true);
            el('barkodsipmiktartex').focus();
        }
        function barkodkaydet() {
            barkodekle(el('HiddenField3').value, function (id) {
                cagir('SaveData', [el('barkodsipmiktartex').value, id], function (c) { pencere('barkodpencere', false); sonuc(c); });
            });
        }
        function yeniurunkaydet() {
            cagir('YeniUrunSaveData', [el('yeniurunkod').value, el('yeniuruncinsi').value, el('yeniurunmiktar').value, el('yeniurunack').value], function (c) { pencere('yenipencere', false); sonuc(c); });
        }
        siralamayukle();
        listeyukle();
    </script>
</body>
</html>
