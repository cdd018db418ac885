' Module Funkcije's helpers: the XML settings file, row searches, button images, App_path and
' Test.
Public Class PomocneTests

    Private Shared Function Datoteka(ByVal xml As String) As String
        Dim f = Path.GetTempFileName()
        File.WriteAllText(f, xml)
        Return f
    End Function

    ''' <summary>
    ''' Row 0 is empty (DBNull), so each search must pass over it.
    ''' </summary>
    Private Shared Function Artikli() As DataTable
        ' The table is added to a new DataSet, so t.DataSet is not Nothing for the searches that
        ' take one.
        Dim t = New DataSet().Tables.Add("Art")
        t.Columns.Add("Naziv")
        ' After this empty row the names sit at positions Alfa 1, Beta 2 and Gama 3.
        t.Rows.Add()
        For Each n In {"Alfa", "Beta", "Gama"}
            t.Rows.Add(n)
        Next
        Return t
    End Function

    <Fact>
    Public Sub Stavka_IsAddedFoundAndChanged()
        Dim f = Datoteka("<Postava />")
        ' Items are Stavka elements under the Postava root, keyed by their type attribute, as the
        ' XPath below reads them.
        dodaj_stavku(f, "Server", "localhost")
        Assert.True(StavkaPostoji(f, "Server"))
        PromijeniStavku(f, "Server", "drugi")
        Dim doc As New Xml.XmlDocument
        doc.Load(f)
        Assert.Equal("drugi", doc.SelectSingleNode("/Postava/Stavka[@type='Server']").InnerText)
    End Sub

    <Fact>
    Public Sub MissingStavkaOrPostava_LeavesTheFileAsItIs()
        Dim f = Datoteka("<Postava><Stavka type=""A"">1</Stavka></Postava>")
        Assert.False(StavkaPostoji(f, "B"))
        ' Reading and changing a missing item must not throw; the read value is not used.
        ProcitajStavku(f, "B")
        PromijeniStavku(f, "B", "2")
        ' Tekst joins all inner text, so "1" shows that A is unchanged and no B was added.
        Assert.Equal("1", Tekst(f))
        Dim g = Datoteka("<Druga />")
        Assert.False(StavkaPostoji(g, "A"))
        ' With a root other than Postava, dodaj_stavku must leave the file text exactly as it was.
        dodaj_stavku(g, "A", "1")
        Assert.Equal("<Druga />", File.ReadAllText(g))
    End Sub

    Private Shared Function Tekst(ByVal f As String) As String
        Dim doc As New Xml.XmlDocument
        doc.Load(f)
        Return doc.DocumentElement.InnerText
    End Function

    <Fact>
    Public Sub ExactSearch_FindsTheRowElseMinusOne()
        Dim t = Artikli()
        Assert.Equal(2, NadjiPozZaBrisati(t.DataSet, t, "Naziv", "Beta"))
        ' The DataTable search is case-sensitive, so "beta" misses, and a Nothing DataSet also
        ' gives -1.
        Assert.Equal(-1, NadjiPozZaBrisati(t.DataSet, t, "Naziv", "beta"))
        Assert.Equal(-1, NadjiPozZaBrisati(Nothing, t, "Naziv", "Beta"))
        ' The DataView search ignores case but matches the whole value, so "BETA" finds row 2
        ' while "Bet" finds nothing.
        Assert.Equal(2, NadjiPozDVZaBrisati(t.DefaultView, "Naziv", "BETA"))
        Assert.Equal(-1, NadjiPozDVZaBrisati(t.DefaultView, "Naziv", "Bet"))
    End Sub

    <Fact>
    Public Sub PrefixSearch_FindsTheFirstRowElseMinusOne()
        Dim t = Artikli()
        ' The Like variants match a prefix: "Ga" finds Gama at 3; again the table search is
        ' case-sensitive and the DataView search is not.
        Assert.Equal(3, NadjiPozLikeZaBrisati(t.DataSet, t, "Naziv", "Ga"))
        Assert.Equal(-1, NadjiPozLikeZaBrisati(t.DataSet, t, "Naziv", "ga"))
        Assert.Equal(3, NadjiPozDVLike(t.DefaultView, "Naziv", "ga"))
        Assert.Equal(-1, NadjiPozDVLike(t.DefaultView, "Naziv", "Zeta"))
    End Sub

    <Fact>
    Public Sub FindRow_MovesTheCurrencyManager()
        Dim t = Artikli()
        Dim bc As New BindingContext
        ' The BindingContext supplies the table's CurrencyManager, and a hit moves its Position to
        ' the row that was found.
        Dim cm = CType(bc(t), CurrencyManager)
        Assert.Equal(2, _findRow("Beta", "Naziv", cm))
        Assert.Equal(2, cm.Position)
        Assert.Equal(3, _findRowLike("ga", "Naziv", cm))
        Assert.Equal(3, cm.Position)
        Assert.Equal(-1, _findRow("Zeta", "Naziv", cm))
        Assert.Equal(-1, _findRowLike("Zeta", "Naziv", cm))
    End Sub

    <Fact>
    Public Sub SrediDugmadImages_MakesTheImagesTransparent()
        Dim slika As New Bitmap(2, 2)
        Using g = Graphics.FromImage(slika)
            g.Clear(Color.Red)
        End Using
        Dim frm As New Form
        ' The TextBox checks that controls other than buttons are passed over.
        frm.Controls.Add(New TextBox)
        frm.Controls.Add(New Button With {.Image = slika})
        SrediDugmadImages(frm)
        ' The image is red all over, so an alpha of 0 at (0, 0) shows that the button's image was
        ' changed in place.
        Assert.Equal(0, slika.GetPixel(0, 0).A)
    End Sub

    <Fact>
    Public Sub AppPathAndTest()
        Assert.Equal(AppDomain.CurrentDomain.BaseDirectory, App_path())
        ' Test appends "AAA" to its argument.
        Assert.Equal("RijecAAA", Test("Rijec"))
    End Sub
End Class
