Imports Xunit

' The buyer's purchase list of the stores' orders.
Public Class SatinalmaTests
    Private Const Tumu As String = "00- Tümü"

    ' Store 1 orders GD001, store 2 orders TM001, the buyer adds GD003 itself.
    Private Function HazirListe() As Site
        Dim s = Site.Girisli("YONETICI", "1234")
        SiparisleriSil(s)
        s.Cagir("Satinalma.aspx", "Filtretumunutemizle")
        s.Cagir("Siparis.aspx", "StokKodAckAramaTamam", "GD001")
        Kasa2().Cagir("Siparis.aspx", "StokKodAckAramaTamam", "TM001")
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "StokKodAckAramaTamam", "GD003"))
        ' The first list read after the additions shows only the newest rows. Reading once here
        ' makes later reads return the whole list.
        Liste(s, "Satinalma.aspx")
        Return s
    End Function

    Private Function Kodlar(s As Site) As String()
        Return Liste(s, "Satinalma.aspx").Select(Function(r) r("KOD")).ToArray()
    End Function

    <Fact>
    Public Sub Filtreler_magaza_yeni_ve_siparis_urunlerini_ayirir()
        Dim s = HazirListe()
        Assert.Equal({"GD001", "TM001", "GD003"}, Kodlar(s))
        ' The arguments are five filter choices, three flags and a store. Store 2 keeps only its
        ' TM001.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "aramatamamclick", Tumu, Tumu, Tumu, Tumu, Tumu, "false", "false", "false", "2"))
        Assert.Equal({"TM001"}, Kodlar(s))
        ' The second flag keeps the rows stores ordered, GD001 and TM001. The third keeps GD003,
        ' which the buyer added.
        s.Cagir("Satinalma.aspx", "aramatamamclick", Tumu, Tumu, Tumu, Tumu, Tumu, "false", "true", "false", "")
        Assert.Equal({"GD001", "TM001"}, Kodlar(s))
        s.Cagir("Satinalma.aspx", "aramatamamclick", Tumu, Tumu, Tumu, Tumu, Tumu, "false", "false", "true", "")
        Assert.Equal({"GD003"}, Kodlar(s))
        ' No row matches all of these, so the list is empty. The filter stays in force until
        ' Filtretumunutemizle clears it.
        s.Cagir("Satinalma.aspx", "aramatamamclick", "1", Tumu, "2", Tumu, Tumu, "true", "false", "false", "")
        Assert.Empty(Kodlar(s))
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "Filtretumunutemizle"))
        Assert.Equal(3, Kodlar(s).Length)
    End Sub

    <Fact>
    Public Sub Siralama_ve_kolonlar_satinalma_sayfasina_kaydedilir()
        Dim s = HazirListe()
        ' With this sort, GD003 comes first and GD001 last. The call with empty values after it
        ' clears the chosen sort.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "SiralamaSql", "3", "", "", "", "2"))
        Assert.Equal({"GD003", "TM001", "GD001"}, Kodlar(s))
        s.Cagir("Satinalma.aspx", "SiralamaSql", "", "", "", "", "")
        ' Box 18 is the Tarih column (SIPTAR). The second post ticks it again.
        Dim sayfa = s.Gonder("Satinalma.aspx", s.Getir("Satinalma.aspx"), "TableColonAyarTamamButon", New Dictionary(Of String, String) From {{"tablecolonlist$18", Nothing}})
        Assert.DoesNotContain("data: 'SIPTAR'", sayfa)
        s.Gonder("Satinalma.aspx", sayfa, "TableColonAyarTamamButon", New Dictionary(Of String, String) From {{"tablecolonlist$18", "Tarih"}})
    End Sub

    <Fact>
    Public Sub Satir_alim_miktari_durumlari_ozel_kod3_ve_silme()
        Dim s = HazirListe()
        Dim id = Satir(s, "Satinalma.aspx", "GD001")("ID")
        ' Saving 7 as the purchase amount sets ALMIKTAR and marks the row (DRM 1). The next two
        ' calls turn the mark off and on again.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "SaveData", "7", id))
        Dim kayit = Satir(s, "Satinalma.aspx", "GD001")
        Assert.Equal({"7", "1"}, {kayit("ALMIKTAR"), kayit("DRM")})
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TekAlimTamamdegil", id))
        Assert.Equal("0", Satir(s, "Satinalma.aspx", "GD001")("DRM"))
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TekAlimTamam", id))
        Assert.Equal("1", Satir(s, "Satinalma.aspx", "GD001")("DRM"))
        ' OzelkodDegistir with 2 sets special code 3 to "02- DEPO".
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "OzelkodDegistir", "2", id))
        Assert.Equal("02- DEPO", Satir(s, "Satinalma.aspx", "GD001")("OZKOD3"))
        ' TekAlimbitti removes GD001 outright. Deleting TM001 answers "tumu", since the whole row
        ' goes.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TekAlimbitti", id))
        Assert.Null(Satir(s, "Satinalma.aspx", "GD001"))
        Assert.Equal("tumu", s.Cagir("Satinalma.aspx", "SiparisiSil", Satir(s, "Satinalma.aspx", "TM001")("ID")))
        Assert.Equal({"GD003"}, Kodlar(s))
    End Sub

    <Fact>
    Public Sub Tum_satirlar_alinir_bitirilir_ve_alinanlar_silinir()
        Dim s = HazirListe()
        ' TumAlimTamamdegil clears every mark. With only TM001 marked after that, Alimyapilanbitti
        ' removes TM001 alone, and GD001 and GD003 stay.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TumAlimTamamdegil"))
        Assert.All(Liste(s, "Satinalma.aspx"), Sub(r) Assert.Equal("0", r("DRM")))
        s.Cagir("Satinalma.aspx", "TekAlimTamam", Satir(s, "Satinalma.aspx", "TM001")("ID"))
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "Alimyapilanbitti"))
        Assert.Equal({"GD001", "GD003"}, Kodlar(s))
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TekAlimTamam", Satir(s, "Satinalma.aspx", "GD003")("ID")))
        ' Alimyapilantumusil removes the marked GD003. TumAlimTamam followed by TumAlimBitti then
        ' finishes the last row.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "Alimyapilantumusil"))
        Assert.Equal({"GD001"}, Kodlar(s))
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TumAlimTamam"))
        Assert.Equal("1", Satir(s, "Satinalma.aspx", "GD001")("DRM"))
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TumAlimBitti"))
        Assert.Empty(Kodlar(s))
    End Sub

    <Fact>
    Public Sub Alis_gecmisi_ve_stok_toplamlari()
        Dim s = Site.Girisli("YONETICI", "1234")
        ' The code matches regardless of case. The totals agree: 100,00 in minus 72,00 out is a
        ' balance of 28,00. Entries run newest first, so 20.11.2026 comes before 05.10.2026.
        Dim gecmis = s.Cagir("Satinalma.aspx", "satinalmayukle", "gd001")
        Assert.Contains("Giren: 100,00", gecmis)
        Assert.Contains("Çıkan: 72,00", gecmis)
        Assert.Contains("Bakiye: 28,00", gecmis)
        Assert.Contains("320.01.001: ANADOLU GIDA TOPTAN A.Ş.", gecmis)
        Assert.True(gecmis.IndexOf("20.11.2026") < gecmis.IndexOf("05.10.2026"))
        Assert.Contains("Miktar: 60,00", gecmis)
        ' A product never bought shows a zero balance and no Tutar entry. TM001 shows two, and the
        ' general page shows them too.
        Dim bos = s.Cagir("Satinalma.aspx", "satinalmayukle", "GD004")
        Assert.Contains("Bakiye: 0,00", bos)
        Assert.DoesNotContain("Tutar", bos)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(s.Cagir("SatinalmaGenel.aspx", "satinalmayukle", "TM001"), "Tutar").Count)
    End Sub

    <Fact>
    Public Sub Muhasebedeki_urun_ve_muhasebede_olmayan_yeni_urun_eklenir()
        Dim s = Site.Girisli("YONETICI", "1234")
        SiparisleriSil(s)
        ' A single barcode hit answers with a <tek> line that starts with "var" and the code,
        ' instead of JSON rows.
        Assert.StartsWith("<tek>var,GD002,", s.Cagir("Satinalma.aspx", "BarkodKodAckAramaData", "8690000000024"))
        Assert.Equal("150,00", Site.Satirlar(s.Cagir("Satinalma.aspx", "BarkodKodAckAramaData", "şeker"))(0)("ALFIYAT"))
        ' The buyer's own addition shows 1 in MIKTAR1, 0 in MIKTAR2 and an order amount of 1,
        ' along with the sale and purchase prices. YOK999 is skipped.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "StokKodAckAramaTamam", "GD002,YOK999"))
        Dim kayit = Assert.Single(Liste(s, "Satinalma.aspx"))
        Assert.Equal({"GD002", "2", "1", "1", "0", "1", "189,75", "150,00"}, {kayit("KOD"), kayit("TIP"), kayit("DRM"), kayit("MIKTAR1"), kayit("MIKTAR2"), kayit("SIPMIKTAR"), kayit("SATISFIYATI"), kayit("ALISFIYATI")})
        Threading.Thread.Sleep(1100)
        ' A new product not found in the accounts gets the unit ADET, and the backslash in its
        ' note is kept.
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "YeniUrunSaveData", "YN001", "YENİ ÜRÜN", "3", "koli\kutu"))
        Dim yeni = Assert.Single(Liste(s, "Satinalma.aspx"))
        Assert.Equal({"YN001", "YENİ ÜRÜN", "ADET", "3", "koli\kutu", "1", "2"}, {yeni("KOD"), yeni("CINSI"), yeni("BIRIM"), yeni("ALMIKTAR"), yeni("ACK"), yeni("DRM"), yeni("TIP")})
    End Sub
End Class
