''' <summary>
''' The local route of module Funkcije: the same work as the web service NordazaService1, done
''' here with SqlClient. Each answer is 5 when done, 0 on a SqlException, 1 on any other error.
''' </summary>
Public Class DataAccess

    Public Function obaviSQLkomanduLok(ByVal TekSqlString As String, ByVal T_CONNECTION_STRING As String) As Integer
        Return obaviSQLkomanduPrivr(TekSqlString, T_CONNECTION_STRING)
    End Function

    ''' <summary>
    ''' Opens database ImeBaze on the server of T_CONNECTION_STRING, without a message. The
    ''' connection is not pooled, so no idle connection keeps that database in use.
    ''' </summary>
    Public Function BazaPostojiLok(ByVal ImeBaze As String, ByVal T_CONNECTION_STRING As String) As Integer
        Try
            Dim csb As New SqlConnectionStringBuilder(T_CONNECTION_STRING)
            csb.InitialCatalog = ImeBaze
            csb.Pooling = False
            Using conn As New SqlConnection(csb.ConnectionString)
                conn.Open()
            End Using
            Return 5
        Catch ex As SqlException
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function
End Class
