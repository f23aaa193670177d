Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Text

''' <summary>
''' ASP.NET page code-behind for the order list. Page_Load checks the login cookie and builds the
''' menu, store filter and column picker. Shared WebMethods, called from client script, read and
''' update SIPARIS rows, keep filter choices in Session and keep per-user sort and column settings
''' in setting.ini under sections named from the login id.
''' </summary>
Public Class siparis
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Menu HTML built by menuayarla from the user's YETKI flags; Page_Load clears it first so each
    ''' request builds it afresh.
    ''' </summary>
    Public menustr As String = ""
    Public girisbilgi As String = ""
    ''' <summary>
    ''' Shared across all requests. Slot 0 is never written; magazayukle copies the MGZ names of
    ''' rows with id 1 to 5 into slots 1 to 5, and those names become column titles in
    ''' TableColonListYukle and colonayarla.
    ''' </summary>
    Public Shared magzaon(5) As String
    ''' <summary>
    ''' One character per optional table column, in the order of TableColonListYukle's items and
    ''' colonayarla's checks. A '1' at position n shows column n; any other character hides it.
    ''' </summary>
    Public colonvisiblestr As String = "1111111111111111111111111111111111111111111111111111111111111"
    ''' <summary>
    ''' Entries look like "07- text&lt;-&gt;7": the padded display text, the separator "&lt;-&gt;",
    ''' then the raw code. ozelkodyukle fills the five lists and ozkodackbul searches them;
    ''' ozkodacklist1 also serves as the one lock object guarding all five.
    ''' </summary>
    Public Shared ozkodacklist1 As New List(Of String)
    Public Shared ozkodacklist2 As New List(Of String)
    Public Shared ozkodacklist3 As New List(Of String)
    Public Shared ozkodacklist4 As New List(Of String)
    Public Shared ozkodacklist5 As New List(Of String)
    ''' <summary>
    ''' Shared, so it holds the store id from the cookie of the most recent page load in the
    ''' process.
    ''' </summary>
    Public Shared girismagazaid As String = ""
    ''' <summary>
    ''' Maps each optional column to its DataTables index. Slot 1 holds the button column, and slots
    ''' 3 to 19 hold the optional columns in their visibility-string order; slot 2 and slot 0 are
    ''' never assigned by this page. Shared, so every render overwrites it.
    ''' </summary>
    Public Shared colonindexstr(19) As Integer
    ''' <summary>
    ''' HTML for the delete-order button; stays empty unless the fourth YETKI character is '1'.
    ''' </summary>
    Public siparisisilmebutonu As String = ""
    ''' <summary>
    ''' Saved sort choices read in Page_Load: slot 0 is the direction code and slots 1 to 4 are the
    ''' column codes that SiralamaSql writes as sqlorder0 to sqlorder4.
    ''' </summary>
    Public ordervalue(4) As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Connection settings are shared values; readsetting fills them the first time any code
        ' finds the server name still empty.
        If sqlserveradial = "" Then
            readsetting()
        End If


        menustr = ""
        girisbilgi = ""
        ' Reading a subkey of a missing cookie throws, so both an empty "giris" value and a
        ' missing cookie end in the redirect to the login page.
        Try
            If HttpContext.Current.Request.Cookies("evimcerez")("giris") = "" Then
                Response.Redirect("Giris.aspx")
                Exit Sub
            End If

        Catch ex As Exception
            Response.Redirect("Giris.aspx")
        End Try


        ' menuayarla runs before anything else reads the cookie's store id, because it logs the
        ' user out and redirects when the user lacks order rights or is not allowed in that store.
        Call menuayarla()

        ' Must run before TableColonListYukle, which reads the store names that this call puts
        ' into magzaon.
        Call magazayukle()

        ' Store id of the logged-in session, taken from the cookie's "mgz" subkey.
        girismagazaid = HttpContext.Current.Request.Cookies("evimcerez")("mgz")

        Try

            ' The section is built from the login id, so each user keeps an own visibility string;
            ' TableColonAyarTamamButon_Click writes the same entry. Any read failure is swallowed
            ' and the field keeps its initial all-ones value.
            colonvisiblestr = ReadINI("colonvisible-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "Siparis", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        Catch ex As Exception

        End Try
        ' An empty saved value falls back to all ones, so every column shows for a user who never
        ' saved a choice.
        If colonvisiblestr = "" Then
            colonvisiblestr = "111111111111111111111111111111111111111111111111111111"
        End If
        ' Both loaders append items to list controls, and ozelkodyukle does so without clearing
        ' them first; on postback the controls keep their items and selections from view state, so
        ' loading again would repeat the entries.
        If IsPostBack = False Then
            Call TableColonListYukle()
            Call ozelkodyukle()
        End If
        ' Two lines of header HTML: a user icon followed by the cookie's "user" value, then a home
        ' icon followed by the cookie's "mgzack" value.
        girisbilgi = "<i class=" & ControlChars.Quote & "fa fa-user fa-fw" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>" & HttpContext.Current.Request.Cookies("evimcerez")("user") & "<br />" &
            "<i class=" & ControlChars.Quote & "fa fa-home fa-fw" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>" & HttpContext.Current.Request.Cookies("evimcerez")("mgzack")
        ' Reads the five saved sort values under the user's sort section. A failure stops at the
        ' failing key and leaves the remaining slots unset.
        Try
            ordervalue(0) = ReadINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder0", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(1) = ReadINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder1", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(2) = ReadINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder2", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(3) = ReadINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder3", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ordervalue(4) = ReadINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder4", HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Checks the current user's rights and builds the menu. Each of the first four YETKI
    ''' characters unlocks one part, and the MGZ column must list the cookie's store; failing either
    ''' check wipes the cookie and sends the user to the login page.
    ''' </summary>
    Public Sub menuayarla()
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader

        If sqlserveradial = "" Then
            readsetting()
        End If
        ' Uses the catalog in sqlrstveritabanial; the special-code and stock lookups use
        ' sqletaveritabanial instead.
        connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        connc.Open()
        cmdc.Connection = connc
        ' Looks up one user row by the cookie's "girisid"; the parameter keeps the cookie text out
        ' of the SQL string.
        cmdc.CommandText = "Select * From KULLANICI WITH(NOLOCK) WHERE id=@id"
        cmdc.Parameters.AddWithValue("@id", HttpContext.Current.Request.Cookies("evimcerez")("girisid") & "")
        readerc = cmdc.ExecuteReader()
        ' Handles at most one row because of the Exit While at the end. If no user row exists, the
        ' menu stays empty and no redirect happens.
        While readerc.Read()
            ' A first YETKI character other than '1' means no access to this page. The cookie is
            ' overwritten with empty subkeys, and Response.Redirect with one argument ends the
            ' response, so the rest of the loop does not run.
            If Mid(readerc("YETKI").ToString(), 1, 1) <> "1" Then
                Dim evimcerez As New HttpCookie("evimcerez")
                evimcerez("giris") = ""
                evimcerez("girisid") = ""
                evimcerez("giriskul") = ""
                evimcerez("yetki") = ""
                evimcerez("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                readerc.Close()
                connc.Close()
                Response.Redirect("Giris.aspx")
            End If

            ' The home link is always added. Example: YETKI "1010" adds home, order and settings
            ' links but no purchase links and no delete button.
            menustr = menustr & " <li><a href=" & ControlChars.Quote & "Default.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "fa fa-home" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Ana Sayfa</a></li>"
            If Mid(readerc("YETKI").ToString(), 1, 1) = "1" Then
                menustr = menustr & " <li><a href=" & ControlChars.Quote & "Siparis.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-shopping-cart" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Sipariş</a></li>"
            End If
            If Mid(readerc("YETKI").ToString(), 2, 1) = "1" Then
                menustr = menustr & "<li><a href=" & ControlChars.Quote & "Satinalma.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-download" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Satınalma</a></li>"
                menustr = menustr & "<li><a href=" & ControlChars.Quote & "SatinalmaGenel.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-download" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Genel Satınalma</a></li>"
            End If
            If Mid(readerc("YETKI").ToString(), 3, 1) = "1" Then
                menustr = menustr & "<li><a href=" & ControlChars.Quote & "ayar.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-cog" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Ayarlar</a></li>"
            End If
            If Mid(readerc("YETKI").ToString(), 4, 1) = "1" Then
                siparisisilmebutonu = "<div id=" & ControlChars.Quote & "siparissilbuton" & ControlChars.Quote & " class=" & ControlChars.Quote & "btn btn-danger" & ControlChars.Quote & " onclick=" & ControlChars.Quote & "siparissilbuttontamam()" & ControlChars.Quote & " style=" & ControlChars.Quote & "width: 100%" & ControlChars.Quote & ">Siparişi Sil</div>"
            End If

            ' MGZ holds the allowed store ids each wrapped in dashes. With MGZ "-1-3-" and cookie
            ' store "3", InStr finds "-3-" and the user stays; with store "2" it returns 0 and the
            ' user is logged out. Wrapping in dashes stops "1" from matching inside "11".
            If InStr(readerc("MGZ").ToString(), "-" & HttpContext.Current.Request.Cookies("evimcerez")("mgz") & "-") <= 0 Then
                Dim evimcerez As New HttpCookie("evimcerez")
                evimcerez("giris") = ""
                evimcerez("girisid") = ""
                evimcerez("giriskul") = ""
                evimcerez("yetki") = ""
                evimcerez("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                readerc.Close()
                connc.Close()
                Response.Redirect("Giris.aspx")

                Exit Sub
            End If
            Exit While
        End While

        readerc.Close()
        connc.Close()
    End Sub
    ''' <summary>
    ''' Loads the five special-code groups, both into the five drop-down lists and into the shared
    ''' lookup lists that ozkodackbul reads when turning stored codes into display text.
    ''' </summary>
    Public Sub ozelkodyukle()

        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader

        If sqlserveradial = "" Then
            readsetting()
        End If
        ' Special codes live in the catalog named by sqletaveritabanial, not in the order catalog.
        connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        connc.Open()
        cmdc.Connection = connc

        ' The "all" entry is added with text only, so its value equals its text; aramatamamclick
        ' compares against this exact text to clear a filter.
        ozkodlist1.Items.Add("00- Tümü")
        ozkodlist2.Items.Add("00- Tümü")
        ozkodlist3.Items.Add("00- Tümü")
        ozkodlist4.Items.Add("00- Tümü")
        ozkodlist5.Items.Add("00- Tümü")
        ' The lookup lists are shared by every request, so they are cleared and refilled under the
        ' same lock that ozkodackbul takes; a lookup therefore waits instead of reading a list
        ' that is half refilled.
        SyncLock ozkodacklist1
        ozkodacklist1.Clear()
        ozkodacklist2.Clear()
        ozkodacklist3.Clear()
        ozkodacklist4.Clear()
        ozkodacklist5.Clear()
        Try
            ' Each of the five queries reads one OZKODKONU group, sorted by description, with
            ' OZKODMODUL '1'. Group n fills ozkodacklist n and ozkodlist n.
            cmdc.CommandText = "Select * From OZELKOD WITH(NOLOCK) WHERE OZKODMODUL ='1' AND OZKODKONU='1' ORDER BY OZKODACIKLAMA ASC"
            readerc = cmdc.ExecuteReader()
            While (readerc.Read())
                If readerc("OZKODKONU").ToString() = "1" Then
                    ' Example: code "7" with description "Red" becomes lookup entry "07- Red<->7"
                    ' and drop-down item text "07- Red" with value "7". PadLeft only pads codes
                    ' shorter than two characters.
                    ozkodacklist1.Add(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString() & "<->" & readerc("OZKODKODU").ToString())
                    ozkodlist1.Items.Add(New ListItem(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString(), readerc("OZKODKODU").ToString()))
                End If
            End While
            readerc.Close()


            cmdc.CommandText = "Select * From OZELKOD WITH(NOLOCK) WHERE OZKODMODUL ='1' AND OZKODKONU='2' ORDER BY OZKODACIKLAMA ASC"
            readerc = cmdc.ExecuteReader()
            While (readerc.Read())
                If readerc("OZKODKONU").ToString() = "2" Then
                    ozkodacklist2.Add(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString() & "<->" & readerc("OZKODKODU").ToString())
                    ozkodlist2.Items.Add(New ListItem(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString(), readerc("OZKODKODU").ToString()))
                End If
            End While
            readerc.Close()


            cmdc.CommandText = "Select * From OZELKOD WITH(NOLOCK) WHERE OZKODMODUL ='1' AND OZKODKONU='3' ORDER BY OZKODACIKLAMA ASC"
            readerc = cmdc.ExecuteReader()
            While (readerc.Read())
                If readerc("OZKODKONU").ToString() = "3" Then
                    ozkodacklist3.Add(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString() & "<->" & readerc("OZKODKODU").ToString())
                    ozkodlist3.Items.Add(New ListItem(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString(), readerc("OZKODKODU").ToString()))
                End If
            End While
            readerc.Close()


            cmdc.CommandText = "Select * From OZELKOD WITH(NOLOCK) WHERE OZKODMODUL ='1' AND OZKODKONU='4' ORDER BY OZKODACIKLAMA ASC"
            readerc = cmdc.ExecuteReader()
            While (readerc.Read())
                If readerc("OZKODKONU").ToString() = "4" Then
                    ozkodacklist4.Add(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString() & "<->" & readerc("OZKODKODU").ToString())
                    ozkodlist4.Items.Add(New ListItem(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString(), readerc("OZKODKODU").ToString()))
                End If
            End While
            readerc.Close()


            cmdc.CommandText = "Select * From OZELKOD WITH(NOLOCK) WHERE OZKODMODUL ='1' AND OZKODKONU='5' ORDER BY OZKODACIKLAMA ASC"
            readerc = cmdc.ExecuteReader()
            While (readerc.Read())
                If readerc("OZKODKONU").ToString() = "5" Then
                    ozkodacklist5.Add(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString() & "<->" & readerc("OZKODKODU").ToString())
                    ozkodlist5.Items.Add(New ListItem(readerc("OZKODKODU").ToString().PadLeft(2, "0") & "- " & readerc("OZKODACIKLAMA").ToString(), readerc("OZKODKODU").ToString()))
                End If
            End While
            readerc.Close()


            connc.Close()

        Catch ex As Exception
            connc.Close()
        End Try
        End SyncLock


    End Sub
    ''' <summary>
    ''' Fills the store filter from the MGZ table and stores the names of ids 1 to 5 in the shared
    ''' magzaon array.
    ''' </summary>
    Public Sub magazayukle()
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader

        ' The leading item has an empty value; AlGetData treats an empty store choice as no store
        ' filter.
        filtremagaza.Items.Clear()
        filtremagaza.Items.Add(New ListItem("Tümü", ""))
        If sqlserveradial = "" Then
            readsetting()
        End If
        connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        connc.Open()
        cmdc.Connection = connc
        ' Every row goes into the drop-down, but only ids "1" to "5" are copied into magzaon.
        ' Other ids appear in the list without a matching quantity column.
        cmdc.CommandText = "Select * From MGZ WITH(NOLOCK) ORDER BY id ASC"
        readerc = cmdc.ExecuteReader()
        While readerc.Read()
            filtremagaza.Items.Add(New ListItem(readerc("MGZ").ToString(), readerc("id").ToString()))
            If readerc("id").ToString() = "1" Then
                magzaon(1) = readerc("MGZ").ToString()
            End If
            If readerc("id").ToString() = "2" Then
                magzaon(2) = readerc("MGZ").ToString()
            End If
            If readerc("id").ToString() = "3" Then
                magzaon(3) = readerc("MGZ").ToString()
            End If
            If readerc("id").ToString() = "4" Then
                magzaon(4) = readerc("MGZ").ToString()
            End If
            If readerc("id").ToString() = "5" Then
                magzaon(5) = readerc("MGZ").ToString()
            End If

        End While
        readerc.Close()
        connc.Close()
        ' Restores the store choice that aramatamamclick saved in Session, so the filter shows the
        ' last selection after reload.
        filtremagaza.Text = HttpContext.Current.Session("magazasecim")
    End Sub
    ''' <summary>
    ''' Fills the column picker with 17 items in the same order as the positions of colonvisiblestr
    ''' and the checks in colonayarla; adding or moving an item means changing all three together.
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
        tablecolonlist.Items.Add("Satış Fiyatı")
        tablecolonlist.Items.Add("Açıklama")
        tablecolonlist.Items.Add("Özel Kod1")
        tablecolonlist.Items.Add("Özel Kod2")
        tablecolonlist.Items.Add("Özel Kod3")
        tablecolonlist.Items.Add("Özel Kod4")
        tablecolonlist.Items.Add("Özel Kod5")

        ' Mid is 1-based, so item tcc reads character tcc + 1. Example: "1011..." selects items 0,
        ' 2 and 3 and clears item 1.
        For tcc As Integer = 0 To tablecolonlist.Items.Count - 1
            If Mid(colonvisiblestr, tcc + 1, 1) = "1" Then
                tablecolonlist.Items(tcc).Selected = True
            Else
                tablecolonlist.Items(tcc).Selected = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Turns every remaining row into a JSON object with all values as quoted strings, objects
    ''' joined by commas with no surrounding brackets. Example: two rows give
    ''' {"KOD":"A","CINSI":"x"},{"KOD":"B","CINSI":"y"}; a reader with no rows gives "".
    ''' </summary>
    Private Shared Function ConvertDataReaderToJSON(ByVal rdr As SqlDataReader) As String
        Try
            Dim columnCount = rdr.FieldCount - 1
            ' Column names are read once before the row loop, because every row uses the same
            ' names.
            Dim column(columnCount) As String
            For i = 0 To columnCount
                column(i) = rdr.GetName(i) 'Get the ColumnName
            Next
            Dim ecekstr As String = "{"
            Dim json As StringBuilder = New StringBuilder
            While rdr.Read 'Start reading the Datareader
                Dim prefixstr = String.Empty
                Dim rowValue(columnCount) As Object
                rdr.GetValues(rowValue) 'Get the RowValue based on ColumnCount
                json.Append(ecekstr)
                For j = 0 To columnCount
                    ' Each value has My.Resources.tirnak replaced by a single quote, then passes
                    ' through jsonmetin before being placed between the quotes; prefixstr puts a
                    ' comma before every pair except the first.
                    json.AppendFormat("{0}""{1}"":""{2}""", prefixstr, column(j), jsonmetin(Replace(rowValue(j).ToString(), My.Resources.tirnak, "'")))
                    prefixstr = ","
                Next
                json.Append("}")
                ' After the first object, each next object starts with ",{" so that objects are
                ' separated without a trailing comma.
                ecekstr = ",{"
            End While
            Return json.ToString()

        Catch
            ' Rethrows unchanged; callers deal with the error.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same row-to-JSON conversion as ConvertDataReaderToJSON, except that columns OZKOD1 to OZKOD5
    ''' are replaced by their display text from the matching lookup list.
    ''' </summary>
    Private Shared Function ConvertDataReaderToJSON_RST(ByVal rdr As SqlDataReader) As String
        Try
            Dim columnCount = rdr.FieldCount - 1
            Dim column(columnCount) As String
            For i = 0 To columnCount
                column(i) = rdr.GetName(i) 'Get the ColumnName
            Next
            Dim ecekstr As String = "{"
            Dim json As StringBuilder = New StringBuilder
            While rdr.Read 'Start reading the Datareader
                Dim prefixstr = String.Empty
                Dim rowValue(columnCount) As Object
                rdr.GetValues(rowValue) 'Get the RowValue based on ColumnCount
                json.Append(ecekstr)
                For j = 0 To columnCount
                    If column(j) = "OZKOD1" Then
                        ' A stored code "7" in OZKOD1 becomes "07- Red" when lookup list 1 holds
                        ' "07- Red<->7"; a code with no entry becomes "". These values skip the
                        ' quote replacement used for the other columns.
                        json.AppendFormat("{0}""{1}"":""{2}""", prefixstr, column(j), jsonmetin(ozkodackbul("1", rowValue(j).ToString())))
                    ElseIf column(j) = "OZKOD2" Then
                        json.AppendFormat("{0}""{1}"":""{2}""", prefixstr, column(j), jsonmetin(ozkodackbul("2", rowValue(j).ToString())))
                    ElseIf column(j) = "OZKOD3" Then
                        json.AppendFormat("{0}""{1}"":""{2}""", prefixstr, column(j), jsonmetin(ozkodackbul("3", rowValue(j).ToString())))
                    ElseIf column(j) = "OZKOD4" Then
                        json.AppendFormat("{0}""{1}"":""{2}""", prefixstr, column(j), jsonmetin(ozkodackbul("4", rowValue(j).ToString())))
                    ElseIf column(j) = "OZKOD5" Then
                        json.AppendFormat("{0}""{1}"":""{2}""", prefixstr, column(j), jsonmetin(ozkodackbul("5", rowValue(j).ToString())))
                    Else
                        json.AppendFormat("{0}""{1}"":""{2}""", prefixstr, column(j), jsonmetin(Replace(rowValue(j).ToString(), My.Resources.tirnak, "'")))
                    End If
                    prefixstr = ","
                Next
                json.Append("}")
                ecekstr = ",{"
            End While
            Return json.ToString()

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the DataTables "columns" option text from colonvisiblestr and records each shown
    ''' column's index in colonindexstr, so that other code can find a column by its fixed slot
    ''' whatever is hidden.
    ''' </summary>
    Public Function colonayarla() As String
        Dim kolonindex As Integer = 0
        Dim ecekstr As String = ""
        ' Column 0 is always the empty NO field and column 1 is always the row button, so optional
        ' columns start at index 2.
        ecekstr = ecekstr & "{ title: '', data: 'NO' },"
        ecekstr = ecekstr & "{ title: '', data: null, defaultContent: '<button type=" & ControlChars.Quote & "button" & ControlChars.Quote & " id=" & ControlChars.Quote & "alimgirbuton" & ControlChars.Quote & " class=" & ControlChars.Quote & "btn btn-default btn-xs dt-edit" & ControlChars.Quote & " style=" & ControlChars.Quote & "width: 32px; height: 36px;" & ControlChars.Quote & "><span class=" & ControlChars.Quote & "glyphicon glyphicon-option-vertical" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #CC3300; font-size: 16px;" & ControlChars.Quote & " aria-hidden=" & ControlChars.Quote & "true" & ControlChars.Quote & "></span></button>'},"
        kolonindex = kolonindex + 1
        colonindexstr(1) = kolonindex

        ' Each shown column takes the next index. Example: with "101" followed by zeros, Ürün Kodu
        ' gets index 2 (slot 3), Cinsi is skipped and Sip. Miktarı gets index 3 (slot 5).
        If Mid(colonvisiblestr, 1, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Ürün Kodu', data: 'KOD' },"
            kolonindex = kolonindex + 1
            colonindexstr(3) = kolonindex
        End If

        If Mid(colonvisiblestr, 2, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Cinsi', data: 'CINSI' },"
            kolonindex = kolonindex + 1
            colonindexstr(4) = kolonindex
        End If
        If Mid(colonvisiblestr, 3, 1) = "1" Then
            ' SIPMIKTAR, like SATISFIYATI below, is an alias computed in AlGetData's SELECT; the
            ' other data names are SIPARIS column names, and all of them must match that query's
            ' output.
            ecekstr = ecekstr & "{ title: 'Sip. Miktarı', data: 'SIPMIKTAR' },"
            kolonindex = kolonindex + 1
            colonindexstr(5) = kolonindex
        End If
        If Mid(colonvisiblestr, 4, 1) = "1" Then
            ' Store names from magzaon go straight into the single-quoted title.
            ecekstr = ecekstr & "{ title: '" & magzaon(1) & "', data: 'MIKTAR1' },"
            kolonindex = kolonindex + 1
            colonindexstr(6) = kolonindex
        End If
        If Mid(colonvisiblestr, 5, 1) = "1" Then
            ecekstr = ecekstr & "{ title: '" & magzaon(2) & "', data: 'MIKTAR2' },"
            kolonindex = kolonindex + 1
            colonindexstr(7) = kolonindex
        End If
        If Mid(colonvisiblestr, 6, 1) = "1" Then
            ecekstr = ecekstr & "{ title: '" & magzaon(3) & "', data: 'MIKTAR3' },"
            kolonindex = kolonindex + 1
            colonindexstr(8) = kolonindex
        End If
        If Mid(colonvisiblestr, 7, 1) = "1" Then
            ecekstr = ecekstr & "{ title: '" & magzaon(4) & "', data: 'MIKTAR4' },"
            kolonindex = kolonindex + 1
            colonindexstr(9) = kolonindex
        End If
        If Mid(colonvisiblestr, 8, 1) = "1" Then
            ecekstr = ecekstr & "{ title: '" & magzaon(5) & "', data: 'MIKTAR5' },"
            kolonindex = kolonindex + 1
            colonindexstr(10) = kolonindex
        End If
        If Mid(colonvisiblestr, 9, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Birim', data: 'BIRIM' },"
            kolonindex = kolonindex + 1
            colonindexstr(11) = kolonindex
        End If
        If Mid(colonvisiblestr, 10, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Alım Miktarı', data: 'ALMIKTAR' },"
            kolonindex = kolonindex + 1
            colonindexstr(12) = kolonindex
        End If
        If Mid(colonvisiblestr, 11, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Satış Fiyatı', data: 'SATISFIYATI' },"
            kolonindex = kolonindex + 1
            colonindexstr(13) = kolonindex
        End If
        If Mid(colonvisiblestr, 12, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Açıklama', data: 'ACK' },"
            kolonindex = kolonindex + 1
            colonindexstr(14) = kolonindex
        End If
        If Mid(colonvisiblestr, 13, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Özel Kod1', data: 'OZKOD1' },"
            kolonindex = kolonindex + 1
            colonindexstr(15) = kolonindex
        End If
        If Mid(colonvisiblestr, 14, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Özel Kod2', data: 'OZKOD2' },"
            kolonindex = kolonindex + 1
            colonindexstr(16) = kolonindex
        End If
        If Mid(colonvisiblestr, 15, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Özel Kod3', data: 'OZKOD3' },"
            kolonindex = kolonindex + 1
            colonindexstr(17) = kolonindex
        End If
        If Mid(colonvisiblestr, 16, 1) = "1" Then
            ecekstr = ecekstr & "{ title: 'Özel Kod4', data: 'OZKOD4' },"
            kolonindex = kolonindex + 1
            colonindexstr(18) = kolonindex
        End If
        If Mid(colonvisiblestr, 17, 1) = "1" Then
            ' This entry alone has no trailing comma; when it is hidden the list ends with the
            ' comma left by the previous shown column.
            ecekstr = ecekstr & "{ title: 'Özel Kod5', data: 'OZKOD5' }"
            kolonindex = kolonindex + 1
            colonindexstr(19) = kolonindex
        End If

        ' The result has the form "columns: [ ... ]," so that it can sit among other options of a
        ' DataTables settings object.
        ecekstr = "columns: [" & ecekstr
        ecekstr = ecekstr + "],"
        colonayarla = ecekstr
    End Function
    ''' <summary>
    ''' Returns the order rows for the table as JSON objects, filtered by the Session values that
    ''' aramatamamclick sets and sorted by the user's saved ORDER BY text. Errors come back as
    ''' "&lt;err&gt;" followed by the message instead of being thrown.
    ''' </summary>
    <WebMethod()>
    Public Shared Function AlGetData() As String
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader

        Dim ecekstr As String = ""
        Try
            If sqlserveradial = "" Then
                readsetting()
            End If
            connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            connc.Open()
            Dim ekwherestr As String = ""
            ' Each non-empty special-code filter adds an AND condition with its own parameter,
            ' with the value uppercased; filters left empty add nothing.
            If HttpContext.Current.Session("ozkod1str") <> "" Then
                ekwherestr = ekwherestr & " AND SIP.OZKOD1=@OZKOD1"
                cmdc.Parameters.AddWithValue("@OZKOD1", UCase(CStr(HttpContext.Current.Session("ozkod1str"))))
            End If
            If HttpContext.Current.Session("ozkod2str") <> "" Then
                ekwherestr = ekwherestr & " AND SIP.OZKOD2=@OZKOD2"
                cmdc.Parameters.AddWithValue("@OZKOD2", UCase(CStr(HttpContext.Current.Session("ozkod2str"))))
            End If
            If HttpContext.Current.Session("ozkod3str") <> "" Then
                ekwherestr = ekwherestr & " AND SIP.OZKOD3=@OZKOD3"
                cmdc.Parameters.AddWithValue("@OZKOD3", UCase(CStr(HttpContext.Current.Session("ozkod3str"))))
            End If
            If HttpContext.Current.Session("ozkod4str") <> "" Then
                ekwherestr = ekwherestr & " AND SIP.OZKOD4=@OZKOD4"
                cmdc.Parameters.AddWithValue("@OZKOD4", UCase(CStr(HttpContext.Current.Session("ozkod4str"))))
            End If
            If HttpContext.Current.Session("ozkod5str") <> "" Then
                ekwherestr = ekwherestr & " AND SIP.OZKOD5=@OZKOD5"
                cmdc.Parameters.AddWithValue("@OZKOD5", UCase(CStr(HttpContext.Current.Session("ozkod5str"))))
            End If

            ' With the flag set, only rows with DRM '0' are shown; otherwise rows with DRM 0 or 1
            ' are shown.
            If HttpContext.Current.Session("alimcek") = "1" Then
                ekwherestr = ekwherestr & " AND SIP.DRM='0'"
            Else
                ekwherestr = ekwherestr & " AND SIP.DRM IN(0,1)"
            End If
            ' A store choice of 1 to 5 keeps only rows with a positive quantity for that store.
            ' Example: "3" adds "AND (SIP.MIKTAR3 > 0)"; any other non-empty value adds nothing.
            If HttpContext.Current.Session("magazasecim") <> "" Then
                If HttpContext.Current.Session("magazasecim") = "1" Then
                    ekwherestr = ekwherestr & " AND (SIP.MIKTAR1 > 0)"
                End If
                If HttpContext.Current.Session("magazasecim") = "2" Then
                    ekwherestr = ekwherestr & " AND (SIP.MIKTAR2 > 0)"
                End If
                If HttpContext.Current.Session("magazasecim") = "3" Then
                    ekwherestr = ekwherestr & " AND (SIP.MIKTAR3 > 0)"
                End If
                If HttpContext.Current.Session("magazasecim") = "4" Then
                    ekwherestr = ekwherestr & " AND (SIP.MIKTAR4 > 0)"
                End If
                If HttpContext.Current.Session("magazasecim") = "5" Then
                    ekwherestr = ekwherestr & " AND (SIP.MIKTAR5 > 0)"
                End If
            End If
            Dim gelen_order As String = ""
            ' Reads the whole ORDER BY text that SiralamaSql saved for this user.
            gelen_order = ReadINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder", System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            ' After StokKodAckAramaTamam this holds its batch stamp. The assignment replaces every
            ' other filter (it does not append), so only rows stamped in that batch are returned,
            ' and the saved sort is dropped in favour of ID order.
            If HttpContext.Current.Session("urungirisurunkod") <> "" Then
                ekwherestr = " AND SIP.CONT=@CONT"
                cmdc.Parameters.AddWithValue("@CONT", UCase(CStr(HttpContext.Current.Session("urungirisurunkod"))))
                gelen_order = ""
            End If
            ' Used when no sort was saved, when the saved sort was empty, and for the batch view.
            If gelen_order = "" Then
                gelen_order = " ORDER BY SIP.ID ASC"
            End If

            cmdc.Connection = connc
            ' NO is an empty placeholder for the first table column, SIPMIKTAR is the sum of the
            ' five store quantities and SATISFIYATI is SATFIYAT formatted with at least two
            ' decimals; the * then adds every SIPARIS column. The filter and order text are
            ' uppercased before being added.
            cmdc.CommandText = "Select NO='',(SIP.MIKTAR1 + SIP.MIKTAR2 + SIP.MIKTAR3 + SIP.MIKTAR4 + SIP.MIKTAR5) AS SIPMIKTAR,FORMAT(SATFIYAT, '###,##0.00##') AS SATISFIYATI,* From SIPARIS SIP WITH(NOLOCK) WHERE SIP.ID>0 " & UCase(ekwherestr) & UCase(gelen_order)
            readerc = cmdc.ExecuteReader()
            ecekstr = ConvertDataReaderToJSON_RST(readerc)
            readerc.Close()
            connc.Close()
            ' The batch stamp is cleared after one successful read, so the next call goes back to
            ' the normal filters.
            HttpContext.Current.Session("urungirisurunkod") = ""
        Catch ex As Exception
            connc.Close()
            Return "<err>" & Err.Description
        End Try

        Return ecekstr
    End Function
    <WebMethod()>
    Public Shared Function SiralamaSql(order1 As String, order2 As String, order3 As String, order4 As String, orderascdesc As String) As String
        Dim ordersql As String = ""
        Dim ordercolonlist As New List(Of String)
        ' This local array shadows the instance field of the same name; it only holds the values
        ' that are written back.
        Dim ordervalue(4) As String
        ordervalue(0) = orderascdesc
        ordervalue(1) = order1
        ordervalue(2) = order2
        ordervalue(3) = order3
        ordervalue(4) = order4

        Try
            ' Codes 1 to 8 map to DRM, KOD, CINSI and OZKOD1 to OZKOD5; any other value, including
            ' "", adds no column. Columns are added in order1 to order4 order, and repeats are
            ' kept.
            If order1 = "1" Then
                ordercolonlist.Add(" SIP.DRM ")
            End If
            If order1 = "2" Then
                ordercolonlist.Add(" SIP.KOD ")
            End If
            If order1 = "3" Then
                ordercolonlist.Add(" SIP.CINSI ")
            End If
            If order1 = "4" Then
                ordercolonlist.Add(" SIP.OZKOD1 ")
            End If
            If order1 = "5" Then
                ordercolonlist.Add(" SIP.OZKOD2 ")
            End If
            If order1 = "6" Then
                ordercolonlist.Add(" SIP.OZKOD3 ")
            End If
            If order1 = "7" Then
                ordercolonlist.Add(" SIP.OZKOD4 ")
            End If
            If order1 = "8" Then
                ordercolonlist.Add(" SIP.OZKOD5 ")
            End If

            If order2 = "1" Then
                ordercolonlist.Add(" SIP.DRM ")
            End If
            If order2 = "2" Then
                ordercolonlist.Add(" SIP.KOD ")
            End If
            If order2 = "3" Then
                ordercolonlist.Add(" SIP.CINSI ")
            End If
            If order2 = "4" Then
                ordercolonlist.Add(" SIP.OZKOD1 ")
            End If
            If order2 = "5" Then
                ordercolonlist.Add(" SIP.OZKOD2 ")
            End If
            If order2 = "6" Then
                ordercolonlist.Add(" SIP.OZKOD3 ")
            End If
            If order2 = "7" Then
                ordercolonlist.Add(" SIP.OZKOD4 ")
            End If
            If order2 = "8" Then
                ordercolonlist.Add(" SIP.OZKOD5 ")
            End If

            If order3 = "1" Then
                ordercolonlist.Add(" SIP.DRM ")
            End If
            If order3 = "2" Then
                ordercolonlist.Add(" SIP.KOD ")
            End If
            If order3 = "3" Then
                ordercolonlist.Add(" SIP.CINSI ")
            End If
            If order3 = "4" Then
                ordercolonlist.Add(" SIP.OZKOD1 ")
            End If
            If order3 = "5" Then
                ordercolonlist.Add(" SIP.OZKOD2 ")
            End If
            If order3 = "6" Then
                ordercolonlist.Add(" SIP.OZKOD3 ")
            End If
            If order3 = "7" Then
                ordercolonlist.Add(" SIP.OZKOD4 ")
            End If
            If order3 = "8" Then
                ordercolonlist.Add(" SIP.OZKOD5 ")
            End If

            If order4 = "1" Then
                ordercolonlist.Add(" SIP.DRM ")
            End If
            If order4 = "2" Then
                ordercolonlist.Add(" SIP.KOD ")
            End If
            If order4 = "3" Then
                ordercolonlist.Add(" SIP.CINSI ")
            End If
            If order4 = "4" Then
                ordercolonlist.Add(" SIP.OZKOD1 ")
            End If
            If order4 = "5" Then
                ordercolonlist.Add(" SIP.OZKOD2 ")
            End If
            If order4 = "6" Then
                ordercolonlist.Add(" SIP.OZKOD3 ")
            End If
            If order4 = "7" Then
                ordercolonlist.Add(" SIP.OZKOD4 ")
            End If
            If order4 = "8" Then
                ordercolonlist.Add(" SIP.OZKOD5 ")
            End If

            ' The direction word is added once, after the joined list. Example: order1 "3", order2
            ' "1", direction "2" gives " ORDER BY  SIP.CINSI , SIP.DRM  DESC". A direction code
            ' other than "1", "2" or "" leaves ordersql empty.
            If ordercolonlist.Count > 0 Then
                If orderascdesc = "1" Then
                    ordersql = " ORDER BY " & String.Join(",", ordercolonlist) & " ASC"
                End If
                If orderascdesc = "2" Then
                    ordersql = " ORDER BY " & String.Join(",", ordercolonlist) & " DESC"
                End If
                ' A missing direction counts as ascending and is saved as "1", so the sort
                ' controls show ascending on the next load.
                If orderascdesc = "" Then
                    ordersql = " ORDER BY " & String.Join(",", ordercolonlist) & " ASC"
                    ordervalue(0) = "1"
                End If

            End If
            ' An empty ordersql is saved too; AlGetData then falls back to ID ascending.
            WriteINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder", ordersql, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")

            ' The raw choices are saved separately so that Page_Load can read them back into
            ' ordervalue.
            WriteINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder0", ordervalue(0), System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder1", order1, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder2", order2, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder3", order3, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            WriteINI("sqlordersiparis-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "sqlorder4", order4, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
            SiralamaSql = "ok"
        Catch ex As Exception
            Return Err.Description
        End Try
    End Function
    ''' <summary>
    ''' Returns the display text for a stored special code in group 1 to 5 by scanning that group's
    ''' lookup list. Example: group "1" and code "7" return "07- Red" when the list holds "07-
    ''' Red&lt;-&gt;7". No match, an unknown group or a malformed entry returns "".
    ''' </summary>
    Public Shared Function ozkodackbul(ozkodno As String, ozkodkod As String) As String
        ' Same lock as ozelkodyukle, so a lookup never runs while the lists are being refilled;
        ' returning from inside the block still releases the lock.
        SyncLock ozkodacklist1
        If ozkodno = "1" Then
            Try
                For f As Integer = 0 To ozkodacklist1.Count - 1
                    ' Matches the raw code after "<->" exactly, so "07" does not match an entry
                    ' stored as "7".
                    If Split(ozkodacklist1.Item(f), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist1.Item(f), "<->")(0)
                    End If
                Next
            Catch ex As Exception
                Return ""
            End Try
        End If
        If ozkodno = "2" Then
            Try
                For f As Integer = 0 To ozkodacklist2.Count - 1
                    If Split(ozkodacklist2.Item(f), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist2.Item(f), "<->")(0)
                    End If
                Next
            Catch ex As Exception
                Return ""
            End Try
        End If
        If ozkodno = "3" Then
            Try
                For f As Integer = 0 To ozkodacklist3.Count - 1
                    If Split(ozkodacklist3.Item(f), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist3.Item(f), "<->")(0)
                    End If
                Next
            Catch ex As Exception
                Return ""
            End Try
        End If
        If ozkodno = "4" Then
            Try
                For f As Integer = 0 To ozkodacklist4.Count - 1
                    If Split(ozkodacklist4.Item(f), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist4.Item(f), "<->")(0)
                    End If
                Next
            Catch ex As Exception
                Return ""
            End Try
        End If
        If ozkodno = "5" Then
            Try
                For f As Integer = 0 To ozkodacklist5.Count - 1
                    If Split(ozkodacklist5.Item(f), "<->")(1) = ozkodkod Then
                        Return Split(ozkodacklist5.Item(f), "<->")(0)
                    End If
                Next
            Catch ex As Exception
                Return ""
            End Try
        End If
        End SyncLock

        Return ""

    End Function
    <WebMethod()> _
    Public Shared Function SaveData(miktar As String, aciklama As String, id As String) As String
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand

        Try
            If (sqlserveradial = "") Then
                Call readsetting()
            End If

            connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""

            connc.Open()
            cmdc.Connection = connc

            ' A store id outside 1 to 5 leaves CommandText empty, so ExecuteNonQuery throws and
            ' the error message is returned.
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "1" Then
                cmdc.CommandText = "UPDATE SIPARIS SET DRM='1',MIKTAR1=@MIKTAR,ACK=@ACK WHERE ID=@ID"
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "2" Then
                cmdc.CommandText = "UPDATE SIPARIS SET DRM='1',MIKTAR2=@MIKTAR,ACK=@ACK WHERE ID=@ID"
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "3" Then
                cmdc.CommandText = "UPDATE SIPARIS SET DRM='1',MIKTAR3=@MIKTAR,ACK=@ACK WHERE ID=@ID"
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "4" Then
                cmdc.CommandText = "UPDATE SIPARIS SET DRM='1',MIKTAR4=@MIKTAR,ACK=@ACK WHERE ID=@ID"
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "5" Then
                cmdc.CommandText = "UPDATE SIPARIS SET DRM='1',MIKTAR5=@MIKTAR,ACK=@ACK WHERE ID=@ID"
            End If
            cmdc.Parameters.AddWithValue("@MIKTAR", miktar & "")
            ' The note passes through sqltirnak before it is bound as a parameter.
            cmdc.Parameters.AddWithValue("@ACK", sqltirnak(aciklama) & "")
            cmdc.Parameters.AddWithValue("@ID", id & "")
            cmdc.ExecuteNonQuery()

            connc.Close()
            SaveData = "ok"
        Catch ex As Exception
            connc.Close()
            Return Err.Description
        End Try
    End Function
    <WebMethod()>
    Public Shared Function aramatamamclick(ozkod1 As String, ozkod2 As String, ozkod3 As String, ozkod4 As String, ozkod5 As String, alimcekvalue As String, magazasecim As String) As String
        Try
            If ozkod1 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod1str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod1str") = ozkod1
                Catch ex As Exception
                    HttpContext.Current.Session("ozkod1str") = ""
                End Try
            End If
            If ozkod2 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod2str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod2str") = ozkod2
                Catch ex As Exception
                    HttpContext.Current.Session("ozkod2str") = ""
                End Try
            End If
            If ozkod3 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod3str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod3str") = ozkod3
                Catch ex As Exception
                    HttpContext.Current.Session("ozkod3str") = ""
                End Try
            End If
            If ozkod4 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod4str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod4str") = ozkod4
                Catch ex As Exception
                    HttpContext.Current.Session("ozkod4str") = ""
                End Try
            End If
            If ozkod5 = "00- Tümü" Then
                HttpContext.Current.Session("ozkod5str") = ""
            Else
                Try
                    HttpContext.Current.Session("ozkod5str") = ozkod5
                Catch ex As Exception
                    HttpContext.Current.Session("ozkod5str") = ""
                End Try
            End If

            ' The check accepts only "True" or "true" as on; the stored flag "1" makes AlGetData
            ' show only DRM '0' rows.
            If alimcekvalue = "True" Or alimcekvalue = "true" Then
                HttpContext.Current.Session("alimcek") = "1"
            Else
                HttpContext.Current.Session("alimcek") = ""
            End If

            If magazasecim = "" Then
                HttpContext.Current.Session("magazasecim") = ""
            Else
                HttpContext.Current.Session("magazasecim") = magazasecim
            End If
            ' Every filter change also clears the text-search value.
            HttpContext.Current.Session("aramatex") = ""

            aramatamamclick = "ok"
        Catch ex As Exception
            Return Err.Description
        End Try

    End Function
    <WebMethod()>
    Public Shared Function tumunutemizle() As String
        Try
            HttpContext.Current.Session("ozkod1str") = ""
            HttpContext.Current.Session("ozkod2str") = ""
            HttpContext.Current.Session("ozkod3str") = ""
            HttpContext.Current.Session("ozkod4str") = ""
            HttpContext.Current.Session("ozkod5str") = ""
            HttpContext.Current.Session("aramatex") = ""
            HttpContext.Current.Session("alimcek") = ""
            HttpContext.Current.Session("magazasecim") = ""
            tumunutemizle = "ok"
        Catch ex As Exception
            Return Err.Description
        End Try

    End Function
    <WebMethod()>
    Public Shared Function textaramatamamclick(aramatexstr As String) As String
        HttpContext.Current.Session("aramatex") = aramatexstr

        textaramatamamclick = "ok"
    End Function
    <WebMethod()>
    Public Shared Function texaramatemizle() As String
        Try
            HttpContext.Current.Session("aramatex") = ""

            texaramatemizle = "ok"
        Catch ex As Exception
            Return Err.Description
        End Try

    End Function
    ''' <summary>
    ''' Saves the column picker as one character per item, '1' for checked and '0' otherwise.
    ''' Example: all 17 items checked except the second gives "10111111111111111". It then redirects
    ''' so that the page renders again with the new columns.
    ''' </summary>
    Private Sub TableColonAyarTamamButon_Click(sender As Object, e As EventArgs) Handles TableColonAyarTamamButon.Click
        Dim ecekstr As String = ""
        For i As Integer = 0 To tablecolonlist.Items.Count - 1
            If tablecolonlist.Items(i).Selected = True Then
                ecekstr = ecekstr & "1"
            Else
                ecekstr = ecekstr & "0"
            End If
        Next
        ' Written under the same entry that Page_Load reads, so the new choice applies on the next
        ' load.
        WriteINI("colonvisible-" & HttpContext.Current.Request.Cookies("evimcerez")("girisid"), "Siparis", ecekstr, System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini")
        Response.Redirect("Siparis.aspx")
    End Sub
    <WebMethod()>
    Public Shared Function BarkodKodAckAramaData(barkodkodack As String) As String
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader

        Dim cekstk(4) As String
        Dim kayitsayisi As Integer = 0
        Dim ecekstr As String = ""
        Try
            If sqlserveradial = "" Then
                readsetting()
            End If
            connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            connc.Open()
            cmdc.Connection = connc

            ' The input is uppercased before the exact match; if several rows match, the last row
            ' read wins.
            cmdc.CommandText = "Select * From STKBARKOD WITH(NOLOCK) WHERE STKBARKOD=@BARKOD"
            cmdc.Parameters.AddWithValue("@BARKOD", UCase(barkodkodack))
            Dim stokkodustr As String = ""
            readerc = cmdc.ExecuteReader()
            While (readerc.Read())
                stokkodustr = readerc("STKBARSTKKOD").ToString()
                kayitsayisi = 1
            End While
            readerc.Close()
            ' When a barcode matched but no STKKART row exists, the array slots stay Nothing and
            ' String.Join gives "<tek>,,,,".
            If kayitsayisi = 1 Then
                cmdc.CommandText = "Select STKKOD,STKCINSI From STKKART WITH(NOLOCK) WHERE STKKOD=@STKKOD"
                cmdc.Parameters.AddWithValue("@STKKOD", UCase(stokkodustr))
                readerc = cmdc.ExecuteReader()
                While (readerc.Read())
                    cekstk(0) = "var"
                    cekstk(1) = readerc("STKKOD").ToString()
                    cekstk(2) = readerc("STKCINSI").ToString()
                    cekstk(3) = "0"
                    cekstk(4) = ""
                End While
                readerc.Close()
                connc.Close()
                Return "<tek>" & String.Join(",", cekstk)
            Else
                connc.Close()
            End If
            ' The command keeps its earlier @BARKOD parameter; the new search parameters are added
            ' next to it.
            If kayitsayisi = 0 Then
                Dim stkckdizi() As String
                ' A "*" splits the input into words that must all appear in the stock name.
                ' Example: "red*cup" adds @ARA0 "%RED%" and @ARA1 "%CUP%" joined by AND. Without
                ' "*", the whole input is matched against either the name or the code.
                If InStr(barkodkodack, "*") > 0 Then
                    stkckdizi = barkodkodack.Split("*")
                    Dim stkckno As Integer = 0
                    For Each stkck In stkckdizi
                        ecekstr = ecekstr & " AND (STK.STKCINSI LIKE @ARA" & stkckno & ")"
                        cmdc.Parameters.AddWithValue("@ARA" & stkckno, "%" & UCase(Trim(stkck)) & "%")
                        stkckno = stkckno + 1
                    Next stkck
                Else
                    ecekstr = ecekstr & " AND (STK.STKCINSI LIKE @ARA OR STK.STKKOD LIKE @ARA)"
                    cmdc.Parameters.AddWithValue("@ARA", "%" & UCase(barkodkodack) & "%")
                End If

                Dim ecekstrr As String = ""

                ' The connection was closed above, so it is opened again before the search query.
                If sqlserveradial = "" Then
                    readsetting()
                End If
                connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
                connc.Open()
                cmdc.Connection = connc
                Try
                    ' The price subquery picks the price row whose number equals satisfiyatno; it
                    ' is formatted with at least two decimals, and is NULL when no such row
                    ' exists.
                    cmdc.CommandText = "Select TOP 500 STK.STKKOD,STK.STKCINSI,FORMAT((Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & satisfiyatno & "'), '###,##0.00##') AS SATFIYAT From STKKART STK WITH(NOLOCK) WHERE STK.STKKOD<>'' " & UCase(ecekstr)
                    readerc = cmdc.ExecuteReader()
                    ecekstrr = ConvertDataReaderToJSON(readerc)
                Catch ex As Exception
                    connc.Close()
                    Return "<err>" & Err.Description
                End Try
                connc.Close()
                ' An empty JSON string means no stock matched, and the function falls through to
                ' return "".
                If ecekstrr <> "" Then
                    Return "<cok>" & ecekstrr
                End If
            End If
        Catch ex As Exception
            connc.Close()
            Return "<err>" & Err.Description
        End Try
        Return ""
    End Function
    <WebMethod()>
    Public Shared Function StokKodAckAramaTamam(stkodlari As String) As String
        ' The old stamp is cleared first, so a failure part way does not leave AlGetData filtering
        ' on an earlier batch.
        HttpContext.Current.Session("urungirisurunkod") = ""
        Dim stokkodlar() As String = stkodlari.Split(",")
        Dim stokkodlist As List(Of String) = stokkodlar.ToList()
        Dim guncellemekayitsayac As Integer = 0
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader

        Dim connsiparisc As New SqlClient.SqlConnection
        Dim cmdsiparisc As New SqlClient.SqlCommand

        ' Now converted to text becomes the batch stamp written into CONT for every row this call
        ' touches.
        Dim datetimestring As String = Now
        Dim cekars(10) As String
        Dim siparismiktarintekmagaza1 As Double = 0
        Dim siparismiktarintekmagaza2 As Double = 0
        Dim siparismiktarintekmagaza3 As Double = 0
        Dim siparismiktarintekmagaza4 As Double = 0
        Dim siparismiktarintekmagaza5 As Double = 0
        If sqlserveradial = "" Then
            readsetting()
        End If
        ' Stock cards are read from the sqletaveritabanial catalog and order rows are written to
        ' the sqlrstveritabanial catalog, so two connections stay open for the whole loop.
        connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        connc.Open()
        cmdc.Connection = connc

        connsiparisc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        connsiparisc.Open()
        cmdsiparisc.Connection = connsiparisc
        For guncsayi As Integer = 0 To stokkodlist.Count - 1
            Try
                cmdc.Parameters.Clear()
                ' Parameters are cleared for every code, because each command is reused for each
                ' code in the loop.
                cmdc.Parameters.AddWithValue("@KOD", UCase(stokkodlist(guncsayi)))
                ' Sale and purchase prices come from subqueries on STKFIYAT using the price
                ' numbers satisfiyatno and alisfiyatno.
                cmdc.CommandText = "Select " &
                    "(Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & satisfiyatno & "') AS SATFIYAT," &
                    "(Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & alisfiyatno & "') AS ALFIYAT," &
                    "* From STKKART STK WITH(NOLOCK) WHERE STK.STKKOD=@KOD"
                readerc = cmdc.ExecuteReader()
                While readerc.Read()
                    ' Slot 0 of cekars is not used; slots 1 to 10 hold the values later bound to
                    ' the INSERT parameters.
                    cekars(1) = readerc("STKKOD").ToString()
                    cekars(2) = readerc("STKCINSI").ToString()
                    cekars(3) = readerc("STKBIRIM").ToString()
                    cekars(4) = readerc("STKOZKOD1").ToString()
                    cekars(5) = readerc("STKOZKOD2").ToString()
                    cekars(7) = readerc("STKOZKOD4").ToString()
                    cekars(6) = readerc("STKOZKOD3").ToString()
                    cekars(8) = readerc("STKOZKOD5").ToString()
                    cekars(9) = readerc("SATFIYAT").ToString()
                    cekars(10) = readerc("ALFIYAT").ToString()
                End While
                readerc.Close()

            Catch ex As Exception
                connc.Close()
                connsiparisc.Close()
                Return ""
            End Try
            Try
            guncellemekayitsayac = 0
            cmdsiparisc.Parameters.Clear()
            cmdsiparisc.Parameters.AddWithValue("@KOD", UCase(stokkodlist(guncsayi)))
            cmdsiparisc.Parameters.AddWithValue("@CONT", datetimestring)
            ' Finds an order row that already exists for this stock code; its five store
            ' quantities decide whether to update it or insert a new one.
            cmdsiparisc.CommandText = "Select * From SIPARIS SIP WITH(NOLOCK) WHERE SIP.KOD=@KOD"
            readerc = cmdsiparisc.ExecuteReader()
            While readerc.Read()
                siparismiktarintekmagaza1 = readerc("MIKTAR1")
                siparismiktarintekmagaza2 = readerc("MIKTAR2")
                siparismiktarintekmagaza3 = readerc("MIKTAR3")
                siparismiktarintekmagaza4 = readerc("MIKTAR4")
                siparismiktarintekmagaza5 = readerc("MIKTAR5")
                guncellemekayitsayac = 1
            End While
            readerc.Close()
            If guncellemekayitsayac = 1 Then
                ' An existing row is only changed when this store's quantity is 0: it becomes 1
                ' and the row gets the batch stamp. Example: with store 2 and MIKTAR2 already 3,
                ' nothing is written, so the row is not stamped and is left out of the batch view.
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "1" And siparismiktarintekmagaza1 = 0 Then
                    cmdsiparisc.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR1='1' WHERE KOD=@KOD"
                    cmdsiparisc.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "2" And siparismiktarintekmagaza2 = 0 Then
                    cmdsiparisc.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR2='1' WHERE KOD=@KOD"
                    cmdsiparisc.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "3" And siparismiktarintekmagaza3 = 0 Then
                    cmdsiparisc.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR3='1' WHERE KOD=@KOD"
                    cmdsiparisc.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "4" And siparismiktarintekmagaza4 = 0 Then
                    cmdsiparisc.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR4='1' WHERE KOD=@KOD"
                    cmdsiparisc.ExecuteNonQuery()
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "5" And siparismiktarintekmagaza5 = 0 Then
                    cmdsiparisc.CommandText = "UPDATE SIPARIS SET CONT=@CONT,MIKTAR5='1' WHERE KOD=@KOD"
                    cmdsiparisc.ExecuteNonQuery()
                End If
            End If
            If guncellemekayitsayac = 0 Then
                ' The values are bound before the INSERT text is chosen; @KOD and @CONT were
                ' already added above.
                cmdsiparisc.Parameters.AddWithValue("@STKKOD", cekars(1) & "")
                cmdsiparisc.Parameters.AddWithValue("@CINSI", cekars(2) & "")
                cmdsiparisc.Parameters.AddWithValue("@BIRIM", cekars(3) & "")
                cmdsiparisc.Parameters.AddWithValue("@OZKOD1", cekars(4) & "")
                cmdsiparisc.Parameters.AddWithValue("@OZKOD2", cekars(5) & "")
                cmdsiparisc.Parameters.AddWithValue("@OZKOD3", cekars(6) & "")
                cmdsiparisc.Parameters.AddWithValue("@OZKOD4", cekars(7) & "")
                cmdsiparisc.Parameters.AddWithValue("@OZKOD5", cekars(8) & "")
                ' Prices pass through rakamvn before binding.
                cmdsiparisc.Parameters.AddWithValue("@SATFIYAT", rakamvn(cekars(9)) & "")
                cmdsiparisc.Parameters.AddWithValue("@ALFIYAT", rakamvn(cekars(10)) & "")
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "1" Then
                    ' The VALUES list is positional and so follows the SIPARIS column order. Of
                    ' the five quantity slots, only the one for the cookie's store gets '1'.
                    cmdsiparisc.CommandText = "INSERT INTO SIPARIS VALUES('1','0',@STKKOD,@CINSI,@BIRIM,'1','0','0','0','0','0','',@OZKOD1,@OZKOD2,@OZKOD3,@OZKOD4,@OZKOD5,@SATFIYAT,@ALFIYAT,@CONT)"
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "2" Then
                    cmdsiparisc.CommandText = "INSERT INTO SIPARIS VALUES('1','0',@STKKOD,@CINSI,@BIRIM,'0','1','0','0','0','0','',@OZKOD1,@OZKOD2,@OZKOD3,@OZKOD4,@OZKOD5,@SATFIYAT,@ALFIYAT,@CONT)"
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "3" Then
                    cmdsiparisc.CommandText = "INSERT INTO SIPARIS VALUES('1','0',@STKKOD,@CINSI,@BIRIM,'0','0','1','0','0','0','',@OZKOD1,@OZKOD2,@OZKOD3,@OZKOD4,@OZKOD5,@SATFIYAT,@ALFIYAT,@CONT)"
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "4" Then
                    cmdsiparisc.CommandText = "INSERT INTO SIPARIS VALUES('1','0',@STKKOD,@CINSI,@BIRIM,'0','0','0','1','0','0','',@OZKOD1,@OZKOD2,@OZKOD3,@OZKOD4,@OZKOD5,@SATFIYAT,@ALFIYAT,@CONT)"
                End If
                If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "5" Then
                    cmdsiparisc.CommandText = "INSERT INTO SIPARIS VALUES('1','0',@STKKOD,@CINSI,@BIRIM,'0','0','0','0','1','0','',@OZKOD1,@OZKOD2,@OZKOD3,@OZKOD4,@OZKOD5,@SATFIYAT,@ALFIYAT,@CONT)"
                End If
                cmdsiparisc.ExecuteNonQuery()
            End If
            Catch ex As Exception
                connc.Close()
                connsiparisc.Close()
                Return "<err>" & Err.Description
            End Try

        Next
        connc.Close()
        connsiparisc.Close()

        ' Set only after every code succeeds; AlGetData uses it once and then clears it.
        HttpContext.Current.Session("urungirisurunkod") = datetimestring
        Return "ok"
    End Function
    <WebMethod()>
    Public Shared Function SiparisiSil(id As String) As String
        Dim connc As New SqlClient.SqlConnection
        Dim cmdc As New SqlClient.SqlCommand
        Dim readerc As SqlClient.SqlDataReader

        Dim miktarintekmagaza1 As Double = 0
        Dim miktarintekmagaza2 As Double = 0
        Dim miktarintekmagaza3 As Double = 0
        Dim miktarintekmagaza4 As Double = 0
        Dim miktarintekmagaza5 As Double = 0
        If sqlserveradial = "" Then
            readsetting()
        End If
        connc.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        ' The connection is opened outside the Try block, so an open failure throws to the caller
        ' instead of being returned as text.
        connc.Open()
        cmdc.Connection = connc
        Try
        cmdc.Parameters.AddWithValue("@ID", id & "")
        cmdc.CommandText = "Select * From SIPARIS SIP WHERE ID=@ID"
        readerc = cmdc.ExecuteReader()
        While (readerc.Read())
            miktarintekmagaza1 = readerc("MIKTAR1")
            miktarintekmagaza2 = readerc("MIKTAR2")
            miktarintekmagaza3 = readerc("MIKTAR3")
            miktarintekmagaza4 = readerc("MIKTAR4")
            miktarintekmagaza5 = readerc("MIKTAR5")
        End While
        readerc.Close()
            ' Only the cookie's store column is zeroed, and only when it is positive. Example:
            ' MIKTAR1 2 and MIKTAR3 1, with store 1, sets MIKTAR1 to 0 and keeps the row,
            ' returning "tek".
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "1" And miktarintekmagaza1 > 0 Then
                miktarintekmagaza1 = 0
                cmdc.CommandText = "UPDATE SIPARIS SET MIKTAR1='0' WHERE ID=@ID"
                cmdc.ExecuteNonQuery()
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "2" And miktarintekmagaza2 > 0 Then
                miktarintekmagaza2 = 0
                cmdc.CommandText = "UPDATE SIPARIS SET MIKTAR2='0' WHERE ID=@ID"
                cmdc.ExecuteNonQuery()
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "3" And miktarintekmagaza3 > 0 Then
                miktarintekmagaza3 = 0
                cmdc.CommandText = "UPDATE SIPARIS SET MIKTAR3='0' WHERE ID=@ID"
                cmdc.ExecuteNonQuery()
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "4" And miktarintekmagaza4 > 0 Then
                miktarintekmagaza4 = 0
                cmdc.CommandText = "UPDATE SIPARIS SET MIKTAR4='0' WHERE ID=@ID"
                cmdc.ExecuteNonQuery()
            End If
            If HttpContext.Current.Request.Cookies("evimcerez")("mgz") = "5" And miktarintekmagaza5 > 0 Then
                miktarintekmagaza5 = 0
                cmdc.CommandText = "UPDATE SIPARIS SET MIKTAR5='0' WHERE ID=@ID"
                cmdc.ExecuteNonQuery()
            End If
            ' The local copy was zeroed together with the update, so this test sees the row as it
            ' is after the update. An id with no row leaves all five at 0, which runs a DELETE
            ' that removes nothing and returns "tumu".
            If miktarintekmagaza1 = 0 And miktarintekmagaza2 = 0 And miktarintekmagaza3 = 0 And miktarintekmagaza4 = 0 And miktarintekmagaza5 = 0 Then
                cmdc.CommandText = "DELETE FROM SIPARIS WHERE ID=@ID"
                cmdc.ExecuteNonQuery()
                connc.Close()
                Return "tumu"
            End If
            connc.Close()
            Return "tek"
        Catch ex As Exception
            connc.Close()
            Return Err.Description
        End Try
    End Function

End Class
