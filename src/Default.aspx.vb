Imports System.Web
Imports System.Web.Services
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class _Default
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the HTML list items that menuayarla appends. It starts empty on each request because
    ''' every request gets a new page instance.
    ''' </summary>
    Public menustr As String = ""
    Public girisbilgi As String = ""
    Public anduygulamalink As String = ""
    ''' <summary>
    ''' These Shared fields hold one value for the whole application, so every request and user sees
    ''' the counts that siparisadetyukle wrote last.
    ''' </summary>
    Public Shared siparistoplami As String = ""
    Public Shared satinalmatoplami As String = ""
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Connection settings are loaded only while sqlserveradial is still empty. Each data
        ' method below repeats this check because the Shared web methods run without Page_Load.
        If sqlserveradial = "" Then
            readsetting()
        End If
        '********  Mobil ve Android Kontrol Başi *********

        Dim agent As String = If(Request.UserAgent, "").ToString().ToLower()
        ' Request.UserAgent can be Nothing, hence the If(..., "") above. The download link is
        ' shown only to mobile browsers whose agent string contains android.
        If Request.Browser.IsMobileDevice Then
            If agent.Contains("android") Then
                indirlink.Visible = True
            End If
        End If


        '********  Mobil ve Android Kontrol Sonu *********
        Try
            ' A missing evimcerez cookie makes this indexer throw on Nothing, and the Catch then
            ' redirects as well. So both an absent cookie and a blank giris end at Giris.aspx.
            If (Request.Cookies("evimcerez")("giris") = "") Then
                Response.Redirect("Giris.aspx")
                Exit Sub
            End If
        Catch
            Response.Redirect("Giris.aspx")
        End Try

        'Bu satırı her sayfaya kopyalayıp çağırmamız gerekiyor. Aks halde çerez kontrolu doğru çalışmaz.
        siparisadetyukle()
        menuayarla()
        ' Concatenating a missing user or mgzack value with + treats Nothing as an empty string,
        ' so this line does not throw when those keys are absent.
        girisbilgi = ("<i class=" & ControlChars.Quote & "fa fa-user fa-fw" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>" + Request.Cookies("evimcerez")("user") + "<br />" + "<i class=" & ControlChars.Quote & "fa fa-home fa-fw" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>" + Request.Cookies("evimcerez")("mgzack"))
    End Sub
    ''' <summary>
    ''' Builds menustr from the KULLANICI row whose id equals the girisid cookie value, reading the
    ''' first three characters of YETKI as flags. It then checks the cookie's mgz against that row's
    ''' MGZ. Both branches of that check leave the method, so only the first row is used. With no
    ''' matching row the menu stays empty and no redirect happens.
    ''' </summary>
    Sub menuayarla()
        Dim sqlconn_kullanicikontrol As New SqlClient.SqlConnection
        Dim sqlreader_kullanicikontrol As SqlClient.SqlDataReader
        Dim sqlcmd_kullanicikontrol As New SqlClient.SqlCommand
        If (sqlserveradial = "") Then
            readsetting()
        End If
        sqlconn_kullanicikontrol.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn_kullanicikontrol.Open()
        sqlcmd_kullanicikontrol.Connection = sqlconn_kullanicikontrol
        sqlcmd_kullanicikontrol.CommandText = "Select * From KULLANICI WHERE id=@ID"
        sqlcmd_kullanicikontrol.Parameters.AddWithValue("@ID", If(Request.Cookies("evimcerez")("girisid"), ""))
        sqlreader_kullanicikontrol = sqlcmd_kullanicikontrol.ExecuteReader
        While sqlreader_kullanicikontrol.Read
            menustr += " <li><a href=" & ControlChars.Quote & "Default.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "fa fa-home" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Ana Sayfa</a></li>"
            ' Mid is 1-based and returns an empty string past the end. So YETKI "101" adds Sipariş
            ' and Ayarlar but not the two Satınalma links, and a shorter YETKI simply grants fewer
            ' links.
            If (Mid(sqlreader_kullanicikontrol("YETKI").ToString, 1, 1) = "1") Then
                menustr += " <li><a href=" & ControlChars.Quote & "Siparis.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-shopping-cart" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Sipariş</a></li>"
            End If
            If (Mid(sqlreader_kullanicikontrol("YETKI").ToString, 2, 1) = "1") Then
                menustr += "<li><a href=" & ControlChars.Quote & "Satinalma.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-download" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Satınalma</a></li>"
                menustr += "<li><a href=" & ControlChars.Quote & "SatinalmaGenel.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-download" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Genel Satınalma</a></li>"
            End If
            If (Mid(sqlreader_kullanicikontrol("YETKI").ToString, 3, 1) = "1") Then
                menustr += "<li><a href=" & ControlChars.Quote & "ayar.aspx" & ControlChars.Quote & "><i class=" & ControlChars.Quote & "glyphicon glyphicon-cog" & ControlChars.Quote & " style=" & ControlChars.Quote & "color: #ff6a00;" & ControlChars.Quote & "></i>&nbsp;&nbsp;Ayarlar</a></li>"
            End If
            ' MGZ lists store codes wrapped in dashes, and the cookie's mgz is wrapped the same
            ' way before the search. With MGZ "-3-17-", mgz "17" matches but "1" does not, because
            ' "-1-" is absent. InStr returns 0 when nothing is found.
            If (InStr(sqlreader_kullanicikontrol("MGZ").ToString, "-" + Request.Cookies("evimcerez")("mgz") + "-") > 0) Then
                sqlreader_kullanicikontrol.Close()
                sqlconn_kullanicikontrol.Close()
                Exit Sub
            Else
                ' Same blanking as the logout page, so the next request fails the giris check in
                ' Page_Load.
                Dim evimcerez As New HttpCookie("evimcerez")
                evimcerez("giris") = ""
                evimcerez("girisid") = ""
                evimcerez("giriskul") = ""
                evimcerez("yetki") = ""
                evimcerez("magaza") = ""
                evimcerez.Expires = DateTime.Now.AddYears(1)
                Response.Cookies.Add(evimcerez)
                sqlreader_kullanicikontrol.Close()
                sqlconn_kullanicikontrol.Close()
                ' Reader and connection are closed first because Response.Redirect ends the
                ' response, and code after it does not run.
                Response.Redirect("Giris.aspx")
                Exit Sub
            End If
        End While
        sqlreader_kullanicikontrol.Close()
        sqlconn_kullanicikontrol.Close()
    End Sub
    ''' <summary>
    ''' Fills the two Shared counters with two COUNT queries on one open connection. All SIPARIS
    ''' rows go into siparistoplami, and rows with DRM '1' go into satinalmatoplami.
    ''' </summary>
    Sub siparisadetyukle()
        Dim sqlconn_kullanicikontrol As New SqlClient.SqlConnection
        Dim sqlreader_kullanicikontrol As SqlClient.SqlDataReader
        Dim sqlcmd_kullanicikontrol As New SqlClient.SqlCommand
        If (sqlserveradial = "") Then
            readsetting()
        End If
        sqlconn_kullanicikontrol.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqlrstveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn_kullanicikontrol.Open()
        sqlcmd_kullanicikontrol.Connection = sqlconn_kullanicikontrol
        sqlcmd_kullanicikontrol.CommandText = "Select COUNT(ID) AS TOPLAM From SIPARIS"
        sqlreader_kullanicikontrol = sqlcmd_kullanicikontrol.ExecuteReader
        While sqlreader_kullanicikontrol.Read
            siparistoplami = sqlreader_kullanicikontrol("TOPLAM").ToString
        End While
        ' The first reader must be closed before the command runs again. A connection serves one
        ' open data reader at a time unless multiple active result sets are enabled.
        sqlreader_kullanicikontrol.Close()
        sqlcmd_kullanicikontrol.CommandText = "Select COUNT(ID) AS TOPLAM From SIPARIS WHERE DRM='1'"
        sqlreader_kullanicikontrol = sqlcmd_kullanicikontrol.ExecuteReader
        While sqlreader_kullanicikontrol.Read
            satinalmatoplami = sqlreader_kullanicikontrol("TOPLAM").ToString
        End While
        sqlreader_kullanicikontrol.Close()
        sqlconn_kullanicikontrol.Close()
    End Sub
    ''' <summary>
    ''' Turns each remaining row of rdr into an object keyed by column name, with every value
    ''' written as a quoted string. Objects are joined by commas, with no surrounding brackets. Two
    ''' rows give {"A":"1","B":"x"},{"A":"2","B":"y"}, and no rows give an empty string. The reader
    ''' is left open.
    ''' </summary>
    Private Shared Function ConvertDataReaderToJSON(ByVal rdr As SqlClient.SqlDataReader) As String
        Try


            ' columns is the last index, not the count. VB array bounds are inclusive, so 3 fields
            ' give colNames indexes 0 to 2.
            Dim columns As Integer = rdr.FieldCount - 1
            Dim colNames(columns) As String

            For i As Integer = 0 To columns
                colNames(i) = rdr.GetName(i)
            Next

            Dim header As String = "{"
            Dim result As New System.Text.StringBuilder()

            While (rdr.Read)
                Dim delim As String = String.Empty
                Dim objList(columns) As Object

                ' DBNull values become empty strings through ToString below, so a NULL column is
                ' written as "".
                rdr.GetValues(objList)
                result.Append(header)

                For i As Integer = 0 To columns
                    result.AppendFormat("{0}""{1}"":""{2}""", delim, colNames(i), jsonmetin(Replace(objList(i).ToString, My.Resources.tirnak, "'")))
                    delim = ","
                Next

                result.Append("}")
                header = ",{"
            End While

            Return result.ToString

        Catch
            Throw
        End Try
       
    End Function
    ''' <summary>
    ''' Page method callable from client script. An exact barcode match returns the stock card
    ''' behind it; otherwise the text is searched in stock names or codes, up to 500 rows. Results
    ''' start with "&lt;cok&gt;" and failures with "&lt;err&gt;". An empty string means no hit.
    ''' Queries use the sqletaveritabanial catalog.
    ''' </summary>
    <WebMethod()>
    Public Shared Function BarkodKodAckAramaData(ByVal barkodkodack As String) As String
        Dim sqlconn_giris As New SqlClient.SqlConnection
        Dim sqlreader_giris As SqlClient.SqlDataReader
        Dim sqlcmd_giris As New SqlClient.SqlCommand
        Dim bulunan As Integer = 0
        Dim filtre As String = ""
        Dim sonuc As String = ""
        Try
            If (sqlserveradial = "") Then
                readsetting()
            End If
            sqlconn_giris.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn_giris.Open()
            sqlcmd_giris.Connection = sqlconn_giris
            Dim barkodkod As String = ""
            sqlcmd_giris.CommandText = "Select * From STKBARKOD WITH(NOLOCK) WHERE STKBARKOD=@BARKOD"
            sqlcmd_giris.Parameters.AddWithValue("@BARKOD", If(UCase(barkodkodack), ""))
            sqlreader_giris = sqlcmd_giris.ExecuteReader
            ' If several barcode rows match, the stock code of the last row read is kept.
            While sqlreader_giris.Read
                barkodkod = sqlreader_giris("STKBARSTKKOD").ToString
                bulunan = 1
            End While
            sqlreader_giris.Close()
            If (bulunan = 1) Then
                ' The price subquery uses satisfiyatno. A stock with no price for that number gets
                ' FORMAT of NULL, which comes back as an empty value in the JSON.
                sqlcmd_giris.CommandText = "Select FORMAT((Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & satisfiyatno & "'), '###,##0.00##') AS SATFIYAT,(Select TOP 1 STKBARKOD From STKBARKOD BAR WITH(NOLOCK) WHERE BAR.STKBARSTKKOD = STK.STKKOD) AS STOKBARKOD,STOKOZKOD1.OZKODACIKLAMA AS STKOZKOD1,STK.STKKOD,STK.STKCINSI,STK.STKDISMENSEI,STK.STKBIRIM AS STKBIRIM,IIF(FORMAT(STK.STKSYFTARIHI,'dd.MM.yyyy')='01.01.1900','',FORMAT(STK.STKSYFTARIHI,'dd.MM.yyyy')) AS STKSYFTARIHI From STKKART STK WITH(NOLOCK) OUTER APPLY (Select TOP 1 OZKODACIKLAMA From OZELKOD STOKOZKOD1 WITH(NOLOCK) WHERE STOKOZKOD1.OZKODKODU = STK.STKOZKOD1 AND STOKOZKOD1.OZKODMODUL ='1' AND STOKOZKOD1.OZKODKONU ='1' COLLATE Turkish_CI_AS) AS STOKOZKOD1 WHERE STK.STKKOD=@STKKOD"
                sqlcmd_giris.Parameters.AddWithValue("@STKKOD", If(UCase(barkodkod), ""))
                sqlreader_giris = sqlcmd_giris.ExecuteReader
                sonuc = ConvertDataReaderToJSON(sqlreader_giris)
                sqlreader_giris.Close()
                sqlconn_giris.Close()
                ' Returned even when the card query yields no row, in which case the text is just
                ' "<cok>".
                Return "<cok>" + sonuc
            End If
            If (bulunan = 0) Then
                ' With "*", each piece must occur in STKCINSI: "red*pen" adds @ARA0 = %RED% and
                ' @ARA1 = %PEN%, joined by AND. An empty piece, as from a trailing "*", becomes %%
                ' and matches any non-null name. Without "*", the whole text may match either the
                ' name or the code.
                If (InStr(barkodkodack, "*") > 0) Then
                    Dim kelimeler As String() = barkodkodack.Split("*"c)
                    Dim sira As Integer = 0
                    For Each s As String In kelimeler
                        filtre += " AND (STK.STKCINSI LIKE @ARA" & sira & ")"
                        sqlcmd_giris.Parameters.AddWithValue("@ARA" & sira, "%" & UCase(Trim(s)) & "%")
                        sira += 1
                    Next
                Else
                    filtre += " AND (STK.STKCINSI LIKE @ARA OR STK.STKKOD LIKE @ARA)"
                    sqlcmd_giris.Parameters.AddWithValue("@ARA", "%" & UCase(barkodkodack) & "%")
                End If
                sqlcmd_giris.CommandText = "Select TOP 500 STK.STKKOD,STK.STKCINSI,STK.STKBIRIM AS STKBIRIM,STK.STKDISMENSEI,IIF(FORMAT(STK.STKSYFTARIHI,'dd.MM.yyyy')='01.01.1900','',FORMAT(STK.STKSYFTARIHI,'dd.MM.yyyy')) AS STKSYFTARIHI,STOKOZKOD1.OZKODACIKLAMA AS STKOZKOD1,FORMAT((Select STKFIYTUTAR From STKFIYAT FIY  WITH(NOLOCK) WHERE FIY.STKFIYSTKKOD = STK.STKKOD AND FIY.STKFIYNO = '" & satisfiyatno & "'), '###,##0.00##') AS SATFIYAT,(Select TOP 1 STKBARKOD From STKBARKOD BAR WITH(NOLOCK) WHERE BAR.STKBARSTKKOD = STK.STKKOD) AS STOKBARKOD From STKKART STK WITH(NOLOCK) OUTER APPLY (Select TOP 1 OZKODACIKLAMA From OZELKOD STOKOZKOD1 WITH(NOLOCK) WHERE STOKOZKOD1.OZKODKODU = STK.STKOZKOD1 AND STOKOZKOD1.OZKODMODUL ='1' AND STOKOZKOD1.OZKODKONU ='1' COLLATE Turkish_CI_AS) AS STOKOZKOD1 WHERE STK.STKKOD<>'' " & UCase(filtre)
                sqlreader_giris = sqlcmd_giris.ExecuteReader
                sonuc = ConvertDataReaderToJSON(sqlreader_giris)
                sqlconn_giris.Close()
                Try
                    ' Each search overwrites this App_Data file with its JSON. A write failure is
                    ' ignored so the result is still returned.
                    System.IO.File.WriteAllText(HttpContext.Current.Server.MapPath("~/App_Data") & "\BarkodKodAckAramaData.txt", sonuc)
                Catch
                End Try
                If (sonuc <> "") Then
                    Return "<cok>" + sonuc
                End If
            End If
        Catch
            ' The connection is closed here because the exception skips the Close calls inside the
            ' Try block.
            sqlconn_giris.Close()
            Return "<err>" + Err.Description
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Lists the stock codes recorded in RSTSTOKKONTROL for the current satisfiyatno, ordered by
    ''' OZKOD1, each with its card details, first barcode, price and special-code text. OUTER APPLY
    ''' keeps control rows that have no matching card, barcode or price, and their columns come back
    ''' empty. An empty result returns the "&lt;err&gt;" not-found message.
    ''' </summary>
    <WebMethod()>
    Public Shared Function fiyatdegisAramaData() As String
        Dim sqlconn_giris As New SqlClient.SqlConnection
        Dim sqlreader_giris As SqlClient.SqlDataReader
        Dim sqlcmd_giris As New SqlClient.SqlCommand
        Try
            If (sqlserveradial = "") Then
                readsetting()
            End If
            sqlconn_giris.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
            sqlconn_giris.Open()
            sqlcmd_giris.Connection = sqlconn_giris

            ' ISNULL turns a missing price into 0, which the format '###,##0.00##' shows as 0.00.
            ' A price of 1234.5 shows as 1,234.50 under an English culture. The 1900-01-01 date is
            ' shown as empty.
            sqlcmd_giris.CommandText = "Select " &
                        "SKART.STKKOD AS STKKOD," &
                        "SKART.STKCINSI AS STKCINSI," &
                        "SKART.STKBIRIM AS STKBIRIM," &
                        "SKART.STKDISMENSEI AS STKDISMENSEI," &
                        "IIF(FORMAT(SKART.STKSYFTARIHI,'dd.MM.yyyy')='01.01.1900','',FORMAT(SKART.STKSYFTARIHI,'dd.MM.yyyy')) AS STKSYFTARIHI," &
                        "ISNULL(STOKBARR.STKBARKOD,'') AS STOKBARKOD," &
                        "STOKOZKOD1.OZKODACIKLAMA AS STKOZKOD1," &
                        " FORMAT(ISNULL(SATISFIYAT.STKFIYTUTAR,0), '###,##0.00##') AS SATFIYAT " &
                        "From " &
                            "RSTSTOKKONTROL RKONT WITH(NOLOCK) " &
                            "OUTER APPLY " &
                            "(Select * " &
                            "FROM STKKART SKART WITH(NOLOCK) WHERE SKART.STKKOD =  RKONT.STOKKOD COLLATE Turkish_CI_AS) AS SKART " &
                            "OUTER APPLY " &
                            "(Select TOP 1 STKBARKOD From STKBARKOD STOKBARR WITH(NOLOCK) WHERE STOKBARR.STKBARSTKKOD = SKART.STKKOD COLLATE Turkish_CI_AS) AS STOKBARR " &
                            "OUTER APPLY " &
                            "(Select TOP 1 STKFIYTUTAR From STKFIYAT SATISFIYAT WITH(NOLOCK) WHERE SATISFIYAT.STKFIYSTKKOD = SKART.STKKOD AND SATISFIYAT.STKFIYNO = '" & satisfiyatno & "' COLLATE Turkish_CI_AS) AS SATISFIYAT " &
                            "OUTER APPLY " &
                            "(Select TOP 1 OZKODACIKLAMA From OZELKOD STOKOZKOD1 WITH(NOLOCK) WHERE STOKOZKOD1.OZKODKODU = SKART.STKOZKOD1 AND STOKOZKOD1.OZKODMODUL ='1' AND STOKOZKOD1.OZKODKONU ='1' COLLATE Turkish_CI_AS) AS STOKOZKOD1 " &
                        "Where RKONT.FIYATNO=" & "'" & satisfiyatno & "'  COLLATE Turkish_CI_AS ORDER BY RKONT.OZKOD1 ASC"


            Dim sonuc As String = ""

            sqlreader_giris = sqlcmd_giris.ExecuteReader
            sonuc = ConvertDataReaderToJSON(sqlreader_giris)
            sqlreader_giris.Close()
            sqlconn_giris.Close()
            If (sonuc <> "") Then
                Return "<cok>" + sonuc
            Else
                Return "<err>Kayıt Bulunamadı."
            End If
        Catch
            sqlconn_giris.Close()
            Return "<err>" + Err.Description

        End Try
    End Function
    ''' <summary>
    ''' Sets STKDISMENSEI of card stokkod to the part of mensei before the first dash, so
    ''' "TR-Turkey" stores "TR" and text without a dash is stored whole. It returns "ok" without
    ''' checking the affected rows, so an unknown code also gives "ok". Errors return the bare
    ''' message, without the "&lt;err&gt;" prefix.
    ''' </summary>
    <WebMethod()>
    Public Shared Function menseitamam(ByVal stokkod As String, ByVal mensei As String) As String
        Try

        
        Dim sqlconn2_giris As New SqlClient.SqlConnection
        Dim sqlcmd2_giris As New SqlClient.SqlCommand
        If (sqlserveradial = "") Then
            readsetting()
        End If
        sqlconn2_giris.ConnectionString = "Data Source=" & sqlserveradial & "; Initial Catalog=" & sqletaveritabanial & ";User ID=" & sqlserverkulal & "; Password=" & sqlserversifreal & ""
        sqlconn2_giris.Open()
        sqlcmd2_giris.Connection = sqlconn2_giris
        Dim menseix As String() = Split(mensei, "-")
        sqlcmd2_giris.CommandText = "UPDATE STKKART SET STKDISMENSEI=@MENSEI WHERE STKKOD=@STOKKOD"
        sqlcmd2_giris.Parameters.AddWithValue("@MENSEI", If(menseix(0), ""))
        sqlcmd2_giris.Parameters.AddWithValue("@STOKKOD", If(stokkod, ""))
        sqlcmd2_giris.ExecuteNonQuery()
        sqlconn2_giris.Close()

            Return "ok"
        Catch
            Return Err.Description
        End Try
       
    End Function
End Class
