''' <summary>
''' Holds process-wide settings read from setting.ini in the site root, with helpers the pages
''' share: an INI reader and writer, HMAC signing of the login cookie, PBKDF2 password hashing and
''' checking, and small text escapers. readsetting must run before the connection-string fields or
''' cerezanahtari are used; Giris.aspx and Global.asax call it whenever sqlserveradial is still
''' empty. The first time no cookie key is stored, it creates a random one and saves it, so
''' signatures survive restarts. sifreozet and sifredogru share one salt$hash format, which
''' sifreozetmi recognises.
''' </summary>
Public Module MyModule1
    Public sqlserveradial As String = ""
    Public sqlserverkulal As String = ""
    Public sqlserversifreal As String = ""
    Public sqlrstveritabanial As String = ""
    Public sqletaveritabanial As String = ""
    Public satisfiyatno As String = ""
    Public alisfiyatno As String = ""
    Public cerezanahtari As String = ""

    Public Sub readsetting()
        ' Every value comes from the [Genel] section of this file; a missing file or key leaves
        ' the field empty.
        Dim dosya As String = System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini"
        sqlserveradial = ReadINI("Genel", "Server", dosya)
        sqlserverkulal = ReadINI("Genel", "ServerUser", dosya)
        sqlserversifreal = ReadINI("Genel", "ServerPass", dosya)
        sqlrstveritabanial = ReadINI("Genel", "RstDatabase", dosya)
        sqletaveritabanial = ReadINI("Genel", "EtaDatabase", dosya)
        satisfiyatno = ReadINI("Genel", "SatisFiyat", dosya)
        alisfiyatno = ReadINI("Genel", "AlisFiyat", dosya)
        cerezanahtari = ReadINI("Genel", "CerezAnahtar", dosya)
        ' Without a stored key, 32 random bytes become a 64-character hex key that is saved back,
        ' so cookies signed now still verify after a restart.
        If cerezanahtari = "" Then
            Dim anahtar(31) As Byte
            System.Security.Cryptography.RandomNumberGenerator.Create().GetBytes(anahtar)
            cerezanahtari = BitConverter.ToString(anahtar).Replace("-", "")
            WriteINI("Genel", "CerezAnahtar", cerezanahtari, dosya)
        End If
    End Sub

    ' The login cookie's signature: Giris.aspx writes it, Global.asax drops a cookie whose values don't match it.
    Public Function cerezimza(ByVal cerez As System.Web.HttpCookie) As String
        ' Values are joined with line feeds, and a missing value counts as empty; Expires and imza
        ' itself are not signed.
        Dim metin As String = cerez("giris") & vbLf & cerez("girisid") & vbLf & cerez("user") & vbLf & cerez("mgz") & vbLf & cerez("mgzack")
        Using hmac As New System.Security.Cryptography.HMACSHA256(System.Text.Encoding.UTF8.GetBytes(cerezanahtari))
            ' The key's UTF-8 text is the HMAC key. The 32-byte result comes back as 64 upper-case
            ' hex characters, the text Global.asax compares with the cookie's imza.
            Return BitConverter.ToString(hmac.ComputeHash(System.Text.Encoding.UTF8.GetBytes(metin))).Replace("-", "")
        End Using
    End Function

    Public Function ReadINI(ByVal bolum As String, ByVal anahtar As String, ByVal dosya As String) As String
        If Not System.IO.File.Exists(dosya) Then Return ""
        Dim icinde As Boolean = False
        For Each satir As String In System.IO.File.ReadAllLines(dosya)
            Dim s As String = Trim(satir)
            If s.StartsWith("[") And s.EndsWith("]") Then
                ' Each header switches the search on or off, so the key is found in any block with
                ' this section name, case ignored; the first match wins.
                icinde = String.Equals(Mid(s, 2, Len(s) - 2), bolum, StringComparison.OrdinalIgnoreCase)
            ElseIf icinde And InStr(s, "=") > 0 Then
                If String.Equals(Trim(Left(s, InStr(s, "=") - 1)), anahtar, StringComparison.OrdinalIgnoreCase) Then
                    ' Key and value are both trimmed, so "Server = x " gives "x".
                    Return Trim(Mid(s, InStr(s, "=") + 1))
                End If
            End If
        Next
        Return ""
    End Function

    Public Sub WriteINI(ByVal bolum As String, ByVal anahtar As String, ByVal deger As String, ByVal dosya As String)
        SyncLock GetType(MyModule1)
            Dim satirlar As New List(Of String)
            If System.IO.File.Exists(dosya) Then satirlar.AddRange(System.IO.File.ReadAllLines(dosya))
            Dim bolumsatir As Integer = -1
            Dim eklenecek As Integer = -1
            For i As Integer = 0 To satirlar.Count - 1
                Dim s As String = Trim(satirlar(i))
                If s.StartsWith("[") And s.EndsWith("]") Then
                    ' Only the first block of the section is edited, because the next header ends
                    ' the search.
                    If bolumsatir >= 0 Then Exit For
                    If String.Equals(Mid(s, 2, Len(s) - 2), bolum, StringComparison.OrdinalIgnoreCase) Then bolumsatir = i : eklenecek = i + 1
                ElseIf bolumsatir >= 0 And InStr(s, "=") > 0 Then
                    If String.Equals(Trim(Left(s, InStr(s, "=") - 1)), anahtar, StringComparison.OrdinalIgnoreCase) Then
                        satirlar(i) = anahtar & "=" & deger
                        System.IO.File.WriteAllLines(dosya, satirlar)
                        Exit Sub
                    End If
                    ' A new key goes after the section's last key line: with [Genel] at index 0
                    ' and Server=x at 1, it is inserted at 2, ahead of any blank lines that
                    ' follow.
                    eklenecek = i + 1
                End If
            Next
            ' A missing section is appended at the end of the file, with the key under it.
            If bolumsatir < 0 Then
                satirlar.Add("[" & bolum & "]")
                eklenecek = satirlar.Count
            End If
            satirlar.Insert(eklenecek, anahtar & "=" & deger)
            System.IO.File.WriteAllLines(dosya, satirlar)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only commas become dots: " 12,5 " gives "12.5", and blank or Nothing gives "0".
    ''' </summary>
    Public Function rakamvn(ByVal rakam As String) As String
        If Trim(rakam & "") = "" Then Return "0"
        Return Replace(Trim(rakam), ",", ".")
    End Function

    ' A password as KULLANICI.PASS keeps it: PBKDF2 with a random salt, "salt$hash" in base64 (45 characters).
    Public Function sifreozet(ByVal sifre As String) As String
        ' An empty password, or one already in hash form, comes back unchanged, so hashing a
        ' stored value twice changes nothing.
        If sifre = "" OrElse sifreozetmi(sifre) Then Return sifre
        Dim tuz(11) As Byte
        System.Security.Cryptography.RandomNumberGenerator.Create().GetBytes(tuz)
        Using pbkdf2 As New System.Security.Cryptography.Rfc2898DeriveBytes(sifre, tuz, 10000)
            ' 12 salt bytes give 16 base64 characters with no padding, and 20 hash bytes give 28
            ' ending in one '='; that is the shape sifreozetmi tests.
            Return Convert.ToBase64String(tuz) & "$" & Convert.ToBase64String(pbkdf2.GetBytes(20))
        End Using
    End Function

    ' Whether the password typed is the one kept; a value kept before passwords were hashed is compared as it is.
    Public Function sifredogru(ByVal girilen As String, ByVal kayitli As String) As Boolean
        If Not sifreozetmi(kayitli) Then Return girilen = kayitli
        ' The salt is the first 16 characters and the hash starts at the 18th, after the '$'. The
        ' 10000 iterations must equal sifreozet's.
        Using pbkdf2 As New System.Security.Cryptography.Rfc2898DeriveBytes(girilen & "", Convert.FromBase64String(Left(kayitli, 16)), 10000)
            Return Convert.ToBase64String(pbkdf2.GetBytes(20)) = Mid(kayitli, 18)
        End Using
    End Function

    Private Function sifreozetmi(ByVal deger As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(deger & "", "^[A-Za-z0-9+/]{16}\$[A-Za-z0-9+/]{27}=$")
    End Function

    ' A value as the text of a JSON string in the lists' hand-built rows: backslash, quote and control characters escaped.
    Public Function jsonmetin(ByVal metin As String) As String
        Dim sonuc As New System.Text.StringBuilder()
        For Each c As Char In metin & ""
            If c = "\"c Or c = """"c Then
                sonuc.Append("\"c).Append(c)
            ElseIf AscW(c) < 32 Then
                sonuc.Append("\u").Append(AscW(c).ToString("x4"))
            Else
                sonuc.Append(c)
            End If
        Next
        Return sonuc.ToString()
    End Function

    Public Function sqltirnak(ByVal metin As String) As String
        Return Replace(metin & "", My.Resources.tirnak, "'")
    End Function
End Module
