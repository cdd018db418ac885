' Module Funkcije's database jobs, through DataAccess (False) and through the web
' service NordazaService1 (True), against the SQL Server stand-in.
Public Class BazaTests

    ''' <summary>
    ''' Each theory runs twice, once with web False and once with web True, and the Boolean is
    ''' appended to every database name (for example "FinFalse" and "FinTrue"), so the two runs
    ''' never share a database.
    ''' </summary>
    <Theory, InlineData(False), InlineData(True)>
    Public Sub DodajBazu_CreatesTheDatabaseOnce(ByVal web As Boolean)
        StandIn.Postavi(web)
        DodajBazu("Fin" & web)
        ' The second call hits a database that already exists and must pass without an error.
        DodajBazu("Fin" & web)
        ' StandIn shows each database as a folder under StandIn.Data named after it.
        Assert.True(Directory.Exists(Path.Combine(StandIn.Data, "Fin" & web)))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub DodajTablicu_CreatesTheTableOnceWithColumnPrvi(ByVal web As Boolean)
        StandIn.Postavi(web)
        DodajBazu("Tab" & web)
        DodajTablicu("Tab" & web, "Artikli")
        ' Repeating the call must not add a second table or a second column line, since the file
        ' holds one line per column.
        DodajTablicu("Tab" & web, "Artikli")
        Assert.Equal({"Prvi Int NOT NULL"}, StandIn.Tablica("Tab" & web, "Artikli"))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub DodajPolje_AddsTheColumnOnce(ByVal web As Boolean)
        StandIn.Postavi(web)
        DodajBazu("Pol" & web)
        DodajTablicu("Pol" & web, "Artikli")
        DodajPolje("Pol" & web, "Artikli", "Naziv", "NVarChar(30)")
        ' The repeated DodajPolje adds no second Naziv line, and the new column comes back with
        ' its name in square brackets after the Prvi column.
        DodajPolje("Pol" & web, "Artikli", "Naziv", "NVarChar(30)")
        Assert.Equal({"Prvi Int NOT NULL", "[Naziv] NVarChar(30)"}, StandIn.Tablica("Pol" & web, "Artikli"))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub FormirajBazuKnjig_CreatesItsFiveTables(ByVal web As Boolean)
        StandIn.Postavi(web)
        ' Knjig has a fixed name with no suffix, so it is dropped first and both the False and the
        ' True run start without it.
        Funkcije.BrisiBazu("Knjig")
        FormirajBazuKnjig()
        FormirajBazuKnjig()
        ' Tablice sorts the file names, so the expected list is alphabetical, not in the order the
        ' tables were made.
        Assert.Equal({"Firme", "Skladista", "Tecajevi", "UredTab", "Valute"}, StandIn.Tablice("Knjig"))
        Assert.Equal({"Counter bigint IDENTITY", "Red_br Int", "Valuta NVarChar(10)"}, StandIn.Tablica("Knjig", "Valute"))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub FormirajBazuListe_CreatesItsSevenTables(ByVal web As Boolean)
        StandIn.Postavi(web)
        FormirajBazuListe("Lista" & web)
        FormirajBazuListe("Lista" & web)
        Assert.Equal({"Jedinice", "KonPlan", "ListArt", "ListPart", "Odjeli", "Skladista", "Zaposleni"}, StandIn.Tablice("Lista" & web))
        ' Only the column count of ListPart is checked, as one line per column.
        Assert.Equal(31, StandIn.Tablica("Lista" & web, "ListPart").Length)
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub BrisiBazu_DropsTheDatabaseIfItExists(ByVal web As Boolean)
        StandIn.Postavi(web)
        DodajBazu("Bris" & web)
        Funkcije.BrisiBazu("Bris" & web)
        ' Dropping a database that is already gone must not throw.
        Funkcije.BrisiBazu("Bris" & web)
        Assert.False(Directory.Exists(Path.Combine(StandIn.Data, "Bris" & web)))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub BazaPostoji_IsTrueOnlyForADatabaseThatOpens(ByVal web As Boolean)
        StandIn.Postavi(web)
        DodajBazu("Ima" & web)
        Assert.True(BazaPostoji("Ima" & web))
        Assert.False(BazaPostoji("Nema"))
        ' An unknown keyword makes the connection string unusable, and BazaPostoji must answer
        ' False rather than throw.
        Funkcije.TConnStr = "Server=localhost;Nepoznato=1"
        Assert.False(BazaPostoji("master"))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub ImaLiSQLServer_IsTrueOnlyWhenTheServerTakesTheLogin(ByVal web As Boolean)
        StandIn.Postavi(web)
        Assert.True(ImaLiSQLServer())
        ' A wrong password must turn the answer to False.
        Funkcije.Password = "pogresna"
        Assert.False(ImaLiSQLServer())
        ' Postavi runs again to restore the right password, so only the server name is wrong; port
        ' 1 of localhost has no server on it.
        StandIn.Postavi(web)
        Funkcije.ImeServera = "localhost,1"
        Assert.False(ImaLiSQLServer())
    End Sub

    <Fact>
    Public Sub obaviSQLkomanduPrivr_RunsTheCommand()
        ' This call takes its connection string as an argument, so it needs no Postavi; the test
        ' expects 5 back on success.
        Assert.Equal(5, obaviSQLkomanduPrivr("CREATE DATABASE Privr", StandIn.ConnStr))
        Assert.True(Directory.Exists(Path.Combine(StandIn.Data, "Privr")))
    End Sub
End Class
