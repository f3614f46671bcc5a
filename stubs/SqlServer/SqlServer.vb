'==========================================================================================
' Stand-in for Microsoft SQL Server, which cannot be had here. It speaks as much TDS 7.4 as
' Mono's SqlClient needs (PRELOGIN without encryption, LOGIN7, SQL batches) and hands the SQL
' to SQLite (Mono.Data.Sqlite), which does the real work. A database is the SQLite file
' <folder>/<name>.db attached AS dbo; a new one gets the schema script run in it.
' Start: SqlServer.exe <port> <folder> <schema.sql>
'==========================================================================================
Public Module SqlServer

	Private Folder, Schemat As String

	Sub Main(args As String())
		Start(CInt(args(0)), args(1), args(2))
		Threading.Thread.Sleep(Threading.Timeout.Infinite)
	End Sub

	''' <summary>
	''' Listens on 127.0.0.1:Port in the background, a thread per connection.
	''' </summary>
	Public Sub Start(Port As Integer, Folder_Baz As String, Plik_Schematu As String)
		Folder = Folder_Baz
		Schemat = Plik_Schematu
		Directory.CreateDirectory(Folder)
		Dim Nasluch As New TcpListener(IPAddress.Loopback, Port)
		Nasluch.Start()
		Dim Watek As New Threading.Thread(
			Sub()
				Do
					Call New Threading.Thread(AddressOf Obsluz) With {.IsBackground = True}.Start(Nasluch.AcceptTcpClient())
				Loop
			End Sub) With {.IsBackground = True}
		Watek.Start()
	End Sub

	Private Sub Obsluz(Klient As Object)
		Using Polaczenie As TcpClient = Klient, Strumien = Polaczenie.GetStream(), Baza As New SqliteConnection("Data Source=:memory:")
			Baza.Open()
			Do
				Dim Typ As Integer
				Dim Dane As Byte() = Czytaj(Strumien, Typ)
				If Dane Is Nothing Then Exit Do
				Dim Odpowiedz As New MemoryStream, Odp As New BinaryWriter(Odpowiedz)
				Select Case Typ
					Case &H12 ' PRELOGIN: VERSION 14.0 and ENCRYPTION = NOT_SUP
						Odp.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 14, 0, 0, 0, 0, 0, 2})
					Case &H10
						Zaloguj(Baza, Dane, Odp)
					Case 1
						Wykonaj(Baza, Dane, Odp)
				End Select
				If Odpowiedz.Length > 0 Then Wyslij(Strumien, Odpowiedz.ToArray)
			Loop
		End Using
	End Sub

	''' <summary>
	''' One message: its packets up to the one with the end-of-message bit (other status bits,
	''' such as a pooled connection's reset, do not matter). Nothing when the client has gone.
	''' </summary>
	Private Function Czytaj(Strumien As Stream, ByRef Typ As Integer) As Byte()
		Dim Wynik As New MemoryStream, Naglowek(7) As Byte
		Do
			If Not Wypelnij(Strumien, Naglowek) Then Return Nothing
			Typ = Naglowek(0)
			Dim Tresc(Naglowek(2) * 256 + Naglowek(3) - 9) As Byte
			If Not Wypelnij(Strumien, Tresc) Then Return Nothing
			Wynik.Write(Tresc, 0, Tresc.Length)
		Loop Until (Naglowek(1) And 1) = 1
		Return Wynik.ToArray
	End Function

	Private Function Wypelnij(Strumien As Stream, Bufor As Byte()) As Boolean
		Dim Przeczytane As Integer = 0
		Do While Przeczytane < Bufor.Length
			Dim Ile As Integer = Strumien.Read(Bufor, Przeczytane, Bufor.Length - Przeczytane)
			If Ile = 0 Then Return False
			Przeczytane += Ile
		Loop
		Return True
	End Function

	''' <summary>
	''' The reply as tabular-result packets of at most 4096 bytes.
	''' </summary>
	Private Sub Wyslij(Strumien As Stream, Dane As Byte())
		Dim Poczatek As Integer = 0
		Do
			Dim Ile As Integer = Math.Min(4088, Dane.Length - Poczatek)
			Dim Naglowek As Byte() = {4, If(Poczatek + Ile = Dane.Length, 1, 0), (Ile + 8) >> 8, (Ile + 8) And 255, 0, 0, 1, 0}
			Strumien.Write(Naglowek, 0, 8)
			Strumien.Write(Dane, Poczatek, Ile)
			Poczatek += Ile
		Loop Until Poczatek = Dane.Length
	End Sub

	''' <summary>
	''' LOGIN7: attaches the database named in it (Initial Catalog) and accepts the login.
	''' </summary>
	Private Sub Zaloguj(Baza As SqliteConnection, Dane As Byte(), Odp As BinaryWriter)
		Dim Nazwa As String = Encoding.Unicode.GetString(Dane, BitConverter.ToUInt16(Dane, 68), 2 * BitConverter.ToUInt16(Dane, 70))
		Dim Plik As String = Path.Combine(Folder, If(Nazwa = "", "master", Nazwa) & ".db")
		SyncLock Folder
			Dim Nowa As Boolean = Not File.Exists(Plik)
			Dim Dolacz As New SqliteCommand("ATTACH DATABASE @Plik AS dbo", Baza)
			Dolacz.Parameters.AddWithValue("@Plik", Plik)
			Dolacz.ExecuteNonQuery()
			If Nowa Then Call New SqliteCommand(File.ReadAllText(Schemat), Baza).ExecuteNonQuery()
		End SyncLock
		Token(Odp, &HAD, Sub(w)
							 w.Write(New Byte() {1, &H74, 0, 0, 4})
							 B_VarChar(w, "SqlServer")
							 w.Write(New Byte() {14, 0, 0, 0})
						 End Sub)
		Done(Odp, 0, 0)
	End Sub

	''' <summary>
	''' SQL batch (text after ALL_HEADERS). T-SQL needs no semicolons, so the batch is split into
	''' statements at line breaks and semicolons outside quoted strings; each runs in turn. The
	''' first failing one answers ERROR and ends the batch.
	''' </summary>
	Private Sub Wykonaj(Baza As SqliteConnection, Dane As Byte(), Odp As BinaryWriter)
		Dim Naglowki As Integer = BitConverter.ToInt32(Dane, 0)
		Dim Polecenia As New List(Of String), Biezace As New StringBuilder, W_Cudzyslowie As Boolean = False
		For Each Znak In Encoding.Unicode.GetString(Dane, Naglowki, Dane.Length - Naglowki) & vbLf
			If Znak = "'"c Then W_Cudzyslowie = Not W_Cudzyslowie
			If W_Cudzyslowie OrElse Not (";" & vbCr & vbLf).Contains(Znak) Then
				Biezace.Append(Znak)
			ElseIf Biezace.ToString.Trim <> "" Then
				Polecenia.Add(Biezace.ToString)
				Biezace.Clear()
			End If
		Next
		For i = 0 To Polecenia.Count - 1
			Dim Wiecej As Integer = If(i < Polecenia.Count - 1, 1, 0)
			Try
				Using Czytnik As SqliteDataReader = New SqliteCommand(Polecenia(i), Baza).ExecuteReader()
					Done(Odp, &H10 Or Wiecej, If(Czytnik.FieldCount = 0, Math.Max(0, Czytnik.RecordsAffected), Wynik(Czytnik, Odp)))
				End Using
			Catch ex As Exception
				Token(Odp, &HAA, Sub(w)
									 w.Write(50000)
									 w.Write(New Byte() {1, 16})
									 w.Write(CUShort(ex.Message.Length))
									 w.Write(Encoding.Unicode.GetBytes(ex.Message))
									 B_VarChar(w, "SqlServer")
									 B_VarChar(w, "")
									 w.Write(1)
								 End Sub)
				Done(Odp, 2, 0)
				Return
			End Try
		Next
		If Polecenia.Count = 0 Then Done(Odp, 0, 0)
	End Sub

	''' <summary>
	''' COLMETADATA and a ROW for each row. Declared types give the column types: INT as int,
	''' DECIMAL/NUMERIC as decimal with the declared scale, DATE as datetime, the rest nvarchar.
	''' Returns the row count.
	''' </summary>
	Private Function Wynik(Czytnik As SqliteDataReader, Odp As BinaryWriter) As Long
		Dim Typy(Czytnik.FieldCount - 1) As String, Skale(Czytnik.FieldCount - 1) As Integer
		Odp.Write(CByte(&H81))
		Odp.Write(CUShort(Czytnik.FieldCount))
		For k = 0 To Czytnik.FieldCount - 1
			Dim Typ As String = Czytnik.GetDataTypeName(k).ToUpper
			Typy(k) = If(Typ.Contains("INT"), "INT", If(Typ.Contains("DEC") OrElse Typ.Contains("NUM"), "DEC", If(Typ.Contains("DATE"), "DATE", "")))
			If Typ.Contains(",") Then Skale(k) = CInt(Val(Typ.Split(","c)(1)))
			Odp.Write(0) ' UserType
			Odp.Write(CUShort(1)) ' Flags: nullable
			Select Case Typy(k)
				Case "INT" : Odp.Write(New Byte() {&H26, 4})
				Case "DEC" : Odp.Write(New Byte() {&H6A, 17, 38, Skale(k)})
				Case "DATE" : Odp.Write(New Byte() {&H6F, 8})
				Case Else : Odp.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}) ' 8000 bytes, Latin1_General_CI_AS
			End Select
			B_VarChar(Odp, Czytnik.GetName(k))
		Next
		Dim Ile As Long = 0
		Do While Czytnik.Read()
			Ile += 1
			Odp.Write(CByte(&HD1))
			For k = 0 To Czytnik.FieldCount - 1
				Dim Wartosc As Object = Czytnik.GetValue(k)
				If Wartosc Is DBNull.Value Then
					If Typy(k) = "" Then Odp.Write(UShort.MaxValue) Else Odp.Write(CByte(0))
					Continue For
				End If
				Select Case Typy(k)
					Case "INT"
						Odp.Write(CByte(4))
						Odp.Write(CInt(Wartosc))
					Case "DEC"
						Dim Liczba As Decimal = Math.Round(Convert.ToDecimal(Wartosc, Globalization.CultureInfo.InvariantCulture) * CDec(10 ^ Skale(k)))
						Dim Bity As Integer() = Decimal.GetBits(Liczba)
						Odp.Write(New Byte() {17, If(Liczba < 0, 0, 1)})
						Odp.Write(Bity(0)) : Odp.Write(Bity(1)) : Odp.Write(Bity(2)) : Odp.Write(0)
					Case "DATE"
						Dim Data As Date = Convert.ToDateTime(Wartosc, Globalization.CultureInfo.InvariantCulture)
						Odp.Write(CByte(8))
						Odp.Write((Data.Date - #1/1/1900#).Days)
						Odp.Write(CInt(Data.TimeOfDay.TotalMilliseconds * 0.3))
					Case Else
						Dim Tekst As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(Wartosc, Globalization.CultureInfo.InvariantCulture))
						Odp.Write(CUShort(Tekst.Length))
						Odp.Write(Tekst)
				End Select
			Next
		Loop
		Return Ile
	End Function

	''' <summary>
	''' A token with its USHORT length (LOGINACK, ERROR): what Tresc writes.
	''' </summary>
	Private Sub Token(Odp As BinaryWriter, Typ As Byte, Tresc As Action(Of BinaryWriter))
		Dim Bufor As New MemoryStream
		Tresc(New BinaryWriter(Bufor))
		Odp.Write(Typ)
		Odp.Write(CUShort(Bufor.Length))
		Odp.Write(Bufor.ToArray)
	End Sub

	Private Sub Done(Odp As BinaryWriter, Stan As Integer, Wiersze As Long)
		Odp.Write(CByte(&HFD))
		Odp.Write(CUShort(Stan))
		Odp.Write(CUShort(0))
		Odp.Write(Wiersze)
	End Sub

	Private Sub B_VarChar(Odp As BinaryWriter, Tekst As String)
		Odp.Write(CByte(Tekst.Length))
		Odp.Write(Encoding.Unicode.GetBytes(Tekst))
	End Sub

End Module
