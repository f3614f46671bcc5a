Public Module JK_Funkcje_Ogolne

	'- - - - - - - - - - - - - - - - - - - - - - - - - - - -
	'- połączenie z bazą, ustawiane przy starcie programu -
	'- - - - - - - - - - - - - - - - - - - - - - - - - - - -
	Public Connection_Baza As SqlConnection
	Public _Serwer As String = ""
	Public _Serwer_User As String = ""
	Public _Serwer_Haslo As String = ""
	Public _Serwer_Integrated_Security As Boolean = False
	Public _Serwer_SQL_CommandTimeout As Integer = 30

	''' <summary>
	''' Polecenie na Connection_Baza (otwiera je w razie potrzeby). Limit_Czasu 0: _Serwer_SQL_CommandTimeout.
	''' </summary>
	Private Function Polecenie(sSQL As String, Limit_Czasu As Integer) As SqlCommand
		If Connection_Baza.State <> ConnectionState.Open Then Connection_Baza.Open()
		Return New SqlCommand(sSQL, Connection_Baza) With {.CommandTimeout = If(Limit_Czasu = 0, _Serwer_SQL_CommandTimeout, Limit_Czasu)}
	End Function

	''' <summary>
	''' Wykonuje polecenie. Błąd trafia do wywołującego; Pokaz_Blad pokazuje go też w oknie statusu.
	''' </summary>
	Public Function Tabela_WykonajPolecenie(sSQL As String, Pokaz_Blad As Boolean, Limit_Czasu As Integer) As Integer
		Try
			Return Polecenie(sSQL, Limit_Czasu).ExecuteNonQuery()
		Catch ex As Exception When Pokaz_Blad
			Form_Pusta.Form_Status_Dodaj_Opis("#CBłąd! (Tabela_WykonajPolecenie) => " & ex.Message, False, "", False, False)
			Throw
		End Try
	End Function

	''' <summary>
	''' SELECT kolumny FROM tabela, z WHERE i ORDER BY tylko gdy podane.
	''' </summary>
	Public Function Tabela_Select(Kolumny As String, Tabela As String, Warunek As String, Sortowanie As String, Pokaz_Blad As Boolean, Limit_Czasu As Integer) As DataTable
		Dim sSQL As String = "SELECT " & Kolumny & " FROM " & Tabela _
			& If(Warunek = "", "", " WHERE " & Warunek) & If(Sortowanie = "", "", " ORDER BY " & Sortowanie)
		Dim Dane As New DataTable
		Try
			Dim Adapter As New SqlDataAdapter(Polecenie(sSQL, Limit_Czasu))
			Adapter.Fill(Dane)
		Catch ex As Exception When Pokaz_Blad
			Form_Pusta.Form_Status_Dodaj_Opis("#CBłąd! (Tabela_Select) => " & ex.Message, False, "", False, False)
			Throw
		End Try
		Return Dane
	End Function

	'- - - - - - - - -
	'- plik LOG -
	'- - - - - - - - -
	''' <summary>
	''' Dopisuje linię z datą do pliku LOG (pusty Plik: LOG_rrrr-MM-dd.txt) w folderze z ustawienia
	''' o nazwie Parametr.
	''' </summary>
	Public Sub LOG_Zapisz_do_LOGu(Opis As String, Plik As String, Parametr As String)
		Dim Folder As String = ConfigurationManager.AppSettings(Parametr)
		If Plik = "" Then Plik = "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt"
		IO.Directory.CreateDirectory(Folder)
		IO.File.AppendAllText(IO.Path.Combine(Folder, Plik), Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & Opis & vbCrLf)
	End Sub

End Module
