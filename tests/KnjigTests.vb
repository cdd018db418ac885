' The Knjig program's start and its client for the back-end web service.
Public Class KnjigTests

    <Fact>
    Public Sub Start_OpensFrmGlavnaAndEndsWhenItCloses()
        ' MyApplication is not public, so its type is looked up by name and created with nonPublic
        ' True; aplikacija is an Object, so the Run call below is late bound.
        Dim aplikacija = Activator.CreateInstance(GetType(Knjig.frmGlavna).Assembly.GetType("Knjig.localhost.My.MyApplication"), True)
        Dim otvoren As Form = Nothing
        ' The handler removes itself first so it runs only once, at the first idle moment after
        ' the message loop has started and the main form is open; closing that form ends Run.
        Dim zatvori As EventHandler = Sub(o, e)
                                          RemoveHandler Application.Idle, zatvori
                                          otvoren = Application.OpenForms(0)
                                          otvoren.Close()
                                      End Sub
        AddHandler Application.Idle, zatvori
        ' Run blocks until the idle handler has closed the form.
        aplikacija.Run(New String() {})
        Assert.IsType(Of Knjig.frmGlavna)(otvoren)
    End Sub

    <Fact>
    Public Sub NordazaService1_AnswersDirectlyAndAsynchronously()
        Dim servis As New Knjig.localhost.NordazaService1
        Assert.Equal(5, servis.obaviSQLkomandu("CREATE DATABASE Klijent", StandIn.ConnStr))
        ' The synchronous BazaPostoji gives 5 for an existing database and 0 for a missing one.
        Assert.Equal(5, servis.BazaPostoji("Klijent", StandIn.ConnStr))
        Assert.Equal(0, servis.BazaPostoji("Nema", StandIn.ConnStr))

        ' The count of 2 needs one Signal from each completed event, and the 30000 ms limit makes
        ' the test fail instead of hanging.
        Dim gotovo As New CountdownEvent(2)
        Dim sql As Knjig.localhost.obaviSQLkomanduCompletedEventArgs = Nothing
        Dim baza As Knjig.localhost.BazaPostojiCompletedEventArgs = Nothing
        AddHandler servis.obaviSQLkomanduCompleted, Sub(o, e)
                                                        sql = e
                                                        gotovo.Signal()
                                                    End Sub
        AddHandler servis.BazaPostojiCompleted, Sub(o, e)
                                                    baza = e
                                                    gotovo.Signal()
                                                End Sub
        ' The third argument is user state, handed back unchanged in UserState.
        servis.obaviSQLkomanduAsync("DROP DATABASE Klijent", StandIn.ConnStr, "stanje")
        servis.BazaPostojiAsync("master", StandIn.ConnStr)
        Assert.True(gotovo.Wait(30000))
        Assert.Equal(5, sql.Result)
        Assert.Equal("stanje", sql.UserState)
        Assert.Equal(5, baza.Result)
        Assert.False(Directory.Exists(Path.Combine(StandIn.Data, "Klijent")))
    End Sub

    <Fact>
    Public Sub NordazaService1_AsyncCallWhereNothingListens_HasErrorAndResultThrows()
        ' The Url points at port 1, where nothing listens, so the call can only fail.
        Dim servis As New Knjig.localhost.NordazaService1 With {.Url = "http://localhost:1/NordazaService1.asmx"}
        Dim gotovo As New ManualResetEventSlim
        Dim odgovor As Knjig.localhost.obaviSQLkomanduCompletedEventArgs = Nothing
        AddHandler servis.obaviSQLkomanduCompleted, Sub(o, e)
                                                        odgovor = e
                                                        gotovo.Set()
                                                    End Sub
        servis.obaviSQLkomanduAsync("CREATE DATABASE Nitko", StandIn.ConnStr)
        Assert.True(gotovo.Wait(30000))
        Assert.NotNull(odgovor.Error)
        ' When Error is set, reading Result raises the failure wrapped in a
        ' TargetInvocationException.
        Assert.Throws(Of Reflection.TargetInvocationException)(Function() odgovor.Result)
    End Sub
End Class
