Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.Services
Imports System.Web.UI.WebControls

''' <summary>
''' Runs a purchase list page over an ALIM table. Page load checks the login cookie and the user's
''' permission string, builds the menu and fills the filter drop-downs; the browser then calls the
''' shared web methods to read rows as JSON, change their DRM status, delete rows and add stock
''' items to the list. Filter choices live in session values and sort choices in per-user entries of
''' setting.ini. aramatamamclick and SiralamaSql write them and AlGetData reads them, so they affect
''' a fetch only after they have run. The shared ozkodacklist lists are filled by ozelkodyukle on a
''' first load, and ConvertDataReaderToJSON_RST reads them through ozkodackbul to turn stored codes
''' into "code- description" text. Two catalogs are used: sqlrstveritabanial for ALIM, SIPARIS,
''' KULLANICI and MGZ, and sqletaveritabanial for stock, barcode, invoice and OZELKOD data.
''' </summary>
Public Class SatinalmaGenel
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Emptied on every load, then filled by menuayarla with the HTML list items that the user's
    ''' YETKI string allows.
    ''' </summary>
    Public menustr As String = ""
    ''' <summary>
    ''' HTML showing the user name and the store name taken straight from the login cookie;
    ''' Page_Load rebuilds it on each request.
    ''' </summary>
    Public girisbilgi As String = ""
    ''' <summary>
    ''' magazayukle fills slots 1 to 5 from the MGZ rows whose id is 1 to 5. Slot 0 is never written
    ''' here, and a missing id leaves its slot Nothing.
    ''' </summary>
    Public magzaon(5) As String
    ''' <summary>
    ''' Saved sort choices read from the INI keys sqlorder0 to sqlorder4. Slot 0 holds the direction
    ''' ("1" ascending, "2" descending) and slots 1 to 4 hold the column choice codes that
    ''' SiralamaSql stored.
    ''' </summary>
    Public ordervalue(4) As String
    ''' <summary>
    ''' Shared by every request and user. Each entry has the form "NN- description&lt;-&gt;code", so
    ''' code "7" with description "Kalem" is stored as "07- Kalem&lt;-&gt;7". ozkodacklist1 is also
    ''' the lock object for all five lists.
    ''' </summary>
    Public Shared ozkodacklist1 As New List(Of String)
    ''' <summary>
    ''' Lists 2 to 5 use the same format for OZKODKONU 2 to 5 and are guarded by the same lock on
    ''' ozkodacklist1.
    ''' </summary>
    Public Shared ozkodacklist2 As New List(Of String)
    Public Shared ozkodacklist3 As New List(Of String)
    Public Shared ozkodacklist4 As New List(Of String)
    Public Shared ozkodacklist5 As New List(Of String)
    ''' <summary>
    ''' Shared across all users. colonayarla writes the 1-based position of each shown column into
    ''' slots 1 and 3 to 14, and slots it skips keep the value from an earlier call, possibly
    ''' another user's.
    ''' </summary>
    Public Shared colonindexstr(20) As String
    ''' <summary>
    ''' One character per column, in tablecolonlist order, where "1" means shown. Page_Load replaces
    ''' this default with the user's saved string, or with a string of ones when none is saved.
    ''' </summary>
    Public colonvisiblestr As String = "1111111111111111111111111111111111111111111111111111111111111"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' readsetting is called only while the server name global is still empty, so the
        ' connection globals are filled once and then reused.
        If sqlserveradial = "" Then readsetting()
        menustr = ""
        girisbilgi = ""

        ' A missing cookie makes the indexer throw, and the Catch redirects. Response.Redirect
        ' also ends the request by throwing, and the bare Catch catches that too and answers with
        ' the same redirect, so both paths end at Giris.aspx.
        Try
            If Request.Cookies("evimcerez")("giris") = "" Then
                Response.Redirect("Giris.aspx")
                Exit Sub
            End If
        Catch
            Response.Redirect("Giris.aspx")
        End Try


        ' menuayarla runs first because it may blank the cookie and redirect a user without
        ' purchase rights or without the current store before any further data is loaded.
        menuayarla()
        magazayukle()

        ' Reads the user's saved visibility string from setting.ini under a name built from the
        ' girisid cookie. TableColonAyarTamamButon_Click writes the same entry.
        colonvisiblestr = ReadINI("colonvisible-" & Request.Cookies("evimcerez")("girisid"), "SatinalmaGenel", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        ' With no saved value, every column is shown.
        If colonvisiblestr = "" Then colonvisiblestr = "111111111111111111111111111111111111111111111111111111"
        ' Only on the first request: ozelkodyukle appends items without clearing the lists, and
        ' list controls keep their items across postbacks, so refilling would duplicate them.
        If IsPostBack = False Then
            TableColonListYukle() : ozelkodyukle()
        End If

        ' Cookie values are inserted into the HTML as they are, next to two icons.
        girisbilgi = "<i class=""fa fa-user fa-fw"" style=""color: #ff6a00;""></i>" & Request.Cookies("evimcerez")("user") & "<br /><i class=""fa fa-home fa-fw"" style=""color: #ff6a00;""></i>" & Request.Cookies("evimcerez")("mgzack")
        ' Loads the five saved sort selections. If a read throws (for example, when the cookie is
        ' missing), the Catch leaves the remaining slots as they were.
        Try
            ordervalue(0) = ReadINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder0", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(1) = ReadINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder1", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(2) = ReadINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder2", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(3) = ReadINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder3", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(4) = ReadINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder4", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")

        Catch
        End Try


    End Sub
    ''' <summary>
    ''' Loads the KULLANICI row whose id equals the girisid cookie and reads YETKI by position:
    ''' character 1 enables Sipariş, character 2 the two purchase pages, and character 3 Ayarlar.
    ''' For example, YETKI "110" gives home, Sipariş and both purchase links but no Ayarlar. A user
    ''' whose second character is not "1", or whose MGZ list lacks the cookie's store, is logged out
    ''' and sent to Giris.aspx. If no row matches, the menu stays empty and no redirect happens.
    ''' </summary>
    Public Sub menuayarla()
        Dim baglan As New SqlConnection
        Dim komut As New SqlCommand
        Dim okuyucu As SqlDataReader
        If sqlserveradial = "" Then readsetting()
        ' Connects to the catalog named by sqlrstveritabanial, using the server and credential
        ' globals.
        baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        baglan.Open()

        komut.Connection = baglan
        komut.CommandText = "Select * From KULLANICI WHERE id=@ID"
        ' Concatenating with "" turns a missing cookie value (Nothing) into an empty string, so
        ' the parameter always has a value.
        komut.Parameters.AddWithValue("@ID", Request.Cookies("evimcerez")("girisid") & "")
        okuyucu = komut.ExecuteReader
        ' The loop body runs at most once, because the Exit Sub at its end leaves after the first
        ' row.
        Do While okuyucu.Read
            ' Mid is 1-based and returns "" when YETKI is shorter than two characters, so a short
            ' string also counts as no purchase right.
            If Mid(okuyucu("YETKI").ToString, 2, 1) <> "1" Then
                ' Overwrites the cookie with empty values instead of removing it. Page_Load then
                ' finds "giris" empty on the next request and redirects to the login page.
                Dim evimcerez As New System.Web.HttpCookie("evimcerez")
                evimcerez("giris") = ""

                evimcerez("girisid") = ""
                evimcerez("giriskul") = ""
                evimcerez("yetki") = ""
                evimcerez("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                okuyucu.Close()
                baglan.Close()
                ' Redirect ends the response by throwing, so the menu lines below are not reached
                ' for this user.
                Response.Redirect("Giris.aspx")
            End If

            menustr = menustr & " <li><a href=""Default.aspx""><i class=""fa fa-home"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Ana Sayfa</a></li>"
            If Mid(okuyucu("YETKI").ToString, 1, 1) = "1" Then
                menustr = menustr & " <li><a href=""Siparis.aspx""><i class=""glyphicon glyphicon-shopping-cart"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Sipariş</a></li>"
            End If

            If Mid(okuyucu("YETKI").ToString, 2, 1) = "1" Then
                menustr = menustr & "<li><a href=""Satinalma.aspx""><i class=""glyphicon glyphicon-download"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Satınalma</a></li>"
                menustr = menustr & "<li><a href=""SatinalmaGenel.aspx""><i class=""glyphicon glyphicon-download"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Genel Satınalma</a></li>"

            End If
            If Mid(okuyucu("YETKI").ToString, 3, 1) = "1" Then
                menustr = menustr & "<li><a href=""ayar.aspx""><i class=""glyphicon glyphicon-cog"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Ayarlar</a></li>"

            End If
            ' MGZ holds store codes wrapped in dashes. For example, "-1-3-" contains "-3-" for the
            ' cookie store "3" but not "-13-", so the dashes keep "3" from matching inside "13".
            ' InStr returns 0 when the text is absent.
            If InStr(okuyucu("MGZ").ToString, "-" & Request.Cookies("evimcerez")("mgz") & "-") = 0 Then
                Dim evimcerez As New System.Web.HttpCookie("evimcerez")
                evimcerez("giris") = ""

                evimcerez("girisid") = ""
                evimcerez("giriskul") = ""
                evimcerez("yetki") = ""
                evimcerez("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                okuyucu.Close()
                baglan.Close()
                Response.Redirect("Giris.aspx")

                Exit Sub
            End If
            ' Closes the reader and the connection after the single expected row, then leaves.
            okuyucu.Close()
            baglan.Close()
            Exit Sub
        Loop
        okuyucu.Close()
        baglan.Close()
    End Sub
    ''' <summary>
    ''' Fills the five drop-downs and the five shared lists from OZELKOD rows with OZKODMODUL '1',
    ''' running one query for each OZKODKONU value from 1 to 5, ordered by description. Each
    ''' drop-down gets "00- Tümü" as its first item, and aramatamamclick treats that text as "no
    ''' filter".
    ''' </summary>
    Public Sub ozelkodyukle()
        Dim baglan As New SqlConnection
        Dim komut As New SqlCommand
        Dim okuyucu As SqlDataReader

        If sqlserveradial = "" Then readsetting()
        ' Uses the sqletaveritabanial catalog, where OZELKOD is read.
        baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        baglan.Open()

        komut.Connection = baglan
        ' The "Tümü" items are added before the lock and the queries, so they are present even
        ' when a query fails.
        ozkodlist1.Items.Add("00- Tümü")
        ozkodlist2.Items.Add("00- Tümü")
        ozkodlist3.Items.Add("00- Tümü")
        ozkodlist4.Items.Add("00- Tümü")
        ozkodlist5.Items.Add("00- Tümü")
        ' Takes the same lock as ozkodackbul, so a lookup from another request never sees the
        ' lists while they are being cleared and refilled. Clearing empties the shared lists for
        ' every user until the refill completes.
        SyncLock ozkodacklist1
        ozkodacklist1.Clear()
        ozkodacklist2.Clear()
        ozkodacklist3.Clear()
        ozkodacklist4.Clear()
        ozkodacklist5.Clear()
        Try
            komut.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='1' ORDER BY OZKODACIKLAMA ASC"
            okuyucu = komut.ExecuteReader
            Do While okuyucu.Read
                If okuyucu("OZKODKONU").ToString = "1" Then
                    ' PadLeft(2, "0") shows code "7" as "07" and leaves longer codes unchanged.
                    ' The raw code after "<->" is what ozkodackbul matches on, and the ListItem
                    ' value carries the same raw code.
                    ozkodacklist1.Add(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString & "<->" & okuyucu("OZKODKODU").ToString)
                    ozkodlist1.Items.Add(New ListItem(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString, okuyucu("OZKODKODU").ToString))
                End If

            Loop
            okuyucu.Close()
            komut.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='2' ORDER BY OZKODACIKLAMA ASC"
            okuyucu = komut.ExecuteReader
            Do While okuyucu.Read
                If okuyucu("OZKODKONU").ToString = "2" Then
                    ozkodacklist2.Add(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString & "<->" & okuyucu("OZKODKODU").ToString)
                    ozkodlist2.Items.Add(New ListItem(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString, okuyucu("OZKODKODU").ToString))

                End If

            Loop
            okuyucu.Close()
            komut.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='3' ORDER BY OZKODACIKLAMA ASC"
            okuyucu = komut.ExecuteReader
            Do While okuyucu.Read
                If okuyucu("OZKODKONU").ToString = "3" Then
                    ozkodacklist3.Add(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString & "<->" & okuyucu("OZKODKODU").ToString)
                    ozkodlist3.Items.Add(New ListItem(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString, okuyucu("OZKODKODU").ToString))

                End If

            Loop
            okuyucu.Close()
            komut.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='4' ORDER BY OZKODACIKLAMA ASC"
            okuyucu = komut.ExecuteReader
            Do While okuyucu.Read
                If okuyucu("OZKODKONU").ToString = "4" Then
                    ozkodacklist4.Add(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString & "<->" & okuyucu("OZKODKODU").ToString)
                    ozkodlist4.Items.Add(New ListItem(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString, okuyucu("OZKODKODU").ToString))

                End If

            Loop
            okuyucu.Close()
            komut.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='5' ORDER BY OZKODACIKLAMA ASC"
            okuyucu = komut.ExecuteReader
            Do While okuyucu.Read
                If okuyucu("OZKODKONU").ToString = "5" Then
                    ozkodacklist5.Add(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString & "<->" & okuyucu("OZKODKODU").ToString)
                    ozkodlist5.Items.Add(New ListItem(okuyucu("OZKODKODU").ToString.PadLeft(2, "0") & "- " & okuyucu("OZKODACIKLAMA").ToString, okuyucu("OZKODKODU").ToString))

                End If

            Loop
            okuyucu.Close()
            baglan.Close()

        Catch
            baglan.Close()
        End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Reads every MGZ row in id order and copies the MGZ column of rows with id 1 to 5 into the
    ''' matching magzaon slot; other ids are ignored.
    ''' </summary>
    Public Sub magazayukle()
        Dim baglan As New SqlConnection
        Dim okuyucu As SqlDataReader
        Dim komut As New SqlCommand
        If sqlserveradial = "" Then readsetting()
        ' Same catalog as menuayarla.
        baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        baglan.Open()
        komut.Connection = baglan
        komut.CommandText = "Select * From MGZ ORDER BY id ASC"
        okuyucu = komut.ExecuteReader
        Do While okuyucu.Read
            If okuyucu("id").ToString = "1" Then magzaon(1) = okuyucu("MGZ").ToString
            If okuyucu("id").ToString = "2" Then magzaon(2) = okuyucu("MGZ").ToString
            If okuyucu("id").ToString = "3" Then magzaon(3) = okuyucu("MGZ").ToString
            If okuyucu("id").ToString = "4" Then magzaon(4) = okuyucu("MGZ").ToString
            If okuyucu("id").ToString = "5" Then magzaon(5) = okuyucu("MGZ").ToString
        Loop
        okuyucu.Close()
        baglan.Close()

    End Sub
    ''' <summary>
    ''' Rebuilds the twelve column choices in the same order that colonayarla and
    ''' TableColonAyarTamamButon_Click use, then selects each item whose character in
    ''' colonvisiblestr is "1". For example, "101…" selects Ürün Kodu, leaves Cinsi unselected and
    ''' selects Birim.
    ''' </summary>
    Public Sub TableColonListYukle()
        ' Clearing first keeps repeated calls from adding the twelve items twice.
        tablecolonlist.Items.Clear()
        tablecolonlist.Items.Add("Ürün Kodu") '0
        tablecolonlist.Items.Add("Cinsi") '1
        tablecolonlist.Items.Add("Birim") '2
        tablecolonlist.Items.Add("Alım Miktarı") '3
        tablecolonlist.Items.Add("Alış Fiyatı") '4
        tablecolonlist.Items.Add("Satış Fiyatı")
        tablecolonlist.Items.Add("Açıklama")
        tablecolonlist.Items.Add("Özel Kod1")
        tablecolonlist.Items.Add("Özel Kod2")
        tablecolonlist.Items.Add("Özel Kod3")
        tablecolonlist.Items.Add("Özel Kod4")
        tablecolonlist.Items.Add("Özel Kod5")

        For i As Integer = 0 To tablecolonlist.Items.Count - 1
            ' Position i+1 because Mid is 1-based. If colonvisiblestr is shorter than the item
            ' count, Mid returns "" and the remaining items end up unselected.
            If Mid(colonvisiblestr, i + 1, 1) = "1" Then
                tablecolonlist.Items(i).Selected = True
            Else
                tablecolonlist.Items(i).Selected = False
            End If

        Next
    End Sub
    ''' <summary>
    ''' Writes every remaining reader row as a JSON object whose keys are the column names and whose
    ''' values are all quoted strings. Objects are separated by commas with no enclosing brackets;
    ''' for example, two rows give {"KOD":"A1","CINSI":"x"},{"KOD":"B2","CINSI":"y"}. An empty
    ''' result gives "", and the caller adds its own prefix.
    ''' </summary>
    Private Shared Function ConvertDataReaderToJSON(ByVal rdr As SqlDataReader) As String
        Dim json As String = ""
        Try
            ' cols is the last index, and VB arrays declared with cols hold cols+1 items, so
            ' colnames and values each have FieldCount slots.
            Dim cols As Integer = rdr.FieldCount - 1
            Dim colnames(cols) As String
            For x = 0 To cols
                colnames(x) = rdr.GetName(x)
            Next
            Dim cols_json As String = "{"
            Dim rows_json As New StringBuilder
            ' values is reused for every row; GetValues overwrites it each time.
            Dim values(cols) As Object, col_json As String = String.Empty

            While rdr.Read
                col_json = String.Empty
                rdr.GetValues(values)
                ' cols_json starts as "{" and becomes ",{" after the first row, which puts commas
                ' between objects. col_json does the same for fields inside one object.
                rows_json.Append(cols_json)
                For x = 0 To cols
                    ' A DBNull value gives "" from ToString, so nulls come out as empty strings.
                    ' The tirnak resource text is replaced with an apostrophe, and the result goes
                    ' through jsonmetin before it is placed between quotes.
                    rows_json.AppendFormat("{0}""{1}"":""{2}""", col_json, colnames(x), jsonmetin(Replace(values(x).ToString, My.Resources.tirnak, "'")))
                    col_json = ","
                Next
                rows_json.Append("}")
                cols_json = ",{"
            End While
            json = rows_json.ToString
        Catch
            Throw
        End Try
        Return json
    End Function
    ''' <summary>
    ''' Produces the same output as ConvertDataReaderToJSON, except that the OZKOD1 to OZKOD5
    ''' columns are replaced with their "NN- description" text from ozkodackbul. It depends on the
    ''' shared lists that ozelkodyukle fills on a first page load; when those lists are empty, or a
    ''' code is not found, the column is written as "".
    ''' </summary>
    Private Shared Function ConvertDataReaderToJSON_RST(ByVal rdr As SqlDataReader) As String
        Dim json As String = ""
        Try
            Dim cols As Integer = rdr.FieldCount - 1
            Dim colnames(cols) As String
            For x = 0 To cols
                colnames(x) = rdr.GetName(x)
            Next
            Dim cols_json As String = "{"
            Dim rows_json As New StringBuilder
            Dim values(cols) As Object, col_json As String = String.Empty

            While rdr.Read
                col_json = String.Empty
                rdr.GetValues(values)
                rows_json.Append(cols_json)
                For x = 0 To cols
                    ' Exact, case-sensitive comparison with the column name as returned by the
                    ' reader.
                    If colnames(x) = "OZKOD1" Then
                        rows_json.AppendFormat("{0}""{1}"":""{2}""", col_json, colnames(x), jsonmetin(ozkodackbul("1", values(x).ToString)))
                    ElseIf colnames(x) = "OZKOD2" Then
                        rows_json.AppendFormat("{0}""{1}"":""{2}""", col_json, colnames(x), jsonmetin(ozkodackbul("2", values(x).ToString)))
                    ElseIf colnames(x) = "OZKOD3" Then
                        rows_json.AppendFormat("{0}""{1}"":""{2}""", col_json, colnames(x), jsonmetin(ozkodackbul("3", values(x).ToString)))
                    ElseIf colnames(x) = "OZKOD4" Then
                        rows_json.AppendFormat("{0}""{1}"":""{2}""", col_json, colnames(x), jsonmetin(ozkodackbul("4", values(x).ToString)))
                    ElseIf colnames(x) = "OZKOD5" Then
                        rows_json.AppendFormat("{0}""{1}"":""{2}""", col_json, colnames(x), jsonmetin(ozkodackbul("5", values(x).ToString)))
                    Else
                        rows_json.AppendFormat("{0}""{1}"":""{2}""", col_json, colnames(x), jsonmetin(Replace(values(x).ToString, My.Resources.tirnak, "'")))

                    End If

                    col_json = ","
                Next
                rows_json.Append("}")
                cols_json = ",{"
            End While
            json = rows_json.ToString
        Catch
            Throw
        End Try
        Return json
    End Function
    ''' <summary>
    ''' Builds the text of a JavaScript array body with one { title, data } object for each visible
    ''' column, in tablecolonlist order. It also records in colonindexstr the 1-based position at
    ''' which each shown column lands. The counter starts at 1 for slot 1. With "1011…", KOD gets 2
    ''' (slot 3), Birim 3 (slot 5) and Alım Miktarı 4 (slot 6), while slot 4 for the hidden Cinsi
    ''' keeps its old value.
    ''' </summary>
    Public Function colonayarla() As String
        Dim colonindex As Integer = 0
        Dim colonstr As String = ""

        colonindex = colonindex + 1
        colonindexstr(1) = colonindex

        ' Characters 1 to 12 of colonvisiblestr map, in order, to the twelve columns listed in
        ' TableColonListYukle.
        If Mid(colonvisiblestr, 1, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Ürün Kodu', data: 'KOD' },"
            colonindex = colonindex + 1
            colonindexstr(3) = colonindex
        End If
        If Mid(colonvisiblestr, 2, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Cinsi', data: 'CINSI' },"
            colonindex = colonindex + 1
            colonindexstr(4) = colonindex
        End If
        If Mid(colonvisiblestr, 3, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Birim', data: 'BIRIM' },"
            colonindex = colonindex + 1
            colonindexstr(5) = colonindex
        End If
        If Mid(colonvisiblestr, 4, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Alım Miktarı', data: 'ALMIKTAR' },"
            colonindex = colonindex + 1
            colonindexstr(6) = colonindex
        End If
        If Mid(colonvisiblestr, 5, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Alış Fiyatı', data: 'ALFIYAT' },"
            colonindex = colonindex + 1
            colonindexstr(7) = colonindex
        End If
        If Mid(colonvisiblestr, 6, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Satış Fiyatı', data: 'SATFIYAT' },"
            colonindex = colonindex + 1
            colonindexstr(8) = colonindex
        End If
        If Mid(colonvisiblestr, 7, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Açıklama', data: 'ACK' },"
            colonindex = colonindex + 1
            colonindexstr(9) = colonindex
        End If

        If Mid(colonvisiblestr, 8, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Özel Kod1', data: 'OZKOD1' },"
            colonindex = colonindex + 1
            colonindexstr(10) = colonindex
        End If
        If Mid(colonvisiblestr, 9, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Özel Kod2', data: 'OZKOD2' },"
            colonindex = colonindex + 1
            colonindexstr(11) = colonindex
        End If
        If Mid(colonvisiblestr, 10, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Özel Kod3', data: 'OZKOD3' },"
            colonindex = colonindex + 1
            colonindexstr(12) = colonindex
        End If
        If Mid(colonvisiblestr, 11, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Özel Kod4', data: 'OZKOD4' },"
            colonindex = colonindex + 1
            colonindexstr(13) = colonindex
        End If
        ' Every object except this last one ends with a comma, so when Özel Kod5 is hidden the
        ' text ends with a comma.
        If Mid(colonvisiblestr, 12, 1) = "1" Then
            colonstr = colonstr & "{ title: 'Özel Kod5', data: 'OZKOD5' }"
            colonindex = colonindex + 1
            colonindexstr(14) = colonindex
        End If

        Return colonstr

    End Function
    ''' <summary>
    ''' Returns the ALIM rows with DRM 0 or 1 as a JSON object list. The rows are filtered by the
    ''' session values that aramatamamclick sets and sorted by the ORDER BY text that SiralamaSql
    ''' saved. A failure returns "&lt;err&gt;" followed by the error message.
    ''' </summary>
    <WebMethod()>
    Public Shared Function AlGetData() As String
        Dim baglan As New SqlConnection
        Dim okuyucu As SqlDataReader
        Dim komut As New SqlCommand
        Dim jsonstring As String = ""
        Try
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()

            Dim filtrestr As String = ""

            ' Each non-empty code adds an AND clause with its own parameter. A missing session key
            ' compares equal to "" in VB, so it adds no filter.
            If System.Web.HttpContext.Current.Session("ozkod1str") <> "" Then filtrestr = filtrestr & " AND SIP.OZKOD1=@OZKOD1" : komut.Parameters.AddWithValue("@OZKOD1", UCase(CStr(System.Web.HttpContext.Current.Session("ozkod1str"))))
            If System.Web.HttpContext.Current.Session("ozkod2str") <> "" Then filtrestr = filtrestr & " AND SIP.OZKOD2=@OZKOD2" : komut.Parameters.AddWithValue("@OZKOD2", UCase(CStr(System.Web.HttpContext.Current.Session("ozkod2str"))))
            If System.Web.HttpContext.Current.Session("ozkod3str") <> "" Then filtrestr = filtrestr & " AND SIP.OZKOD3=@OZKOD3" : komut.Parameters.AddWithValue("@OZKOD3", UCase(CStr(System.Web.HttpContext.Current.Session("ozkod3str"))))
            If System.Web.HttpContext.Current.Session("ozkod4str") <> "" Then filtrestr = filtrestr & " AND SIP.OZKOD4=@OZKOD4" : komut.Parameters.AddWithValue("@OZKOD4", UCase(CStr(System.Web.HttpContext.Current.Session("ozkod4str"))))
            If System.Web.HttpContext.Current.Session("ozkod5str") <> "" Then filtrestr = filtrestr & " AND SIP.OZKOD5=@OZKOD5" : komut.Parameters.AddWithValue("@OZKOD5", UCase(CStr(System.Web.HttpContext.Current.Session("ozkod5str"))))
            ' alimcek keeps only DRM '0' rows, yeniuruncek only TIP '1' rows, and sipuruncekvalue
            ' only TIP '2' rows.
            If System.Web.HttpContext.Current.Session("alimcek") = "1" Then filtrestr = filtrestr & " AND SIP.DRM='0'"
            If System.Web.HttpContext.Current.Session("yeniuruncek") = "1" Then filtrestr = filtrestr & " AND SIP.TIP='1'"
            If System.Web.HttpContext.Current.Session("sipuruncekvalue") = "1" Then filtrestr = filtrestr & " AND SIP.TIP='2'"

            Dim sirala As String = ""
            ' Reads the saved sort text, which already begins with " ORDER BY" when it is not
            ' empty.
            sirala = ReadINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ' When StokKodAckAramaTamam or YeniUrunSaveData has left a batch stamp, the filter is
            ' replaced rather than extended. Only rows whose CONT equals that stamp are returned,
            ' in ID order, and the other filters are dropped.
            If System.Web.HttpContext.Current.Session("urungirisurunkodgenel") <> "" Then
                filtrestr = " AND SIP.CONT=@CONT"
                komut.Parameters.AddWithValue("@CONT", UCase(CStr(System.Web.HttpContext.Current.Session("urungirisurunkodgenel"))))
                sirala = ""
            End If
            ' With no saved sort and no batch, rows come back in ID order.
            If sirala = "" Then sirala = " ORDER BY SIP.ID ASC"

            komut.Connection = baglan
            ' UCase applies only to the fixed filter and sort text; the user values travel as
            ' parameters. NO='' adds an empty column. FORMAT gives two to four decimals with
            ' grouping, so 1234.5 becomes "1,234.50" and 1234.5678 stays "1,234.5678".
            komut.CommandText = "Select NO='',FORMAT(SATFIYAT, '###,##0.00##') AS SATFIYAT,FORMAT(ALFIYAT, '###,##0.00##') AS ALFIYAT,* From ALIM SIP WITH(NOLOCK) WHERE SIP.DRM IN(0,1) " & UCase(filtrestr) & UCase(sirala)
            okuyucu = komut.ExecuteReader
            jsonstring = ConvertDataReaderToJSON_RST(okuyucu)
            okuyucu.Close()


            baglan.Close()

        Catch
            baglan.Close()
            Return "<err>" & Err.Description
        End Try
        ' The batch stamp is cleared only after a successful read, so the next call uses the
        ' normal filters. On an error the stamp remains and the batch view is tried again.
        System.Web.HttpContext.Current.Session("urungirisurunkodgenel") = ""
        Return jsonstring


    End Function
    ''' <summary>
    ''' Maps each of the four choices "1" to "8" to an ALIM column, keeping their order; any other
    ''' value is skipped. For example, order1 "2", order2 "4" and orderascdesc "2" give " ORDER BY
    ''' SIP.KOD , SIP.OZKOD1  DESC", and SQL applies DESC only to OZKOD1. The text and the raw
    ''' choices are saved per user in setting.ini, where AlGetData and Page_Load read them back.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SiralamaSql(order1 As String, order2 As String, order3 As String, order4 As String, orderascdesc As String) As String
        Dim sirastr As String = ""
        Dim ordnolist As New List(Of String)
        ' A local array, since a Shared method cannot reach the page's ordervalue field. It
        ' collects the values written to sqlorder0 to sqlorder4.
        Dim ordervalue(4) As String

        ordervalue(0) = orderascdesc
        ordervalue(1) = order1
        ordervalue(2) = order2
        ordervalue(3) = order3
        ordervalue(4) = order4

        Try


            ' A repeated choice (the same code in two slots) adds the same column twice.
            If order1 = "1" Then ordnolist.Add(" SIP.DRM ")
            If order1 = "2" Then ordnolist.Add(" SIP.KOD ")
            If order1 = "3" Then ordnolist.Add(" SIP.CINSI ")
            If order1 = "4" Then ordnolist.Add(" SIP.OZKOD1 ")
            If order1 = "5" Then ordnolist.Add(" SIP.OZKOD2 ")
            If order1 = "6" Then ordnolist.Add(" SIP.OZKOD3 ")
            If order1 = "7" Then ordnolist.Add(" SIP.OZKOD4 ")
            If order1 = "8" Then ordnolist.Add(" SIP.OZKOD5 ")

            If order2 = "1" Then ordnolist.Add(" SIP.DRM ")
            If order2 = "2" Then ordnolist.Add(" SIP.KOD ")
            If order2 = "3" Then ordnolist.Add(" SIP.CINSI ")
            If order2 = "4" Then ordnolist.Add(" SIP.OZKOD1 ")
            If order2 = "5" Then ordnolist.Add(" SIP.OZKOD2 ")
            If order2 = "6" Then ordnolist.Add(" SIP.OZKOD3 ")
            If order2 = "7" Then ordnolist.Add(" SIP.OZKOD4 ")
            If order2 = "8" Then ordnolist.Add(" SIP.OZKOD5 ")

            If order3 = "1" Then ordnolist.Add(" SIP.DRM ")
            If order3 = "2" Then ordnolist.Add(" SIP.KOD ")
            If order3 = "3" Then ordnolist.Add(" SIP.CINSI ")
            If order3 = "4" Then ordnolist.Add(" SIP.OZKOD1 ")
            If order3 = "5" Then ordnolist.Add(" SIP.OZKOD2 ")
            If order3 = "6" Then ordnolist.Add(" SIP.OZKOD3 ")
            If order3 = "7" Then ordnolist.Add(" SIP.OZKOD4 ")
            If order3 = "8" Then ordnolist.Add(" SIP.OZKOD5 ")

            If order4 = "1" Then ordnolist.Add(" SIP.DRM ")
            If order4 = "2" Then ordnolist.Add(" SIP.KOD ")
            If order4 = "3" Then ordnolist.Add(" SIP.CINSI ")
            If order4 = "4" Then ordnolist.Add(" SIP.OZKOD1 ")
            If order4 = "5" Then ordnolist.Add(" SIP.OZKOD2 ")
            If order4 = "6" Then ordnolist.Add(" SIP.OZKOD3 ")
            If order4 = "7" Then ordnolist.Add(" SIP.OZKOD4 ")
            If order4 = "8" Then ordnolist.Add(" SIP.OZKOD5 ")

            ' With no column chosen, sirastr stays empty, so AlGetData falls back to ID order. An
            ' orderascdesc other than "1", "2" or "" also leaves it empty.
            If ordnolist.Count > 0 Then
                If orderascdesc = "1" Then sirastr = " ORDER BY " & String.Join(",", ordnolist) & " ASC"
                If orderascdesc = "2" Then sirastr = " ORDER BY " & String.Join(",", ordnolist) & " DESC"
                ' An empty direction is treated as ascending, and "1" is stored so the page shows
                ' ascending next time.
                If orderascdesc = "" Then sirastr = " ORDER BY " & String.Join(",", ordnolist) & " ASC" : ordervalue(0) = "1"
            End If

            ' Keys are built from the girisid cookie, so each login id has its own sort entries in
            ' the shared setting.ini.
            WriteINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder", sirastr, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder0", ordervalue(0), System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder1", order1, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder2", order2, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder3", order3, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & System.Web.HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder4", order4, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        Catch
            Return Err.Description
        End Try

        Return "ok"
    End Function
    ''' <summary>
    ''' Searches list ozkodno for the entry whose text after "&lt;-&gt;" equals ozkodkod and returns
    ''' the text before it. For example, ("1", "7") finds "07- Kalem&lt;-&gt;7" and returns "07-
    ''' Kalem". The match is an exact string comparison, so "07" does not find code "7". A list
    ''' number outside 1 to 5, or no match, returns "".
    ''' </summary>
    Public Shared Function ozkodackbul(ozkodno As String, ozkodkod As String) As String
        ' Holds the lock that ozelkodyukle takes while it clears and refills the lists; a Return
        ' inside SyncLock still releases it.
        SyncLock ozkodacklist1
        If ozkodno = "1" Then
            Try
                For y As Integer = 0 To ozkodacklist1.Count - 1
                    If Split(ozkodacklist1.Item(y), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist1.Item(y), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "2" Then
            Try
                For y As Integer = 0 To ozkodacklist2.Count - 1
                    If Split(ozkodacklist2.Item(y), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist2.Item(y), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "3" Then
            Try
                For y As Integer = 0 To ozkodacklist3.Count - 1
                    If Split(ozkodacklist3.Item(y), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist3.Item(y), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "4" Then
            Try
                For y As Integer = 0 To ozkodacklist4.Count - 1
                    If Split(ozkodacklist4.Item(y), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist4.Item(y), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "5" Then
            Try
                For y As Integer = 0 To ozkodacklist5.Count - 1
                    If Split(ozkodacklist5.Item(y), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist5.Item(y), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        End SyncLock

        Return ""
    End Function
    ''' <summary>
    ''' Marks one ALIM row by ID as DRM '1' and stores the typed quantity in ALMIKTAR. Both values
    ''' are bound as strings, and the server converts them to the column types. It returns "ok" or
    ''' the bare error message, without the "&lt;err&gt;" prefix that AlGetData uses.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SaveData(miktar As String, id As String) As String
        Dim baglan As New SqlConnection
        Try

            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='1',ALMIKTAR=@MIKTAR WHERE ID=@ID"
            komut.Parameters.AddWithValue("@MIKTAR", miktar & "")
            komut.Parameters.AddWithValue("@ID", id & "")
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Sets one row by ID to DRM '1'. An ID that matches no row changes nothing and still returns
    ''' "ok".
    ''' </summary>
    <WebMethod()>
    Public Shared Function TekAlimTamam(id As String) As String
        Dim baglan As New SqlConnection
        Try
            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='1' WHERE ID=@ID"
            komut.Parameters.AddWithValue("@ID", id & "")
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Returns one row by ID to DRM '0', the only state the alimcek filter in AlGetData keeps.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TekAlimTamamdegil(id As String) As String
        Dim baglan As New SqlConnection
        Try
            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='0' WHERE ID=@ID"
            komut.Parameters.AddWithValue("@ID", id & "")
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Sets one row to DRM '2'. AlGetData lists only DRM 0 and 1, so the row drops out of the page.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TekAlimbitti(id As String) As String
        Dim baglan As New SqlConnection
        Try
            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='2' WHERE ID=@ID"
            komut.Parameters.AddWithValue("@ID", id & "")
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' No WHERE clause, so every ALIM row is set to DRM '1', including rows hidden by the current
    ''' filters and rows already at '2'.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TumAlimTamam() As String
        Dim baglan As New SqlConnection
        Try
            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='1'"
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Resets every ALIM row to DRM '0', which also brings DRM '2' rows back into the list.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TumAlimTamamdegil() As String
        Dim baglan As New SqlConnection
        Try
            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='0'"
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Sets every row to DRM '2', so AlGetData returns nothing until rows are reset or added.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TumAlimBitti() As String
        Dim baglan As New SqlConnection
        Try
            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='2'"
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Moves only the DRM '1' rows to '2', so marked rows leave the list while DRM '0' rows stay.
    ''' </summary>
    <WebMethod()>
    Public Shared Function Alimyapilanbitti() As String
        Dim baglan As New SqlConnection
        Try
            Dim komut As New SqlCommand
            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()
            komut.Connection = baglan
            komut.CommandText = "UPDATE ALIM SET DRM='2' WHERE DRM='1'"
            komut.ExecuteNonQuery()
            baglan.Close()
        Catch
            baglan.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Stores the filter choices in the session for AlGetData. The "00- Tümü" text clears a code
    ''' filter; any other text is stored as sent and compared, uppercased, with SIP.OZKOD1 to
    ''' SIP.OZKOD5. The checkbox strings "True" or "true" become "1", and everything else becomes
    ''' "". The free text search is reset as well.
    ''' </summary>
    <WebMethod()>
    Public Shared Function aramatamamclick(ozkod1 As String, ozkod2 As String, ozkod3 As String, ozkod4 As String, ozkod5 As String, alimcekvalue As String, yeniuruncekvalue As String, sipuruncekvalue As String) As String
        Try
            If ozkod1 = "00- Tümü" Then
                System.Web.HttpContext.Current.Session("ozkod1str") = ""
            Else

                Try
                    System.Web.HttpContext.Current.Session("ozkod1str") = ozkod1
                Catch
                    System.Web.HttpContext.Current.Session("ozkod1str") = ""
                End Try
            End If

            If ozkod2 = "00- Tümü" Then
                System.Web.HttpContext.Current.Session("ozkod2str") = ""
            Else

                Try
                    System.Web.HttpContext.Current.Session("ozkod2str") = ozkod2
                Catch
                    System.Web.HttpContext.Current.Session("ozkod2str") = ""
                End Try
            End If

            If ozkod3 = "00- Tümü" Then
                System.Web.HttpContext.Current.Session("ozkod3str") = ""
            Else

                Try
                    System.Web.HttpContext.Current.Session("ozkod3str") = ozkod3
                Catch
                    System.Web.HttpContext.Current.Session("ozkod3str") = ""
                End Try
            End If

            If ozkod4 = "00- Tümü" Then
                System.Web.HttpContext.Current.Session("ozkod4str") = ""
            Else

                Try
                    System.Web.HttpContext.Current.Session("ozkod4str") = ozkod4
                Catch
                    System.Web.HttpContext.Current.Session("ozkod4str") = ""
                End Try
            End If

            If ozkod5 = "00- Tümü" Then
                System.Web.HttpContext.Current.Session("ozkod5str") = ""
            Else

                Try
                    System.Web.HttpContext.Current.Session("ozkod5str") = ozkod5
                Catch
                    System.Web.HttpContext.Current.Session("ozkod5str") = ""
                End Try
            End If

            ' Only these two spellings count as checked, so "TRUE" or "1" clears the filter.
            If alimcekvalue = "True" Or alimcekvalue = "true" Then
                System.Web.HttpContext.Current.Session("alimcek") = "1"
            Else
                System.Web.HttpContext.Current.Session("alimcek") = ""
            End If
            If yeniuruncekvalue = "True" Or yeniuruncekvalue = "true" Then
                System.Web.HttpContext.Current.Session("yeniuruncek") = "1"
            Else
                System.Web.HttpContext.Current.Session("yeniuruncek") = ""
            End If


            If sipuruncekvalue = "True" Or sipuruncekvalue = "true" Then
                System.Web.HttpContext.Current.Session("sipuruncekvalue") = "1"
            Else
                System.Web.HttpContext.Current.Session("sipuruncekvalue") = ""
            End If
            System.Web.HttpContext.Current.Session("aramatex") = ""

        Catch
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Clears every filter and flag that aramatamamclick sets, plus the search text. The batch
    ''' stamp in urungirisurunkodgenel is left untouched.
    ''' </summary>
    <WebMethod()>
    Public Shared Function Filtretumunutemizle() As String
        Try
            System.Web.HttpContext.Current.Session("ozkod1str") = ""
            System.Web.HttpContext.Current.Session("ozkod2str") = ""
            System.Web.HttpContext.Current.Session("ozkod3str") = ""
            System.Web.HttpContext.Current.Session("ozkod4str") = ""
            System.Web.HttpContext.Current.Session("ozkod5str") = ""
            System.Web.HttpContext.Current.Session("aramatex") = ""

            System.Web.HttpContext.Current.Session("alimcek") = ""
            System.Web.HttpContext.Current.Session("yeniuruncek") = ""
            System.Web.HttpContext.Current.Session("sipuruncekvalue") = ""
        Catch
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Stores the raw search text in the session. aramatamamclick, Filtretumunutemizle and
    ''' texaramatemizle set it back to "".
    ''' </summary>
    <WebMethod()>
    Public Shared Function textaramatamamclick(aramatexstr As String) As String

        System.Web.HttpContext.Current.Session("aramatex") = aramatexstr

        Return "ok"
    End Function
    <WebMethod()>
    Public Shared Function texaramatemizle() As String
        Try
            System.Web.HttpContext.Current.Session("aramatex") = ""
        Catch
            Return Err.Description
        End Try
        Return "ok"
    End Function

    ''' <summary>
    ''' Returns HTML for one stock code. The body lists up to fifty of the newest FATHAR rows that
    ''' match the fixed flags, each showing the account code with its CARKART title, the date, the
    ''' price and the quantity. A summary line is put in front of the list. The summary takes giren
    ''' from the STKBORC sum and cikan from the STKALACAK sum, and bakiye is giren minus cikan, so
    ''' 120 and 45 give 75. Any failure returns the bare error message.
    ''' </summary>
    <WebMethod()>
    Public Shared Function satinalmayukle(stokkodu As String) As String
        Dim txt As String = ""
        Dim baglan As New SqlConnection
        Try
            Dim okuyucu As SqlDataReader
            Dim komut As New SqlCommand

            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()

            komut.Connection = baglan
            ' The command keeps this parameter, so both queries below use it.
            komut.Parameters.AddWithValue("@STKKOD", UCase(stokkodu))
            komut.CommandText = "Select TOP 50 FATHAR.FATHARCARKOD,FATHAR.FATHARTAR,FATHAR.FATHARFIYAT,FATHAR.FATHARMIKTAR, (Select CARUNVAN From CARKART CAR WHERE CAR.CARKOD = FATHAR.FATHARCARKOD) AS UNVAN From FATHAR FATHAR WITH(NOLOCK) WHERE FATHAR.FATHARTIPI='1' AND FATHAR.FATHARGCFLAG='1' AND FATHAR.FATHARKAYONC='1' AND FATHAR.FATHARKAYNAK='3' AND FATHAR.FATHARSTKKOD=@STKKOD ORDER BY FATHAR.FATHARTAR DESC"
            okuyucu = komut.ExecuteReader
            Do While okuyucu.Read
                ' CDate and CDbl parse with the server culture. A null date or price throws and
                ' lands in the outer Catch. "###,###0.00" gives two decimals, so 1234.5 becomes
                ' "1,234.50".
                txt = txt & "<strong style=""color: #999999"">" & okuyucu("FATHARCARKOD").ToString & ": " & okuyucu("UNVAN").ToString & "</strong><br>" & Format(CDate(okuyucu("FATHARTAR").ToString), "dd.MM.yyyy") & " &nbsp;&nbsp; <strong style=""color: #FF3300"">Tutar: " & (Format(CDbl(okuyucu("FATHARFIYAT").ToString), "###,###0.00")) & "</strong> <strong style=""color: #FF6600""> &nbsp; &nbsp; &nbsp;Miktar: " & (Format(CDbl(okuyucu("FATHARMIKTAR").ToString), "###,###0.00")) & " </strong>  <hr style=""padding: 2px; margin: 2px; margin: 2px""/>"
            Loop
            okuyucu.Close()
            komut.CommandText = "select sum(STKALACAK) AS TOTALS ,sum(STKBORC) AS TOTALS1 from STKMIZDEGER where STKKOD=@STKKOD AND STKRAKTIP='1'"
            okuyucu = komut.ExecuteReader
            ' An aggregate without GROUP BY always returns exactly one row, so this loop runs
            ' once.
            Do While okuyucu.Read
                Dim giren As Double = 0
                Dim cikan As Double = 0
                Dim bakiye As Double = 0
                Try
                    ' SUM over no matching rows is NULL, which becomes "". CDbl then throws, and
                    ' the Catch uses 0.
                    giren = CDbl(okuyucu("TOTALS1").ToString)
                Catch
                    giren = 0
                End Try
                Try
                    cikan = CDbl(okuyucu("TOTALS").ToString)
                Catch
                    cikan = 0
                End Try
                Try
                    bakiye = giren - cikan
                Catch
                    bakiye = 0
                End Try
                ' Prepended so the totals line appears above the invoice lines built earlier.
                txt = "<b style=""color: #000066"">Giren: " & Format(giren, "###,###0.00") & "</b> &nbsp;&nbsp;<b style=""color: #000066"">Çıkan: " & Format(cikan, "###,###0.00") & "</b> &nbsp;&nbsp;<b style=""color: #000066"">Bakiye: " & Format(bakiye, "###,###0.00") & "</b> <br><hr style=""padding: 2px; margin: 2px; margin: 2px""/>" & txt
            Loop
            okuyucu.Close()
            baglan.Close()

            Return txt

        Catch
            baglan.Close()
            Return Err.Description
        End Try

    End Function
    ''' <summary>
    ''' Builds a "1"/"0" string from the checkbox list in column order; for example, only the first
    ''' two of twelve selected gives "110000000000". It saves the string for this login id and
    ''' redirects. Page_Load has already read the old string before this handler runs, so only the
    ''' reload makes colonayarla use the new one.
    ''' </summary>
    Private Sub TableColonAyarTamamButon_Click(sender As Object, e As EventArgs) Handles TableColonAyarTamamButon.Click
        Dim colonandstr As String = ""

        For i As Integer = 0 To tablecolonlist.Items.Count - 1
            If tablecolonlist.Items(i).Selected = True Then colonandstr = colonandstr & "1" Else colonandstr = colonandstr & "0"
        Next
        WriteINI("colonvisible-" & Request.Cookies("evimcerez")("girisid"), "SatinalmaGenel", colonandstr, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        Response.Redirect("SatinalmaGenel.aspx")
    End Sub
    ''' <summary>
    ''' Looks the input up as a barcode first. On a hit it returns "&lt;tek&gt;" followed by five
    ''' comma-joined values: "var", the code, the name, "0" and an empty field. Otherwise it runs a
    ''' text search over STKKART and returns "&lt;cok&gt;" with up to 1500 JSON objects. No result
    ''' gives "", and a failure gives "&lt;err&gt;" followed by the error message.
    ''' </summary>
    <WebMethod()>
    Public Shared Function BarkodKodAckAramaData(barkodkodack As String) As String
        Dim baglan As New SqlConnection
        Dim okuyucu As SqlDataReader
        Dim komut As New SqlCommand
        Dim yenilistesi(4) As String
        Dim varmi As Integer = 0
        Dim filtrestr As String = ""
        Try

            If sqlserveradial = "" Then readsetting()
            baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan.Open()

            komut.Connection = baglan
            Dim stkodu As String = ""
            komut.CommandText = "Select * From STKBARKOD WITH(NOLOCK) WHERE STKBARKOD=@BARKOD"
            komut.Parameters.AddWithValue("@BARKOD", UCase(barkodkodack))
            okuyucu = komut.ExecuteReader
            ' If several barcode rows match, the stock code of the last one read is used.
            Do While okuyucu.Read
                stkodu = okuyucu("STKBARSTKKOD").ToString
                varmi = 1
            Loop
            okuyucu.Close()
            ' If the barcode exists but no STKKART row matches its code, yenilistesi stays
            ' Nothing. String.Join writes Nothing as empty, so the result is "<tek>,,,,".
            If varmi = 1 Then
                komut.Parameters.Clear()
                komut.CommandText = "Select STKKOD,STKCINSI From STKKART WITH(NOLOCK) WHERE STKKOD=@STKKOD"
                komut.Parameters.AddWithValue("@STKKOD", UCase(stkodu))
                okuyucu = komut.ExecuteReader
                Do While okuyucu.Read
                    yenilistesi(0) = "var"
                    yenilistesi(1) = okuyucu("STKKOD").ToString
                    yenilistesi(2) = okuyucu("STKCINSI").ToString
                    yenilistesi(3) = "0"
                    yenilistesi(4) = ""

                Loop
                okuyucu.Close()
                baglan.Close()
                Return "<tek>" & String.Join(",", yenilistesi)

            Else

                ' The connection is closed here and reopened below on the same object for the text
                ' search.
                baglan.Close()
            End If


            If varmi = 0 Then
                komut.Parameters.Clear()

                ' With "*", each piece must appear in the name. "kalem*mavi" binds %KALEM% and
                ' %MAVI% joined by AND, while an empty piece, as in "kalem*", binds "%%" and
                ' matches any name.
                If InStr(barkodkodack, "*") > 0 Then
                    Dim kodarr() As String = barkodkodack.Split("*"c)
                    Dim aramano As Integer = 0
                    For Each str As String In kodarr
                        filtrestr = filtrestr & " AND (STK.STKCINSI LIKE @ARA" & aramano & ")"
                        komut.Parameters.AddWithValue("@ARA" & aramano, "%" & UCase(Trim(str)) & "%")
                        aramano = aramano + 1
                    Next
                Else
                    ' Without "*", the text may appear anywhere in either the name or the code.
                    filtrestr = filtrestr & " AND (STK.STKCINSI LIKE @ARA OR STK.STKKOD LIKE @ARA)"
                    komut.Parameters.AddWithValue("@ARA", "%" & UCase(barkodkodack) & "%")

                End If

                Dim txt As String = ""

                If sqlserveradial = "" Then readsetting()
                baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
                baglan.Open()

                komut.Connection = baglan
                Try
                    ' The fixed STKKOD<>'' condition lets the filter text start with AND. Prices
                    ' come from the STKFIYAT rows numbered by the satisfiyatno and alisfiyatno
                    ' globals and are formatted as text.
                    komut.CommandText = "Select TOP 1500 STK.STKKOD,STK.STKCINSI,FORMAT((Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = @SATFIYATNO), '###,##0.00##') AS SATFIYAT,FORMAT((Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = @ALISFIYATNO), '###,##0.00##') AS ALFIYAT From STKKART STK WITH(NOLOCK) WHERE STK.STKKOD<>'' " & UCase(filtrestr)
                    komut.Parameters.AddWithValue("@SATFIYATNO", satisfiyatno & "")
                    komut.Parameters.AddWithValue("@ALISFIYATNO", alisfiyatno & "")
                    okuyucu = komut.ExecuteReader
                    txt = ConvertDataReaderToJSON(okuyucu)
                Catch
                    baglan.Close()
                    Return "<err>" & Err.Description
                End Try


                baglan.Close()
                If txt <> "" Then
                    Return "<cok>" & txt
                Else
                    Return ""
                End If


            End If
        Catch
            baglan.Close()
            Return "<err>" & Err.Description
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Processes a comma-separated list of stock codes. Each code's stock card is read from the
    ''' stock catalog. In the other catalog, any SIPARIS rows with that code are set to DRM '1'.
    ''' Existing ALIM rows with the code get CONT set to this batch's timestamp; otherwise, when the
    ''' card exists, a new ALIM row is inserted with that stamp. At the end the stamp goes into the
    ''' session, so AlGetData shows exactly this batch. Codes processed before an error keep their
    ''' changes.
    ''' </summary>
    <WebMethod()>
    Public Shared Function StokKodAckAramaTamam(stkodlari As String) As String

        ' Cleared first so that a failure part-way leaves no stamp and AlGetData keeps its normal
        ' filters.
        System.Web.HttpContext.Current.Session("urungirisurunkodgenel") = ""
        ' Codes are not trimmed. An empty input yields one empty code, which finds no card and
        ' inserts nothing.
        Dim stokkodlar() As String = stkodlari.Split(","c)
        Dim liststok As List(Of String) = stokkodlar.ToList()

        Dim varmi As Integer = 0
        Dim siparisvarmi As Integer = 0
        Dim baglan As New SqlConnection
        Dim okuyucu As SqlDataReader
        Dim komut As New SqlCommand
        Dim baglan_rst As New SqlConnection
        Dim komut_rst As New SqlCommand
        ' Now is turned into text with the current culture. The same text is written to CONT for
        ' every row in the batch and matched exactly by AlGetData, so two batches within the same
        ' second share a stamp.
        Dim islemzamani As String = Now
        Dim yenilistesi(10) As String

        If sqlserveradial = "" Then readsetting()
        baglan.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""

        baglan.Open()

        komut.Connection = baglan


        baglan_rst.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""

        baglan_rst.Open()

        komut_rst.Connection = baglan_rst
        For i As Integer = 0 To liststok.Count - 1
            ' Resets the previous code's values. Without this, a code with no card would reuse
            ' them, and the insert check on yenilistesi(1) would pass.
            Array.Clear(yenilistesi, 0, yenilistesi.Length)
            Try
                komut.Parameters.Clear()
                komut.CommandText = "Select (Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = @SATFIYATNO) AS SATFIYAT,(Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = @ALISFIYATNO) AS ALFIYAT,* From STKKART STK WITH(NOLOCK) WHERE STK.STKKOD=@STKKOD"
                komut.Parameters.AddWithValue("@SATFIYATNO", satisfiyatno & "")
                komut.Parameters.AddWithValue("@ALISFIYATNO", alisfiyatno & "")
                komut.Parameters.AddWithValue("@STKKOD", UCase(liststok(i)))
                okuyucu = komut.ExecuteReader
                Do While okuyucu.Read
                    yenilistesi(1) = okuyucu("STKKOD").ToString
                    yenilistesi(2) = okuyucu("STKCINSI").ToString
                    yenilistesi(3) = okuyucu("STKBIRIM").ToString
                    yenilistesi(4) = okuyucu("STKOZKOD1").ToString
                    yenilistesi(5) = okuyucu("STKOZKOD2").ToString
                    yenilistesi(7) = okuyucu("STKOZKOD4").ToString
                    yenilistesi(6) = okuyucu("STKOZKOD3").ToString
                    yenilistesi(8) = okuyucu("STKOZKOD5").ToString
                    yenilistesi(9) = okuyucu("SATFIYAT").ToString
                    yenilistesi(10) = okuyucu("ALFIYAT").ToString


                Loop
                okuyucu.Close()
            Catch
                baglan.Close()
                baglan_rst.Close()
                Return ""
            End Try
            Try
            varmi = 0
            komut_rst.Parameters.Clear()
            komut_rst.Parameters.AddWithValue("@KOD", UCase(liststok(i)))
            ' Added once for the three statements below. The SELECTs ignore it, and both the
            ' UPDATE and the INSERT use it.
            komut_rst.Parameters.AddWithValue("@CONT", islemzamani)
            komut_rst.CommandText = "Select * From ALIM SIP WITH(NOLOCK) WHERE SIP.KOD=@KOD"
            okuyucu = komut_rst.ExecuteReader
            Do While okuyucu.Read
                varmi = 1
            Loop
            okuyucu.Close()
            siparisvarmi = 0
            komut_rst.CommandText = "Select * From SIPARIS SIP WITH(NOLOCK) WHERE SIP.KOD=@KOD"
            okuyucu = komut_rst.ExecuteReader
            Do While okuyucu.Read
                siparisvarmi = 1
            Loop
            okuyucu.Close()
            ' Every SIPARIS row with this code is set to DRM '1', whether or not an ALIM row
            ' exists.
            If siparisvarmi = 1 Then
                komut_rst.CommandText = "UPDATE SIPARIS SET DRM='1' WHERE KOD=@KOD"
                komut_rst.ExecuteNonQuery()
            End If
            If varmi = 1 Then
                ' Re-stamps all existing ALIM rows with this code, so they appear in the batch
                ' view without a duplicate being inserted.
                komut_rst.CommandText = "UPDATE ALIM SET CONT=@CONT WHERE KOD=@KOD"
                komut_rst.ExecuteNonQuery()
            End If
            ' Nothing compares equal to "" here, so a code without a stock card skips the insert.
            If varmi = 0 And yenilistesi(1) <> "" Then
                ' INSERT without a column list binds by ALIM's column order. The fixed '2', '1',
                ' '0' and '' fill the same positions that YeniUrunSaveData fills.
                komut_rst.CommandText = "INSERT INTO ALIM VALUES('2','1',@YKOD,@YCINSI,@YBIRIM,'0','',@YOZKOD1,@YOZKOD2,@YOZKOD3,@YOZKOD4,@YOZKOD5,@YSATFIYAT,@YALFIYAT,@CONT)"
                komut_rst.Parameters.AddWithValue("@YKOD", yenilistesi(1) & "")
                komut_rst.Parameters.AddWithValue("@YCINSI", yenilistesi(2) & "")
                komut_rst.Parameters.AddWithValue("@YBIRIM", yenilistesi(3) & "")
                komut_rst.Parameters.AddWithValue("@YOZKOD1", yenilistesi(4) & "")
                komut_rst.Parameters.AddWithValue("@YOZKOD2", yenilistesi(5) & "")
                komut_rst.Parameters.AddWithValue("@YOZKOD3", yenilistesi(6) & "")
                komut_rst.Parameters.AddWithValue("@YOZKOD4", yenilistesi(7) & "")
                komut_rst.Parameters.AddWithValue("@YOZKOD5", yenilistesi(8) & "")
                ' Prices read as text pass through rakamvn before they are bound.
                komut_rst.Parameters.AddWithValue("@YSATFIYAT", rakamvn(yenilistesi(9)) & "")
                komut_rst.Parameters.AddWithValue("@YALFIYAT", rakamvn(yenilistesi(10)) & "")
                komut_rst.ExecuteNonQuery()
            End If
            Catch
                baglan.Close()
                baglan_rst.Close()
                Return "<err>" & Err.Description
            End Try

        Next i
        baglan.Close()
        baglan_rst.Close()
        System.Web.HttpContext.Current.Session("urungirisurunkodgenel") = islemzamani
        Return "ok"
    End Function
    ''' <summary>
    ''' Deletes the single ALIM row with the given ID. An unknown ID deletes nothing and still
    ''' returns "ok".
    ''' </summary>
    <WebMethod()>
    Public Shared Function SiparisiSil(id As String) As String
        Dim baglan_rst As New SqlConnection
        Dim komut_rst As New SqlCommand
        Try
            If sqlserveradial = "" Then readsetting()
            baglan_rst.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan_rst.Open()

            komut_rst.Connection = baglan_rst
            komut_rst.CommandText = "DELETE FROM ALIM WHERE ID=@ID"
            komut_rst.Parameters.AddWithValue("@ID", id & "")
            komut_rst.ExecuteNonQuery()
            baglan_rst.Close()
        Catch
            baglan_rst.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function
    ''' <summary>
    ''' Inserts a hand-typed item with unit 'ADET', the given quantity and note, empty OZKOD columns
    ''' and zero prices. It then stamps CONT on the ALIM row with the highest ID for that code, and
    ''' puts the same stamp in the session so the next AlGetData call shows just that row.
    ''' </summary>
    <WebMethod()>
    Public Shared Function YeniUrunSaveData(kod As String, cinsi As String, miktar As String, aciklama As String) As String

        Dim baglan_rst As New SqlConnection
        Dim komut_rst As New SqlCommand
        Try
            If sqlserveradial = "" Then readsetting()
            baglan_rst.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            baglan_rst.Open()


            komut_rst.Connection = baglan_rst


            komut_rst.CommandText = "INSERT INTO ALIM VALUES('2','1',@KOD,@CINSI,'ADET',@MIKTAR,@ACK,'','','','','','0','0','')"
            komut_rst.Parameters.AddWithValue("@KOD", kod & "")
            komut_rst.Parameters.AddWithValue("@CINSI", cinsi & "")
            komut_rst.Parameters.AddWithValue("@MIKTAR", miktar & "")
            ' The note goes through sqltirnak before being bound; the other values are bound as
            ' they are.
            komut_rst.Parameters.AddWithValue("@ACK", sqltirnak(aciklama) & "")
            komut_rst.ExecuteNonQuery()
            ' The row is picked by MAX(ID) for the code, which is the newest row with that code
            ' when IDs increase with each insert.
            komut_rst.CommandText = "UPDATE ALIM SET CONT=@CONT WHERE ID=(SELECT MAX(ID) FROM ALIM WHERE KOD=@KOD)"
            komut_rst.Parameters.AddWithValue("@CONT", CStr(Now))
            komut_rst.ExecuteNonQuery()

            baglan_rst.Close()
            ' The stamp is read back from the parameter, which stays on the command after the
            ' connection closes, so the session holds the same text that was written to CONT.
            System.Web.HttpContext.Current.Session("urungirisurunkodgenel") = komut_rst.Parameters("@CONT").Value


        Catch
            baglan_rst.Close()
            Return Err.Description
        End Try
        Return "ok"
    End Function

End Class
