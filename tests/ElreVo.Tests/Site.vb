Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A browser's side of the running site (test.sh starts it and sets ELREVO_URL): cookies, the session,
' form posts with the page's own fields and page-method calls as the ScriptManager's PageMethods make them.
Public Class Site
    Public Shared ReadOnly Adres As String = If(Environment.GetEnvironmentVariable("ELREVO_URL"), "http://127.0.0.1:8080/")
    Public ReadOnly Cerezler As New CookieContainer()
    Private ReadOnly istemci As HttpClient
    Public SonAdres As String = ""

    Public Sub New(Optional tarayici As String = "Mozilla/5.0 (X11; Linux x86_64) Chrome/156.0")
        ' The store's name travels in the login cookie as UTF-8, as a browser keeps it.
        Dim isleyici As New SocketsHttpHandler With {.CookieContainer = Cerezler, .RequestHeaderEncodingSelector = Function(a, r) Encoding.UTF8, .ResponseHeaderEncodingSelector = Function(a, r) Encoding.UTF8}
        istemci = New HttpClient(isleyici) With {.BaseAddress = New Uri(Adres)}
        If tarayici <> "" Then istemci.DefaultRequestHeaders.Add("User-Agent", tarayici)
    End Sub

    Public Shared Function Girisli(kullanici As String, sifre As String, Optional magaza As String = "1") As Site
        Dim s As New Site()
        Dim sayfa = s.GirisYap(kullanici, sifre, magaza)
        Assert.True(s.SonAdres.EndsWith("/Default.aspx"), s.Cerezler.GetCookieHeader(New Uri(Adres)) & sayfa.Substring(0, 50))
        Return s
    End Function

    Public Function GirisYap(kullanici As String, sifre As String, magaza As String) As String
        Dim sayfa = Getir("Giris.aspx")
        Return Gonder("Giris.aspx", sayfa, "girisbuton", New Dictionary(Of String, String) From {{"kullanicitex", kullanici}, {"sifretex", sifre}, {"magazalist", magaza}})
    End Function

    Public Function Getir(yol As String) As String
        Dim cevap = istemci.GetAsync(yol).Result
        SonAdres = cevap.RequestMessage.RequestUri.AbsolutePath
        Return cevap.Content.ReadAsStringAsync().Result
    End Function

    ' Posts the form of `sayfa` back as a browser does when `buton` is clicked, with `degisen` fields changed;
    ' a name mapped to Nothing leaves that field out (an unticked checkbox).
    Public Function Gonder(yol As String, sayfa As String, buton As String, degisen As Dictionary(Of String, String)) As String
        Dim alanlar = FormAlanlari(sayfa)
        For Each d In degisen
            alanlar.RemoveAll(Function(a) a.Key = d.Key)
            If d.Value IsNot Nothing Then alanlar.Add(New KeyValuePair(Of String, String)(d.Key, d.Value))
        Next
        Dim dugme = Regex.Match(sayfa, "<input [^>]*name=""" & Regex.Escape(buton) & """[^>]*>").Value
        alanlar.Add(New KeyValuePair(Of String, String)(buton, WebUtility.HtmlDecode(Oznitelik(dugme, "value"))))
        Dim cevap = istemci.PostAsync(yol, New FormUrlEncodedContent(alanlar)).Result
        SonAdres = cevap.RequestMessage.RequestUri.AbsolutePath
        Return cevap.Content.ReadAsStringAsync().Result
    End Function

    Public Shared Function FormAlanlari(sayfa As String) As List(Of KeyValuePair(Of String, String))
        Dim alanlar As New List(Of KeyValuePair(Of String, String))
        For Each m As Match In Regex.Matches(sayfa, "<input [^>]*>")
            Dim tip = Oznitelik(m.Value, "type"), ad = Oznitelik(m.Value, "name")
            If ad Is Nothing OrElse tip = "submit" OrElse tip = "button" OrElse tip = "color" Then Continue For
            If tip = "checkbox" AndAlso Not m.Value.Contains("checked") Then Continue For
            alanlar.Add(New KeyValuePair(Of String, String)(ad, WebUtility.HtmlDecode(If(Oznitelik(m.Value, "value"), If(tip = "checkbox", "on", "")))))
        Next
        For Each m As Match In Regex.Matches(sayfa, "<select [^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim secenek = Regex.Match(m.Groups(2).Value, "<option [^>]*selected[^>]*>")
            If Not secenek.Success Then secenek = Regex.Match(m.Groups(2).Value, "<option [^>]*>")
            If secenek.Success Then alanlar.Add(New KeyValuePair(Of String, String)(m.Groups(1).Value, WebUtility.HtmlDecode(Oznitelik(secenek.Value, "value"))))
        Next
        Return alanlar
    End Function

    Public Shared Function Oznitelik(etiket As String, ad As String) As String
        Dim m = Regex.Match(etiket, "\s" & ad & "=""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    ' A page method as PageMethods calls it: a JSON post to Page.aspx/Method, answered with {"d": ...}.
    Public Function Cagir(sayfa As String, yontem As String, ParamArray degerler() As String) As String
        Dim cevap = CagirHam(sayfa, yontem, degerler)
        Dim metin = cevap.Content.ReadAsStringAsync().Result
        Assert.True(cevap.IsSuccessStatusCode, metin)
        Return JsonDocument.Parse(metin).RootElement.GetProperty("d").GetString()
    End Function

    ' The same call, answered as it is (a refused call is no success).
    Public Function CagirHam(sayfa As String, yontem As String, ParamArray degerler() As String) As HttpResponseMessage
        Dim adlar = YontemParametreleri(sayfa, yontem)
        Dim govde As New Dictionary(Of String, String)
        For i = 0 To adlar.Count - 1
            govde(adlar(i)) = degerler(i)
        Next
        Dim icerik As New StringContent(JsonSerializer.Serialize(govde), Encoding.UTF8, "application/json")
        Return istemci.PostAsync(sayfa & "/" & yontem, icerik).Result
    End Function

    ' The parameter names come from the page's own PageMethods proxy, as the browser's script sees them.
    Private Shared ReadOnly proxyler As New Dictionary(Of String, String)
    Private Function YontemParametreleri(sayfa As String, yontem As String) As List(Of String)
        If Not proxyler.ContainsKey(sayfa) Then proxyler(sayfa) = Getir(sayfa)
        Dim m = Regex.Match(proxyler(sayfa), yontem & ":function\(([^)]*)\)")
        Assert.True(m.Success, yontem & " is not in the PageMethods of " & sayfa)
        Return m.Groups(1).Value.Split(","c).Select(Function(p) p.Trim()).Where(Function(p) p <> "succeededCallback" AndAlso p <> "failedCallback" AndAlso p <> "userContext" AndAlso p <> "").ToList()
    End Function

    ' A list answer: rows as JSON objects joined by commas.
    Public Shared Function Satirlar(cevap As String) As List(Of Dictionary(Of String, String))
        Assert.False(cevap.StartsWith("<err>"), cevap)
        If cevap.StartsWith("<cok>") Then cevap = cevap.Substring(5)
        If cevap = "" Then Return New List(Of Dictionary(Of String, String))
        Return JsonSerializer.Deserialize(Of List(Of Dictionary(Of String, String)))("[" & cevap & "]")
    End Function
End Class

' Shared steps of the tests, each through the site's own pages.
Public Module Adimlar
    ' The administrator (first user) opens the settings page through ayargiris.aspx.
    Public Function YoneticiAyarda() As Site
        Dim s = Site.Girisli("YONETICI", "1234")
        s.Gonder("ayargiris.aspx", s.Getir("ayargiris.aspx"), "Button1", New Dictionary(Of String, String) From {{"password", "1234"}})
        Return s
    End Function

    ' Saves user row `sira` on ayar.aspx: rights as five 0/1 flags, stores as their numbers.
    Public Function KullaniciKaydet(sira As Integer, ad As String, sifre As String, yetki As String, ParamArray magazalar() As Integer) As String
        Dim s = YoneticiAyarda()
        Dim degisen As New Dictionary(Of String, String) From {{"user" & sira, ad}, {"pas" & sira, sifre}}
        For i = 0 To 4
            degisen("yetkilist" & sira & "$" & i) = If(Mid(yetki, i + 1, 1) = "1", "1", Nothing)
            degisen("mgzlist" & sira & "$" & i) = If(magazalar.Contains(i + 1), CStr(i + 1), Nothing)
        Next
        Return s.Gonder("ayar.aspx", s.Getir("ayar.aspx"), "kaydetButton", degisen)
    End Function

    ' KASA2: orders and purchasing, no settings, no deleting, in stores 1 and 2.
    Public Function Kasa2(Optional magaza As String = "2") As Site
        KullaniciKaydet(2, "KASA2", "2222", "11000", 1, 2)
        Return Site.Girisli("KASA2", "2222", magaza)
    End Function

    ' Empties the order list through the buyer's own buttons: all purchased, then delete the purchased.
    Public Sub SiparisleriSil(s As Site)
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "TumAlimTamam"))
        Assert.Equal("ok", s.Cagir("Satinalma.aspx", "Alimyapilantumusil"))
    End Sub

    Public Function Liste(s As Site, sayfa As String) As List(Of Dictionary(Of String, String))
        Return Site.Satirlar(s.Cagir(sayfa, "AlGetData"))
    End Function

    Public Function Satir(s As Site, sayfa As String, kod As String) As Dictionary(Of String, String)
        Return Liste(s, sayfa).SingleOrDefault(Function(r) r("KOD") = kod)
    End Function
End Module
