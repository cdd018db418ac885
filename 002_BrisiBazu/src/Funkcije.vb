' Provides shared helpers for a Windows Forms program: it creates a SQL Server database, table or
' column on demand, builds the fixed Knjig database with its five tables, and finds a row's
' position in a DataTable or DataView. Each DDL method builds a T-SQL batch guarded by IF NOT
' EXISTS, so running it again leaves existing objects alone. The batch goes either through the
' NordazaService1 web service or through the module-wide DataAccess instance, as PREKO_WEB_SERVISA
' chooses, with TConnStr as the connection string. Those settings must be set before any DDL
' method is called. The DDL methods are Subs that report failures only in message boxes, so
' callers get no result to check.
Imports System.Web
Imports System.Net.Mail
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports C1.Win.C1TrueDBGrid
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Public Partial Module Funkcije
    ''' <summary>
    ''' One DataAccess instance is shared by every local-route call in the module and lives as long
    ''' as the module does.
    ''' </summary>
    Dim WithEvents DAcc As New DataAccess
    ''' <summary>
    ''' Settings that the library's caller sets: True sends the SQL through the web service
    ''' NordazaService1, False runs it here through DataAccess. TConnStr is the connection string
    ''' of both routes; ImaLiSQLServer builds its own from ImeServera, Authent (1 = Windows
    ''' login), LoginID and Password.
    ''' </summary>
    Public PREKO_WEB_SERVISA As Boolean
    Public TConnStr, ImeServera, LoginID, Password As String
    Public Authent As Integer
    ''' <summary>
    ''' Quotes an identifier for T-SQL by wrapping it in brackets and doubling each closing bracket,
    ''' so a name like ab]c becomes [ab]]c] and cannot end the identifier early.
    ''' </summary>
    Private Function SqlIme(ByVal ime As Object) As String
        Return "[" & CStr(ime).Replace("]", "]]") & "]"
    End Function
    ''' <summary>
    ''' Turns a value into a T-SQL string literal by wrapping it in single quotes and doubling each
    ''' quote inside, so it's becomes 'it''s'.
    ''' </summary>
    Private Function SqlTekst(ByVal tekst As Object) As String
        Return "'" & CStr(tekst).Replace("'", "''") & "'"
    End Function
    ''' <summary>
    ''' Appends AAA to the argument and returns the result; because the parameter is ByVal, the
    ''' caller's variable keeps its old value.
    ''' </summary>
    Function Test(ByVal rijec)
        rijec = rijec + "AAA"
        Return rijec
    End Function
    Public Sub DodajBazu(ByVal TBAZA)

        Try
            ' Example: for TBAZA = a'b] the check compares Name with 'a''b]', and the statement
            ' becomes CREATE DATABASE [a'b]]]. Each helper applies the escaping that fits its
            ' place in the SQL.
            Dim DDL As String = "IF NOT EXISTS (SELECT * FROM master..sysdatabases WHERE Name = " & SqlTekst(TBAZA) & ")" & VbCrLf & _
                "BEGIN" & VbCrLf & _
                "CREATE DATABASE " & SqlIme(TBAZA) & VbCrLf & _
                "END"

            ' The service proxy is built on both routes, but only the web-service branch uses it.
            Dim ADServis As New localhost.NordazaService1

            If PREKO_WEB_SERVISA = True Then
                ' DefaultCredentials sends the current Windows identity of the process to the
                ' service.
                ADServis.Credentials = System.Net.CredentialCache.DefaultCredentials
                ' Only a return value of 5 counts as success here. Any other value shows a generic
                ' message, and the method then returns normally.
                If ADServis.obaviSQLkomandu(DDL, TConnStr) <> 5 Then
                    MsgBox("Greska sa SQL serverom")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL, TConnStr) <> 5 Then
                    MsgBox("Greska sa SQL serverom")
                End If
            End If
        Catch ex As Exception
            ' Exceptions from either route, including ones the service call raises, end up here
            ' and are shown but not rethrown.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Sub DodajTablicu(ByVal TBAZA, ByVal TTablica)

        Try
            ' The batch opens with USE so that the unqualified CREATE TABLE lands in TBAZA. The
            ' check filters on TYPE = 'u', so only an existing user table of that name prevents
            ' creation. The new table gets a single placeholder column Prvi, and DodajPolje can
            ' add columns to it later.
            Dim DDL As String = "USE " & SqlIme(TBAZA) & VbCrLf & _
                "IF NOT EXISTS (SELECT * FROM " & SqlIme(TBAZA) & ".dbo.sysobjects " & _
                "WHERE Name = " & SqlTekst(TTablica) & " " & _
                "AND TYPE = 'u')" & VbCrLf & _
                "BEGIN" & VbCrLf & _
                "CREATE TABLE " & SqlIme(TTablica) & "(" & "Prvi Int NOT NULL)" & VbCrLf & _
                "END"
            Dim ADServis As New localhost.NordazaService1
            If PREKO_WEB_SERVISA = True Then
                ADServis.Credentials = System.Net.CredentialCache.DefaultCredentials
                If ADServis.obaviSQLkomandu(DDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Sub DodajPolje(ByVal TBAZA, ByVal TTablica, ByVal TPolje, ByVal TTip)
        Try
            ' After USE, the unqualified syscolumns and object_id resolve inside TBAZA. The ALTER
            ' runs through exec, so the bracketed names are quote-doubled a second time for that
            ' literal: a table a'b becomes [a'b], then [a''b], which exec reads back as [a'b].
            ' TTip is inserted as given, for example NVarChar(30).
            Dim DDL As String = "USE " & SqlIme(TBAZA) & VbCrLf & _
            "IF NOT EXISTS (SELECT 1 FROM syscolumns " & _
            "WHERE id=object_id(" & SqlTekst(TTablica) & ")" & _
            "AND NAME = " & SqlTekst(TPolje) & ")" & _
            VbCrLf & _
            "BEGIN" & VbCrLf & _
            "exec('ALTER TABLE [dbo]." & SqlIme(TTablica).Replace("'", "''") & " ADD " & SqlIme(TPolje).Replace("'", "''") & " " & TTip & "')" & VbCrLf & _
            "END"
            Dim ADServis As New localhost.NordazaService1

            If PREKO_WEB_SERVISA = True Then
                ADServis.Credentials = System.Net.CredentialCache.DefaultCredentials
                If ADServis.obaviSQLkomandu(DDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the Knjig database, then its Firme, Skladista, Valute, Tecajevi and UredTab tables,
    ''' one batch each and in that order. The database must come first because every table batch
    ''' starts with USE Knjig. A batch that fails shows a message, and the next batch still runs; an
    ''' exception skips all the remaining steps.
    ''' </summary>
    Public Sub FormirajBazuKnjig()
        Try
            Dim DDL As String
            Dim DDL2 As String
            Dim DDL3 As String
            Dim DDL4 As String
            Dim DDL5 As String
            Dim DDL6 As String

            DDL = "IF NOT EXISTS (SELECT * FROM master..sysdatabases WHERE Name = 'Knjig')" + VbCrLf + _
                "BEGIN" + VbCrLf + _
                "CREATE DATABASE Knjig" + VbCrLf + _
                "END"
            Dim ADServis As New localhost.NordazaService1
            ' Unlike the other methods, this sets credentials before the branch, so they are also
            ' set on the local route, where nothing uses them.
            ADServis.Credentials = System.Net.CredentialCache.DefaultCredentials
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(DDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

            ' The existence check matches any object named Firme, not only user tables, so any
            ' object with that name stops the table being created. Each table gives its clustered
            ' primary key a different constraint name because constraint names must be unique
            ' within a schema.
            DDL2 = "USE Knjig" + VbCrLf + _
            "IF NOT EXISTS (SELECT * FROM Knjig.dbo.sysobjects WHERE Name = 'Firme') BEGIN" + VbCrLf + _
            "CREATE TABLE Firme (Counter bigint IDENTITY,Rbr Int NOT NULL,Naziv NVarChar(80) NOT NULL,Adresa NVarChar(80),Grad NVarChar(40),Sifra NVarChar(4),Ziroracun NVarChar(30),GradZirRac NVarChar(80),Obracun Int,Bod Bigint,Tip Int,TipVelepr Int,MaticniBr NVarChar(20),Sifradjel NVarChar(30),Nazivdjel NVarChar(30),NadlPorUp NVarChar(80),Opcina NVarChar(30),Zupanija NVarChar(30),Telefon NVarChar(30),Fax NVarChar(30),Post_broj NVarChar(7),Drzava NVarChar(15),RBMIO NVarChar(15),Email NVarChar(40),Vlasnik NVarChar(30),Www NVarChar(40),AdresaVlasnika NVarChar(80),RBPJ Int,Banka NVarChar(30),StopaPDV Real,StopaPDVP Real,StopaPDVPolj Real,JedZap NVarChar(5),SifSjed NVarChar(10),CONSTRAINT [PK_Counter] PRIMARY KEY CLUSTERED(Counter))END"
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(DDL2, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Firme.")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL2, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Firme.")
                End If
            End If

            DDL3 = "USE Knjig" + VbCrLf + _
            "IF NOT EXISTS (SELECT * FROM Knjig.dbo.sysobjects WHERE Name = 'Skladista') BEGIN" + VbCrLf + _
            "CREATE TABLE Skladista (Counter bigint IDENTITY,RBRF Int NOT NULL,Ime_firme NVarChar(80),Red_br Int,ImeSkl NVarChar(80),KontoSkl NVarChar(15),KontoRuc NVarChar(15),Tip Int,Obracun Int,ImeTipa NVarChar(20),CONSTRAINT [SK_Counter] PRIMARY KEY CLUSTERED(Counter))END"
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(DDL3, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Skladista.")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL3, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Skladista.")
                End If
            End If

            DDL4 = "USE Knjig" + VbCrLf + _
            "IF NOT EXISTS (SELECT * FROM Knjig.dbo.sysobjects WHERE Name = 'Valute') BEGIN" + VbCrLf + _
            "CREATE TABLE Valute (Counter bigint IDENTITY,Red_br Int,Valuta NVarChar(10),CONSTRAINT [VL_Counter] PRIMARY KEY CLUSTERED(Counter))END"
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(DDL4, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Valute.")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL4, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Valute.")
                End If
            End If

            DDL5 = "USE Knjig" + VbCrLf + _
            "IF NOT EXISTS (SELECT * FROM Knjig.dbo.sysobjects WHERE Name = 'Tecajevi') BEGIN" + VbCrLf + _
            "CREATE TABLE Tecajevi (Counter bigint IDENTITY,Valuta NVarChar(10),Datum smalldatetime,Tecaj1 real,Tecaj2 real,Tecaj3 real,CONSTRAINT [TC_Counter] PRIMARY KEY CLUSTERED(Counter))END"
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(DDL5, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Tecajevi.")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL5, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/Tecajevi.")
                End If
            End If

            DDL6 = "USE Knjig" + VbCrLf + _
            "IF NOT EXISTS (SELECT * FROM Knjig.dbo.sysobjects WHERE Name = 'UredTab') BEGIN" + VbCrLf + _
            "CREATE TABLE UredTab (Counter bigint IDENTITY,Red_br Int,Ime NVarChar(30),Naslov NVarChar(50),Oznaka NVarChar(3),CONSTRAINT [URT_Counter] PRIMARY KEY CLUSTERED(Counter))END"
            If PREKO_WEB_SERVISA = True Then
                If ADServis.obaviSQLkomandu(DDL6, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/UredTab.")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(DDL6, TConnStr) <> 5 Then
                    MsgBox("Ne mogu formirati tablicu Knjig/UredTab.")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the first row in TTbl whose TCol equals TRijec, or -1. After an
    ''' exception it shows the message and returns -1. DBNull cells never match.
    ''' </summary>
    Public Function NadjiPozZaBrisati(ByVal TDs, ByVal TTbl, ByVal TCol, ByVal TRijec)
        ' Nasao records whether the loop left early. Without it, a loop that ran to the end would
        ' leave X at Rows.Count, one past the last row, and that value would be returned as an
        ' index.
        Dim Nasao As Boolean
        Try
            Nasao = False
            ' Only TDs is checked for Nothing. TTbl is used directly, and any error it causes
            ' lands in the Catch block, which returns -1.
            If TDs Is Nothing Then Return -1

            Dim X As Integer
            Dim Trazi As String
            ' The search value is converted to String once, and each cell is compared with that
            ' text; unlike NadjiPozDVZaBrisati, no UCase is applied.
            Trazi = TRijec

            For X = 0 To TTbl.Rows.Count - 1
                If IsDBNull(TTbl.Rows(X).Item(TCol)) Then Continue For
                If TTbl.Rows(X).Item(TCol) = Trazi Then
                    Nasao = True
                    Exit For
                End If
            Next
            If Nasao = True Then
                Return X
            Else
                Return -1
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the position within the DataView, which follows the view's sort and filter rather
    ''' than the table's row order. Returns -1 when nothing matches, and after an exception.
    ''' </summary>
    Public Function NadjiPozDVZaBrisati(ByVal TDv, ByVal TField, ByVal TRijec)
        Dim Nasao As Boolean
        Try
            Nasao = False
            If TDv Is Nothing Then Return -1

            Dim X As Integer
            Dim Trazi As String
            Trazi = TRijec

            ' Here X is a position in the view, so the same row can have a different X after the
            ' view's Sort or RowFilter changes.
            For X = 0 To TDv.Count - 1
                If IsDBNull(TDv(X).Item(TField)) Then Continue For
                ' Both sides go through UCase, so the match ignores case: a search for abc finds a
                ' cell holding ABC.
                If UCase(TDv(X).Item(TField)) = UCase(Trazi) Then
                    Nasao = True
                    Exit For
                End If
            Next
            ' As in NadjiPozZaBrisati, the flag keeps a full loop from returning TDv.Count as if
            ' it were a match.
            If Nasao = True Then
                Return X
            Else
                Return -1
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the directory the application domain loads its assemblies from, not the current
    ''' working directory.
    ''' </summary>
    Public Function App_path() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function
End Module
