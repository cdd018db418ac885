' Stand-in for the back-end web service NordazaService1, which is not part of this project. It
' answers SOAP 1.1 document/literal requests (namespace http://tempuri.org/) on
' http://localhost/NordazaService1.asmx for the two operations that the project calls, and does
' their work on its side with SqlClient on the connection string it is given: 5 when done, 0 on
' a SqlException, 1 on any other error.
Public Module NordazaService
    Private Const Ns = "http://tempuri.org/"

    ''' <summary>
    ''' Starts both stand-ins: stubs.exe DATAFOLDER LOGIN PASSWORD.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim server As New SqlServer(args(0), args(1), args(2))
        server.Start()
        Dim slusa As New HttpListener
        slusa.Prefixes.Add("http://localhost:80/")
        slusa.Start()
        Console.WriteLine("SQL Server stand-in on localhost:1433, NordazaService1 stand-in on http://localhost/NordazaService1.asmx")
        Do
            Dim zahtjev = slusa.GetContext()
            ThreadPool.QueueUserWorkItem(Sub(o) Odgovori(zahtjev))
        Loop
    End Sub

    Private Sub Odgovori(ByVal zahtjev As HttpListenerContext)
        Dim odgovor = zahtjev.Response
        Try
            If Not zahtjev.Request.Url.AbsolutePath.Equals("/NordazaService1.asmx", StringComparison.OrdinalIgnoreCase) Then
                odgovor.StatusCode = 404
                odgovor.Close()
                Return
            End If
            Dim doc As New XmlDocument
            doc.Load(zahtjev.Request.InputStream)
            Dim operacija As XmlElement = doc.SelectSingleNode("/*[local-name()='Envelope']/*[local-name()='Body']/*")
            Dim ime = If(operacija?.NamespaceURI = Ns, operacija.LocalName, "")
            Dim arg = Function(n As String) operacija(n, Ns)?.InnerText
            Dim rezultat As Integer
            If ime = "obaviSQLkomandu" Then
                rezultat = Izvedi(Sub()
                                        Using conn As New SqlConnection(arg("T_CONNECTION_STRING")), comm As New SqlCommand(arg("TekSqlString"), conn)
                                            conn.Open()
                                            comm.ExecuteNonQuery()
                                        End Using
                                    End Sub)
            ElseIf ime = "BazaPostoji" Then
                rezultat = Izvedi(Sub()
                                        Dim csb As New SqlConnectionStringBuilder(arg("T_CONNECTION_STRING"))
                                        csb.InitialCatalog = arg("ImeBaze")
                                        csb.Pooling = False
                                        Using conn As New SqlConnection(csb.ConnectionString)
                                            conn.Open()
                                        End Using
                                    End Sub)
            Else
                Posalji(odgovor, 500, "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>Unknown operation</faultstring></soap:Fault>")
                Return
            End If
            Posalji(odgovor, 200, "<" & ime & "Response xmlns=""" & Ns & """><" & ime & "Result>" & rezultat & "</" & ime & "Result></" & ime & "Response>")
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            odgovor.Abort()
        End Try
    End Sub

    Private Function Izvedi(ByVal rad As Action) As Integer
        Try
            rad()
            Return 5
        Catch ex As SqlException
            Console.WriteLine(ex.Message)
            Return 0
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    Private Sub Posalji(ByVal odgovor As HttpListenerResponse, ByVal status As Integer, ByVal tijelo As String)
        Dim b = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & tijelo & "</soap:Body></soap:Envelope>")
        odgovor.StatusCode = status
        odgovor.ContentType = "text/xml; charset=utf-8"
        odgovor.ContentLength64 = b.Length
        odgovor.OutputStream.Write(b, 0, b.Length)
        odgovor.Close()
    End Sub
End Module
