' Creates a SQL Server database named after the caller's argument if it is missing, then creates
' the seven tables ListPart, Jedinice, Odjeli, ListArt, KonPlan, Zaposleni and Skladista inside
' it, each only when absent. FormirajBazuListe first builds every T-SQL batch as a string. It then
' sends the batches one by one in a fixed order, either through the web service or through
' DAcc.obaviSQLkomanduLok, as chosen by the shared flag PREKO_WEB_SERVISA, always with the shared
' connection string TConnStr. The database batch must go first because every table batch switches
' into that database with USE.
Imports System.Data.SqlClient
Partial Module Funkcije

    ''' <summary>
    ''' The argument is not validated here; whatever it holds is quoted and placed into every batch.
    ''' Calling the method again for an existing database only reruns the checks, since every CREATE
    ''' is guarded by IF NOT EXISTS.
    ''' </summary>
    Public Sub FormirajBazuListe(ByVal TIMELIST As String)
        Try
            ' Bracket-quoted identifier form: a closing bracket is doubled so it cannot end the
            ' identifier early, e.g. Fir]ma becomes [Fir]]ma]. It is used wherever the name
            ' appears as an identifier: CREATE DATABASE, USE and the three-part sysobjects name.
            Dim imeBaze As String = "[" & Replace(TIMELIST, "]", "]]") & "]"
            ' String-literal form for the sysdatabases lookup: single quotes are doubled, so
            ' O'Neil is compared as 'O''Neil'. The two forms are not interchangeable, because the
            ' bracketed one would not match the plain text in the Name column.
            Dim imeBazeTekst As String = Replace(TIMELIST, "'", "''")

            ' Creates the database only when no row in master..sysdatabases has that name, so an
            ' existing database and its data are left as they are.
            Dim bazaDDL As String = "IF NOT EXISTS (SELECT * FROM master..sysdatabases WHERE Name = '" & imeBazeTekst & "')" & vbCrLf & _
                                "BEGIN" & vbCrLf & "CREATE DATABASE " & imeBaze & vbCrLf & _
                                "END"
            ' Each table batch starts with USE because the CREATE TABLE inside it is unqualified;
            ' without it the table would land in whatever database the connection is using. The
            ' existence test uses the three-part name, so it looks in the new database either way.
            ' Every table gets a bigint IDENTITY Counter as its clustered primary key. The
            ' constraint names differ per table because SQL Server requires constraint names to be
            ' unique within a schema.
            Dim listTABLE As String = "USE " & imeBaze & vbCrLf & _
                                "IF NOT EXISTS (SELECT * FROM " & imeBaze & ".dbo.sysobjects WHERE Name = 'ListPart') " & _
                                "BEGIN" & vbCrLf & _
                                "CREATE TABLE ListPart (Counter bigint IDENTITY," & _
                    "Broj Int," & _
                "StrBroj NVarChar(20)," & _
                "ime_firme NVarChar(80)," & _
                "Tip Int," & _
                "Ime_partnera NVarChar(100)," & _
                "Sjediste NVarChar(30)," & _
                "Adresa NVarChar(30)," & _
                "Ziroracun NVarChar(20)," & _
                "Tel NVarChar(20)," & _
                "Fax NVarChar(30)," & _
                "Ime_osobe NVarChar(30)," & _
                "Matbr NVarChar(15)," & _
                "Post_broj NVarChar(7)," & _
                "Drzava NVarChar(15)," & _
                "Banka NVarChar(60)," & _
                "RacBank NVarChar(30)," & _
                "RabKat Int," & _
                "NacinPlac NVarChar(30)," & _
                "OsigurPlac NVarChar(20)," & _
                "PocSt Real," & _
                "Opis VarChar(4000)," & _
                "Email NVarChar(40)," & _
                "Banka2 NVarChar(70)," & _
                "Www NVarChar(40)," & _
                "RBkom Int," & _
                "NazivKom NVarChar(30)," & _
                "RegBroj NVarChar(20)," & _
                "Sifradjel NVarChar(30)," & _
                "ObvPDVa BIT," & _
                "Poljoprivrednik BIT," & _
                "CONSTRAINT [PA_Counter] PRIMARY KEY CLUSTERED(Counter))" & _
                "END"

            ' Unlike the ListPart check, this check and the ones after it also require TYPE = 'u',
            ' so only a user table of that name counts as present.
            Dim jediniceTABLE As String = "USE " & imeBaze & vbCrLf & _
                                "IF NOT EXISTS (SELECT * FROM " & imeBaze & ".dbo.sysobjects WHERE Name = 'Jedinice' AND TYPE = 'u')" & vbCrLf & _
                                "BEGIN" & vbCrLf & _
                                "CREATE TABLE Jedinice (Counter bigint IDENTITY," & _
                "Red_br Int," & _
                "Naziv NVarChar(80)," & _
                "CONSTRAINT [JD_Counter] PRIMARY KEY CLUSTERED(Counter))" & _
                "END"

            Dim odjeliTABLE As String = "USE " & imeBaze & vbCrLf & _
                                "IF NOT EXISTS (SELECT * FROM " & imeBaze & ".dbo.sysobjects WHERE Name = 'Odjeli' AND TYPE = 'u')" & vbCrLf & _
                                "BEGIN" & vbCrLf & _
                                "CREATE TABLE Odjeli (Counter bigint IDENTITY," & _
                "RbJed Int," & _
                "Red_br Int," & _
                "Naziv NVarChar(80)," & _
                "CONSTRAINT [OD_Counter] PRIMARY KEY CLUSTERED(Counter))" & _
                "END"

            ' Numeric columns here such as PC, StopaPDV and Rabat1 to Rabat5 are Real, a 4-byte
            ' approximate type, so stored values can differ slightly from the entered decimals.
            Dim listArtTABLE As String = "USE " & imeBaze & vbCrLf & _
                                "IF NOT EXISTS (SELECT * FROM " & imeBaze & ".dbo.sysobjects WHERE Name = 'ListArt' AND TYPE = 'u')" & vbCrLf & _
                                "BEGIN" & vbCrLf & _
                                "CREATE TABLE ListArt (Counter bigint IDENTITY," & _
                "Sifra NVarChar(30)," & _
                "Naziv NVarChar(100)," & _
                "BarKod NVarChar(15)," & _
                "Artikl NVarChar(80)," & _
                "Spec NVarChar(80)," & _
                "SifraGrupe NVarChar(15)," & _
                "Jed_mj NVarChar(5)," & _
                "Tbr NVarChar(5)," & _
                "Grupa NVarChar(15)," & _
                "PC Real," & _
                "PCVal Real," & _
                "StopaPDV Real," & _
                "PCsaPDV Real," & _
                "Opis VarChar(4000)," & _
                "Status Int," & _
                "Mjera real," & _
                "Proizvodac NVarChar(80)," & _
                "Rabat1 Real," & _
                "Rabat2 Real," & _
                "Rabat3 Real," & _
                "Rabat4 Real," & _
                "Rabat5 Real," & _
                "MinKol real," & _
                "MRabat1 real," & _
                "MRabat2 real," & _
                "MRabat3 real," & _
                "MRabat4 real," & _
                "MRabat5 real," & _
                "CarnStopa real," & _
                "MPC Real," & _
                "CONSTRAINT [LA_Counter] PRIMARY KEY CLUSTERED(Counter))" & _
                "END"

            Dim konPlanTABLE As String = "USE " & imeBaze & vbCrLf & _
                                "IF NOT EXISTS (SELECT * FROM " & imeBaze & ".dbo.sysobjects WHERE Name = 'KonPlan' AND TYPE = 'u')" & vbCrLf & _
                                "BEGIN" & vbCrLf & _
                                "CREATE TABLE KonPlan (Counter bigint IDENTITY," & _
                "Konto NVarChar(30)," & _
                "KonStr NVarChar(100)," & _
                "Opis NVarChar(100)," & _
                "Bilj NVarChar(500)," & _
                "CONSTRAINT [KP_Counter] PRIMARY KEY CLUSTERED(Counter))" & _
                "END"

            ' The Zaposleni and Skladista batches follow the same guarded pattern. Adding a table
            ' means adding both a batch string like these and a matching send block below, placed
            ' after the database step.
            Dim zaposleniTABLE As String = "USE " & imeBaze & vbCrLf & _
                                "IF NOT EXISTS (SELECT * FROM " & imeBaze & ".dbo.sysobjects WHERE Name = 'Zaposleni' AND TYPE = 'u')" & vbCrLf & _
                                "BEGIN" & vbCrLf & _
                                "CREATE TABLE Zaposleni (Counter bigint IDENTITY," & _
                                "Red_br Int," & _
                                "Status Int," & _
                                "Ime NVarChar(100)," & _
                                "Sifra NVarChar(10)," & _
                                "StatDozv Int," & _
                                "CONSTRAINT [ZP_Counter] PRIMARY KEY CLUSTERED(Counter))" & _
                                "END"

            Dim skladistaTABLE As String = "USE " & imeBaze & vbCrLf & _
                                "IF NOT EXISTS (SELECT * FROM " & imeBaze & ".dbo.sysobjects WHERE Name = 'Skladista' AND TYPE = 'u')" & vbCrLf & _
                                "BEGIN" & vbCrLf & _
                                "CREATE TABLE Skladista (Counter bigint IDENTITY," & _
                                "Red_br Int," & _
                                "ImeSkl NVarChar(100)," & _
                                "KontoSkl NVarChar(30)," & _
                                "KontoRuc NVarChar(30)," & _
                                "Tip Int," & _
                                "ImeTipa NVarChar(30)," & _
                                "CONSTRAINT [SKL_Counter] PRIMARY KEY CLUSTERED(Counter))" & _
                                "END"

            ' The service proxy is created before any branch but is used only when
            ' PREKO_WEB_SERVISA is True; the local path never touches it.
            Dim ADServis As New localhost.NordazaService1
            ' Sends the current Windows user's credentials with each service call.
            ADServis.Credentials = System.Net.CredentialCache.DefaultCredentials

            ' Every send compares the returned value with 5 and shows a message for any other
            ' value. A failure does not stop the sequence: the remaining batches are still sent,
            ' each with its own check.
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(bazaDDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                ' Local path: the same batch and connection string go through
                ' DAcc.obaviSQLkomanduLok instead of the web service, with the same result test.
                If DAcc.obaviSQLkomanduLok(bazaDDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            ' From here on, the only ordering rule is that the database already exists. The table
            ' batches do not reference one another, so their relative order could change.
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(listTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(listTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(jediniceTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(jediniceTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(odjeliTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(odjeliTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(listArtTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(listArtTABLE, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            ' From this step on, each message names its table, so a failure here can be traced to
            ' a step. The first five steps share one generic text and cannot be told apart.
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(konPlanTABLE, TConnStr) <> 5 Then
                    MsgBox("KonPlan Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(konPlanTABLE, TConnStr) <> 5 Then
                    MsgBox("KonPlan Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(zaposleniTABLE, TConnStr) <> 5 Then
                    MsgBox("Zaposleni Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(zaposleniTABLE, TConnStr) <> 5 Then
                    MsgBox("Zaposleni Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(skladistaTABLE, TConnStr) <> 5 Then
                    MsgBox("Skladišta Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(skladistaTABLE, TConnStr) <> 5 Then
                    MsgBox("Skladišta Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one raised by the service proxy or by DAcc, ends the
            ' sequence at that step. Batches not yet sent are skipped, and only the exception
            ' message is shown.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Module
