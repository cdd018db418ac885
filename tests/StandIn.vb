<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The stand-ins that the test command (tests/run) starts: their data folder, login and password.
''' </summary>
Public Module StandIn
    Public ReadOnly Data As String = Environment.GetEnvironmentVariable("STUB_DATA")
    Public Const Login = "sa", Lozinka = "Tajna.1"
    Public ReadOnly ConnStr As String = "Server=localhost;Database=master;User Id=" & Login & ";Password=" & Lozinka & ";"

    ''' <summary>
    ''' Points module Funkcije at the stand-ins, through the web service or locally.
    ''' </summary>
    Public Sub Postavi(ByVal web As Boolean)
        Funkcije.PREKO_WEB_SERVISA = web
        Funkcije.TConnStr = ConnStr
        Funkcije.ImeServera = "localhost"
        Funkcije.Authent = 0
        Funkcije.LoginID = Login
        Funkcije.Password = Lozinka
    End Sub

    Public Function Tablica(ByVal baza As String, ByVal ime As String) As String()
        Return File.ReadAllLines(Path.Combine(Data, baza, ime))
    End Function

    Public Function Tablice(ByVal baza As String) As String()
        Return Directory.GetFiles(Path.Combine(Data, baza)).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function
End Module
