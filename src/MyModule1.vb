Public Module MyModule1
    Public sqlserveradial As String = ""
    Public sqlserverkulal As String = ""
    Public sqlserversifreal As String = ""
    Public sqlrstveritabanial As String = ""
    Public sqletaveritabanial As String = ""
    Public satisfiyatno As String = ""
    Public alisfiyatno As String = ""

    Public Sub readsetting()
        Dim dosya As String = System.Web.HttpContext.Current.Server.MapPath("~") & "\setting.ini"
        sqlserveradial = ReadINI("Genel", "Server", dosya)
        sqlserverkulal = ReadINI("Genel", "ServerUser", dosya)
        sqlserversifreal = ReadINI("Genel", "ServerPass", dosya)
        sqlrstveritabanial = ReadINI("Genel", "RstDatabase", dosya)
        sqletaveritabanial = ReadINI("Genel", "EtaDatabase", dosya)
        satisfiyatno = ReadINI("Genel", "SatisFiyat", dosya)
        alisfiyatno = ReadINI("Genel", "AlisFiyat", dosya)
    End Sub

    Public Function ReadINI(ByVal bolum As String, ByVal anahtar As String, ByVal dosya As String) As String
        If Not System.IO.File.Exists(dosya) Then Return ""
        Dim icinde As Boolean = False
        For Each satir As String In System.IO.File.ReadAllLines(dosya)
            Dim s As String = Trim(satir)
            If s.StartsWith("[") And s.EndsWith("]") Then
                icinde = String.Equals(Mid(s, 2, Len(s) - 2), bolum, StringComparison.OrdinalIgnoreCase)
            ElseIf icinde And InStr(s, "=") > 0 Then
                If String.Equals(Trim(Left(s, InStr(s, "=") - 1)), anahtar, StringComparison.OrdinalIgnoreCase) Then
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
                    If bolumsatir >= 0 Then Exit For
                    If String.Equals(Mid(s, 2, Len(s) - 2), bolum, StringComparison.OrdinalIgnoreCase) Then bolumsatir = i : eklenecek = i + 1
                ElseIf bolumsatir >= 0 And InStr(s, "=") > 0 Then
                    If String.Equals(Trim(Left(s, InStr(s, "=") - 1)), anahtar, StringComparison.OrdinalIgnoreCase) Then
                        satirlar(i) = anahtar & "=" & deger
                        System.IO.File.WriteAllLines(dosya, satirlar)
                        Exit Sub
                    End If
                    eklenecek = i + 1
                End If
            Next
            If bolumsatir < 0 Then
                satirlar.Add("[" & bolum & "]")
                eklenecek = satirlar.Count
            End If
            satirlar.Insert(eklenecek, anahtar & "=" & deger)
            System.IO.File.WriteAllLines(dosya, satirlar)
        End SyncLock
    End Sub

    Public Function rakamvn(ByVal rakam As String) As String
        If Trim(rakam & "") = "" Then Return "0"
        Return Replace(Trim(rakam), ",", ".")
    End Function

    Public Function sqltirnak(ByVal metin As String) As String
        Return Replace(metin & "", My.Resources.tirnak, "'")
    End Function
End Module
