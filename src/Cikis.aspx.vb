Imports System.Web
Imports System.Web.UI

Public Class cikis
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Re-sending evimcerez with blank keys replaces the browser's cookie. The empty giris
        ' value is what Default.aspx tests before redirecting to Giris.aspx.
        Dim evimcerez As New HttpCookie("evimcerez")
        evimcerez("giris") = ""
        evimcerez("girisid") = ""
        evimcerez("giriskul") = ""
        evimcerez("yetki") = ""
        evimcerez("magaza") = ""
        evimcerez.Expires = DateTime.Now.AddYears(1)
        Response.Cookies.Add(evimcerez)
        Response.Redirect("Giris.aspx")
    End Sub

End Class
