Imports Xunit

' Logging in and out, the home page and its product searches, the administrator's login.
Public Class GirisTests

    ''' <summary>
    ''' A good login sets the evimcerez cookie with giris, girisid and mgz fields. The mgz field
    ''' carries the store chosen in magazalist.
    ''' </summary>
    <Fact>
    Public Sub Giris_dogru_sifre_ve_magaza_ile_ana_sayfaya_gider()
        Dim s As New Site()
        s.GirisYap("YONETICI", "1234", "1")
        Assert.EndsWith("/Default.aspx", s.SonAdres)
        Dim cerez = s.Cerezler.GetCookies(New Uri(Site.Adres))("evimcerez").Value
        Assert.Contains("giris=1", cerez)
        Assert.Contains("girisid=1", cerez)
        Assert.Contains("mgz=1", cerez)
    End Sub

    <Fact>
    Public Sub Giris_yanlis_sifre_ya_da_yetkisiz_magaza_sayfada_kalir()
        Dim s As New Site()
        ' A wrong password keeps the browser on Giris.aspx with a message. So does a store the
        ' user may not use; YONETICI is refused store 2.
        Assert.Contains("hatalı", s.GirisYap("YONETICI", "yanlis", "1"))
        Assert.EndsWith("/Giris.aspx", s.SonAdres)
        Assert.Contains("yetkiniz yok", s.GirisYap("YONETICI", "1234", "2"))
        Assert.EndsWith("/Giris.aspx", s.SonAdres)
    End Sub

    ''' <summary>
    ''' Three cookies are tried: the signed one with girisid changed, an unsigned one with the same
    ''' fields, and none. Each must lead to Giris.aspx and get a 403 from a page method.
    ''' </summary>
    <Fact>
    Public Sub Imzasiz_ya_da_degistirilmis_cerez_giris_sayilmaz()
        Dim s = Site.Girisli("YONETICI", "1234")
        ' Setting GD004's origin to IT first lets the last check show that the refused XX-SAHTE
        ' call changed nothing.
        Assert.Equal("ok", s.Cagir("Default.aspx", "menseitamam", "GD004", "IT-İTALYA"))
        Dim imzali = s.Cerezler.GetCookies(New Uri(Site.Adres))("evimcerez").Value
        For Each sahte In {imzali.Replace("girisid=1", "girisid=2"), "giris=1&girisid=1&user=YONETICI&mgz=1&mgzack=MERKEZ", Nothing}
            Dim f As New Site()
            If sahte IsNot Nothing Then f.Cerezler.Add(New Uri(Site.Adres), New Net.Cookie("evimcerez", sahte))
            f.Getir("Default.aspx")
            Assert.EndsWith("/Giris.aspx", f.SonAdres)
            Assert.Equal(Net.HttpStatusCode.Forbidden, f.CagirHam("Default.aspx", "menseitamam", "GD004", "XX-SAHTE").StatusCode)
        Next
        Assert.Equal("IT", Site.Satirlar(s.Cagir("Default.aspx", "BarkodKodAckAramaData", "8690000000048"))(0)("STKDISMENSEI"))
    End Sub

    <Fact>
    Public Sub Cikis_cerezi_siler_ve_girise_doner()
        Dim s = Site.Girisli("YONETICI", "1234")
        ' After Cikis.aspx the cookie no longer opens Default.aspx.
        s.Getir("Cikis.aspx")
        Assert.EndsWith("/Giris.aspx", s.SonAdres)
        s.Getir("Default.aspx")
        Assert.EndsWith("/Giris.aspx", s.SonAdres)
    End Sub

    <Fact>
    Public Sub Ana_sayfa_menu_kullanici_magaza_ve_toplamlari_gosterir()
        Dim s = Site.Girisli("YONETICI", "1234")
        Dim sayfa = s.Getir("Default.aspx")
        ' The administrator sees all four menu links, the user and store names, and a numeric
        ' order total. A desktop browser gets no download link.
        For Each bag In {"Siparis.aspx", "Satinalma.aspx", "SatinalmaGenel.aspx", "ayar.aspx"}
            Assert.Contains("href=""" & bag & """", sayfa)
        Next
        Assert.Contains("YONETICI", sayfa)
        Assert.Contains("MERKEZ", sayfa)
        Assert.Matches("id=""siparistoplami"">\d+<", sayfa)
        Assert.DoesNotContain("indirlink", sayfa)
    End Sub

    <Fact>
    Public Sub Girissiz_ziyaretci_girise_gider_android_telefon_indirme_baglantisini_gorur()
        Dim s As New Site()
        s.Getir("Default.aspx")
        Assert.EndsWith("/Giris.aspx", s.SonAdres)
        ' Site("") sends no User-Agent header, and the site still redirects instead of failing.
        Dim tarayicisiz As New Site("")
        tarayicisiz.Getir("Default.aspx")
        Assert.EndsWith("/Giris.aspx", tarayicisiz.SonAdres)
        Dim telefon As New Site("Mozilla/5.0 (Linux; Android 14; Pixel 8) AppleWebKit/537.36 Chrome/156.0 Mobile Safari/537.36")
        telefon.GirisYap("YONETICI", "1234", "1")
        ' Only the Android phone user agent gets the download link.
        Assert.Contains("id=""indirlink""", telefon.Getir("Default.aspx"))
    End Sub

    <Fact>
    Public Sub Urun_barkod_kod_ad_ve_ad_parcalariyla_bulunur()
        Dim s = Site.Girisli("YONETICI", "1234")
        ' Prices use a decimal comma and dates run day.month.year, as in 129,90 and 30.06.2027.
        Dim barkod = Site.Satirlar(s.Cagir("Default.aspx", "BarkodKodAckAramaData", "8690000000017"))
        Assert.Single(barkod)
        Assert.Equal("GD001", barkod(0)("STKKOD"))
        Assert.Equal("ÇAY SİYAH 1 KG", barkod(0)("STKCINSI"))
        Assert.Equal("129,90", barkod(0)("SATFIYAT"))
        Assert.Equal("30.06.2027", barkod(0)("STKSYFTARIHI"))
        Assert.Equal("GIDA", barkod(0)("STKOZKOD1"))
        Assert.Equal("8690000000017", barkod(0)("STOKBARKOD"))
        ' A lower-case partial code finds both TM rows, in code order.
        Assert.Equal({"TM001", "TM002"}, Site.Satirlar(s.Cagir("Default.aspx", "BarkodKodAckAramaData", "tm0")).Select(Function(r) r("STKKOD")))
        ' The search answer is not served as a static .txt file of the same name.
        Assert.DoesNotContain("TM001", s.Getir("BarkodKodAckAramaData.txt"))
        ' The asterisk splits the search into parts that must all match the name, which leaves
        ' only GD003. Its price shows a thousands dot: 1.249,50.
        Dim parcali = Site.Satirlar(s.Cagir("Default.aspx", "BarkodKodAckAramaData", "zeytin*sızma"))
        Assert.Equal("GD003", Assert.Single(parcali)("STKKOD"))
        Assert.Equal("1.249,50", parcali(0)("SATFIYAT"))
        ' No match gives an empty string, which Satirlar reads as an empty list.
        Assert.Equal("", s.Cagir("Default.aspx", "BarkodKodAckAramaData", "YOKBOYLEURUN"))
    End Sub

    <Fact>
    Public Sub Fiyati_degisen_urunler_listelenir()
        Dim s = Site.Girisli("YONETICI", "1234")
        ' Only products whose price changed are listed, GD001 first and then TM001.
        Dim satirlar = Site.Satirlar(s.Cagir("Default.aspx", "fiyatdegisAramaData"))
        Assert.Equal({"GD001", "TM001"}, satirlar.Select(Function(r) r("STKKOD")))
        Assert.Equal("279,00", satirlar(1)("SATFIYAT"))
        Assert.Equal("4000000000051", satirlar(1)("STOKBARKOD"))
    End Sub

    <Fact>
    Public Sub Mensei_kaydedilir_ve_yeni_aramada_gorunur()
        Dim s = Site.Girisli("YONETICI", "1234")
        ' Only the part before the hyphen is stored as the origin. TR\34-İSTANBUL keeps TR\34 with
        ' its backslash, and IT-İTALYA keeps IT.
        Assert.Equal("ok", s.Cagir("Default.aspx", "menseitamam", "GD004", "TR\34-İSTANBUL"))
        Assert.Equal("TR\34", Site.Satirlar(s.Cagir("Default.aspx", "BarkodKodAckAramaData", "8690000000048"))(0)("STKDISMENSEI"))
        ' Ending on IT leaves GD004 in the state the cookie checks read back.
        Assert.Equal("ok", s.Cagir("Default.aspx", "menseitamam", "GD004", "IT-İTALYA"))
        Assert.Equal("IT", Site.Satirlar(s.Cagir("Default.aspx", "BarkodKodAckAramaData", "8690000000048"))(0)("STKDISMENSEI"))
    End Sub

    <Fact>
    Public Sub Yonetici_girisi_ilk_kullanicinin_sifresiyle_ayarlara_gider()
        Dim s = Site.Girisli("YONETICI", "1234")
        Dim sayfa = s.Getir("ayargiris.aspx")
        ' ayargiris.aspx takes the first user's password. A wrong one keeps the browser on
        ' ayargiris.aspx.
        sayfa = s.Gonder("ayargiris.aspx", sayfa, "Button1", New Dictionary(Of String, String) From {{"password", "yanlis"}})
        Assert.EndsWith("/ayargiris.aspx", s.SonAdres)
        s.Gonder("ayargiris.aspx", sayfa, "Button1", New Dictionary(Of String, String) From {{"password", "1234"}})
        Assert.EndsWith("/ayar.aspx", s.SonAdres)
    End Sub
End Class
