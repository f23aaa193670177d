Imports Xunit

' The general purchase list ALIM, with its purchase history.
Public Class SatinalmaGenelTests
    ''' <summary>
    ''' The filter lists' "all" choice, passed wherever a filter is not used.
    ''' </summary>
    Private Const Tumu As String = "00- Tümü"

    ''' <summary>
    ''' Empties the general list in order. Purchased orders are removed, the filters are cleared and
    ''' every purchase mark is dropped. Each remaining row is then deleted by its ID, so every test
    ''' starts from an empty list.
    ''' </summary>
    Private Function BosListe() As Site
        Dim s = Site.Girisli("YONETICI", "1234")
        SiparisleriSil(s)
        s.Cagir("SatinalmaGenel.aspx", "Filtretumunutemizle")
        s.Cagir("SatinalmaGenel.aspx", "TumAlimTamamdegil")
        For Each r In Liste(s, "SatinalmaGenel.aspx")
            Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "SiparisiSil", r("ID")))
        Next
        Return s
    End Function

    <Fact>
    Public Sub Genel_liste_urun_ekleme_alim_durumlari_ve_filtreler()
        Dim s = BosListe()
        ' Codes go comma-separated. The unknown YOK999 is skipped, and the rest keep their order.
        ' They are added as type 2, already marked (DRM 1), in ADET.
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "StokKodAckAramaTamam", "TM002,YOK999,GD004"))
        Dim eklenen = Liste(s, "SatinalmaGenel.aspx")
        Assert.Equal({"TM002", "GD004"}, eklenen.Select(Function(r) r("KOD")))
        Assert.Equal({"2", "1", "ADET"}, {eklenen(0)("TIP"), eklenen(0)("DRM"), eklenen(0)("BIRIM")})
        ' The first list read after an addition shows only the rows just added, as the single
        ' YN002 row below shows; the next read shows them all. The pause of over a second keeps
        ' YN002 apart from the rows added before it.
        Threading.Thread.Sleep(1100)
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "YeniUrunSaveData", "YN002", "YENİ KOLİ", "2", "acil"))
        Dim yeni = Assert.Single(Liste(s, "SatinalmaGenel.aspx"))
        Assert.Equal({"YN002", "2", "acil"}, {yeni("KOD"), yeni("ALMIKTAR"), yeni("ACK")})
        Dim id = Satir(s, "SatinalmaGenel.aspx", "GD004")("ID")
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "TekAlimTamamdegil", id))
        ' With GD004 unmarked, setting the first flag to true narrows the list to unmarked rows.
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "aramatamamclick", Tumu, Tumu, Tumu, Tumu, Tumu, "true", "false", "false"))
        Assert.Equal({"GD004"}, Liste(s, "SatinalmaGenel.aspx").Select(Function(r) r("KOD")))
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "Filtretumunutemizle"))
        ' Saving an amount also marks the row as purchased again.
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "SaveData", "9", id))
        Assert.Equal({"9", "1"}, {Satir(s, "SatinalmaGenel.aspx", "GD004")("ALMIKTAR"), Satir(s, "SatinalmaGenel.aspx", "GD004")("DRM")})
        ' TekAlimbitti removes GD004. Alimyapilanbitti then removes the remaining marked rows,
        ' which empties the list.
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "TekAlimbitti", id))
        Assert.Equal({"TM002", "YN002"}, Liste(s, "SatinalmaGenel.aspx").Select(Function(r) r("KOD")))
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "Alimyapilanbitti"))
        Assert.Empty(Liste(s, "SatinalmaGenel.aspx"))
    End Sub

    <Fact>
    Public Sub Magazalarin_siparis_ettigi_urun_eklenince_siparis_alindi_olur()
        ' Adding a product a store has ordered turns that store's order row to DRM 1. TM002, which
        ' no store ordered, adds no order row.
        Dim s = BosListe()
        s.Cagir("Siparis.aspx", "StokKodAckAramaTamam", "GD001")
        Assert.Equal("0", Satir(s, "Siparis.aspx", "GD001")("DRM"))
        Assert.Equal("ok", s.Cagir("SatinalmaGenel.aspx", "StokKodAckAramaTamam", "GD001,TM002"))
        Assert.Equal("1", Satir(s, "Siparis.aspx", "GD001")("DRM"))
        Assert.Null(Satir(s, "Siparis.aspx", "TM002"))
        Assert.Equal(2, Liste(s, "SatinalmaGenel.aspx").Count)
    End Sub

    <Fact>
    Public Sub Kolon_secimi_genel_sayfaya_kaydedilir_satinalmayi_degistirmez()
        Dim s = Site.Girisli("YONETICI", "1234")
        ' Unticking box 2 (Birim) hides BIRIM on this page only; the Satinalma page keeps its own
        ' column choice. The last post ticks the box again.
        Dim sayfa = s.Gonder("SatinalmaGenel.aspx", s.Getir("SatinalmaGenel.aspx"), "TableColonAyarTamamButon", New Dictionary(Of String, String) From {{"tablecolonlist$2", Nothing}})
        Assert.EndsWith("/SatinalmaGenel.aspx", s.SonAdres)
        Assert.DoesNotContain("data: 'BIRIM'", sayfa)
        Dim satinalma = s.Getir("Satinalma.aspx")
        Assert.Contains("data: 'SIPMIKTAR'", satinalma)
        Assert.Contains("data: 'BIRIM'", satinalma)
        s.Gonder("SatinalmaGenel.aspx", sayfa, "TableColonAyarTamamButon", New Dictionary(Of String, String) From {{"tablecolonlist$2", "Birim"}})
    End Sub
End Class
