Imports System.Web

Public Class Giris
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Settings load once per process, while the server name is still empty. The store list is
    ''' filled only on the first GET, so on postbacks view state keeps the list and its selection.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If sqlserveradial = "" Then
            readsetting()
        End If
        If IsPostBack = False Then
            Dim connc As New SqlClient.SqlConnection
            Dim cmdc As New SqlClient.SqlCommand
            Dim readerc As SqlClient.SqlDataReader
            connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            connc.Open()
            cmdc.Connection = connc
            cmdc.CommandText = "Select * From MGZ WITH(NOLOCK) ORDER BY id ASC"
            readerc = cmdc.ExecuteReader()
            While readerc.Read()
                magazalist.Items.Add(New ListItem(readerc("MGZ").ToString(), readerc("id").ToString()))
            End While
            readerc.Close()
            connc.Close()
        End If
    End Sub

    Protected Sub girisbuton_Click(sender As Object, e As EventArgs) Handles girisbuton.Click
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader
        connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        connc.Open()
        cmdc.Connection = connc
        cmdc.CommandText = "Select * From KULLANICI WITH(NOLOCK) WHERE KUL=@KUL"
        cmdc.Parameters.AddWithValue("@KUL", kullanicitex.Text & "")
        readerc = cmdc.ExecuteReader()
        Dim bulundu As Boolean = False
        ' Not bulundu is tested before Read, so the reader stays on the row whose password matched
        ' and the lines below read that user. Several rows with the same KUL are tried in turn.
        While Not bulundu AndAlso readerc.Read()
            bulundu = sifredogru(sifretex.Text & "", readerc("PASS").ToString())
        End While
        If Not bulundu Then
            mesajlabel.Text = "Kullanıcı adı veya şifre hatalı."
        ElseIf InStr(readerc("MGZ").ToString(), "-" & magazalist.SelectedValue & "-") <= 0 Then
            mesajlabel.Text = "Bu mağazaya giriş yetkiniz yok."
        Else
            Dim evimcerez As New HttpCookie("evimcerez")
            evimcerez("giris") = "1"
            evimcerez("girisid") = readerc("id").ToString()
            evimcerez("user") = readerc("KUL").ToString()
            evimcerez("mgz") = magazalist.SelectedValue
            evimcerez("mgzack") = magazalist.SelectedItem.Text
            ' The signature is computed only after the five signed values are set; Global.asax
            ' drops the cookie if any of them later differs.
            evimcerez("imza") = cerezimza(evimcerez)
            evimcerez.Expires = DateTime.Now.AddYears(1)
            Response.Cookies.Add(evimcerez)
            ' These are closed before Redirect, which ends the request, so the closing lines after
            ' the If are not reached on this path.
            readerc.Close()
            connc.Close()
            Response.Redirect("Default.aspx")
        End If
        readerc.Close()
        connc.Close()
    End Sub

End Class
