<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="ElreVo._Default" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>ElreVo</title>
    <link rel="stylesheet" href="site.css" />
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
        <ul class="menu"><%= menustr %></ul>
        <div class="giris"><%= girisbilgi %></div>
        <p>Sipariş satırı: <b id="siparistoplami"><%= siparistoplami %></b> &nbsp; Satın alınan: <b id="satinalmatoplami"><%= satinalmatoplami %></b></p>
        <p><asp:HyperLink ID="indirlink" runat="server" Visible="false" NavigateUrl="ElreVo.apk">Android uygulamasını indir</asp:HyperLink></p>
        <h3>Ürün Ara</h3>
        <asp:TextBox ID="aramatex" runat="server" placeholder="Barkod, kod veya ad (A*B)" />
        <button type="button" id="arabuton" onclick="urunara()">Ara</button>
        <button type="button" id="fiyatbuton" onclick="fiyatdegisenler()">Fiyatı Değişenler</button>
        <div id="mesaj"></div>
        <table id="sonuctablo" class="liste"></table>
        <div id="secilen" style="display: none">
            <h3>Seçilen Ürün</h3>
            <asp:HiddenField ID="yazstokkod" runat="server" />
            <asp:HiddenField ID="yazstokack" runat="server" />
            <asp:HiddenField ID="yazstokfiyat" runat="server" />
            <p id="secilenbilgi"></p>
            Menşei:
            <select id="mensei">
                <option>TR-TÜRKİYE</option>
                <option>DE-ALMANYA</option>
                <option>IT-İTALYA</option>
                <option>CN-ÇİN</option>
                <option>ES-İSPANYA</option>
                <option>US-ABD</option>
            </select>
            <button type="button" id="menseibuton" onclick="menseikaydet()">Menşei Kaydet</button>
        </div>
    </form>
    <script type="text/javascript">
        var basliklar = [['STKKOD', 'Kod'], ['STKCINSI', 'Cinsi'], ['STKBIRIM', 'Birim'], ['STKDISMENSEI', 'Menşei'], ['STKSYFTARIHI', 'Raf Tarihi'], ['STKOZKOD1', 'Özel Kod1'], ['SATFIYAT', 'Satış Fiyatı'], ['STOKBARKOD', 'Barkod']];
        function el(id) { return document.getElementById(id); }
        function yaz(metin) { el('mesaj').textContent = metin; }
        function goster(cevap) {
            var tablo = el('sonuctablo');
            tablo.innerHTML = '';
            if (!cevap) { yaz('Kayıt bulunamadı.'); return; }
            if (cevap.indexOf('<err>') === 0) { yaz(cevap.substring(5)); return; }
            var satirlar = JSON.parse('[' + cevap.substring(5) + ']');
            yaz(satirlar.length + ' kayıt');
            var bas = tablo.insertRow();
            basliklar.forEach(function (b) { var th = document.createElement('th'); th.textContent = b[1]; bas.appendChild(th); });
            satirlar.forEach(function (r) {
                var tr = tablo.insertRow();
                basliklar.forEach(function (b) { tr.insertCell().textContent = r[b[0]]; });
                tr.onclick = function () { sec(r); };
            });
        }
        function sec(r) {
            el('<%= yazstokkod.ClientID %>').value = r.STKKOD;
            el('<%= yazstokack.ClientID %>').value = r.STKCINSI;
            el('<%= yazstokfiyat.ClientID %>').value = r.SATFIYAT;
            el('secilenbilgi').textContent = r.STKKOD + ' - ' + r.STKCINSI + ' - ' + r.SATFIYAT;
            el('secilen').style.display = '';
        }
        function hata(e) { yaz(e.get_message()); }
        function urunara() { PageMethods.BarkodKodAckAramaData(el('<%= aramatex.ClientID %>').value, goster, hata); }
        function fiyatdegisenler() { PageMethods.fiyatdegisAramaData(goster, hata); }
        function menseikaydet() {
            PageMethods.menseitamam(el('<%= yazstokkod.ClientID %>').value, el('mensei').value, function (c) { yaz(c === 'ok' ? 'Menşei kaydedildi.' : c); }, hata);
        }
        el('<%= aramatex.ClientID %>').onkeydown = function (e) { if (e.key === 'Enter') { e.preventDefault(); urunara(); } };
    </script>
</body>
</html>
