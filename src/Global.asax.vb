Imports System.Web

Public Class Global_asax
    Inherits System.Web.HttpApplication

    ' A login cookie that Giris.aspx did not sign is not a login. A page method runs only for a logged-in user
    ' with the page's right in KULLANICI.YETKI (Siparis 1, deleting an order 4, Satinalma and SatinalmaGenel 2)
    ' and the cookie's store among the user's stores, as each page's menuayarla asks of the page itself.
    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        If sqlserveradial = "" Then readsetting()
        Dim cerez As HttpCookie = Request.Cookies("evimcerez")
        If cerez IsNot Nothing AndAlso cerez("imza") <> cerezimza(cerez) Then
            Request.Cookies.Remove("evimcerez")
            cerez = Nothing
        End If
        Dim yer As Integer = InStr(Request.Path, ".aspx/", CompareMethod.Text)
        If yer <= 0 Then Exit Sub
        Dim sayfa As String = LCase(IO.Path.GetFileName(Left(Request.Path, yer - 1)))
        Dim yetki As String = ""
        If sayfa = "siparis" Then yetki = If(Mid(Request.Path, yer + 6) = "SiparisiSil", "14", "1")
        If sayfa = "satinalma" Or sayfa = "satinalmagenel" Then yetki = "2"
        If Not yetkili(cerez, yetki) Then
            Response.StatusCode = 403
            Response.ContentType = "application/json"
            Response.AddHeader("jsonerror", "true")
            Response.Write("{""Message"":""Bu işlem için yetkiniz yok.""}")
            CompleteRequest()
        End If
    End Sub

    Private Function yetkili(ByVal cerez As HttpCookie, ByVal yetki As String) As Boolean
        If cerez Is Nothing OrElse cerez("giris") = "" Then Return False
        Dim baglanti As New SqlClient.SqlConnection("Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & "")
        Dim komut As New SqlClient.SqlCommand("Select * From KULLANICI WITH(NOLOCK) WHERE id=@id", baglanti)
        komut.Parameters.AddWithValue("@id", cerez("girisid") & "")
        Try
            baglanti.Open()
            Dim oku As SqlClient.SqlDataReader = komut.ExecuteReader()
            If Not oku.Read() OrElse InStr(oku("MGZ").ToString(), "-" & cerez("mgz") & "-") <= 0 Then Return False
            For Each hak As Char In yetki
                If Mid(oku("YETKI").ToString(), Val(hak), 1) <> "1" Then Return False
            Next
            Return True
        Finally
            baglanti.Close()
        End Try
    End Function
End Class
