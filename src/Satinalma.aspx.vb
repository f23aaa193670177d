Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Linq

''' <summary>
''' Runs a purchasing grid over the SIPARIS table: Page_Load checks the evimcerez cookie, builds the
''' menu and dropdowns, and restores the user's column and sort choices from setting.ini. Shared
''' WebMethods return rows as JSON and change row states. Filter choices go through Session, where
''' aramatamamclick writes them and AlGetData reads them. Sort choices go through the INI file,
''' where SiralamaSql writes them. The Shared ozkodacklist lists are filled by ozelkodyukle and read
''' by ozkodackbul, so every request in the application shares them.
''' </summary>
Public Class Satinalma
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' HTML list items appended by menuayarla from the YETKI flags of the logged-in user; reset to
    ''' empty on each load before being rebuilt.
    ''' </summary>
    Public menustr As String = ""
    Public girisbilgi As String = ""
    ''' <summary>
    ''' Store names by MGZ id, filled by magazayukle for ids 1 to 5 only; index 0 is never written,
    ''' and a store with any other id gets no slot.
    ''' </summary>
    Public magzaon(5) As String
    ''' <summary>
    ''' Sort settings read back from the INI in Page_Load: index 0 holds the direction code and
    ''' indexes 1 to 4 hold the column codes, matching the keys sqlorder0 to sqlorder4 that
    ''' SiralamaSql writes.
    ''' </summary>
    Public ordervalue(4) As String
    ''' <summary>
    ''' One character per grid column in tablecolonlist order, where "1" means visible; Page_Load
    ''' overwrites this initial value with the stored one or with its own all-ones default.
    ''' </summary>
    Public colonvisiblestr As String = "1111111111111111111111111111111111111111111111111111111111111"
    ''' <summary>
    ''' Shared lists, so one copy serves every user and request; entries look like "07-
    ''' description&lt;-&gt;7" (padded code, description, raw code) and are rebuilt under a lock on
    ''' ozkodacklist1.
    ''' </summary>
    Public Shared ozkodacklist1 As New List(Of String)
    Public Shared ozkodacklist2 As New List(Of String)
    Public Shared ozkodacklist3 As New List(Of String)
    Public Shared ozkodacklist4 As New List(Of String)
    Public Shared ozkodacklist5 As New List(Of String)
    ''' <summary>
    ''' Shared map from a column slot to its 1-based position among the visible columns, written by
    ''' colonayarla; slot 1 always holds 1.
    ''' </summary>
    Public Shared colonindexstr(21) As String

    ''' <summary>
    ''' The order of calls matters: menuayarla may log the user out, magazayukle fills magzaon, and
    ''' TableColonListYukle then uses both magzaon and colonvisiblestr for its labels.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The connection settings are loaded lazily; the empty server name serves as the "not
        ' loaded yet" signal that every database method here checks.
        If sqlserveradial = "" Then readsetting()
        menustr = ""
        girisbilgi = ""
        Try
            ' Indexing a missing cookie yields Nothing and throws, so the Catch also sends users
            ' without the evimcerez cookie to the login page.
            If Request.Cookies("evimcerez")("giris") = "" Then
                Response.Redirect("Giris.aspx")
                Exit Sub
            End If
        Catch
            Response.Redirect("Giris.aspx")
        End Try
        menuayarla()
        magazayukle()
        ' Column visibility is stored per user, using a name built from "colonvisible-" plus the
        ' girisid cookie value and the name "Satinalma".
        colonvisiblestr = readINI("colonvisible-" & Request.Cookies("evimcerez")("girisid"), "Satinalma", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        ' An empty value means nothing has been saved yet, so every column is shown; only the
        ' first 19 characters are ever read.
        If colonvisiblestr = "" Then colonvisiblestr = "111111111111111111111111111111111111111111111111111111"

        ' The lists are filled only on the first load because ozelkodyukle appends items without
        ' clearing them first; calling it on postbacks would stack new rows on items kept from
        ' earlier requests.
        If Not IsPostBack Then
            TableColonListYukle()
            ozelkodyukle()
        End If
        ' Builds the header block from the user and mgzack cookie values, each preceded by an
        ' icon.
        girisbilgi = "<i class=""fa fa-user fa-fw"" style=""color: #ff6a00;""></i>" & Request.Cookies("evimcerez")("user") & "<br />" & "<i class=""fa fa-home fa-fw"" style=""color: #ff6a00;""></i>" & Request.Cookies("evimcerez")("mgzack")
        Try
            ' Errors such as a missing cookie are swallowed, so on failure the sort fields simply
            ' keep their earlier values.
            ordervalue(0) = readINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder0", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(1) = readINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder1", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(2) = readINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder2", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(3) = readINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder3", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(4) = readINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder4", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads the KULLANICI row whose id is the girisid cookie value. From the YETKI flag string it
    ''' builds menustr, and it enforces two rules: flag 2 must be "1", and the user's MGZ list must
    ''' contain the store in the mgz cookie.
    ''' </summary>
    Public Sub menuayarla()
        Dim sqlconn As New SqlConnection
        Dim sqldr As SqlDataReader                  'sqlreader tanımlıyouz
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        If sqlserveradial = "" Then readsetting()
        sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn.Open()
        sqlcmd.Connection = sqlconn
        sqlcmd.CommandText = "Select * From KULLANICI WHERE id=@id"
        ' If(x, "") replaces a missing girisid with an empty string, so the query runs and simply
        ' finds no row.
        sqlcmd.Parameters.AddWithValue("@id", If(Request.Cookies("evimcerez")("girisid"), ""))
        sqldr = sqlcmd.ExecuteReader()
        ' Only the first row is used because of Exit Do; if no row matches, menustr stays empty
        ' and no redirect happens.
        Do While sqldr.Read
            ' Mid is 1-based, so this checks the second flag character. For YETKI "101", flag 2 is
            ' "0" and the user is logged out here.
            If Mid(sqldr("YETKI").ToString, 2, 1) <> "1" Then
                ' Sends a cookie with the same name and blank values, which overwrites the
                ' client's login data so the check at the top of Page_Load fails from then on.
                Dim evimcerez As New HttpCookie("evimcerez")
                evimcerez("giris") = ""
                evimcerez("girisid") = ""
                evimcerez("giriskul") = ""
                evimcerez("yetki") = ""
                evimcerez("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                sqldr.Close()
                sqlconn.Close()
                Response.Redirect("Giris.aspx")
            End If
            menustr = menustr & _
                " <li><a href=""Default.aspx""><i class=""fa fa-home"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Ana Sayfa</a></li>"
            ' Each menu link depends on one flag position. For YETKI "110" the menu gets Ana
            ' Sayfa, Sipariş, Satınalma and Genel Satınalma, but not Ayarlar.
            If Mid(sqldr("YETKI").ToString, 1, 1) = "1" Then
                menustr = menustr & _
                    " <li><a href=""Siparis.aspx""><i class=""glyphicon glyphicon-shopping-cart"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Sipariş</a></li>"
            End If
            If Mid(sqldr("YETKI").ToString, 2, 1) = "1" Then
                menustr = menustr & _
                    "<li><a href=""Satinalma.aspx""><i class=""glyphicon glyphicon-download"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Satınalma</a></li>"
                menustr = menustr & _
                    "<li><a href=""SatinalmaGenel.aspx""><i class=""glyphicon glyphicon-download"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Genel Satınalma</a></li>"
            End If
            If Mid(sqldr("YETKI").ToString, 3, 1) = "1" Then
                menustr = menustr & _
                   "<li><a href=""ayar.aspx""><i class=""glyphicon glyphicon-cog"" style=""color: #ff6a00;""></i>&nbsp;&nbsp;Ayarlar</a></li>"
            End If
            ' MGZ holds store ids wrapped in dashes. For MGZ "-1-3-", cookie mgz "3" is found
            ' because InStr returns a position above 0, while mgz "2" returns 0 and logs the user
            ' out.
            If InStr(sqldr("MGZ").ToString, "-" & Request.Cookies("evimcerez")("mgz") & "-") <= 0 Then
                Dim evimcerez As New HttpCookie("evimcerez")
                evimcerez("giris") = ""
                evimcerez("girisid") = ""
                evimcerez("giriskul") = ""
                evimcerez("yetki") = ""
                evimcerez("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                sqldr.Close()
                sqlconn.Close()
                Response.Redirect("Giris.aspx")
                Exit Sub
            End If
            ' Ends the loop after the first row even when no redirect happened.
            Exit Do
        Loop
        sqldr.Close()
        sqlconn.Close()
    End Sub

    ''' <summary>
    ''' Fills the five ozkodlist filter dropdowns and the shared lookup lists from OZELKOD rows with
    ''' module 1, one query per topic 1 to 5, each ordered by description.
    ''' </summary>
    Public Sub ozelkodyukle()
        Dim sqlconn As New SqlConnection
        Dim sqldr As SqlDataReader                  'sqlreader tanımlıyouz
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        If sqlserveradial = "" Then readsetting()
        ' Uses the sqletaveritabanial catalog, not the sqlrstveritabanial one that holds users and
        ' SIPARIS.
        sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn.Open()
        sqlcmd.Connection = sqlconn
        ' The "00- Tümü" item is added as plain text, so its value equals that text;
        ' aramatamamclick looks for that exact string and turns it into "no filter".
        ozkodlist1.Items.Add("00- Tümü")
        ozkodlist2.Items.Add("00- Tümü")
        ozkodlist3.Items.Add("00- Tümü")
        ozkodlist4.Items.Add("00- Tümü")
        ozkodlist5.Items.Add("00- Tümü")
        ' The lock object is ozkodacklist1, but it guards all five lists. ozkodackbul takes the
        ' same lock, so lookups never see a list that is half cleared or half refilled.
        SyncLock ozkodacklist1
        ozkodacklist1.Clear()
        ozkodacklist2.Clear()
        ozkodacklist3.Clear()
        ozkodacklist4.Clear()
        ozkodacklist5.Clear()
        Try
            sqlcmd.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='1' ORDER BY OZKODACIKLAMA ASC"
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                If sqldr("OZKODKONU").ToString = "1" Then
                    ' Example: code "7" with description "Vida" gives "07- Vida<->7". PadLeft only
                    ' pads to width 2, so a code of "123" stays unchanged.
                    ozkodacklist1.Add(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString & "<->" & sqldr("OZKODKODU").ToString)
                    ozkodlist1.Items.Add(New ListItem(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString, sqldr("OZKODKODU").ToString))
                End If
            Loop
            sqldr.Close()
            sqlcmd.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='2' ORDER BY OZKODACIKLAMA ASC"
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                If sqldr("OZKODKONU").ToString = "2" Then
                    ozkodacklist2.Add(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString & "<->" & sqldr("OZKODKODU").ToString)
                    ozkodlist2.Items.Add(New ListItem(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString, sqldr("OZKODKODU").ToString))
                End If
            Loop
            sqldr.Close()
            sqlcmd.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='3' ORDER BY OZKODACIKLAMA ASC"
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                If sqldr("OZKODKONU").ToString = "3" Then
                    ozkodacklist3.Add(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString & "<->" & sqldr("OZKODKODU").ToString)
                    ozkodlist3.Items.Add(New ListItem(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString, sqldr("OZKODKODU").ToString))
                    ' Only topic 3 also fills ozelkodlist3, whose raw code values are what
                    ' OzelkodDegistir writes into SIP.OZKOD3.
                    ozelkodlist3.Items.Add(New ListItem(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString, sqldr("OZKODKODU").ToString))
                End If
            Loop
            sqldr.Close()
            sqlcmd.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='4' ORDER BY OZKODACIKLAMA ASC"
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                If sqldr("OZKODKONU").ToString = "4" Then
                    ozkodacklist4.Add(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString & "<->" & sqldr("OZKODKODU").ToString)
                    ozkodlist4.Items.Add(New ListItem(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString, sqldr("OZKODKODU").ToString))
                End If
            Loop
            sqldr.Close()
            sqlcmd.CommandText = "Select * From OZELKOD WHERE OZKODMODUL ='1' AND OZKODKONU='5' ORDER BY OZKODACIKLAMA ASC"
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                If sqldr("OZKODKONU").ToString = "5" Then
                    ozkodacklist5.Add(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString & "<->" & sqldr("OZKODKODU").ToString)
                    ozkodlist5.Items.Add(New ListItem(sqldr("OZKODKODU").ToString.PadLeft(2, "0"c) & "- " & sqldr("OZKODACIKLAMA").ToString, sqldr("OZKODKODU").ToString))
                End If
            Loop
            sqldr.Close()
            sqlconn.Close()
        Catch
            sqlconn.Close()
        End Try
        End SyncLock
        ' Restores the filter choices saved in Session by aramatamamclick, so the dropdowns match
        ' what AlGetData is filtering on.
        ozkodlist1.Text = HttpContext.Current.Session("ozkod1str")
        ozkodlist2.Text = HttpContext.Current.Session("ozkod2str")
        ozkodlist3.Text = HttpContext.Current.Session("ozkod3str")
        ozkodlist4.Text = HttpContext.Current.Session("ozkod4str")
        ozkodlist5.Text = HttpContext.Current.Session("ozkod5str")
    End Sub

    ''' <summary>
    ''' Rebuilds the filtremagaza dropdown from every MGZ row, ordered by id, and keeps the names of
    ''' stores 1 to 5 in magzaon for the column labels.
    ''' </summary>
    Public Sub magazayukle()
        Dim sqlconn As New SqlConnection
        Dim sqldr As SqlDataReader                  'sqlreader tanımlıyouz
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        filtremagaza.Items.Clear()
        ' The "Tümü" item has an empty value, which AlGetData treats as "no store filter".
        filtremagaza.Items.Add(New ListItem("Tümü", ""))
        If sqlserveradial = "" Then readsetting()
        sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn.Open()
        sqlcmd.Connection = sqlconn
        sqlcmd.CommandText = "Select * From MGZ ORDER BY id ASC"
        sqldr = sqlcmd.ExecuteReader()
        Do While sqldr.Read
            filtremagaza.Items.Add(New ListItem(sqldr("MGZ").ToString, sqldr("id").ToString))
            ' A store with id 6 or higher still appears in the dropdown but gets no magzaon slot.
            ' Choosing it stores "6", which AlGetData matches to no MIKTAR filter.
            If sqldr("id").ToString = "1" Then magzaon(1) = sqldr("MGZ").ToString
            If sqldr("id").ToString = "2" Then magzaon(2) = sqldr("MGZ").ToString
            If sqldr("id").ToString = "3" Then magzaon(3) = sqldr("MGZ").ToString
            If sqldr("id").ToString = "4" Then magzaon(4) = sqldr("MGZ").ToString
            If sqldr("id").ToString = "5" Then magzaon(5) = sqldr("MGZ").ToString
        Loop
        sqldr.Close()
        sqlconn.Close()
        filtremagaza.Text = HttpContext.Current.Session("magazasecim")
    End Sub

    ''' <summary>
    ''' Lists the 19 grid columns in the same order that colonayarla reads colonvisiblestr and that
    ''' TableColonAyarTamamButon_Click writes it back.
    ''' </summary>
    Public Sub TableColonListYukle()
        tablecolonlist.Items.Clear()
        tablecolonlist.Items.Add("Ürün Kodu")
        tablecolonlist.Items.Add("Cinsi")
        tablecolonlist.Items.Add("Sip. Miktarı")
        tablecolonlist.Items.Add("Mağaza1(" & magzaon(1) & ")")
        tablecolonlist.Items.Add("Mağaza2(" & magzaon(2) & ")")
        tablecolonlist.Items.Add("Mağaza3(" & magzaon(3) & ")")
        tablecolonlist.Items.Add("Mağaza4(" & magzaon(4) & ")")
        tablecolonlist.Items.Add("Mağaza5(" & magzaon(5) & ")")
        tablecolonlist.Items.Add("Birim")
        tablecolonlist.Items.Add("Alım Miktarı")
        tablecolonlist.Items.Add("Alış Fiyatı")
        tablecolonlist.Items.Add("Satış Fiyatı")
        tablecolonlist.Items.Add("Açıklama")
        tablecolonlist.Items.Add("Özel Kod1")
        tablecolonlist.Items.Add("Özel Kod2")
        tablecolonlist.Items.Add("Özel Kod3")
        tablecolonlist.Items.Add("Özel Kod4")
        tablecolonlist.Items.Add("Özel Kod5")
        tablecolonlist.Items.Add("Tarih")
        ' Item i is checked when character i+1 is "1". For "1101", Ürün Kodu, Cinsi and Mağaza1
        ' are checked and Sip. Miktarı is not; Mid returns "" past the end of the string, so
        ' missing characters leave an item unchecked.
        For i As Integer = 0 To tablecolonlist.Items().Count - 1
            If Not Mid(colonvisiblestr, i + 1, 1) = "1" Then
                tablecolonlist.Items(i).Selected = False
            Else
                tablecolonlist.Items(i).Selected = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes every row as a JSON object with all values as strings, joined by commas but with no
    ''' enclosing brackets. For two rows it returns {"KOD":"A","CINSI":"B"},{"KOD":"C","CINSI":"D"},
    ''' and for zero rows it returns "".
    ''' </summary>
    Private Shared Function ConvertDataReaderToJSON(rdr As SqlDataReader) As String
        Try
            Dim numberOfColumns As Integer = rdr.FieldCount - 1
            Dim columns() As String = New String(numberOfColumns) {}
            For x As Integer = 0 To numberOfColumns
                columns(x) = rdr.GetName(x)
            Next
            ' The separator starts as "{" and becomes ",{" after the first row, so commas fall
            ' only between objects.
            Dim separator As String = "{"
            Dim jsonResult As New System.Text.StringBuilder()
            Do While rdr.Read()
                Dim innerSeparator As String = String.Empty
                Dim values() As Object = New Object(numberOfColumns) {}
                rdr.GetValues(values)
                jsonResult.Append(separator)
                For x As Integer = 0 To numberOfColumns
                    ' DBNull.ToString gives "", so NULL columns become empty strings. Each value
                    ' first has the My.Resources.tirnak text replaced by a single quote and is
                    ' then passed through jsonmetin; column names are written as they are.
                    jsonResult.AppendFormat("{0}""{1}"":""{2}""", innerSeparator, columns(x), jsonmetin(Replace(values(x).ToString(), My.Resources.tirnak, "'")))
                    innerSeparator = ","
                Next
                jsonResult.Append("}")
                separator = ",{"
            Loop
            Return jsonResult.ToString()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same output as ConvertDataReaderToJSON, except that OZKOD1 to OZKOD5 are replaced by their
    ''' labels through ozkodackbul.
    ''' </summary>
    Private Shared Function ConvertDataReaderToJSON_RST(rdr As SqlDataReader) As String
        Try
            Dim numberOfColumns As Integer = rdr.FieldCount - 1
            Dim columns() As String = New String(numberOfColumns) {}
            For x As Integer = 0 To numberOfColumns
                columns(x) = rdr.GetName(x)
            Next
            Dim separator As String = "{"
            Dim jsonResult As New System.Text.StringBuilder()
            Do While rdr.Read()
                Dim innerSeparator As String = String.Empty
                Dim values() As Object = New Object(numberOfColumns) {}
                rdr.GetValues(values)
                jsonResult.Append(separator)
                For x As Integer = 0 To numberOfColumns
                    ' Example: with "07- Vida<->7" in ozkodacklist3, an OZKOD3 value of "7" is
                    ' written as "07- Vida". Codes that cannot be found, or lists not yet filled
                    ' by ozelkodyukle, give "". These columns skip the tirnak replacement.
                    If columns(x) = "OZKOD1" Then
                        jsonResult.AppendFormat("{0}""{1}"":""{2}""", innerSeparator, columns(x), jsonmetin(ozkodackbul("1", values(x).ToString())))
                    ElseIf columns(x) = "OZKOD2" Then
                        jsonResult.AppendFormat("{0}""{1}"":""{2}""", innerSeparator, columns(x), jsonmetin(ozkodackbul("2", values(x).ToString())))
                    ElseIf columns(x) = "OZKOD3" Then
                        jsonResult.AppendFormat("{0}""{1}"":""{2}""", innerSeparator, columns(x), jsonmetin(ozkodackbul("3", values(x).ToString())))
                    ElseIf columns(x) = "OZKOD4" Then
                        jsonResult.AppendFormat("{0}""{1}"":""{2}""", innerSeparator, columns(x), jsonmetin(ozkodackbul("4", values(x).ToString())))
                    ElseIf columns(x) = "OZKOD5" Then
                        jsonResult.AppendFormat("{0}""{1}"":""{2}""", innerSeparator, columns(x), jsonmetin(ozkodackbul("5", values(x).ToString())))
                    Else
                        jsonResult.AppendFormat("{0}""{1}"":""{2}""", innerSeparator, columns(x), jsonmetin(Replace(values(x).ToString(), My.Resources.tirnak, "'")))
                    End If
                    innerSeparator = ","
                Next
                jsonResult.Append("}")
                separator = ",{"
            Loop
            Return jsonResult.ToString()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the column definitions as object literals whose data keys match the aliases and
    ''' column names from AlGetData's query. It also records in colonindexstr the position of each
    ''' visible column.
    ''' </summary>
    Public Function colonayarla() As String
        Dim colonindisleri As Integer = 0
        Dim visiblestr As String = ""
        ' The counter starts at 1 before any data column, so the first visible column gets
        ' position 2.
        colonindisleri = colonindisleri + 1
        colonindexstr(1) = colonindisleri

        ' Example: for "101...", Ürün Kodu sets colonindexstr(3) to 2, Cinsi is skipped, and Sip.
        ' Miktarı sets colonindexstr(5) to 3. Entries for hidden columns are not reset and keep
        ' whatever an earlier call stored.
        If Mid(colonvisiblestr, 1, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Ürün Kodu', data: 'KOD' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(3) = colonindisleri
        End If
        If Mid(colonvisiblestr, 2, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Cinsi', data: 'CINSI' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(4) = colonindisleri
        End If
        If Mid(colonvisiblestr, 3, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Sip. Miktarı', data: 'SIPMIKTAR' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(5) = colonindisleri
        End If
        If Mid(colonvisiblestr, 4, 1) = "1" Then
            visiblestr = visiblestr & "{ title: '" & magzaon(1) & "', data: 'MIKTAR1' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(6) = colonindisleri
        End If
        If Mid(colonvisiblestr, 5, 1) = "1" Then
            visiblestr = visiblestr & "{ title: '" & magzaon(2) & "', data: 'MIKTAR2' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(7) = colonindisleri
        End If
        If Mid(colonvisiblestr, 6, 1) = "1" Then
            visiblestr = visiblestr & "{ title: '" & magzaon(3) & "', data: 'MIKTAR3' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(8) = colonindisleri
        End If
        If Mid(colonvisiblestr, 7, 1) = "1" Then
            visiblestr = visiblestr & "{ title: '" & magzaon(4) & "', data: 'MIKTAR4' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(9) = colonindisleri
        End If
        If Mid(colonvisiblestr, 8, 1) = "1" Then
            visiblestr = visiblestr & "{ title: '" & magzaon(5) & "', data: 'MIKTAR5' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(10) = colonindisleri
        End If
        If Mid(colonvisiblestr, 9, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Birim', data: 'BIRIM' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(11) = colonindisleri
        End If
        If Mid(colonvisiblestr, 10, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Alım Miktarı', data: 'ALMIKTAR' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(12) = colonindisleri
        End If
        If Mid(colonvisiblestr, 11, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Alış Fiyatı', data: 'ALISFIYATI' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(13) = colonindisleri
        End If
        If Mid(colonvisiblestr, 12, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Satış Fiyatı', data: 'SATISFIYATI' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(14) = colonindisleri
        End If
        If Mid(colonvisiblestr, 13, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Açıklama', data: 'ACK' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(15) = colonindisleri
        End If
        If Mid(colonvisiblestr, 14, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Özel Kod1', data: 'OZKOD1' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(16) = colonindisleri
        End If
        If Mid(colonvisiblestr, 15, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Özel Kod2', data: 'OZKOD2' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(17) = colonindisleri
        End If
        If Mid(colonvisiblestr, 16, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Özel Kod3', data: 'OZKOD3' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(18) = colonindisleri
        End If
        If Mid(colonvisiblestr, 17, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Özel Kod4', data: 'OZKOD4' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(19) = colonindisleri
        End If
        If Mid(colonvisiblestr, 18, 1) = "1" Then
            visiblestr = visiblestr & "{ title: 'Özel Kod5', data: 'OZKOD5' },"
            colonindisleri = colonindisleri + 1
            colonindexstr(20) = colonindisleri
        End If
        If Mid(colonvisiblestr, 19, 1) = "1" Then
            ' Every entry except this last one ends with a comma, so when Sipariş Tarihi is hidden
            ' the returned text ends with a comma.
            visiblestr = visiblestr & "{ title: 'Sipariş Tarihi', data: 'SIPTAR' }"
            colonindisleri = colonindisleri + 1
            colonindexstr(21) = colonindisleri
        End If
        Return visiblestr
    End Function

    ''' <summary>
    ''' Returns the SIPARIS rows with DRM 0 or 1 as a JSON fragment, filtered by the Session keys
    ''' that aramatamamclick sets and sorted by the ORDER BY text that SiralamaSql saved. On failure
    ''' it returns "&lt;err&gt;" followed by the message.
    ''' </summary>
    <WebMethod()>
    Public Shared Function AlGetData() As String
        Dim sqlconn As New SqlConnection
        Dim sqldr As SqlDataReader                  'sqlreader tanımlıyouz
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        Dim jsonstr As String = ""
        Try
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            Dim orderfiltreleme As String = ""
            ' An unset Session value compares equal to "" in Visual Basic, so a key that was never
            ' set adds no condition.
            If HttpContext.Current.Session("ozkod1str") <> "" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.OZKOD1=@OZKOD1)"
                sqlcmd.Parameters.AddWithValue("@OZKOD1", UCase(CStr(HttpContext.Current.Session("ozkod1str"))))
            End If
            If HttpContext.Current.Session("ozkod2str") <> "" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.OZKOD2=@OZKOD2)"
                sqlcmd.Parameters.AddWithValue("@OZKOD2", UCase(CStr(HttpContext.Current.Session("ozkod2str"))))
            End If
            If HttpContext.Current.Session("ozkod3str") <> "" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.OZKOD3=@OZKOD3)"
                sqlcmd.Parameters.AddWithValue("@OZKOD3", UCase(CStr(HttpContext.Current.Session("ozkod3str"))))
            End If
            If HttpContext.Current.Session("ozkod4str") <> "" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.OZKOD4=@OZKOD4)"
                sqlcmd.Parameters.AddWithValue("@OZKOD4", UCase(CStr(HttpContext.Current.Session("ozkod4str"))))
            End If
            If HttpContext.Current.Session("ozkod5str") <> "" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.OZKOD5=@OZKOD5)"
                sqlcmd.Parameters.AddWithValue("@OZKOD5", UCase(CStr(HttpContext.Current.Session("ozkod5str"))))
            End If
            ' With alimcek on, only rows still at DRM 0 are shown.
            If HttpContext.Current.Session("alimcek") = "1" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.DRM='0')"
            End If
            ' The two type checkboxes add separate AND conditions. With both set, TIP='1' AND
            ' TIP='2' matches no row.
            If HttpContext.Current.Session("yeniuruncek") = "1" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.TIP='1')"
            End If
            If HttpContext.Current.Session("sipuruncekvalue") = "1" Then
                orderfiltreleme = orderfiltreleme & " AND (SIP.TIP='2')"
            End If
            ' Example: magazasecim "3" adds SIP.MIKTAR3 > 0. An empty value or an id outside 1 to
            ' 5 adds nothing.
            If HttpContext.Current.Session("magazasecim") <> "" Then
                If HttpContext.Current.Session("magazasecim") = "1" Then orderfiltreleme = orderfiltreleme & " AND (SIP.MIKTAR1 > 0)"
                If HttpContext.Current.Session("magazasecim") = "2" Then orderfiltreleme = orderfiltreleme & " AND (SIP.MIKTAR2 > 0)"
                If HttpContext.Current.Session("magazasecim") = "3" Then orderfiltreleme = orderfiltreleme & " AND (SIP.MIKTAR3 > 0)"
                If HttpContext.Current.Session("magazasecim") = "4" Then orderfiltreleme = orderfiltreleme & " AND (SIP.MIKTAR4 > 0)"
                If HttpContext.Current.Session("magazasecim") = "5" Then orderfiltreleme = orderfiltreleme & " AND (SIP.MIKTAR5 > 0)"
            End If
            Dim siralamaliste As String = ""
            ' Reads the stored ORDER BY text, such as " ORDER BY  SIP.KOD  ASC", which is appended
            ' to the query as is.
            siralamaliste = readINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ' A CONT stamp from StokKodAckAramaTamam or YeniUrunSaveData overrides all filters and
            ' the sort. The grid then shows only the rows stamped in that call, and the old ozkod
            ' parameters are dropped with Parameters.Clear.
            If HttpContext.Current.Session("urungirisurunkod") <> "" Then
                orderfiltreleme = " AND SIP.CONT=@CONT"
                sqlcmd.Parameters.Clear()
                sqlcmd.Parameters.AddWithValue("@CONT", UCase(CStr(HttpContext.Current.Session("urungirisurunkod"))))
                siralamaliste = ""
            End If
            ' Covers no saved sort, an empty saved text, and the CONT case above, so rows always
            ' come back in ID order at least.
            If siralamaliste = "" Then
                siralamaliste = " ORDER BY SIP.ID ASC"
            End If
            sqlcmd.Connection = sqlconn
            ' SIPTAR is the first ten characters of CONT, and SIPMIKTAR is the sum of the five
            ' store quantities. DRM 2 rows are always left out. UCase changes only names and
            ' keywords in the appended text; the parameter values are bound separately.
            sqlcmd.CommandText = "Select NO='',SUBSTRING(CONT,1,10) AS SIPTAR,(SIP.MIKTAR1 + SIP.MIKTAR2 + SIP.MIKTAR3 + SIP.MIKTAR4 + SIP.MIKTAR5) AS SIPMIKTAR,FORMAT(SATFIYAT, '###,##0.00##') AS SATISFIYATI,FORMAT(ALFIYAT, '###,##0.00##') AS ALISFIYATI,* From SIPARIS SIP WITH(NOLOCK) WHERE SIP.DRM IN(0,1) " & UCase(orderfiltreleme) & UCase(siralamaliste)
            sqldr = sqlcmd.ExecuteReader()
            jsonstr = ConvertDataReaderToJSON_RST(sqldr)
            sqldr.Close()
            sqlconn.Close()
        Catch
            sqlconn.Close()
            ' The "<err>" prefix lets the caller tell an error apart from JSON. This path returns
            ' before the CONT stamp is cleared, so the stamp stays active.
            Return "<err>" & Err.Description
        End Try
        ' The CONT view applies only once; the next call falls back to the Session filters.
        HttpContext.Current.Session("urungirisurunkod") = ""
        Return jsonstr
    End Function

    ''' <summary>
    ''' Turns up to four column codes and a direction code into an ORDER BY text, saves it with the
    ''' raw codes under the user's girisid in setting.ini, and returns "ok" or the error text.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SiralamaSql(order1 As String, order2 As String, order3 As String, order4 As String, orderascdesc As String) As String
        Dim ordertext As String = ""
        Dim siralamaliste As New List(Of String)
        Dim ordervalue(4) As String
        ordervalue(0) = orderascdesc
        ordervalue(1) = order1
        ordervalue(2) = order2
        ordervalue(3) = order3
        ordervalue(4) = order4
        Try
            ' Codes "1" to "8" each map to one column, and any other value adds nothing. The same
            ' column may be added more than once.
            If order1 = "1" Then siralamaliste.Add(" SIP.DRM ")
            If order1 = "2" Then siralamaliste.Add(" SIP.KOD ")
            If order1 = "3" Then siralamaliste.Add(" SIP.CINSI ")
            If order1 = "4" Then siralamaliste.Add(" SIP.OZKOD1 ")
            If order1 = "5" Then siralamaliste.Add(" SIP.OZKOD2 ")
            If order1 = "6" Then siralamaliste.Add(" SIP.OZKOD3 ")
            If order1 = "7" Then siralamaliste.Add(" SIP.OZKOD4 ")
            If order1 = "8" Then siralamaliste.Add(" SIP.OZKOD5 ")

            If order2 = "1" Then siralamaliste.Add(" SIP.DRM ")
            If order2 = "2" Then siralamaliste.Add(" SIP.KOD ")
            If order2 = "3" Then siralamaliste.Add(" SIP.CINSI ")
            If order2 = "4" Then siralamaliste.Add(" SIP.OZKOD1 ")
            If order2 = "5" Then siralamaliste.Add(" SIP.OZKOD2 ")
            If order2 = "6" Then siralamaliste.Add(" SIP.OZKOD3 ")
            If order2 = "7" Then siralamaliste.Add(" SIP.OZKOD4 ")
            If order2 = "8" Then siralamaliste.Add(" SIP.OZKOD5 ")

            If order3 = "1" Then siralamaliste.Add(" SIP.DRM ")
            If order3 = "2" Then siralamaliste.Add(" SIP.KOD ")
            If order3 = "3" Then siralamaliste.Add(" SIP.CINSI ")
            If order3 = "4" Then siralamaliste.Add(" SIP.OZKOD1 ")
            If order3 = "5" Then siralamaliste.Add(" SIP.OZKOD2 ")
            If order3 = "6" Then siralamaliste.Add(" SIP.OZKOD3 ")
            If order3 = "7" Then siralamaliste.Add(" SIP.OZKOD4 ")
            If order3 = "8" Then siralamaliste.Add(" SIP.OZKOD5 ")

            If order4 = "1" Then siralamaliste.Add(" SIP.DRM ")
            If order4 = "2" Then siralamaliste.Add(" SIP.KOD ")
            If order4 = "3" Then siralamaliste.Add(" SIP.CINSI ")
            If order4 = "4" Then siralamaliste.Add(" SIP.OZKOD1 ")
            If order4 = "5" Then siralamaliste.Add(" SIP.OZKOD2 ")
            If order4 = "6" Then siralamaliste.Add(" SIP.OZKOD3 ")
            If order4 = "7" Then siralamaliste.Add(" SIP.OZKOD4 ")
            If order4 = "8" Then siralamaliste.Add(" SIP.OZKOD5 ")
            ' Example: order1 "2", order2 "3" and direction "2" give " ORDER BY  SIP.KOD ,
            ' SIP.CINSI  DESC". In SQL the trailing ASC or DESC applies only to the last listed
            ' column, so the earlier columns sort ascending.
            If siralamaliste.Count > 0 Then
                If orderascdesc = "1" Then ordertext = " ORDER BY " & String.Join(",", siralamaliste) & " ASC"
                If orderascdesc = "2" Then ordertext = " ORDER BY " & String.Join(",", siralamaliste) & " DESC"
                ' An empty direction falls back to ascending and is saved as "1". Any other
                ' unknown direction leaves ordertext empty, and AlGetData then sorts by ID.
                If orderascdesc = "" Then
                    ordertext = " ORDER BY " & String.Join(",", siralamaliste) & " ASC"
                    ordervalue(0) = "1"
                End If
            End If
            ' When no column is chosen, an empty sort text is saved, which clears any earlier sort
            ' for this user.
            WriteINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder", ordertext, HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder0", ordervalue(0), HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder1", order1, HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder2", order2, HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder3", order3, HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlorder-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder4", order4, HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            Return "ok"
        Catch
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Turns a raw special-code value into its label by scanning the shared list for topic ozkodno.
    ''' It returns "" when the topic is not 1 to 5 or the code is not found.
    ''' </summary>
    Public Shared Function ozkodackbul(ozkodno As String, ozkodkod As String) As String
        ' Returning from inside SyncLock still releases the lock, so the early Return statements
        ' do not leave it held.
        SyncLock ozkodacklist1
        If ozkodno = "1" Then
            Try
                For i As Integer = 0 To ozkodacklist1.Count - 1
                    ' Part (1) after splitting on "<->" is the raw code and part (0) is the padded
                    ' label. An entry without the separator throws, and the Catch turns that into
                    ' "".
                    If Split(ozkodacklist1(i), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist1(i), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "2" Then
            Try
                For i As Integer = 0 To ozkodacklist2.Count - 1
                    If Split(ozkodacklist2(i), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist2(i), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "3" Then
            Try
                For i As Integer = 0 To ozkodacklist3.Count - 1
                    If Split(ozkodacklist3(i), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist3(i), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "4" Then
            Try
                For i As Integer = 0 To ozkodacklist4.Count - 1
                    If Split(ozkodacklist4(i), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist4(i), "<->")(0)
                    End If
                Next
            Catch
                Return ""
            End Try
        End If
        If ozkodno = "5" Then
            Try
                For i As Integer = 0 To ozkodacklist5.Count - 1
                    If Split(ozkodacklist5(i), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist5(i), "<->")(0)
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
    ''' Records the bought quantity in ALMIKTAR for one row and moves it to DRM 1. It returns "ok"
    ''' or the plain error text, without the "&lt;err&gt;" prefix.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SaveData(miktar As String, id As String) As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='1',ALMIKTAR=@ALMIKTAR WHERE ID=@ID"
            sqlcmd.Parameters.AddWithValue("@ALMIKTAR", If(miktar, ""))
            sqlcmd.Parameters.AddWithValue("@ID", If(id, ""))
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sets one row to DRM 1, the state that Alimyapilanbitti and Alimyapilantumusil act on.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TekAlimTamam(id As String) As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='1' WHERE ID=@ID"
            sqlcmd.Parameters.AddWithValue("@ID", If(id, ""))
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sets one row back to DRM 0, the only state shown when the alimcek filter is on.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TekAlimTamamdegil(id As String) As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='0' WHERE ID=@ID"
            sqlcmd.Parameters.AddWithValue("@ID", If(id, ""))
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sets one row to DRM 2, which removes it from AlGetData's results.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TekAlimbitti(id As String) As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='2' WHERE ID=@ID"
            sqlcmd.Parameters.AddWithValue("@ID", If(id, ""))
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sets every SIPARIS row to DRM 1 without a WHERE clause, including rows already at DRM 2, so
    ''' those rows appear in the grid again.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TumAlimTamam() As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='1'"
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sets every row to DRM 0, including rows at DRM 2, so all rows come back into the grid.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TumAlimTamamdegil() As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='0'"
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sets every row to DRM 2, which empties AlGetData's results.
    ''' </summary>
    <WebMethod()>
    Public Shared Function TumAlimBitti() As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='2'"
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Moves only rows at DRM 1 to DRM 2, so rows at DRM 0 stay in the grid.
    ''' </summary>
    <WebMethod()>
    Public Shared Function Alimyapilanbitti() As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET DRM='2' WHERE DRM='1'"
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Deletes every row at DRM 1.
    ''' </summary>
    <WebMethod()>
    Public Shared Function Alimyapilantumusil() As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "DELETE FROM SIPARIS WHERE DRM='1'"
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Saves the filter choices in Session for AlGetData and ozelkodyukle. The ozkod values are the
    ''' raw codes taken from the dropdown values.
    ''' </summary>
    <WebMethod()>
    Public Shared Function aramatamamclick(ozkod1 As String, ozkod2 As String, ozkod3 As String, ozkod4 As String, ozkod5 As String, alimcekvalue As String, yeniuruncekvalue As String, sipuruncekvalue As String, magazasecim As String) As String
        Try
            ' "00- Tümü" is the value of the first dropdown item added by ozelkodyukle, and it is
            ' stored as "" so that no condition is added.
            If ozkod1 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod1str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod1str") = ozkod1
                Catch
                    HttpContext.Current.Session("ozkod1str") = ""
                End Try

            End If
            If ozkod2 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod2str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod2str") = ozkod2
                Catch
                    HttpContext.Current.Session("ozkod2str") = ""
                End Try
            End If
            If ozkod3 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod3str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod3str") = ozkod3
                Catch
                    HttpContext.Current.Session("ozkod3str") = ""
                End Try
            End If
            If ozkod4 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod4str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod4str") = ozkod4
                Catch
                    HttpContext.Current.Session("ozkod4str") = ""
                End Try
            End If
            If ozkod5 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod5str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod5str") = ozkod5
                Catch
                    HttpContext.Current.Session("ozkod5str") = ""
                End Try
            End If
            ' Only the exact texts "True" or "true" switch a flag on; anything else, such as
            ' "TRUE" or "1", switches it off.
            If alimcekvalue = "True" Or alimcekvalue = "true" Then
                HttpContext.Current.Session("alimcek") = "1"
            Else
                HttpContext.Current.Session("alimcek") = ""
            End If
            If yeniuruncekvalue = "True" Or yeniuruncekvalue = "true" Then
                HttpContext.Current.Session("yeniuruncek") = "1"
            Else
                HttpContext.Current.Session("yeniuruncek") = ""
            End If
            If sipuruncekvalue = "True" Or sipuruncekvalue = "true" Then
                HttpContext.Current.Session("sipuruncekvalue") = "1"
            Else
                HttpContext.Current.Session("sipuruncekvalue") = ""
            End If
            If magazasecim = "" Then
                HttpContext.Current.Session("magazasecim") = ""
            Else
                HttpContext.Current.Session("magazasecim") = magazasecim
            End If
            HttpContext.Current.Session("aramatex") = ""
            Return "ok"
        Catch
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Resets every filter key to "", so AlGetData then applies no filter. The saved sort and any
    ''' pending CONT stamp are not touched.
    ''' </summary>
    <WebMethod()>
    Public Shared Function Filtretumunutemizle() As String
        Try
            HttpContext.Current.Session("ozkod1str") = ""
            HttpContext.Current.Session("ozkod2str") = ""
            HttpContext.Current.Session("ozkod3str") = ""
            HttpContext.Current.Session("ozkod4str") = ""
            HttpContext.Current.Session("ozkod5str") = ""
            HttpContext.Current.Session("aramatex") = ""
            HttpContext.Current.Session("alimcek") = ""
            HttpContext.Current.Session("yeniuruncek") = ""
            HttpContext.Current.Session("sipuruncekvalue") = ""
            HttpContext.Current.Session("magazasecim") = ""
            Return "ok"
        Catch
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Stores the text in Session key aramatex. There is no Try, so an error goes up to the caller
    ''' instead of being returned as text.
    ''' </summary>
    <WebMethod()>
    Public Shared Function textaramatamamclick(aramatexstr As String) As String
        HttpContext.Current.Session("aramatex") = aramatexstr
        Return "ok"
    End Function

    ''' <summary>
    ''' Clears aramatex, as aramatamamclick and Filtretumunutemizle also do.
    ''' </summary>
    <WebMethod()>
    Public Shared Function texaramatemizle() As String
        Try
            HttpContext.Current.Session("aramatex") = ""
            Return "ok"
        Catch
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Returns HTML for one stock code: a line of stock totals followed by up to 50 purchase
    ''' invoice lines, newest first, each showing account, name, date, price and quantity.
    ''' </summary>
    <WebMethod()>
    Public Shared Function satinalmayukle(stokkodu As String) As String
        Dim sqlconn As New SqlConnection
        Try
            Dim sqldr As SqlDataReader                  'sqlreader tanımlıyouz
            Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
            Dim donusstr As String = ""
            Dim dgirentoplam As Double = 0
            Dim dcikantoplam As Double = 0
            Dim dbakiyetoplam As Double = 0
            If sqlserveradial = "" Then readsetting()
            ' Invoice, account and stock data come from the sqletaveritabanial catalog.
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            ' The same @STKKOD parameter is used by both queries that run on this command.
            sqlcmd.Parameters.AddWithValue("@STKKOD", If(UCase(stokkodu), ""))

            ' FATHARTAR must convert with CDate; a NULL or unreadable date throws and sends the
            ' whole call to the Catch, which returns the error text.
            sqlcmd.CommandText = "Select TOP 50 FATHAR.FATHARCARKOD,FATHAR.FATHARTAR,FATHAR.FATHARFIYAT,FATHAR.FATHARMIKTAR, " & _
                "(Select CARUNVAN From CARKART CAR WHERE CAR.CARKOD = FATHAR.FATHARCARKOD) AS UNVAN " & _
                "From FATHAR FATHAR WITH(NOLOCK) WHERE FATHAR.FATHARTIPI='1' AND FATHAR.FATHARGCFLAG='1' AND FATHAR.FATHARKAYONC='1' AND FATHAR.FATHARKAYNAK='3' AND " & _
                "FATHAR.FATHARSTKKOD=@STKKOD ORDER BY FATHAR.FATHARTAR DESC"
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                donusstr = donusstr & "<strong style=""color: #999999"">" & sqldr("FATHARCARKOD").ToString & ": " & sqldr("UNVAN").ToString & "</strong><br>" & Format(CDate(sqldr("FATHARTAR").ToString), "dd.MM.yyyy") & " &nbsp;&nbsp; <strong style=""color: #FF3300"">Tutar: " & Format(CDbl(sqldr("FATHARFIYAT").ToString), "###,###0.00") & "</strong> <strong style=""color: #FF6600""> &nbsp; &nbsp; &nbsp;Miktar: " & Format(CDbl(sqldr("FATHARMIKTAR").ToString), "###,###0.00") & " </strong>  <hr style=""padding: 2px; margin: 2px; margin: 2px""/>"
            Loop
            sqldr.Close()
            ' An aggregate without GROUP BY always returns exactly one row, so the totals line is
            ' always added. With no matching rows the sums are NULL, ToString gives "", CDbl
            ' throws, and each total falls back to 0.
            sqlcmd.CommandText = "select sum(STKALACAK) AS TOTALS ,sum(STKBORC) AS TOTALS1 from STKMIZDEGER where STKKOD=@STKKOD AND STKRAKTIP='1'"
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                dgirentoplam = 0
                dcikantoplam = 0
                dbakiyetoplam = 0
                Try
                    ' "Giren" is the STKBORC sum (TOTALS1) and "Çıkan" is the STKALACAK sum
                    ' (TOTALS). For example, 120 and 45 give a Bakiye of 75.
                    dgirentoplam = CDbl(sqldr("TOTALS1").ToString)
                Catch
                    dgirentoplam = 0
                End Try
                Try
                    dcikantoplam = CDbl(sqldr("TOTALS").ToString)
                Catch
                    dcikantoplam = 0
                End Try
                Try
                    dbakiyetoplam = dgirentoplam - dcikantoplam
                Catch
                    dbakiyetoplam = 0
                End Try

                ' The totals are placed before the invoice lines already built, and the numbers
                ' use the current culture's separators.
                donusstr = "<b style=""color: #000066"">Giren: " & Format(dgirentoplam, "###,###0.00") & "</b> &nbsp;&nbsp;<b style=""color: #000066"">Çıkan: " & Format(dcikantoplam, "###,###0.00") & "</b> &nbsp;&nbsp;<b style=""color: #000066"">Bakiye: " & Format(dbakiyetoplam, "###,###0.00") & "</b> <br><hr style=""padding: 2px; margin: 2px; margin: 2px""/>" & donusstr
            Loop
            sqldr.Close()
            sqlconn.Close()
            Return donusstr
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Saves the checked state of each item as "1" or "0" in list order. With only Cinsi unchecked,
    ''' it saves "1011111111111111111".
    ''' </summary>
    Private Sub TableColonAyarTamamButon_Click(sender As Object, e As EventArgs) Handles TableColonAyarTamamButon.Click
        Dim visibleliste As String = ""
        For i As Integer = 0 To tablecolonlist.Items().Count - 1
            If Not tablecolonlist.Items(i).Selected Then
                visibleliste = visibleliste & "0"
            Else
                visibleliste = visibleliste & "1"
            End If
        Next
        ' Uses the same per-user entry that Page_Load reads into colonvisiblestr.
        WriteINI("colonvisible-" & Request.Cookies("evimcerez")("girisid"), "Satinalma", visibleliste, HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        ' The redirect starts a fresh, non-postback load, so Page_Load reads the new setting,
        ' rebuilds the list and regenerates colonayarla's output.
        Response.Redirect("Satinalma.aspx")
    End Sub

    ''' <summary>
    ''' Resolves scanned or typed text in one of three ways. An exact barcode gives "&lt;tek&gt;"
    ''' with the stock values. Otherwise a name or code search gives "&lt;cok&gt;" with a JSON
    ''' fragment. It returns "" when nothing is found and "&lt;err&gt;" followed by the message on
    ''' failure.
    ''' </summary>
    <WebMethod()>
    Public Shared Function BarkodKodAckAramaData(barkodkodack As String) As String
        Dim sqlconn As New SqlConnection
        Dim sqldr As SqlDataReader                  'sqlreader tanımlıyouz
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        Dim kodlistes(4) As String
        Dim kayitvar As Integer = 0
        Dim searchstr As String = ""
        Try
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn

            '------------------------barkodkontrol------------------------'
            Dim kod As String = ""
            'barkod dosyası kontrolü'

            sqlcmd.CommandText = "Select * From STKBARKOD WITH(NOLOCK) WHERE STKBARKOD=@BARKOD"
            ' If several barcode rows match, kod ends up with the stock code of the last one read.
            sqlcmd.Parameters.AddWithValue("@BARKOD", If(UCase(barkodkodack), ""))
            sqldr = sqlcmd.ExecuteReader()
            Do While sqldr.Read
                kod = sqldr("STKBARSTKKOD").ToString
                kayitvar = 1
            Loop
            sqldr.Close()
            ' Example: a matched card gives "<tek>var,KOD,CINSI,0,". If the barcode's stock code
            ' has no STKKART row, the array stays Nothing and the result is "<tek>,,,,".
            If kayitvar = 1 Then
                sqlcmd.CommandText = "Select STKKOD,STKCINSI From STKKART WITH(NOLOCK) WHERE STKKOD=@KOD"
                sqlcmd.Parameters.AddWithValue("@KOD", If(UCase(kod), ""))
                sqldr = sqlcmd.ExecuteReader()
                Do While sqldr.Read
                    kodlistes(0) = "var"
                    kodlistes(1) = sqldr("STKKOD").ToString
                    kodlistes(2) = sqldr("STKCINSI").ToString
                    kodlistes(3) = "0"
                    kodlistes(4) = ""
                Loop
                sqldr.Close()
                sqlconn.Close()
                Return "<tek>" & String.Join(",", kodlistes)
            End If
            '------------------------barkodkontrol------------------------'
            sqlconn.Close()

            ' The @BARKOD parameter stays on the command and is not used by the search query.
            If kayitvar = 0 Then
                Dim kodaciklisteal As String()
                Dim aramano As Integer = 0
                ' Each "*" piece must appear in STKCINSI. "vida*8" binds @ARA1 to "%VIDA%" and
                ' @ARA2 to "%8%". An empty piece, as in "a**b", becomes "%%" and matches any row.
                If InStr(barkodkodack, "*") > 0 Then
                    kodaciklisteal = barkodkodack.Split("*"c)
                    For Each deger In kodaciklisteal
                        aramano = aramano + 1
                        searchstr = searchstr & " AND (STK.STKCINSI LIKE @ARA" & aramano & ")"
                        sqlcmd.Parameters.AddWithValue("@ARA" & aramano, "%" & UCase(Trim(deger)) & "%")
                    Next
                Else
                    ' Without "*", one term is matched against both the name and the stock code.
                    searchstr = searchstr & " AND (STK.STKCINSI LIKE @ARA OR STK.STKKOD LIKE @ARA)"
                    sqlcmd.Parameters.AddWithValue("@ARA", "%" & UCase(barkodkodack) & "%")
                End If
                Dim donusstr1 As String = ""


                If sqlserveradial = "" Then readsetting()
                sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
                sqlconn.Open()
                sqlcmd.Connection = sqlconn
                Try
                    ' The price numbers satisfiyatno and alisfiyatno are placed directly into the
                    ' text. Each subquery must return at most one price row per stock code, or the
                    ' query fails.
                    sqlcmd.CommandText = "Select TOP 1500 STK.STKKOD,STK.STKCINSI," & _
                    "FORMAT((Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & satisfiyatno & "'), '###,##0.00##') AS SATFIYAT," & _
                    "FORMAT((Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & alisfiyatno & "'), '###,##0.00##') AS ALFIYAT " & _
                    "From STKKART STK WITH(NOLOCK) WHERE STK.STKKOD<>'' " & UCase(searchstr)
                    sqldr = sqlcmd.ExecuteReader()
                    donusstr1 = ConvertDataReaderToJSON(sqldr)
                Catch
                    sqlconn.Close()
                    Return "<err>" & Err.Description
                End Try
                sqlconn.Close()
                ' No matches give an empty fragment, and the method then returns "".
                If Not donusstr1 = "" Then
                    Return "<cok>" & donusstr1
                End If
            End If
        Catch
            sqlconn.Close()
            Return "<err>" & Err.Description
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Takes stock codes separated by commas and adds each one to SIPARIS for the store in the mgz
    ''' cookie, stamping CONT with one shared timestamp. It then sets urungirisurunkod so that
    ''' AlGetData shows exactly the stamped rows.
    ''' </summary>
    <WebMethod()>
    Public Shared Function StokKodAckAramaTamam(stkodlari As String) As String
        ' Clearing first means an early failure leaves no stale CONT filter behind.
        HttpContext.Current.Session("urungirisurunkod") = ""
        Dim kodaciklisteal As String() = stkodlari.Split(","c)
        Dim stokkodlist = kodaciklisteal.ToList()
        Dim kayidivar As Integer = 0
        Dim sqlconn As New SqlConnection
        Dim sqldr As SqlDataReader                  'sqlreader tanımlıyouz
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        Dim rstconn As New SqlConnection
        Dim rstcmd As New SqlCommand
        ' Now() converted to a string in the current culture; the same value is written to CONT
        ' and later matched exactly by AlGetData.
        Dim islemzamani As String = Now()
        Dim kodcarray(10) As String
        Dim m1miktar As Double = 0
        Dim m2miktar As Double = 0
        Dim m3miktar As Double = 0
        Dim m4miktar As Double = 0
        Dim m5miktar As Double = 0

        If sqlserveradial = "" Then readsetting()
        sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn.Open()
        sqlcmd.Connection = sqlconn

        ' Stock cards are read from the eta catalog and SIPARIS rows are written through this
        ' second connection to the rst catalog, so both stay open for the whole loop.
        rstconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        rstconn.Open()
        rstcmd.Connection = rstconn

        ' The array is cleared for each code so values from the previous code cannot leak into an
        ' insert.
        For i As Integer = 0 To stokkodlist.Count - 1
            'listekod(tek ana kod)'
            Array.Clear(kodcarray, 0, kodcarray.Length)
            Try
                ' Parameters are cleared each time because the same names are added again; without
                ' this, the second code would fail with duplicate parameter names.
                sqlcmd.Parameters.Clear()
                sqlcmd.Parameters.AddWithValue("@KOD", UCase(stokkodlist(i)))
                sqlcmd.CommandText = "Select (Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & satisfiyatno & "') AS SATFIYAT," & _
                "(Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & alisfiyatno & "') AS ALFIYAT," & _
                "* From STKKART STK WITH(NOLOCK) WHERE STK.STKKOD=@KOD"
                sqldr = sqlcmd.ExecuteReader()
                Do While sqldr.Read
                    ' Slots 1 to 10 hold code, name, unit, OZKOD1 to OZKOD5 and the two prices;
                    ' slot 0 is not used.
                    kodcarray(1) = sqldr("STKKOD").ToString
                    kodcarray(2) = sqldr("STKCINSI").ToString
                    kodcarray(3) = sqldr("STKBIRIM").ToString
                    kodcarray(4) = sqldr("STKOZKOD1").ToString
                    kodcarray(5) = sqldr("STKOZKOD2").ToString
                    kodcarray(7) = sqldr("STKOZKOD4").ToString
                    kodcarray(6) = sqldr("STKOZKOD3").ToString
                    kodcarray(8) = sqldr("STKOZKOD5").ToString
                    kodcarray(9) = sqldr("SATFIYAT").ToString
                    kodcarray(10) = sqldr("ALFIYAT").ToString
                Loop
                sqldr.Close()
            Catch
                sqlconn.Close()
                rstconn.Close()
                ' This failure returns "" rather than "<err>", and codes handled earlier stay
                ' written.
                Return ""
            End Try

            Try
            m1miktar = 0
            m2miktar = 0
            m3miktar = 0
            m4miktar = 0
            m5miktar = 0

            kayidivar = 0
            ' @CONT is bound here so that either the UPDATE or the INSERT below can use it.
            rstcmd.Parameters.Clear()
            rstcmd.Parameters.AddWithValue("@KOD", UCase(stokkodlist(i)))
            rstcmd.Parameters.AddWithValue("@CONT", islemzamani)
            rstcmd.CommandText = "Select * From SIPARIS SIP WITH(NOLOCK) WHERE SIP.KOD=@KOD"
            sqldr = rstcmd.ExecuteReader()
            Do While sqldr.Read
                m1miktar = CDbl(sqldr("MIKTAR1"))
                m2miktar = CDbl(sqldr("MIKTAR2"))
                m3miktar = CDbl(sqldr("MIKTAR3"))
                m4miktar = CDbl(sqldr("MIKTAR4"))
                m5miktar = CDbl(sqldr("MIKTAR5"))
                kayidivar = 1
            Loop
            sqldr.Close()
            ' For an existing row, only the store in the cookie is changed, and only when its
            ' quantity is 0: it becomes 1 and CONT is stamped. With mgz "2" and MIKTAR2 at 3,
            ' nothing changes, so the row does not appear in the filtered view. The UPDATE changes
            ' every row with this KOD.
            If kayidivar = 1 Then
                'kayıt var. mağazanın miktarı 0 ise 1 yap'
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "1" And m1miktar = 0 Then
                    rstcmd.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR1='1' WHERE KOD=@KOD"
                    rstcmd.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "2" And m2miktar = 0 Then
                    rstcmd.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR2='1' WHERE KOD=@KOD"
                    rstcmd.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "3" And m3miktar = 0 Then
                    rstcmd.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR3='1' WHERE KOD=@KOD"
                    rstcmd.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "4" And m4miktar = 0 Then
                    rstcmd.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR4='1' WHERE KOD=@KOD"
                    rstcmd.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "5" And m5miktar = 0 Then
                    rstcmd.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR5='1' WHERE KOD=@KOD"
                    rstcmd.ExecuteNonQuery()
                End If
            End If
            ' Codes without a stock card leave slot 1 as Nothing, which equals "" in Visual Basic,
            ' so they are skipped.
            If kayidivar = 0 And kodcarray(1) <> "" Then
                'kayıt yok, insert yap'
                rstcmd.CommandText = "INSERT INTO SIPARIS " & _
                    "VALUES('2','1',@YKOD,@CINSI,@BIRIM,@M1,@M2,@M3,@M4,@M5,'0',''," & _
                    "@OZKOD1,@OZKOD2,@OZKOD3,@OZKOD4,@OZKOD5,@SATFIYAT,@ALFIYAT,@CONT)"
                ' The VALUES list is positional, so the order of the parameters must match the
                ' SIPARIS column order.
                rstcmd.Parameters.AddWithValue("@YKOD", If(kodcarray(1), ""))
                rstcmd.Parameters.AddWithValue("@CINSI", If(kodcarray(2), ""))
                rstcmd.Parameters.AddWithValue("@BIRIM", If(kodcarray(3), ""))
                rstcmd.Parameters.AddWithValue("@OZKOD1", If(kodcarray(4), ""))
                rstcmd.Parameters.AddWithValue("@OZKOD2", If(kodcarray(5), ""))
                rstcmd.Parameters.AddWithValue("@OZKOD3", If(kodcarray(6), ""))
                rstcmd.Parameters.AddWithValue("@OZKOD4", If(kodcarray(7), ""))
                rstcmd.Parameters.AddWithValue("@OZKOD5", If(kodcarray(8), ""))
                rstcmd.Parameters.AddWithValue("@SATFIYAT", rakamvn(kodcarray(9)) & "")
                rstcmd.Parameters.AddWithValue("@ALFIYAT", rakamvn(kodcarray(10)) & "")
                ' Example: with mgz "4", @M4 is "1" and @M1, @M2, @M3 and @M5 are "0".
                For m As Integer = 1 To 5
                    rstcmd.Parameters.AddWithValue("@M" & m, If(HttpContext.Current.Request.Cookies("evimcerez")("mgz") = CStr(m), "1", "0"))
                Next
                rstcmd.ExecuteNonQuery()
            End If
            Catch
                sqlconn.Close()
                rstconn.Close()
                ' A failure stops the loop, and codes handled earlier stay written.
                Return "<err>" & Err.Description
            End Try
        Next
        sqlconn.Close()
        rstconn.Close()
        ' This is reached only when every code succeeded, so the next AlGetData call shows just
        ' the rows stamped here.
        HttpContext.Current.Session("urungirisurunkod") = islemzamani
        Return "ok"
    End Function

    ''' <summary>
    ''' Deletes one row by ID and returns "tumu" on success, not "ok". The connection opens outside
    ''' the Try, so a failure to connect goes up to the caller.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SiparisiSil(id As String) As String
        Dim sqlconn As New SqlConnection
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        If sqlserveradial = "" Then readsetting()
        sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn.Open()
        sqlcmd.Connection = sqlconn
        Try

            sqlcmd.CommandText = "DELETE FROM SIPARIS WHERE ID=@ID"
            sqlcmd.Parameters.AddWithValue("@ID", If(id, ""))
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            ' The caller must check for "tumu" here, unlike the other write methods, which return
            ' "ok".
            Return "tumu"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Adds a row for an item typed in by hand, with unit ADET and zero store quantities, then
    ''' stamps its CONT and sets urungirisurunkod so that AlGetData shows that row next.
    ''' </summary>
    <WebMethod()>
    Public Shared Function YeniUrunSaveData(kod As String, cinsi As String, miktar As String, aciklama As String) As String
        Dim sqlconn As New SqlConnection
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        Try
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            ' This uses the same positional VALUES layout as the insert in StokKodAckAramaTamam,
            ' with CONT left empty at first.
            sqlcmd.CommandText = "INSERT INTO SIPARIS VALUES('2','1',@KOD,@CINSI,'ADET','0','0','0','0','0',@MIKTAR,@ACK,'','','','','','0','0','')"
            sqlcmd.Parameters.AddWithValue("@KOD", If(kod, ""))
            sqlcmd.Parameters.AddWithValue("@CINSI", If(cinsi, ""))
            sqlcmd.Parameters.AddWithValue("@MIKTAR", If(miktar, ""))
            sqlcmd.Parameters.AddWithValue("@ACK", sqltirnak(aciklama) & "")
            sqlcmd.ExecuteNonQuery()
            ' Relies on the new row having the highest ID among rows with this KOD; the @KOD
            ' parameter from the insert is used again.
            sqlcmd.CommandText = "UPDATE SIPARIS SET CONT=@CONT WHERE ID=(SELECT MAX(ID) FROM SIPARIS WHERE KOD=@KOD)"
            sqlcmd.Parameters.AddWithValue("@CONT", CStr(Now))
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            ' The CONT stamp is read back from the parameter so that the Session holds exactly the
            ' value written to the row.
            HttpContext.Current.Session("urungirisurunkod") = sqlcmd.Parameters("@CONT").Value
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sets OZKOD3 of one row to a raw code from ozelkodlist3; AlGetData shows that code as its
    ''' label through ozkodackbul("3").
    ''' </summary>
    <WebMethod()>
    Public Shared Function OzelkodDegistir(ozelkod3str As String, selectid As String) As String
        Dim sqlconn As New SqlConnection
        Dim sqlcmd As New SqlCommand                'sqlcommand tanımlıyoruz
        Try
            If sqlserveradial = "" Then readsetting()
            sqlconn.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn.Open()
            sqlcmd.Connection = sqlconn
            sqlcmd.CommandText = "UPDATE SIPARIS SET OZKOD3=@OZKOD3 WHERE ID=@ID"
            sqlcmd.Parameters.AddWithValue("@OZKOD3", If(ozelkod3str, ""))
            sqlcmd.Parameters.AddWithValue("@ID", If(selectid, ""))
            sqlcmd.ExecuteNonQuery()
            sqlconn.Close()
            Return "ok"
        Catch
            sqlconn.Close()
            Return Err.Description
        End Try
    End Function

End Class
