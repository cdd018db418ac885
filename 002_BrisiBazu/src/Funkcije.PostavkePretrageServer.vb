' Provides helpers for a WinForms database tool: reading and writing items in an XML settings
' file, finding rows by value prefix, and running SQL Server commands either through a web service
' or a local data-access object. The XML methods each load the file at the given path, look for a
' Postava node, then act on the Stavka element whose type attribute equals the given name. The
' server methods share module-level settings (PREKO_WEB_SERVISA, TConnStr, ImeServera, Authent,
' LoginID, Password). Result code 5 counts as success, and 0 or 1 count as failure.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient

Partial Module Funkcije

	''' <summary>
	''' Overwrites the text of the matching Stavka. If Postava exists the file is saved even when no
	''' item matched; if Postava is missing nothing is written.
	''' </summary>
	Public Sub PromijeniStavku(ByVal TPth, ByVal Naziv, ByVal Vrijednost)

		Dim XMLElem As System.Xml.XmlElement
		Dim xmlDoc As New System.Xml.XmlDocument()
		
		Dim oNode As System.Xml.XmlNode
		
		xmlDoc.Load(TPth)
		
		oNode = xmlDoc.SelectSingleNode("//Postava")
		If Not oNode Is Nothing Then
			
			
			' The search starts with //, so it matches a Stavka anywhere in the file, not only
			' under Postava, and takes the first one in document order.
			oNode = xmlDoc.SelectSingleNode("//Stavka[@type='" + Naziv + "']")
			If oNode IsNot Nothing Then
				XMLElem = CType(oNode, System.Xml.XmlElement)
				XMLElem.InnerText = Vrijednost
			End If
			xmlDoc.Save(TPth)
			
		Else
		End If
		
	End Sub
		
		
		
		
		
	''' <summary>
	''' Appends a new Stavka as the last child of the first Postava, with Vrijednost as its text and
	''' Naziv as its type. It does not check for an existing item of that type, so calling it twice
	''' leaves two items; StavkaPostoji can be checked first.
	''' </summary>
	Public Sub dodaj_stavku(ByVal TPth, ByVal Naziv, ByVal Vrijednost)
		Dim XMLin As System.Xml.XmlElement
		Dim xmlDoc As New System.Xml.XmlDocument()
		
		Dim xNode As System.Xml.XmlElement
		Dim oNode As System.Xml.XmlNode
		
		xmlDoc.Load(TPth)
		
		oNode = xmlDoc.SelectSingleNode("//Postava")
		If Not oNode Is Nothing Then
			If TypeOf oNode Is System.Xml.XmlElement Then
				xNode = CType(oNode, System.Xml.XmlElement)
			End If
			XMLin = InsertTextNode(xmlDoc, xNode, "Stavka", Vrijednost)
			XMLin.SetAttribute("type", Naziv)
			xmlDoc.Save(TPth)
			
		Else
		End If
	End Sub
		
	'___________________________________________________________________________________
	Public Function InsertTextNode(ByVal xDoc As System.Xml.XmlDocument, ByVal xNode As System.Xml.XmlNode, ByVal strTag As String, ByVal strText As String) As System.Xml.XmlElement
		Dim xEl As System.Xml.XmlNode
		
		' Creates the element in xDoc and gives it one text child, then attaches it to xNode. The
		' element is returned so the caller can add attributes.
		xEl = xDoc.CreateElement(strTag)
		xEl.AppendChild(xDoc.CreateTextNode(strText))
		xNode.AppendChild(xEl)
		InsertTextNode = CType(xEl, System.Xml.XmlElement)
	End Function
	
		
	''' <summary>
	''' Shows the item's text in a message box instead of returning it. Nothing is shown when the
	''' item or Postava is missing.
	''' </summary>
	Public Sub ProcitajStavku(ByVal TPth, ByVal Naziv)
		
		Dim XMLElem As System.Xml.XmlElement
		Dim xmlDoc As New System.Xml.XmlDocument()
		
		Dim oNode As System.Xml.XmlNode
		
		xmlDoc.Load(TPth)
		
		oNode = xmlDoc.SelectSingleNode("//Postava")
		If Not oNode Is Nothing Then
			oNode = xmlDoc.SelectSingleNode("//Stavka[@type='" + Naziv + "']")
			If oNode IsNot Nothing Then
				XMLElem = CType(oNode, System.Xml.XmlElement)
				MsgBox(XMLElem.InnerText)
			End If
			
		Else
		End If
	End Sub
	'___________________________________________________________________________________
	Public Function StavkaPostoji(ByVal TPth, ByVal Naziv)

		' Returns True only when Postava exists and some Stavka carries the given type. Because
		' the function is untyped, it returns a boxed Boolean.
		Dim xmlDoc As New System.Xml.XmlDocument()
		
		Dim oNode As System.Xml.XmlNode
		
		xmlDoc.Load(TPth)
		
		oNode = xmlDoc.SelectSingleNode("//Postava")
		If Not oNode Is Nothing Then
			oNode = xmlDoc.SelectSingleNode("//Stavka[@type='" + Naziv + "']")
			If oNode IsNot Nothing Then
				StavkaPostoji = True
			Else
				StavkaPostoji = False
			End If
			
		Else
			StavkaPostoji = False
		End If
	End Function

	''' <summary>
	''' Scans TTbl in row order and skips DBNull cells in column TCol. It returns the index of the
	''' first row whose value starts with Rijec, or -1 if none does; on an error it shows the
	''' message and returns -1. Example: for rows "Ana", "Bojan", "Bor" and Rijec "Bo", the result
	''' is 1.
	''' </summary>
	Public Function NadjiPozLikeZaBrisati(ByVal TDs, ByVal TTbl, ByVal TCol, ByVal Rijec)
		Dim Nasao As Boolean
		
        Dim trijec As String
        Dim i As Integer
		Dim Vrijednost As String
		
		Try
			Nasao = False
			trijec = CStr(Rijec)

            For i = 0 To TTbl.Rows.Count - 1
                If IsDBNull(TTbl.Rows(i).Item(TCol)) Then Continue For
                Vrijednost = TTbl.Rows(i).Item(TCol)
                ' This prefix test uses Left with the word's length, so an empty word matches the
                ' first row that has a value. Case is not ignored here, unlike NadjiPozDVLike.
                If Left(Vrijednost, Len(trijec)) = trijec Then
                    Nasao = True
                    Exit For
                End If
            Next i
			' i is read after Exit For, which leaves it on the matching row; the flag stops the
			' end value of a finished loop (Count) from being returned.
			If Nasao = True Then
				NadjiPozLikeZaBrisati = i
			Else
				NadjiPozLikeZaBrisati = -1
			End If
		Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
			NadjiPozLikeZaBrisati = -1
		End Try
	End Function


	''' <summary>
	''' Same prefix search over a DataView, but case is ignored: with "Zagreb" and Rijec "zag", both
	''' sides become "ZAG". A view that is Nothing, or any error, gives -1 without a message.
	''' </summary>
	Public Function NadjiPozDVLike(ByVal TDv, ByVal TField, ByVal Rijec)

		Dim Nasao As Boolean
		
		Dim TTRijec As String
		Dim i As Integer
		Dim Vrijednost As String
		
		Try
			Nasao = False
			If TDv Is Nothing Then
				NadjiPozDVLike = -1
				Exit Function
			End If
			TTRijec = CStr(Rijec)
			
            For i = 0 To TDv.Count - 1
                If Not IsDBNull(TDv(i).Item(TField)) Then
                    Vrijednost = TDv(i).Item(TField)
                Else
                    ' A null cell is compared as this placeholder, so it can match only when Rijec
                    ' is empty or a prefix of the placeholder.
                    Vrijednost = "xxyyxx"
                End If
                If UCase(Left(Vrijednost, Len(TTRijec))) = UCase(TTRijec) Then
                    Nasao = True
                    Exit For
                End If
            Next i
			
			If Nasao = True Then
				NadjiPozDVLike = i
			Else
				NadjiPozDVLike = -1
			End If
			
			
		Catch ex As Exception
			NadjiPozDVLike = -1
		End Try
	End Function
	'_______________________________________________________________________________________________________________________________
	Public Function _findRow(ByVal rijec As String, ByVal field As String, ByVal TCM As CurrencyManager) As Object
		Dim pd As PropertyDescriptor
		Dim il As IBindingList
		Dim ret As Integer
		
		' Uses IBindingList.Find for an exact match on the named property. The currency manager is
		' moved to the index Find returns, and that index is returned as Object.
		pd = TCM.GetItemProperties()(field)
		il = CType(TCM.List, IBindingList)
        ret = il.Find(pd, rijec)
		TCM.Position = ret
		'Return the index of the found Item
		Return ret
	End Function
	'_______________________________________________________________________________________________________________________________
	Public Function _findRowLike(ByVal rijec As String, ByVal field As String, ByVal TCM As CurrencyManager) As Object
		Dim pd As PropertyDescriptor
		Dim il As IBindingList
		Dim i As Integer
		Dim Vrijednost As Object
        Dim ret As Integer = -1
		
		
		il = CType(TCM.List, IBindingList)
		pd = TCM.GetItemProperties()(field)
        ' Does a case-insensitive prefix match through the PropertyDescriptor, so it works on any
        ' bound list. ret stays -1 when no row matches.
        For i = 0 To il.Count - 1
            Vrijednost = pd.GetValue(il.Item(i))
            If Not (IsDBNull(Vrijednost)) Then
                If UCase(Left(Vrijednost, Len(rijec))) = UCase(rijec) Then
                    ret = i
                    Exit For
                End If
            End If
        Next i
        
		'Return the index of the found Item
		_findRowLike = ret
		' The binding moves to the found row as a side effect, after the return value is set.
		TCM.Position = ret
	End Function


    ''' <summary>
    ''' Runs one non-query on a new connection. Returns 5 on success, 0 after a SqlException and 1
    ''' after any other exception; both errors are shown to the user first.
    ''' </summary>
    Public Function obaviSQLkomanduPrivr(ByVal TekSqlString As String, ByVal T_CONNECTION_STRING As String) As Integer
        ' returns if command has been executed

        Dim conn As SqlConnection
        Dim comm As SqlCommand
        Dim Nastavi As Boolean

        Nastavi = True
        While Nastavi
            Try
                conn = New SqlConnection(T_CONNECTION_STRING)
                comm = New SqlCommand(TekSqlString, conn)
                conn.Open()
                comm.ExecuteNonQuery()
                conn.Close()
                Nastavi = False
                '5 is OK
                obaviSQLkomanduPrivr = 5
            Catch ex As SqlException
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                obaviSQLkomanduPrivr = 0
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                obaviSQLkomanduPrivr = 1
            Finally
                ' Closes the connection even when Open or ExecuteNonQuery threw.
                If Not conn Is Nothing Then conn.Close()
            End Try
            ' Leaves the loop after the first pass whatever the outcome, so a failed command is
            ' not retried.
            Exit While
        End While

    End Function
	''' <summary>
	''' Calls MakeTransparent on the Image bitmap of each control placed directly on the form;
	''' nested controls are not visited. On Error Resume Next skips controls that have no Image
	''' property or no image.
	''' </summary>
	Public Sub SrediDugmadImages(ByVal frm As Form)
		On Error Resume Next
		Dim i As Object
		Dim Bmp As Bitmap
				
		For i = 0 To frm.Controls.Count - 1
            Bmp = CType(frm.Controls.Item(i).Image, Bitmap)
            Bmp.MakeTransparent()
        Next
	End Sub
    Public Sub BrisiBazu(ByVal ImeBazeB)
        Dim TekSQL As String
        Dim localhostAccess As localhost.NordazaService1

        Try
            ' The name is escaped two ways: quotes are doubled for the string literal and ] is
            ' doubled for the bracketed identifier, so a]b becomes [a]]b]. IF EXISTS makes
            ' dropping a missing database do nothing.
            TekSQL = "IF EXISTS (SELECT * FROM master..sysdatabases " & "WHERE Name = '" + Replace(CStr(ImeBazeB), "'", "''") + "')" & vbCrLf & "DROP DATABASE [" + Replace(CStr(ImeBazeB), "]", "]]") + "]"
            localhostAccess = New localhost.NordazaService1
            ' The command goes to the web service with the current Windows credentials, or else to
            ' DAcc locally; both use TConnStr, and any result other than 5 is reported.
            If PREKO_WEB_SERVISA = True Then
                localhostAccess.Credentials = System.Net.CredentialCache.DefaultCredentials
                If localhostAccess.obaviSQLkomandu(TekSQL, TConnStr) <> 5 Then
                    MsgBox("Ne mogu obrisati tu bazu: " + ImeBazeB)
                End If
            Else
                If DAcc.obaviSQLkomanduLok(TekSQL, TConnStr) <> 5 Then
                    MsgBox("Ne mogu obrisati tu bazu:" + ImeBazeB)
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Any code other than 0 or 1 counts as existing. Unlike BrisiBazu, this path sets no
    ''' credentials on the web service.
    ''' </summary>
    Public Function BazaPostoji(ByVal ImeBaze)
        'basically check to see if database exists in server
        Dim TOVal As Integer
        Dim localhostAccess As New localhost.NordazaService1

        If PREKO_WEB_SERVISA = True Then
            localhostAccess.Credentials = System.Net.CredentialCache.DefaultCredentials
            TOVal = localhostAccess.BazaPostoji(ImeBaze, TConnStr)
        Else
            TOVal = DAcc.BazaPostojiLok(ImeBaze, TConnStr)
        End If

        If TOVal = 0 Or TOVal = 1 Then
            BazaPostoji = False
        Else
            BazaPostoji = True
        End If
    End Function


    Public Function ImaLiSQLServer()
        'basically try to open master database
        'if OK -True
        'Error - False
        Dim OneConnStr As String
        Dim localhostAccess As localhost.NordazaService1
        Dim TPoruka As Object

        ' Builds a connection string with an empty database name and then asks whether master
        ' exists. Example: server S1 with Authent 1 gives "Server=S1;DataBase=;Integrated
        ' Security=SSPI"; otherwise the login and password are appended.
        OneConnStr = "Server=" + ImeServera + ";" & "DataBase=;"

        If Authent = 1 Then
            OneConnStr = OneConnStr & "Integrated Security=SSPI"
        Else
            OneConnStr = OneConnStr + "User Id=" + LoginID + ";" + "Password=" + Password + ";"
        End If

        If PREKO_WEB_SERVISA = True Then
            localhostAccess = New localhost.NordazaService1
            TPoruka = localhostAccess.BazaPostoji("master", OneConnStr)
            If TPoruka = 0 Or TPoruka = 1 Then
                ImaLiSQLServer = False
                Exit Function
            End If
            ImaLiSQLServer = True
        Else
            TPoruka = DAcc.BazaPostojiLok("master", OneConnStr)
            If TPoruka = 0 Or TPoruka = 1 Then
                ImaLiSQLServer = False
                Exit Function
            End If
            ImaLiSQLServer = True
        End If

    End Function
    Public Sub OdSpoji()
        Dim TekSQL As String
        Dim localhostAccess As localhost.NordazaService1

        Try
            ' The statement goes through the same executor as BrisiBazu. A result other than 5 is
            ' reported as the server not being found.
            TekSQL = "EXEC SQL DISCONNECT all "
            localhostAccess = New localhost.NordazaService1
            If PREKO_WEB_SERVISA = True Then
                localhostAccess.Credentials = System.Net.CredentialCache.DefaultCredentials
                If localhostAccess.obaviSQLkomandu(TekSQL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            Else
                If DAcc.obaviSQLkomanduLok(TekSQL, TConnStr) <> 5 Then
                    MsgBox("Ne  mogu pronaći SQL Server ili MSDE")
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

End Module
