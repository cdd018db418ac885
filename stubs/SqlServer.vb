' Stand-in for Microsoft SQL Server, which can't be had here. It listens on TCP 1433 on this
' machine, speaks enough TDS for System.Data.SqlClient under Mono and runs the T-SQL that module
' Funkcije sends, and no more. Its catalog is a data folder: a database is a folder, a table a
' file with its column definitions one a line.

''' <summary>
''' An error as SQL Server reports it: a number and a message.
''' </summary>
Public Class SqlGreska
    Inherits Exception
    Public ReadOnly Broj As Integer

    Public Sub New(ByVal broj As Integer, ByVal poruka As String)
        MyBase.New(poruka)
        Me.Broj = broj
    End Sub
End Class

Public Class SqlServer
    Private Shared ReadOnly Brava As New Object
    Private ReadOnly Data, Login, Lozinka As String

    Public Sub New(ByVal data As String, ByVal login As String, ByVal lozinka As String)
        Me.Data = Path.GetFullPath(data)
        Me.Login = login
        Me.Lozinka = lozinka
        Directory.CreateDirectory(Path.Combine(Me.Data, "master"))
    End Sub

    Public Sub Start()
        For Each adresa In {IPAddress.Loopback, IPAddress.IPv6Loopback}
            Dim slusa As New TcpListener(adresa, 1433)
            slusa.Start()
            Dim nit As New Thread(Sub()
                                      Do
                                          Dim klijent = slusa.AcceptTcpClient()
                                          Dim veza As New Thread(Sub() Posluzi(klijent)) With {.IsBackground = True}
                                          veza.Start()
                                      Loop
                                  End Sub)
            nit.Start()
        Next
    End Sub

    ' PRELOGIN answer: VERSION, ENCRYPTION 2 (not supported), INSTOPT, THREADID (empty), MARS.
    Private Shared ReadOnly Prelogin As Byte() = {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                                                  11, 0, 0, 0, 0, 0, 2, 0, 0}

    Private Sub Posluzi(ByVal klijent As TcpClient)
        Using klijent
            Dim s = klijent.GetStream()
            Dim sesija As New Sesija With {.Data = Data}
            Dim pocetna As String = Nothing
            Try
                Do
                    Dim tip As Byte, reset As Boolean = False
                    Dim m = Primi(s, tip, reset)
                    If m Is Nothing Then Exit Do
                    Dim w As New BinaryWriter(New MemoryStream, Encoding.Unicode)
                    If tip = &H12 Then
                        w.Write(Prelogin)
                    ElseIf tip = &H10 Then
                        Dim tekst = Function(o As Integer) Encoding.Unicode.GetString(m, m(o) + m(o + 1) * 256, 2 * (m(o + 2) + m(o + 3) * 256))
                        Dim zaporka = m.Skip(m(44) + m(45) * 256).Take(2 * (m(46) + m(47) * 256)).ToArray()
                        For i = 0 To zaporka.Length - 1
                            Dim b = zaporka(i) Xor &HA5
                            zaporka(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
                        Next
                        Dim baza = If(tekst(68) = "", "master", tekst(68))
                        ' Only the one login and password given at start are accepted, compared as
                        ' exact text. This stub has no Windows (integrated) authentication, which
                        ' SQL Server offers and which ImaLiSQLServer asks for when Authent is 1.
                        If tekst(40) <> Login OrElse Encoding.Unicode.GetString(zaporka) <> Lozinka Then
                            Greska(w, 18456, "Login failed for user '" & tekst(40) & "'.")
                        ElseIf sesija.NadjiBazu(baza) Is Nothing Then
                            Greska(w, 4060, "Cannot open database """ & baza & """ requested by the login. The login failed.")
                        Else
                            pocetna = sesija.NadjiBazu(baza)
                            sesija.Tekuca = pocetna
                            Promjena(w, 1, baza, "master")
                            Dim ime = "SQL Server stand-in"
                            w.Write(CByte(&HAD))
                            w.Write(CUShort(10 + 2 * ime.Length))
                            w.Write(New Byte() {1, &H74, 0, 0, 4})
                            Niz(w, ime)
                            w.Write(New Byte() {11, 0, 0, 0})
                            Promjena(w, 4, "4096", "4096")
                            Gotovo(w, 0)
                        End If
                    ElseIf tip = 1 AndAlso pocetna IsNot Nothing Then
                        ' On a connection reset this stub restores only the current database,
                        ' while SQL Server resets the whole session state.
                        If reset Then sesija.Tekuca = pocetna
                        Dim zaglavlje = BitConverter.ToInt32(m, 0)
                        Try
                            ' The shared lock makes batches from all connections run one at a
                            ' time, unlike SQL Server, which runs sessions concurrently.
                            SyncLock Brava
                                sesija.Izvrsi(Encoding.Unicode.GetString(m, zaglavlje, m.Length - zaglavlje))
                            End SyncLock
                            Gotovo(w, 0)
                        Catch ex As Exception
                            Greska(w, If(TypeOf ex Is SqlGreska, CType(ex, SqlGreska).Broj, 50000), ex.Message)
                        End Try
                    Else
                        ' Any other message type, such as an RPC request or an attention, closes
                        ' the connection here, whereas SQL Server answers them. A batch sent
                        ' before a successful login closes it too.
                        Exit Do
                    End If
                    Dim odgovor = CType(w.BaseStream, MemoryStream).ToArray()
                    Dim paket(odgovor.Length + 7) As Byte
                    paket(0) = 4
                    paket(1) = 1
                    paket(2) = CByte(paket.Length >> 8)
                    paket(3) = CByte(paket.Length And &HFF)
                    paket(6) = 1
                    odgovor.CopyTo(paket, 8)
                    s.Write(paket, 0, paket.Length)
                Loop
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

    ' One message: its packets up to the one whose status has the last-packet bit.
    Private Shared Function Primi(ByVal s As Stream, ByRef tip As Byte, ByRef reset As Boolean) As Byte()
        Dim poruka As New MemoryStream
        Dim h(7) As Byte
        Do
            If Not Citaj(s, h) Then Return Nothing
            tip = h(0)
            reset = reset OrElse (h(1) And 8) <> 0
            Dim dio(h(2) * 256 + h(3) - 9) As Byte
            If Not Citaj(s, dio) Then Return Nothing
            poruka.Write(dio, 0, dio.Length)
        Loop While (h(1) And 1) = 0
        Return poruka.ToArray()
    End Function

    Private Shared Function Citaj(ByVal s As Stream, ByVal b As Byte()) As Boolean
        Dim i = 0
        While i < b.Length
            Dim n = s.Read(b, i, b.Length - i)
            If n <= 0 Then Return False
            i += n
        End While
        Return True
    End Function

    Private Shared Sub Niz(ByVal w As BinaryWriter, ByVal tekst As String)
        w.Write(CByte(tekst.Length))
        w.Write(tekst.ToCharArray())
    End Sub

    Private Shared Sub Promjena(ByVal w As BinaryWriter, ByVal vrsta As Byte, ByVal nova As String, ByVal stara As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + 2 * (nova.Length + stara.Length)))
        w.Write(vrsta)
        Niz(w, nova)
        Niz(w, stara)
    End Sub

    Private Shared Sub Gotovo(ByVal w As BinaryWriter, ByVal status As UShort)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(0L)
    End Sub

    Private Shared Sub Greska(ByVal w As BinaryWriter, ByVal broj As Integer, ByVal poruka As String)
        w.Write(CByte(&HAA))
        w.Write(CUShort(14 + 2 * poruka.Length))
        w.Write(broj)
        w.Write(New Byte() {1, 16})
        w.Write(CUShort(poruka.Length))
        w.Write(poruka.ToCharArray())
        w.Write(New Byte() {0, 0})
        w.Write(1)
        Gotovo(w, 2)
    End Sub
End Class

''' <summary>
''' One connection's T-SQL: its current database (a folder of the catalog) and the statements
''' that the project sends.
''' </summary>
Public Class Sesija
    Public Data, Tekuca As String
    Private T As List(Of Rijec)
    Private P As Integer
    Private Izvor As String

    Private Class Rijec
        ' w: a word, b: a [bracketed] name, s: a 'string', p: a sign.
        Public Vrsta As Char
        Public Tekst As String
        Public Od, Kraj As Integer
    End Class

    Public Function NadjiBazu(ByVal ime As String) As String
        Return Directory.GetDirectories(Data).FirstOrDefault(Function(d) Path.GetFileName(d).Equals(ime, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function NadjiTablicu(ByVal baza As String, ByVal ime As String) As String
        Return Directory.GetFiles(baza).FirstOrDefault(Function(f) Path.GetFileName(f).Equals(ime, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Runs a batch as SQL Server does: the whole batch is parsed first, so a syntax error runs
    ''' none of it; then its statements run in turn up to the first error.
    ''' </summary>
    Public Sub Izvrsi(ByVal sql As String)
        Dim staro = Tuple.Create(T, P, Izvor)
        Try
            For Each radi In {False, True}
                T = Rijeci(sql)
                P = 0
                Izvor = sql
                While P < T.Count
                    Naredba(radi)
                End While
            Next
        Finally
            T = staro.Item1
            P = staro.Item2
            Izvor = staro.Item3
        End Try
    End Sub

    Private Shared Function Rijeci(ByVal sql As String) As List(Of Rijec)
        Dim r As New List(Of Rijec)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim t As New Rijec With {.Od = i}
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            ElseIf c = "["c OrElse c = "'"c Then
                ' The closing sign written twice stands for itself.
                Dim kraj = If(c = "["c, "]"c, "'"c)
                Dim sb As New StringBuilder
                Do
                    Dim e = sql.IndexOf(kraj, i + 1)
                    If e < 0 Then Throw New SqlGreska(105, "Unclosed quotation mark after the character string '" & sql.Substring(t.Od) & "'.")
                    sb.Append(sql, i + 1, e - i - 1)
                    i = e + 1
                    If i < sql.Length AndAlso sql(i) = kraj Then sb.Append(kraj) Else Exit Do
                Loop
                t.Vrsta = If(c = "["c, "b"c, "s"c)
                t.Tekst = sb.ToString()
            ElseIf Char.IsLetterOrDigit(c) OrElse "_@#".IndexOf(c) >= 0 Then
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".IndexOf(sql(i)) >= 0)
                    i += 1
                End While
                t.Vrsta = "w"c
                t.Tekst = sql.Substring(t.Od, i - t.Od)
            Else
                ' Comments, semicolons, N'' strings and double-quoted names each break into
                ' one-sign tokens here, so the statement parser does not skip or read them as SQL
                ' Server does.
                i += 1
                t.Vrsta = "p"c
                t.Tekst = c
            End If
            t.Kraj = i
            r.Add(t)
        End While
        Return r
    End Function

    Private Function Ima(ByVal rijec As String) As Boolean
        If P < T.Count AndAlso T(P).Vrsta <> "s"c AndAlso T(P).Vrsta <> "b"c AndAlso T(P).Tekst.Equals(rijec, StringComparison.OrdinalIgnoreCase) Then
            P += 1
            Return True
        End If
        Return False
    End Function

    Private Function Uzmi(Optional ByVal vrsta As String = "wbsp") As String
        If P >= T.Count OrElse vrsta.IndexOf(T(P).Vrsta) < 0 Then
            Throw New SqlGreska(102, "Incorrect syntax near '" & If(P < T.Count, T(P).Tekst, If(P > 0, T(P - 1).Tekst, "")) & "'.")
        End If
        P += 1
        Return T(P - 1).Tekst
    End Function

    Private Sub Treba(ByVal rijec As String)
        If Not Ima(rijec) Then Uzmi("")
    End Sub

    ' A name such as [a], Knjig.dbo.sysobjects or master..sysdatabases, one part a dot.
    Private Function Naziv() As List(Of String)
        Dim dijelovi As New List(Of String) From {Uzmi("wb")}
        While Ima(".")
            dijelovi.Add(If(P < T.Count AndAlso T(P).Vrsta <> "p"c, Uzmi("wb"), ""))
        End While
        Return dijelovi
    End Function

    ' A column definition or constraint: up to a comma or a closing parenthesis outside parentheses.
    Private Function Definicija() As String
        Dim od = P
        Dim dubina = 0
        While P < T.Count AndAlso Not (dubina = 0 AndAlso T(P).Vrsta = "p"c AndAlso (T(P).Tekst = "," OrElse T(P).Tekst = ")"))
            If T(P).Vrsta = "p"c AndAlso T(P).Tekst = "(" Then dubina += 1
            If T(P).Vrsta = "p"c AndAlso T(P).Tekst = ")" Then dubina -= 1
            P += 1
        End While
        If P = od Then Uzmi("")
        Return Izvor.Substring(T(od).Od, T(P - 1).Kraj - T(od).Od)
    End Function

    Private Function StupciTablice(ByVal tablica As String) As IEnumerable(Of String)
        Return File.ReadAllLines(tablica).Select(Function(l) Rijeci(l)(0).Tekst)
    End Function

    ' One statement; it does its work only when radi is True.
    Private Sub Naredba(ByVal radi As Boolean)
        ' Only USE, IF [NOT] EXISTS (SELECT ... WHERE ...), CREATE DATABASE, CREATE TABLE, DROP
        ' DATABASE, EXEC ('...') and ALTER TABLE ... ADD are known. Any other statement, INSERT
        ' and a standalone SELECT included, fails with error 102.
        Dim rijec = Uzmi("w").ToUpperInvariant()
        If rijec = "USE" Then
            Dim ime = Uzmi("wb")
            If radi Then
                If NadjiBazu(ime) Is Nothing Then Throw New SqlGreska(911, "Database '" & ime & "' does not exist. Make sure that the name is entered correctly.")
                Tekuca = NadjiBazu(ime)
            End If
        ElseIf rijec = "IF" Then
            Dim ne = Ima("NOT")
            Treba("EXISTS")
            Treba("(")
            Treba("SELECT")
            While Not Ima("FROM")
                Uzmi()
            End While
            Dim odakle = Naziv()
            Treba("WHERE")
            Dim uvjeti As New List(Of String())
            Do
                Dim stupac = Uzmi("wb")
                Treba("=")
                If Ima("object_id") Then
                    Treba("(")
                    Dim imeTablice = Uzmi("s")
                    Treba(")")
                    ' In this stub object_id gives the table's file name rather than a number.
                    ' That name matches the id column that Postoji builds from the same file name.
                    uvjeti.Add({stupac, If(radi, Path.GetFileName(NadjiTablicu(Tekuca, imeTablice)), Nothing)})
                Else
                    uvjeti.Add({stupac, Uzmi("s")})
                End If
            Loop While Ima("AND")
            Treba(")")
            Dim uvjet = radi AndAlso (Postoji(odakle, uvjeti) <> ne)
            If Ima("BEGIN") Then
                While Not Ima("END")
                    Naredba(uvjet)
                End While
            Else
                Naredba(uvjet)
            End If
        ElseIf rijec = "CREATE" AndAlso Ima("DATABASE") Then
            Dim ime = Uzmi("wb")
            If radi Then
                If NadjiBazu(ime) IsNot Nothing Then Throw New SqlGreska(1801, "Database '" & ime & "' already exists. Choose a different database name.")
                Directory.CreateDirectory(Path.Combine(Data, ime))
            End If
        ElseIf rijec = "CREATE" Then
            Treba("TABLE")
            ' The database and schema parts of the name are dropped, so the table is always made
            ' in the current database, where SQL Server would use the database that is named.
            Dim ime = Naziv().Last()
            Treba("(")
            Dim stupci As New List(Of String)
            Do
                Dim ogranicenje = Ima("CONSTRAINT")
                Dim d = Definicija()
                If Not ogranicenje Then stupci.Add(d)
            Loop While Ima(",")
            Treba(")")
            If radi Then
                If NadjiTablicu(Tekuca, ime) IsNot Nothing Then Throw New SqlGreska(2714, "There is already an object named '" & ime & "' in the database.")
                File.WriteAllLines(Path.Combine(Tekuca, ime), stupci)
            End If
        ElseIf rijec = "DROP" Then
            Treba("DATABASE")
            Dim ime = Uzmi("wb")
            If radi Then
                If NadjiBazu(ime) Is Nothing Then Throw New SqlGreska(3701, "Cannot drop the database '" & ime & "', because it does not exist or you do not have permission.")
                ' The folder is deleted even when another connection has this database as its
                ' current one, whereas SQL Server refuses to drop a database in use.
                Directory.Delete(NadjiBazu(ime), True)
            End If
        ElseIf rijec = "EXEC" AndAlso Ima("(") Then
            Dim sql = Uzmi("s")
            Treba(")")
            ' A USE inside the nested batch changes Tekuca, and that change stays after EXEC
            ' returns, because Izvrsi restores only the parser state. In SQL Server a USE inside
            ' EXEC lasts only for that EXEC.
            If radi Then Izvrsi(sql)
        ElseIf rijec = "ALTER" Then
            Treba("TABLE")
            Dim ime = Naziv().Last()
            Treba("ADD")
            Dim d = Definicija()
            If radi Then
                Dim tablica = NadjiTablicu(Tekuca, ime)
                If tablica Is Nothing Then Throw New SqlGreska(4902, "Cannot find the object """ & ime & """ because it does not exist or you do not have permissions.")
                Dim stupac = Rijeci(d)(0).Tekst
                If StupciTablice(tablica).Contains(stupac, StringComparer.OrdinalIgnoreCase) Then Throw New SqlGreska(2705, "Column names in each table must be unique. Column name '" & stupac & "' in table '" & ime & "' is specified more than once.")
                File.AppendAllLines(tablica, {d})
            End If
        Else
            P -= 1
            Uzmi("")
        End If
    End Sub

    Private Shared Function Redak(ByVal ParamArray kv As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To kv.Length - 1 Step 2
            d(kv(i)) = kv(i + 1)
        Next
        Return d
    End Function

    ' Whether a row of sysdatabases, sysobjects or syscolumns meets every condition (column, value).
    Private Function Postoji(ByVal odakle As List(Of String), ByVal uvjeti As List(Of String())) As Boolean
        Dim baza = Tekuca
        If odakle.Count > 2 Then
            baza = NadjiBazu(odakle(0))
            If baza Is Nothing Then Throw New SqlGreska(911, "Database '" & odakle(0) & "' does not exist. Make sure that the name is entered correctly.")
        End If
        Dim redovi As New List(Of Dictionary(Of String, String))
        Select Case odakle.Last().ToLowerInvariant()
            Case "sysdatabases"
                For Each d In Directory.GetDirectories(Data)
                    redovi.Add(Redak("name", Path.GetFileName(d)))
                Next
            Case "sysobjects"
                For Each f In Directory.GetFiles(baza)
                    redovi.Add(Redak("name", Path.GetFileName(f), "id", Path.GetFileName(f), "type", "U"))
                Next
            Case "syscolumns"
                For Each f In Directory.GetFiles(baza)
                    For Each s In StupciTablice(f)
                        redovi.Add(Redak("id", Path.GetFileName(f), "name", s))
                    Next
                Next
            Case Else
                Throw New SqlGreska(208, "Invalid object name '" & String.Join(".", odakle) & "'.")
        End Select
        Return redovi.Any(Function(r) uvjeti.All(Function(u)
                                                      If Not r.ContainsKey(u(0)) Then Throw New SqlGreska(207, "Invalid column name '" & u(0) & "'.")
                                                      Return String.Equals(r(u(0)), u(1), StringComparison.OrdinalIgnoreCase)
                                                  End Function))
    End Function
End Class
