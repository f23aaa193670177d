// The order and purchase lists of Siparis, Satinalma and SatinalmaGenel: the page sets `kolonlar`
// (from colonayarla()), `siralamadegerleri` (ordervalue) and its own satirsec(row) / barkodbulundu(kod, cinsi).
var satirlar = [];
var metinfiltre = '';

function el(id) { return document.getElementById(id); }
function mesaj(metin) { el('listemesaj').textContent = metin; }
function hata(e) { mesaj(e.get_message ? e.get_message() : String(e)); }
function pencere(id, acik) { el(id).style.display = acik ? '' : 'none'; }

// Calls a page method; an answer other than "ok" (or the one expected) is shown as a message.
function cagir(ad, degerler, sonra) {
    PageMethods[ad].apply(PageMethods, degerler.concat([function (cevap) {
        if (typeof cevap === 'string' && cevap.indexOf('<err>') === 0) { mesaj(cevap.substring(5)); return; }
        if (sonra) { sonra(cevap); }
    }, hata]));
}

function sonuc(cevap) {
    if (cevap === 'ok' || cevap === 'tek' || cevap === 'tumu') { listeyukle(); } else { mesaj(cevap); }
}

function listeyukle(sonra) {
    cagir('AlGetData', [], function (cevap) {
        satirlar = cevap ? JSON.parse('[' + cevap + ']') : [];
        tabloyaz();
        if (sonra) { sonra(satirlar); }
    });
}

function tabloyaz() {
    var tablo = el('listetablo');
    tablo.innerHTML = '';
    var bas = tablo.createTHead().insertRow();
    kolonlar.forEach(function (k) { var th = document.createElement('th'); th.textContent = k.title; bas.appendChild(th); });
    var govde = tablo.createTBody();
    var aranan = metinfiltre.toLocaleUpperCase('tr-TR');
    var sayi = 0;
    satirlar.forEach(function (r) {
        if (aranan && JSON.stringify(r).toLocaleUpperCase('tr-TR').indexOf(aranan) < 0) { return; }
        sayi++;
        var tr = govde.insertRow();
        if (r.DRM === '1') { tr.className = 'alindi'; }
        kolonlar.forEach(function (k) {
            var td = tr.insertCell();
            if (k.data === null) {
                td.innerHTML = k.defaultContent;
                td.firstChild.onclick = function () { satirsec(r); };
            } else if (k.data === 'NO') {
                td.textContent = sayi;
            } else {
                td.textContent = r[k.data] === undefined ? '' : r[k.data];
            }
        });
    });
    mesaj(sayi + ' satır');
}

function secilendeger(id) { var s = el(id); return s.options.length ? s.value : ''; }

function ozelkodlar() {
    return [1, 2, 3, 4, 5].map(function (i) { return secilendeger('ozkodlist' + i); });
}

function filtretemizle(ad) {
    cagir(ad, [], function () {
        [1, 2, 3, 4, 5].forEach(function (i) { el('ozkodlist' + i).selectedIndex = 0; });
        ['alimcek', 'yeniuruncek', 'sipuruncek'].forEach(function (id) { if (el(id)) { el(id).checked = false; } });
        if (el('filtremagaza')) { el('filtremagaza').selectedIndex = 0; }
        listeyukle();
    });
}

function metinara() {
    var metin = el('aramatex').value;
    cagir('textaramatamamclick', [metin], function () { metinfiltre = metin; tabloyaz(); });
}

function metintemizle() {
    cagir('texaramatemizle', [], function () { metinfiltre = ''; el('aramatex').value = ''; tabloyaz(); });
}

function siralamayukle() {
    el('siralamatipi').value = siralamadegerleri[0] || '1';
    for (var i = 1; i <= 4; i++) { el('odercombo' + i).value = siralamadegerleri[i] || ''; }
}

function sirala() {
    var d = [1, 2, 3, 4].map(function (i) { return el('odercombo' + i).value; });
    cagir('SiralamaSql', d.concat([el('siralamatipi').value]), sonuc);
}

// Product search: a barcode gives "<tek>var,KOD,CINSI,0,", a text gives "<cok>" and rows to choose from.
function urunara() {
    cagir('BarkodKodAckAramaData', [el('aramatex').value], function (cevap) {
        var tablo = el('uruntablo');
        tablo.innerHTML = '';
        if (!cevap) { mesaj('Ürün bulunamadı.'); return; }
        if (cevap.indexOf('<tek>') === 0) {
            var p = cevap.substring(5).split(',');
            barkodbulundu(p[1], p[2]);
            return;
        }
        JSON.parse('[' + cevap.substring(5) + ']').forEach(function (u) {
            var tr = tablo.insertRow();
            tr.insertCell().innerHTML = '<input type="checkbox" />';
            tr.cells[0].firstChild.value = u.STKKOD;
            [u.STKKOD, u.STKCINSI, u.SATFIYAT, u.ALFIYAT].forEach(function (d) { if (d !== undefined) { tr.insertCell().textContent = d; } });
        });
        pencere('urunpencere', true);
    });
}

function secilenurunler() {
    var kodlar = [];
    el('uruntablo').querySelectorAll('input:checked').forEach(function (c) { kodlar.push(c.value); });
    if (kodlar.length === 0) { return; }
    cagir('StokKodAckAramaTamam', [kodlar.join(',')], function () { pencere('urunpencere', false); listeyukle(); });
}

// A barcode hit goes into the list at once; then its line (just added, else already in the list) gets the amount.
function barkodekle(kod, kaydet) {
    var bul = function (liste) { return liste.filter(function (r) { return r.KOD === kod; })[0]; };
    cagir('StokKodAckAramaTamam', [kod], function () {
        listeyukle(function (eklenenler) {
            if (bul(eklenenler)) { kaydet(bul(eklenenler).ID); return; }
            listeyukle(function (tum) { if (bul(tum)) { kaydet(bul(tum).ID); } else { mesaj(kod + ' listede yok.'); } });
        });
    });
}
