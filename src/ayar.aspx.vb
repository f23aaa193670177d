Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Collections.Generic
Imports System.Web.UI.WebControls

''' <summary>
''' Admin settings page that edits ten fixed user slots, up to five stores and a set of values kept
''' in setting.ini. On first load it builds the menu, fills every permission and store list, and
''' then selects each user's entries from the KULLANICI rows. The save handler rebuilds KULLANICI
''' and MGZ inside one transaction from those controls, then writes the setting.ini values back.
''' </summary>
Public Class ayar
    Inherits System.Web.UI.Page
    Public tabledata As String = ""
    ''' <summary>
    ''' HTML list items for the navigation menu, appended by menuayarla from the logged-in user's
    ''' permissions; it is only filled on the first, non-postback load.
    ''' </summary>
    Public menustr As String = ""
    ''' <summary>
    ''' HTML for the logged-in user and store line, rebuilt on every request from two evimcerez
    ''' cookie values.
    ''' </summary>
    Public girisbilgi As String = ""
    ''' <summary>
    ''' readsetting runs before anything else here, and the database methods below build their
    ''' connection strings from sqlserveradial, sqlrstveritabanial, sqlserverkulal and
    ''' sqlserversifreal.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        readsetting()
        ' Only a session whose admingiris value is the string "1" gets past this check; a missing
        ' value fails it too. Response.Redirect with one argument ends the response, so nothing
        ' below runs for such a request.
        If Session("admingiris") <> "1" Then
            Response.Redirect("ayargiris.aspx")
        End If

        ' The order of these calls matters: yetkiyukle and mgzoku must fill the permission and
        ' store lists before peroku, because peroku only selects items that already exist. On a
        ' postback none of these run, so the controls keep the items and selections they already
        ' carry.
        If IsPostBack = False Then
            menuayarla()
            yetkiyukle()
            mgzoku()
            peroku()
            sqloku()
            fiyattanimoku()
        End If
        ' The ?. operators leave a part empty when the evimcerez cookie is absent, and HtmlEncode
        ' turns markup characters in the cookie text into entities before they are placed in the
        ' HTML.
        girisbilgi = "<i class=""fa fa-user fa-fw"" style=""color: #ff6a00;""></i>" + HttpUtility.HtmlEncode(Request.Cookies("evimcerez")?("user")) + "<br /><i class=""fa fa-home fa-fw"" style=""color: #ff6a00;""></i>" + HttpUtility.HtmlEncode(Request.Cookies("evimcerez")?("mgzack"))
    End Sub
    ''' <summary>
    ''' Loads the KULLANICI row whose id matches the girisid cookie and builds menustr from the
    ''' digits of its YETKI string: character 1 enables the Siparis.aspx link, 2 the two purchasing
    ''' links and 3 the ayar.aspx link. A user without a 1 in position 3, or whose MGZ string lacks
    ''' the store in the mgz cookie, has the cookie emptied and is sent to Giris.aspx. When no row
    ''' matches, the loop body never runs, menustr stays empty and no redirect happens.
    ''' </summary>
    Sub menuayarla()
        Dim baglanti As New SqlClient.SqlConnection
        Dim oku As SqlClient.SqlDataReader
        Dim komut As New SqlClient.SqlCommand
        ' The same connection string is built from the same four values in every database method
        ' on this page.
        baglanti.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        baglanti.Open()
        komut.Connection = baglanti
        komut.CommandText = "Select * From KULLANICI WHERE id=@id"
        ' A missing cookie or girisid key falls back to the empty string, so the parameter always
        ' has a value.
        komut.Parameters.AddWithValue("@id", If(Request.Cookies("evimcerez")?("girisid"), ""))
        oku = komut.ExecuteReader
        While oku.Read
            ' Mid is 1-based and returns an empty string past the end of its input. A YETKI
            ' shorter than three characters therefore fails this check just as a 0 in position 3
            ' does: "110" redirects and "10100" passes.
            If Mid(oku("YETKI").ToString(), 3, 1) <> "1" Then
                ' The replacement cookie carries only empty login keys, so the browser's evimcerez
                ' values are overwritten rather than deleted, and the one-year expiry keeps that
                ' emptied cookie in place.
                Dim evimcerez As New HttpCookie("evimcerez")
                evimcerez.Values("giris") = ""
                evimcerez.Values("girisid") = ""
                evimcerez.Values("giriskul") = ""
                evimcerez.Values("yetki") = ""
                evimcerez.Values("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                ' The reader and connection are closed here because the redirect ends the
                ' response, so the closing calls after the loop are never reached on this path.
                oku.Close()
                baglanti.Close()
                Response.Redirect("Giris.aspx")
            End If
            ' The home link is added for every user who has passed the position-3 check.
            menustr += " <li><a href=""Default.aspx""><i class=""fa fa-home"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Ana Sayfa</a></li>"
            If Mid(oku("YETKI").ToString(), 1, 1) = "1" Then
                menustr += " <li><a href=""Siparis.aspx""><i class=""glyphicon glyphicon-shopping-cart"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Sipariş</a></li>"
            End If
            If Mid(oku("YETKI").ToString(), 2, 1) = "1" Then
                menustr += "<li><a href=""Satinalma.aspx""><i class=""glyphicon glyphicon-download"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Satınalma</a></li>"
                menustr += "<li><a href=""SatinalmaGenel.aspx""><i class=""glyphicon glyphicon-download"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Genel Satınalma</a></li>"
            End If

            ' A user who reaches this point has already passed the position-3 check above, so the
            ' settings link is always added here.
            If Mid(oku("YETKI").ToString(), 3, 1) = "1" Then
                menustr += "<li><a href=""ayar.aspx""><i class=""glyphicon glyphicon-cog"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Ayarlar</a></li>"
            End If

            ' MGZ holds each permitted store id wrapped in dashes, so searching for "-id-" avoids
            ' partial matches. With MGZ "-1--12-" and mgz "2", the search for "-2-" returns 0,
            ' InStr's not-found value, and the user is logged out. With mgz "12", "-12-" is found
            ' at position 4 and the user stays.
            If InStr(oku("MGZ").ToString(), "-" & Request.Cookies("evimcerez")("mgz") & "-") <= 0 Then
                Dim evimcerez As New HttpCookie("evimcerez")
                evimcerez.Values("giris") = ""
                evimcerez.Values("girisid") = ""
                evimcerez.Values("giriskul") = ""
                evimcerez.Values("yetki") = ""
                evimcerez.Values("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                oku.Close()
                baglanti.Close()
                Response.Redirect("Giris.aspx")
                Exit Sub
            End If
            ' Only the first matching row is read, so a duplicate id cannot add the menu items
            ' twice.
            Exit While
        End While
        oku.Close()
        baglanti.Close()
    End Sub
    ''' <summary>
    ''' Fills each of the ten permission lists with the same five items in a fixed order: Sipariş,
    ''' Satınalma, Ayarlar, Sipariş Silme, Satınalma Silme. Every item's value is "1", so an item's
    ''' index, not its value, ties it to a YETKI character: index i stands for character i+1.
    ''' yetkioku reads the string that way and kaydetButton_Click writes it that way. Clearing first
    ''' keeps repeated calls from duplicating items.
    ''' </summary>
    Sub yetkiyukle()
        yetkilist1.Items.Clear()
        yetkilist2.Items.Clear()
        yetkilist3.Items.Clear()
        yetkilist4.Items.Clear()
        yetkilist5.Items.Clear()
        yetkilist6.Items.Clear()
        yetkilist7.Items.Clear()
        yetkilist8.Items.Clear()
        yetkilist9.Items.Clear()
        yetkilist10.Items.Clear()
        ' Reordering or inserting items here shifts every YETKI position, including positions 1 to
        ' 3, which menuayarla tests directly.
        yetkilist1.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist1.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist1.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist1.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist1.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist2.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist2.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist2.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist2.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist2.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist3.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist3.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist3.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist3.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist3.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist4.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist4.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist4.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist4.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist4.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist5.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist5.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist5.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist5.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist5.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist6.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist6.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist6.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist6.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist6.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist7.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist7.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist7.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist7.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist7.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist8.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist8.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist8.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist8.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist8.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist9.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist9.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist9.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist9.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist9.Items.Add(New ListItem("Satınalma Silme", "1"))

        yetkilist10.Items.Add(New ListItem("Sipariş", "1"))
        yetkilist10.Items.Add(New ListItem("Satınalma", "1"))
        yetkilist10.Items.Add(New ListItem("Ayarlar", "1"))
        yetkilist10.Items.Add(New ListItem("Sipariş Silme", "1"))
        yetkilist10.Items.Add(New ListItem("Satınalma Silme", "1"))
    End Sub
    ''' <summary>
    ''' Reads every KULLANICI row and assigns the rows to slots 1 to 10 in the order the reader
    ''' returns them; the query has no ORDER BY, so that order is whatever the server yields. For
    ''' each row it fills the slot's user and password boxes, then selects the slot's store and
    ''' permission entries through magazaoku and yetkioku. Any exception is swallowed, leaving the
    ''' controls filled up to the row that failed.
    ''' </summary>
    Sub peroku()
        Dim komut As New SqlClient.SqlCommand
        Dim baglanti As New SqlClient.SqlConnection
        Dim oku As SqlClient.SqlDataReader
        Dim k As Int32 = 0
        Try
            baglanti.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglanti.Open()
            komut.Connection = baglanti
            komut.CommandText = "Select * From KULLANICI"
            oku = komut.ExecuteReader
            While oku.Read
                ' k is the 1-based slot number, passed on as sira. Rows after the tenth still
                ' reach magazaoku and yetkioku, but no list belongs to those slot numbers, so they
                ' change nothing.
                k += 1
                If k = 1 Then
                    user1.Text = oku("KUL").ToString
                    ' kaydetButton_Click treats an empty pas box as keeping the slot's current
                    ' PASS, which it looks up by id in eskisifre.
                    pas1.Text = oku("PASS").ToString
                End If
                If k = 2 Then
                    user2.Text = oku("KUL").ToString
                    pas2.Text = oku("PASS").ToString
                End If
                If k = 3 Then
                    user3.Text = oku("KUL").ToString
                    pas3.Text = oku("PASS").ToString
                End If
                If k = 4 Then
                    user4.Text = oku("KUL").ToString
                    pas4.Text = oku("PASS").ToString
                End If
                If k = 5 Then
                    user5.Text = oku("KUL").ToString
                    pas5.Text = oku("PASS").ToString
                End If
                If k = 6 Then
                    user6.Text = oku("KUL").ToString
                    pas6.Text = oku("PASS").ToString
                End If
                If k = 7 Then
                    user7.Text = oku("KUL").ToString
                    pas7.Text = oku("PASS").ToString
                End If
                If k = 8 Then
                    user8.Text = oku("KUL").ToString
                    pas8.Text = oku("PASS").ToString
                End If
                If k = 9 Then
                    user9.Text = oku("KUL").ToString
                    pas9.Text = oku("PASS").ToString
                End If
                If k = 10 Then
                    user10.Text = oku("KUL").ToString
                    pas10.Text = oku("PASS").ToString
                End If
                ' Called for every row, so both helpers rely on mgzoku and yetkiyukle having
                ' filled the lists beforehand.
                magazaoku(k, oku("MGZ").ToString)
                yetkioku(k, oku("YETKI").ToString)
            End While
            oku.Close()
            baglanti.Close()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Splits a dash-wrapped store string and selects, in the store list for slot sira, each item
    ''' whose value equals one of the pieces. For "-1--3-", Split yields "", "1", "", "3" and "", so
    ''' the items with values 1 and 3 are selected; the empty pieces would only match an item whose
    ''' value is empty. A sira outside 1 to 10 does nothing.
    ''' </summary>
    Sub magazaoku(ByVal sira As Integer, ByVal magaza As String)

        For Each item As String In magaza.Split("-"c)
            If sira = 1 Then
                For i As Int32 = 0 To mgzlist1.Items.Count - 1
                    ' Selection is only ever switched on here and never off, so items that were
                    ' already selected stay selected.
                    If mgzlist1.Items(i).Value = item Then
                        mgzlist1.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 2 Then
                For i As Int32 = 0 To mgzlist2.Items.Count - 1
                    If mgzlist2.Items(i).Value = item Then
                        mgzlist2.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 3 Then
                For i As Int32 = 0 To mgzlist3.Items.Count - 1
                    If mgzlist3.Items(i).Value = item Then
                        mgzlist3.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 4 Then
                For i As Int32 = 0 To mgzlist4.Items.Count - 1
                    If mgzlist4.Items(i).Value = item Then
                        mgzlist4.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 5 Then
                For i As Int32 = 0 To mgzlist5.Items.Count - 1
                    If mgzlist5.Items(i).Value = item Then
                        mgzlist5.Items(i).Selected = True
                    End If
                Next
            End If

            If sira = 6 Then
                For i As Int32 = 0 To mgzlist6.Items.Count - 1
                    If mgzlist6.Items(i).Value = item Then
                        mgzlist6.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 7 Then
                For i As Int32 = 0 To mgzlist7.Items.Count - 1
                    If mgzlist7.Items(i).Value = item Then
                        mgzlist7.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 8 Then
                For i As Int32 = 0 To mgzlist8.Items.Count - 1
                    If mgzlist8.Items(i).Value = item Then
                        mgzlist8.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 9 Then
                For i As Int32 = 0 To mgzlist9.Items.Count - 1
                    If mgzlist9.Items(i).Value = item Then
                        mgzlist9.Items(i).Selected = True
                    End If
                Next
            End If
            If sira = 10 Then
                For i As Int32 = 0 To mgzlist10.Items.Count - 1
                    If mgzlist10.Items(i).Value = item Then
                        mgzlist10.Items(i).Selected = True
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Selects item i of the slot's permission list when character i+1 of yetki is "1"; for "10100"
    ''' the first and third items are selected. Characters other than "1", and positions past the
    ''' end of the string where Mid returns an empty string, leave the item as it was, because
    ''' nothing here clears a selection.
    ''' </summary>
    Sub yetkioku(ByVal sira As Integer, ByVal yetki As String)
        If sira = 1 Then
            For i As Int32 = 0 To yetkilist1.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist1.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 2 Then
            For i As Int32 = 0 To yetkilist2.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist2.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 3 Then
            For i As Int32 = 0 To yetkilist3.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist3.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 4 Then
            For i As Int32 = 0 To yetkilist4.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist4.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 5 Then
            For i As Int32 = 0 To yetkilist5.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist5.Items(i).Selected = True
                End If
            Next
        End If

        If sira = 6 Then
            For i As Int32 = 0 To yetkilist6.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist6.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 7 Then
            For i As Int32 = 0 To yetkilist7.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist7.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 8 Then
            For i As Int32 = 0 To yetkilist8.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist8.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 9 Then
            For i As Int32 = 0 To yetkilist9.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist9.Items(i).Selected = True
                End If
            Next
        End If
        If sira = 10 Then
            For i As Int32 = 0 To yetkilist10.Items.Count - 1
                If Mid(yetki, i + 1, 1) = "1" Then
                    yetkilist10.Items(i).Selected = True
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Clears the ten store lists and reloads them from the MGZ table, and puts the names of the
    ''' rows with id 1 to 5 into the mgz1 to mgz5 boxes. Every row with a non-empty name becomes an
    ''' item in all ten lists, with the name as text and the id as value. That id is what magazaoku
    ''' matches and what kaydetButton_Click writes into a user's MGZ string. On failure the
    ''' connection is closed and the lists keep the rows added before the error.
    ''' </summary>
    Sub mgzoku()
        mgzlist1.Items.Clear()
        mgzlist2.Items.Clear()
        mgzlist3.Items.Clear()
        mgzlist4.Items.Clear()
        mgzlist5.Items.Clear()
        mgzlist6.Items.Clear()
        mgzlist7.Items.Clear()
        mgzlist8.Items.Clear()
        mgzlist9.Items.Clear()
        mgzlist10.Items.Clear()

        Dim oku As SqlDataReader
        Dim komut As New SqlClient.SqlCommand
        Dim baglanti As New SqlClient.SqlConnection
        baglanti.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        baglanti.Open()
        komut.Connection = baglanti
        Try
            komut.CommandText = "Select * From MGZ"
            oku = komut.ExecuteReader
            While oku.Read
                ' The id is compared as text; rows whose id is outside 1 to 5 still reach the
                ' lists but get no name box.
                If oku("id").ToString = "1" Then mgz1.Text = oku("MGZ").ToString
                If oku("id").ToString = "2" Then mgz2.Text = oku("MGZ").ToString
                If oku("id").ToString = "3" Then mgz3.Text = oku("MGZ").ToString
                If oku("id").ToString = "4" Then mgz4.Text = oku("MGZ").ToString
                If oku("id").ToString = "5" Then mgz5.Text = oku("MGZ").ToString

                ' A row with an empty name still sets its box to the empty string but is kept out
                ' of every list, so no user can be given that store.
                If oku("MGZ").ToString <> "" Then
                    mgzlist1.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist2.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist3.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist4.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist5.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist6.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist7.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist8.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist9.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
                If oku("MGZ").ToString <> "" Then
                    mgzlist10.Items.Add(New ListItem(oku("MGZ").ToString, oku("id").ToString))
                End If
            End While
            oku.Close()
            baglanti.Close()
        Catch
            baglanti.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Shows the five connection values that ReadINI returns for section Genel of setting.ini;
    ''' kaydetButton_Click writes the same keys back from these boxes.
    ''' </summary>
    Sub sqloku()
        ' MapPath("~") gives the physical folder of the application root, so setting.ini is looked
        ' up directly inside it.
        tServer.Text = ReadINI("Genel", "Server", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        tServerUser.Text = ReadINI("Genel", "ServerUser", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        tServerPass.Text = ReadINI("Genel", "ServerPass", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        tRstDatabase.Text = ReadINI("Genel", "RstDatabase", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        tEtaDatabase.Text = ReadINI("Genel", "EtaDatabase", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
    End Sub
    ''' <summary>
    ''' Loads the price, table color, per-store color and listesatir values from the same
    ''' setting.ini section. Control names and keys differ in places, such as bgcolor1 for
    ''' DataTableColumnBgColor and mgztum for mgztumrenk, so each key here must match the key
    ''' kaydetButton_Click writes for the same control.
    ''' </summary>
    Sub fiyattanimoku()
        alisfiyattex.Text = ReadINI("Genel", "AlisFiyat", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        satisfiyattex.Text = ReadINI("Genel", "SatisFiyat", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        bgcolor1.Value = ReadINI("Genel", "DataTableColumnBgColor", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        bgcolor2.Value = ReadINI("Genel", "DataTableColumnFontColor", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")

        mgz1color.Value = ReadINI("Genel", "mgz1color", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz1colorap.Value = ReadINI("Genel", "mgz1colorap", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz2color.Value = ReadINI("Genel", "mgz2color", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz2colorap.Value = ReadINI("Genel", "mgz2colorap", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz3color.Value = ReadINI("Genel", "mgz3color", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz3colorap.Value = ReadINI("Genel", "mgz3colorap", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz4color.Value = ReadINI("Genel", "mgz4color", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz4colorap.Value = ReadINI("Genel", "mgz4colorap", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz5color.Value = ReadINI("Genel", "mgz5color", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgz5colorap.Value = ReadINI("Genel", "mgz5colorap", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgztum.Value = ReadINI("Genel", "mgztumrenk", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        mgztumap.Value = ReadINI("Genel", "mgztumrenkap", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        alimrenk.Value = ReadINI("Genel", "alimrenk", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")

        listesatir.Text = ReadINI("Genel", "listesatir", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
    End Sub
    ''' <summary>
    ''' Rebuilds both tables from the form and then saves the setting.ini values. The old passwords
    ''' are captured first, every user row and every store row is replaced, and all of that commits
    ''' as one transaction before any INI write. peroku and sqloku then reload the boxes from the
    ''' saved data.
    ''' </summary>
    Private Sub kaydetButton_Click(sender As Object, e As EventArgs) Handles kaydetButton.Click
        Dim komut As New SqlClient.SqlCommand
        Dim baglanti As New SqlClient.SqlConnection
        baglanti.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        baglanti.Open()
        komut.Connection = baglanti
        ' The transaction is set on the command, so every statement below, the reader included,
        ' runs inside it. SqlClient refuses to run a command without it while the connection has a
        ' pending local transaction.
        komut.Transaction = baglanti.BeginTransaction()
        Try
            ' the password fields are not sent to the browser: an empty one keeps the user's password
            komut.CommandText = "Select * From KULLANICI"
            ' The old passwords are read before the delete because they no longer exist after it;
            ' sifre falls back to them when a password box is left empty.
            Dim eski As SqlClient.SqlDataReader = komut.ExecuteReader()
            While eski.Read()
                ' The keys are the id text, so they line up with the "1" to "10" strings passed to
                ' sifre; if an id appears twice, the later row's password wins.
                eskisifre(eski("id").ToString()) = eski("PASS").ToString()
            End While
            ' The reader must be closed before the next statement runs on the same connection,
            ' because without multiple active result sets a connection allows only one open
            ' reader.
            eski.Close()
            ' Because every row is deleted rather than updated, exactly ten rows with ids 1 to 10
            ' are inserted below; slots with empty boxes come back as rows with an empty name.
            komut.CommandText = "Delete From KULLANICI"
            komut.ExecuteNonQuery()
            ' yetki and magaza are reused for slots 2, 4, 6 and 8, and yetkitek and magazatek for
            ' slots 3, 5, 7 and 9, each reset before reuse; slots 1 and 10 have their own pair.
            ' Without the resets a slot would inherit the previous slot's characters, and a
            ' five-character permission string would grow to ten.
            Dim yetki1 As String = ""
            Dim magaza1 As String = ""
            Dim yetki As String = ""
            Dim magaza As String = ""
            Dim yetkitek As String = ""
            Dim magazatek As String = ""
            Dim yetki10 As String = ""
            Dim magaza10 As String = ""


            ' One character per permission item in list order, "1" when selected and "0"
            ' otherwise; selecting only Sipariş and Ayarlar gives "10100", the format yetkioku and
            ' menuayarla read.
            For I As Int32 = 0 To yetkilist1.Items.Count - 1
                If yetkilist1.Items(I).Selected = True Then
                    yetki1 = yetki1 & "1"
                Else
                    yetki1 = yetki1 & "0"
                End If
            Next

            ' Each selected store id is wrapped in its own pair of dashes: stores 1 and 3 give
            ' "-1--3-", and no selection gives an empty string. menuayarla searches this string
            ' for "-id-", and magazaoku splits it on the dashes.
            For I As Int32 = 0 To mgzlist1.Items.Count - 1
                If mgzlist1.Items(I).Selected = True Then
                    magaza1 = magaza1 & "-" & mgzlist1.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user1.Text)
            ' sifre gets the slot id as text so it can find that slot's previous password in
            ' eskisifre.
            komut.Parameters.AddWithValue("@pas", sifre("1", pas1.Text))
            ' The VALUES list is positional, in the order id, name, password, permission string,
            ' store string, so the table's column order has to match it.
            komut.CommandText = "INSERT INTO KULLANICI VALUES('1',@kul,@pas,'" & yetki1 & "','" & magaza1 & "')"
            komut.ExecuteNonQuery()


            For I As Int32 = 0 To yetkilist2.Items.Count - 1
                If yetkilist2.Items(I).Selected = True Then
                    yetki = yetki & "1"
                Else
                    yetki = yetki & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist2.Items.Count - 1
                If mgzlist2.Items(I).Selected = True Then
                    magaza = magaza & "-" & mgzlist2.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user2.Text)
            komut.Parameters.AddWithValue("@pas", sifre("2", pas2.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('2',@kul,@pas,'" & yetki & "','" & magaza & "')"
            komut.ExecuteNonQuery()


            For I As Int32 = 0 To yetkilist3.Items.Count - 1
                If yetkilist3.Items(I).Selected = True Then
                    yetkitek = yetkitek & "1"
                Else
                    yetkitek = yetkitek & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist3.Items.Count - 1
                If mgzlist3.Items(I).Selected = True Then
                    magazatek = magazatek & "-" & mgzlist3.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user3.Text)
            komut.Parameters.AddWithValue("@pas", sifre("3", pas3.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('3',@kul,@pas,'" & yetkitek & "','" & magazatek & "')"
            komut.ExecuteNonQuery()


            yetki = ""
            magaza = ""
            For I As Int32 = 0 To yetkilist4.Items.Count - 1
                If yetkilist4.Items(I).Selected = True Then
                    yetki = yetki & "1"
                Else
                    yetki = yetki & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist4.Items.Count - 1
                If mgzlist4.Items(I).Selected = True Then
                    magaza = magaza & "-" & mgzlist4.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user4.Text)
            komut.Parameters.AddWithValue("@pas", sifre("4", pas4.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('4',@kul,@pas,'" & yetki & "','" & magaza & "')"
            komut.ExecuteNonQuery()


            yetkitek = ""
            magazatek = ""
            For I As Int32 = 0 To yetkilist5.Items.Count - 1
                If yetkilist5.Items(I).Selected = True Then
                    yetkitek = yetkitek & "1"
                Else
                    yetkitek = yetkitek & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist5.Items.Count - 1
                If mgzlist5.Items(I).Selected = True Then
                    magazatek = magazatek & "-" & mgzlist5.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user5.Text)
            komut.Parameters.AddWithValue("@pas", sifre("5", pas5.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('5',@kul,@pas,'" & yetkitek & "','" & magazatek & "')"
            komut.ExecuteNonQuery()


            yetki = ""
            magaza = ""
            For I As Int32 = 0 To yetkilist6.Items.Count - 1
                If yetkilist6.Items(I).Selected = True Then
                    yetki = yetki & "1"
                Else
                    yetki = yetki & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist6.Items.Count - 1
                If mgzlist6.Items(I).Selected = True Then
                    magaza = magaza & "-" & mgzlist6.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user6.Text)
            komut.Parameters.AddWithValue("@pas", sifre("6", pas6.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('6',@kul,@pas,'" & yetki & "','" & magaza & "')"
            komut.ExecuteNonQuery()


            yetkitek = ""
            magazatek = ""
            For I As Int32 = 0 To yetkilist7.Items.Count - 1
                If yetkilist7.Items(I).Selected = True Then
                    yetkitek = yetkitek & "1"
                Else
                    yetkitek = yetkitek & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist7.Items.Count - 1
                If mgzlist7.Items(I).Selected = True Then
                    magazatek = magazatek & "-" & mgzlist7.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user7.Text)
            komut.Parameters.AddWithValue("@pas", sifre("7", pas7.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('7',@kul,@pas,'" & yetkitek & "','" & magazatek & "')"
            komut.ExecuteNonQuery()


            yetki = ""
            magaza = ""
            For I As Int32 = 0 To yetkilist8.Items.Count - 1
                If yetkilist8.Items(I).Selected = True Then
                    yetki = yetki & "1"
                Else
                    yetki = yetki & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist8.Items.Count - 1
                If mgzlist8.Items(I).Selected = True Then
                    magaza = magaza & "-" & mgzlist8.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user8.Text)
            komut.Parameters.AddWithValue("@pas", sifre("8", pas8.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('8',@kul,@pas,'" & yetki & "','" & magaza & "')"
            komut.ExecuteNonQuery()


            yetkitek = ""
            magazatek = ""
            For I As Int32 = 0 To yetkilist9.Items.Count - 1
                If yetkilist9.Items(I).Selected = True Then
                    yetkitek = yetkitek & "1"
                Else
                    yetkitek = yetkitek & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist9.Items.Count - 1
                If mgzlist9.Items(I).Selected = True Then
                    magazatek = magazatek & "-" & mgzlist9.Items(I).Value & "-"
                End If
            Next
            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user9.Text)
            komut.Parameters.AddWithValue("@pas", sifre("9", pas9.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('9',@kul,@pas,'" & yetkitek & "','" & magazatek & "')"
            komut.ExecuteNonQuery()


            For I As Int32 = 0 To yetkilist10.Items.Count - 1
                If yetkilist10.Items(I).Selected = True Then
                    yetki10 = yetki10 & "1"
                Else
                    yetki10 = yetki10 & "0"
                End If
            Next

            For I As Int32 = 0 To mgzlist10.Items.Count - 1
                If mgzlist10.Items(I).Selected = True Then
                    magaza10 = magaza10 & "-" & mgzlist10.Items(I).Value & "-"
                End If
            Next

            komut.Parameters.Clear()
            komut.Parameters.AddWithValue("@kul", user10.Text)
            komut.Parameters.AddWithValue("@pas", sifre("10", pas10.Text))
            komut.CommandText = "INSERT INTO KULLANICI VALUES('10',@kul,@pas,'" & yetki10 & "','" & magaza10 & "')"
            komut.ExecuteNonQuery()

            komut.Parameters.Clear()
            ' Every store row is removed, and only the names entered in mgz1 to mgz5 come back,
            ' always under ids 1 to 5 by box position. Clearing a box therefore drops that store,
            ' while user MGZ strings written above can still contain its id.
            komut.CommandText = "Delete From MGZ"
            komut.ExecuteNonQuery()
            If mgz1.Text <> "" Then
                komut.Parameters.Clear()
                komut.Parameters.AddWithValue("@mgz", mgz1.Text)
                ' The third column is always inserted as an empty string.
                komut.CommandText = "INSERT INTO MGZ VALUES('1',@mgz,'')"
                komut.ExecuteNonQuery()
            End If
            If mgz2.Text <> "" Then
                komut.Parameters.Clear()
                komut.Parameters.AddWithValue("@mgz", mgz2.Text)
                komut.CommandText = "INSERT INTO MGZ VALUES('2',@mgz,'')"
                komut.ExecuteNonQuery()
            End If
            If mgz3.Text <> "" Then
                komut.Parameters.Clear()
                komut.Parameters.AddWithValue("@mgz", mgz3.Text)
                komut.CommandText = "INSERT INTO MGZ VALUES('3',@mgz,'')"
                komut.ExecuteNonQuery()
            End If
            If mgz4.Text <> "" Then
                komut.Parameters.Clear()
                komut.Parameters.AddWithValue("@mgz", mgz4.Text)
                komut.CommandText = "INSERT INTO MGZ VALUES('4',@mgz,'')"
                komut.ExecuteNonQuery()
            End If
            If mgz5.Text <> "" Then
                komut.Parameters.Clear()
                komut.Parameters.AddWithValue("@mgz", mgz5.Text)
                komut.CommandText = "INSERT INTO MGZ VALUES('5',@mgz,'')"
                komut.ExecuteNonQuery()
            End If
            ' Committing here makes the user and store rewrites take effect together; the
            ' setting.ini writes below come after the commit and are not part of the transaction.
            komut.Transaction.Commit()

            baglanti.Close()

            ' A failure in these writes cannot undo the database changes already committed above,
            ' so the tables and setting.ini can end up out of step.
            WriteINI("Genel", "Server", tServer.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "ServerUser", tServerUser.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "ServerPass", tServerPass.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "RstDatabase", tRstDatabase.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "EtaDatabase", tEtaDatabase.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "AlisFiyat", alisfiyattex.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "SatisFiyat", satisfiyattex.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "DataTableColumnBgColor", bgcolor1.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "DataTableColumnFontColor", bgcolor2.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")

            WriteINI("Genel", "mgz1color", mgz1color.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz1colorap", mgz1colorap.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz2color", mgz2color.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz2colorap", mgz2colorap.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz3color", mgz3color.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz3colorap", mgz3colorap.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz4color", mgz4color.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz4colorap", mgz4colorap.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz5color", mgz5color.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgz5colorap", mgz5colorap.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "alimrenk", alimrenk.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")

            WriteINI("Genel", "mgztumrenk", mgztum.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "mgztumrenkap", mgztumap.Value, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("Genel", "listesatir", listesatir.Text, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ' Reloads the user boxes, the selections and the connection boxes from what was just
            ' saved. The lists are not rebuilt first, so peroku selects into the items that came
            ' with the post.
            peroku()
            sqloku()
        Catch ex As Exception
            ' When the failure happens before the commit, this rollback undoes every delete and
            ' insert above, so KULLANICI and MGZ keep their earlier rows.
            komut.Transaction?.Rollback()
            baglanti.Close()
            ' JavaScriptStringEncode with True escapes the message and wraps it in double quotes,
            ' so it arrives as a single string argument to alert.
            ClientScript.RegisterStartupScript(Me.GetType(), "hata", "alert(" & HttpUtility.JavaScriptStringEncode(ex.Message, True) & ");", True)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a KULLANICI id to the PASS value it had when saving began; kaydetButton_Click fills it
    ''' before the delete and sifre reads it. Each request gets a new page object, so the map starts
    ''' empty every time.
    ''' </summary>
    Private eskisifre As New Dictionary(Of String, String)

    ''' <summary>
    ''' Returns sifreozet applied to the typed password, or to the stored PASS for that id when the
    ''' box is empty. A slot with an empty box and no earlier row keeps the empty text.
    ''' </summary>
    Private Function sifre(ByVal id As String, ByVal yeni As String) As String
        If yeni = "" AndAlso eskisifre.ContainsKey(id) Then yeni = eskisifre(id)
        Return sifreozet(yeni)
    End Function

    ''' <summary>
    ''' Clears only the admingiris session flag, so the next request to this page fails the check in
    ''' Page_Load and is sent to ayargiris.aspx; the evimcerez cookie is left as it is.
    ''' </summary>
    Private Sub cikisbutton_Click(sender As Object, e As EventArgs) Handles cikisbutton.Click
        Session("admingiris") = ""
        Response.Redirect("Default.aspx")
    End Sub
End Class
