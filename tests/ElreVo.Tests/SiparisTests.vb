Imports Xunit

' The stores' order page.
Public Class SiparisTests
    Private Const Tumu As String = "00- Tümü"

    ''' <summary>
    ''' Starts each test with GD001 and TM001 ordered in store 1. Before that, the list and the
    ''' order page's filters are cleared.
    ''' </summary>
    Private Function HazirListe() As Site
        Dim s = Site.Girisli("YONETICI", "1234")
        SiparisleriSil(s)
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "tumunutemizle"))
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "StokKodAckAramaTamam", "GD001,TM001"))
        Assert.Equal(2, Liste(s, "Siparis.aspx").Count)
        Return s
    End Function

    <Fact>
    Public Sub Filtreler_ozel_kod_magaza_ve_alinmayan_satirlari_ayirir()
        Dim s = HazirListe()
        ' The first argument filters special code 1. The value "2" keeps TM001, whose OZKOD1 is
        ' 02- TEMİZLİK.
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "aramatamamclick", "2", Tumu, Tumu, Tumu, Tumu, "false", ""))
        Dim satirlar = Liste(s, "Siparis.aspx")
        Assert.Equal("TM001", Assert.Single(satirlar)("KOD"))
        Assert.Equal("02- TEMİZLİK", satirlar(0)("OZKOD1"))
        ' The last argument is the store. YONETICI ordered in store 1 only, so store 2 shows
        ' nothing.
        s.Cagir("Siparis.aspx", "aramatamamclick", Tumu, Tumu, Tumu, Tumu, Tumu, "false", "2")
        Assert.Empty(Liste(s, "Siparis.aspx"))
        ' The filter now shows only store 1's unpurchased rows. Marking GD001 purchased on the
        ' buyer's page drops it from the list.
        s.Cagir("Siparis.aspx", "aramatamamclick", Tumu, Tumu, Tumu, Tumu, Tumu, "true", "1")
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TekAlimTamam", Satir(s, "Siparis.aspx", "GD001")("ID")))
        Assert.Equal({"TM001"}, Liste(s, "Siparis.aspx").Select(Function(r) r("KOD")))
        ' The filter holds across calls until tumunutemizle, after which both rows return.
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "tumunutemizle"))
        Assert.Equal(2, Liste(s, "Siparis.aspx").Count)
    End Sub

    <Fact>
    Public Sub Siralama_secilen_alanlara_gore_yapilir_ve_sayfada_secili_kalir()
        Dim s = HazirListe()
        ' The chosen sort is written into the page's siralamadegerleri script array, so the page
        ' shows it selected. The call with empty values at the end clears it.
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "SiralamaSql", "2", "", "", "", "2"))
        Assert.Equal({"TM001", "GD001"}, Liste(s, "Siparis.aspx").Select(Function(r) r("KOD")))
        Assert.Contains("var siralamadegerleri = ['2', '2', '', '', ''];", s.Getir("Siparis.aspx"))
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "SiralamaSql", "4", "2", "", "", "1"))
        Assert.Equal({"GD001", "TM001"}, Liste(s, "Siparis.aspx").Select(Function(r) r("KOD")))
        s.Cagir("Siparis.aspx", "SiralamaSql", "", "", "", "", "")
    End Sub

    <Fact>
    Public Sub Kolon_secimi_kullaniciya_kaydedilir()
        Dim s = Site.Girisli("YONETICI", "1234")
        Dim sayfa = s.Getir("Siparis.aspx")
        Assert.Contains("data: 'CINSI'", sayfa)
        ' Box 1 is the Cinsi column. Hiding it is saved for this user only, since KASA2 in the
        ' same store still sees CINSI. The last post ticks the box again.
        sayfa = s.Gonder("Siparis.aspx", sayfa, "TableColonAyarTamamButon", New Dictionary(Of String, String) From {{"tablecolonlist$1", Nothing}})
        Assert.DoesNotContain("data: 'CINSI'", sayfa)
        Assert.Contains("data: 'KOD'", sayfa)
        Assert.Contains("data: 'CINSI'", Kasa2("1").Getir("Siparis.aspx"))
        s.Gonder("Siparis.aspx", sayfa, "TableColonAyarTamamButon", New Dictionary(Of String, String) From {{"tablecolonlist$1", "Cinsi"}})
    End Sub

    <Fact>
    Public Sub Urun_aranir_secilenler_magazanin_siparisine_eklenir()
        Dim s = Site.Girisli("YONETICI", "1234")
        SiparisleriSil(s)
        ' A single barcode hit answers with one <tek> line of comma-separated values: "var", the
        ' code, the name and a further field.
        Assert.Equal("<tek>var,GD002,ŞEKER TOZ 5 KG,0,", s.Cagir("Siparis.aspx", "BarkodKodAckAramaData", "8690000000024"))
        Dim bulunan = Site.Satirlar(s.Cagir("Siparis.aspx", "BarkodKodAckAramaData", "gd00"))
        ' The lower-case partial code gd00 finds all four GD products in code order.
        Assert.Equal({"GD001", "GD002", "GD003", "GD004"}, bulunan.Select(Function(r) r("STKKOD")))
        Assert.Equal("189,75", bulunan(1)("SATFIYAT"))
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "StokKodAckAramaTamam", "GD002"))
        ' The pause sets the second addition apart. The first list read after it shows only GD003
        ' and TM002; the next read shows all three.
        Threading.Thread.Sleep(1100)
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "StokKodAckAramaTamam", "GD003,TM002"))
        Dim eklenen = Liste(s, "Siparis.aspx")
        Assert.Equal({"GD003", "TM002"}, eklenen.Select(Function(r) r("KOD")))
        ' A store's new row starts with MIKTAR1 1, MIKTAR2 0, an ordered total of 1, and
        ' unpurchased (DRM 0).
        Assert.Equal({"1", "0", "1", "0", "1"}, {eklenen(0)("MIKTAR1"), eklenen(0)("MIKTAR2"), eklenen(0)("SIPMIKTAR"), eklenen(0)("DRM"), eklenen(0)("TIP")})
        Assert.Equal("1.249,50", eklenen(0)("SATISFIYATI"))
        Assert.Equal("01- RAF", eklenen(0)("OZKOD3"))
        Assert.Equal(3, Liste(s, "Siparis.aspx").Count)
    End Sub

    <Fact>
    Public Sub Miktar_ve_aciklama_magazaya_yazilir_sil_butonu_yetki4_ile()
        Dim s = HazirListe()
        Dim id = Satir(s, "Siparis.aspx", "GD001")("ID")
        ' Double quotes in the note are stored as single quotes. With MIKTAR1 4 and MIKTAR2 0,
        ' SIPMIKTAR reads 4.
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "SaveData", "4", "kapıya ""acil""", id))
        Dim kayit = Satir(s, "Siparis.aspx", "GD001")
        Assert.Equal({"4", "0", "4", "kapıya 'acil'"}, {kayit("MIKTAR1"), kayit("MIKTAR2"), kayit("SIPMIKTAR"), kayit("ACK")})
        ' A backslash and a line feed pass through unchanged.
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "SaveData", "4", "raf A\3" & vbLf & "arka", id))
        Assert.Equal("raf A\3" & vbLf & "arka", Satir(s, "Siparis.aspx", "GD001")("ACK"))
        ' A non-number fails in the database conversion, and its message is returned while the
        ' amount stays 4. An empty amount saves as 0.
        Assert.StartsWith("Error converting data type nvarchar to float.", s.Cagir("Siparis.aspx", "SaveData", "abc", "", id))
        Assert.Equal("4", Satir(s, "Siparis.aspx", "GD001")("MIKTAR1"))
        Assert.Equal("ok", s.Cagir("Siparis.aspx", "SaveData", "", "", id))
        Assert.Equal("0", Satir(s, "Siparis.aspx", "GD001")("MIKTAR1"))
        ' The delete button shows for YONETICI but not for KASA2 (rights 11000).
        Assert.Contains("siparissilbuton", s.Getir("Siparis.aspx"))
        Assert.DoesNotContain("siparissilbuton", Kasa2("1").Getir("Siparis.aspx"))
    End Sub

    <Fact>
    Public Sub Silme_magazanin_miktarini_siler_satir_baska_magaza_yoksa_gider()
        Dim s = HazirListe()
        Dim kasa = Kasa2()
        ' KASA2 orders TM001 in store 2, so the row now holds two stores' amounts. KASA2 itself
        ' may not delete and gets 403.
        Assert.Equal("ok", kasa.Cagir("Siparis.aspx", "StokKodAckAramaTamam", "TM001"))
        Assert.Equal(Net.HttpStatusCode.Forbidden, kasa.CagirHam("Siparis.aspx", "SiparisiSil", Satir(s, "Siparis.aspx", "TM001")("ID")).StatusCode)
        ' Deleting as store 1 answers "tek": store 1's MIKTAR1 drops to 0, and store 2's MIKTAR2
        ' of 1 keeps the row. GD001, ordered by store 1 alone, answers "tumu" and disappears.
        Assert.Equal("tek", s.Cagir("Siparis.aspx", "SiparisiSil", Satir(s, "Siparis.aspx", "TM001")("ID")))
        Dim kalan = Satir(s, "Siparis.aspx", "TM001")
        Assert.Equal({"0", "1"}, {kalan("MIKTAR1"), kalan("MIKTAR2")})
        Assert.Equal("tumu", s.Cagir("Siparis.aspx", "SiparisiSil", Satir(s, "Siparis.aspx", "GD001")("ID")))
        Assert.Equal({"TM001"}, Liste(s, "Siparis.aspx").Select(Function(r) r("KOD")))
    End Sub
End Class
