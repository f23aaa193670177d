Imports Xunit

' The administrator's settings page.
Public Class AyarTests

    ''' <summary>
    ''' A user saved on the settings page gets exactly the ticked rights and stores. Right flag 0
    ''' alone opens orders but not purchasing. Store box 1, carrying value 2, lets the user log into
    ''' store 2, whose name ŞUBE then shows on the home page.
    ''' </summary>
    <Fact>
    Public Sub Ayarlar_kaydedilir_geri_okunur_ve_yeni_kullanici_girer()
        Dim s = YoneticiAyarda()
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "texaramatemizle"))
        Dim sayfa = s.Getir("ayar.aspx")
        ' SonAdres is the path after redirects, so ending in /ayar.aspx means the page opened
        ' instead of sending the browser back to ayargiris.aspx.
        Assert.EndsWith("/ayar.aspx", s.SonAdres)
        Dim alanlar = Site.FormAlanlari(sayfa)
        Assert.Contains(New KeyValuePair(Of String, String)("user1", "YONETICI"), alanlar)
        Assert.Contains(New KeyValuePair(Of String, String)("satisfiyattex", "2"), alanlar)
        ' Gonder keeps every other field the page showed, so row 1 (YONETICI) is posted back
        ' unchanged beside the new row 3.
        sayfa = s.Gonder("ayar.aspx", sayfa, "kaydetButton", New Dictionary(Of String, String) From {
            {"mgz3", "DEPO"}, {"user3", "SEVKİYAT"}, {"pas3", "3333"}, {"yetkilist3$0", "1"}, {"mgzlist3$1", "2"}, {"listesatir", "25"}})
        alanlar = Site.FormAlanlari(sayfa)
        ' The typed password is never echoed into the page: the pas3 box comes back empty, while
        ' the login with 3333 below still works.
        Assert.DoesNotContain("3333", sayfa)
        For Each beklenen In {("mgz3", "DEPO"), ("user3", "SEVKİYAT"), ("pas3", ""), ("yetkilist3$0", "1"), ("mgzlist3$1", "2"), ("listesatir", "25"), ("user1", "YONETICI")}
            Assert.Contains(New KeyValuePair(Of String, String)(beklenen.Item1, beklenen.Item2), alanlar)
        Next
        ' Unticked boxes are left out of a post, so right 1 stays off for row 3.
        Assert.DoesNotContain(alanlar, Function(a) a.Key = "yetkilist3$1")
        Dim yeni = Site.Girisli("SEVKİYAT", "3333", "2")
        Dim ana = yeni.Getir("Default.aspx")
        Assert.Contains("href=""Siparis.aspx""", ana)
        Assert.DoesNotContain("href=""Satinalma.aspx""", ana)
        Assert.Contains("ŞUBE", ana)
        Assert.Contains("DEPO", yeni.Getir("Siparis.aspx"))
        ' Without the purchasing right, a Satinalma page method is refused with 403, and opening
        ' the page itself redirects to the login page.
        Assert.Equal(Net.HttpStatusCode.Forbidden, yeni.CagirHam("Satinalma.aspx", "TumAlimTamam").StatusCode)
        yeni.Getir("Satinalma.aspx")
        Assert.EndsWith("/Giris.aspx", yeni.SonAdres)
    End Sub

    ''' <summary>
    ''' With store 2 blanked, DEPO is listed second (box index 1), yet that box carries value 3, so
    ''' DEPOCU ticked there logs into store 3. Restoring ŞUBE in the same post puts store 2 back.
    ''' </summary>
    <Fact>
    Public Sub Bos_magazadan_sonraki_magaza_numarasiyla_kaydedilir_hata_kullanicilari_silmez()
        Dim s = YoneticiAyarda()
        s.Gonder("ayar.aspx", s.Getir("ayar.aspx"), "kaydetButton", New Dictionary(Of String, String) From {{"mgz2", ""}, {"mgz3", "DEPO"}})
        Dim sayfa = s.Getir("ayar.aspx")
        Assert.Contains("<label for=""mgzlist6_1"">DEPO</label>", sayfa)
        s.Gonder("ayar.aspx", sayfa, "kaydetButton", New Dictionary(Of String, String) From {
            {"mgz2", "ŞUBE"}, {"user6", "DEPOCU"}, {"pas6", "6666"}, {"yetkilist6$0", "1"}, {"mgzlist6$1", "3"}})
        Site.Girisli("DEPOCU", "6666", "3")
        ' A 60-character name overflows the column and the error comes back as an alert. The
        ' logins after it show that no user was lost.
        Dim hata = s.Gonder("ayar.aspx", s.Getir("ayar.aspx"), "kaydetButton", New Dictionary(Of String, String) From {{"user1", New String("X"c, 60)}})
        Assert.Contains("alert(""String or binary data would be truncated.", hata)
        Site.Girisli("DEPOCU", "6666", "3")
        Site.Girisli("YONETICI", "1234")
    End Sub

    <Fact>
    Public Sub Yonetici_oturumu_olmadan_ya_da_yetki3_olmadan_ayarlara_girilmez()
        Dim s = Site.Girisli("YONETICI", "1234")
        s.Getir("ayar.aspx")
        Assert.EndsWith("/ayargiris.aspx", s.SonAdres)
        Dim y = YoneticiAyarda()
        Assert.EndsWith("/ayar.aspx", y.SonAdres)
        ' Leaving the site through Cikis.aspx does not close the settings session: ayar.aspx still
        ' opens.
        y.Getir("Cikis.aspx")
        Assert.Contains("Kullanıcılar", y.Getir("ayar.aspx"))
        Assert.EndsWith("/ayar.aspx", y.SonAdres)
        y = YoneticiAyarda()
        ' Only the settings page's own exit button closes it. After that, ayar.aspx sends the
        ' browser back to ayargiris.aspx.
        y.Gonder("ayar.aspx", y.Getir("ayar.aspx"), "cikisbutton", New Dictionary(Of String, String))
        Assert.EndsWith("/Default.aspx", y.SonAdres)
        y.Getir("ayar.aspx")
        Assert.EndsWith("/ayargiris.aspx", y.SonAdres)
        ' KASA2 (rights 11000) lacks the settings right, so even the first user's correct password
        ' sends it to Giris.aspx.
        Dim kasa = Kasa2()
        kasa.Gonder("ayargiris.aspx", kasa.Getir("ayargiris.aspx"), "Button1", New Dictionary(Of String, String) From {{"password", "1234"}})
        Assert.EndsWith("/Giris.aspx", kasa.SonAdres)
    End Sub
End Class
