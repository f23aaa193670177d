Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls


Public Class ayargiris
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session.Timeout is in minutes, so the session lasts a day.
        Session.Timeout = 1440
        ' girisyap sets admingiris, so a session that already holds it goes straight to ayar.aspx.
        If (Session("admingiris") = "1") Then
            Response.Redirect("ayar.aspx")
        End If
    End Sub

    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        girisyap()
    End Sub
    Sub girisyap()
        Dim sqlconn_giris As New SqlClient.SqlConnection
        Dim sqlcmd_giris As New SqlClient.SqlCommand
        Dim sqlreader_giris As SqlClient.SqlDataReader
        sqlconn_giris.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn_giris.Open()
        sqlcmd_giris.Connection = sqlconn_giris
        ' The admin password is the one on the first KULLANICI row by id; no user name is asked.
        sqlcmd_giris.CommandText = "Select TOP 1 * From KULLANICI ORDER BY id ASC"
        sqlreader_giris = sqlcmd_giris.ExecuteReader
        sqlreader_giris.Read()
        ' On an empty table HasRows is false, so sifredogru is not called and the login simply
        ' fails.
        If (sqlreader_giris.HasRows AndAlso sifredogru(password.Text, sqlreader_giris("PASS").ToString)) Then
            Session.Timeout = 1440
            Session("admingiris") = "1"
            sqlreader_giris.Close()
            sqlconn_giris.Close()
            Response.Redirect("ayar.aspx")
        Else
            sqlconn_giris.Close()
            sqlreader_giris.Close()
        End If
    End Sub
End Class
