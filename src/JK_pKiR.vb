' Holds the shared state for a JPK PkPiR import and copies its parsed collections into SQL Server
' work tables. Wczytaj_JPK_PkPiR reads the database name from Connection_Baza and builds its own
' connection string. Then, for each non-empty collection in JK_JPK_PkPiR (Spisy_v02 and rows v01,
' v02 and v03), it empties the matching dbo table, turns each item into one INSERT line and sends
' all lines as one batch. Form1's grids, status label and progress bar are hidden, updated and
' shown again around each step. JK_JPK_PkPiR must be filled before the call, and
' Licznik_Application_DoEvents paces message pumping across every loop.
Imports System

Imports System.Data
Imports System.Text
Imports Microsoft.VisualBasic

Imports System.Data.SqlClient

Imports CDNBase
Imports System.Reflection
Imports System.Drawing.Imaging

Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Form_Pusta

Public Module JK_pKiR

	''' <summary>
	''' Created when the module's fields are initialized, so this instance exists before any method
	''' of the module runs.
	''' </summary>
	Public JK_OPT_Application As CDNBase.Application = New CDNBase.ApplicationClass
	''' <summary>
	''' Declared without a type, so it is an Object holding Nothing until something assigns it.
	''' </summary>
	Public JK_OPT_Nieokreslony = Nothing
	Public JKDGV_Wiersze_v01 As JK_Bibliotekax_4.JKDGV_Class
	Public JKDGV_Spis_v02 As JK_Bibliotekax_4.JKDGV_Class
	Public JKDGV_Wiersze_v02 As JK_Bibliotekax_4.JKDGV_Class
	Public ile_kol As Integer = 0

	Public JK_OPT_Login
	Public JK_OPT_Sesja

	''' <summary>
	''' Each resource image is converted to a byte array once, at module initialization, so callers
	''' reuse the same arrays instead of converting again.
	''' </summary>
	Public pImageByteArray_Uwaga As Byte() = JK_Image_To_Byte_Array(My.Resources.Resources.Uwaga_16x16)					'--> JK_Kopia_zapisu
	Public pImageByteArray_OK As Byte() = JK_Image_To_Byte_Array(My.Resources.Resources.OK_16x16)								'--> JK_Kopia_zapisu
	Public pImageByteArray_Dzwonek As Byte() = JK_Image_To_Byte_Array(My.Resources.Resources.DZWONEK_16x16)						'--> JK_Kopia_zapisu
	Public pImageByteArray_Zapisano As Byte() = JK_Image_To_Byte_Array(My.Resources.Resources.Zapisz_do_Optimy_16x16)				'--> JK_Kopia_zapisu

	''' <summary>
	''' Stays Nothing until another part of the program assigns it. Wczytaj_JPK_PkPiR reads its
	''' members without a null check, so calling it while this is Nothing throws before any try
	''' block and leaves the grids already hidden.
	''' </summary>
	Public JK_JPK_PkPiR As JK_Bibliotekax_4.JK_Struktury.JK_JPK_PkPiR_Class = Nothing
	''' <summary>
	''' Module-level rather than local, so its count carries over from one loop to the next and from
	''' one call to the next.
	''' </summary>
	Public Licznik_Application_DoEvents As Integer = 0

	''' <summary>
	''' Returns "Brak danych." when all four collections are Nothing or empty, and "OK" once any
	''' block finishes. On the first block that fails it returns "Błąd!" at once, which skips the
	''' remaining blocks and the final re-show of SplitContainer1.
	''' </summary>
	Public Function Wczytaj_JPK_PkPiR() As String
		Dim Rezultat As String = "Brak danych."
		Dim connStr As String = ""
		Dim pom As String = ""

		' Cuts the database name out of the existing connection string. For example, "Data
		' Source=S;Initial Catalog=ABC;User ID=u" gives "ABC;User ID=u" after Mid and Replace, and
		' the split keeps "ABC". If "Initial Catalog=" is absent, InStr returns 0 and Mid raises,
		' outside any handler.
		pom = Mid(Connection_Baza.ConnectionString, InStr(Connection_Baza.ConnectionString, "Initial Catalog=")).Replace("Initial Catalog=", "")
		pom = pom.Split(";")(0)

		' IIf evaluates both branches and returns Object, hence ToString. The connection uses
		' either integrated security or the stored user and password, and takes its timeout from
		' _Serwer_SQL_CommandTimeout.
		connStr = "Data Source=" _
				   & _Serwer & ";" _
				   & "Initial Catalog=" & pom & ";" _
				   & IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString() & ";Connection Timeout=" & _Serwer_SQL_CommandTimeout

		' Hides the grids and their container while the tables are rewritten. Only SplitContainer1
		' is made visible again at the end, and each grid is shown by its own block.
		Form1.DGV_Wiersze_v01.Visible = False
		Form1.DGV_Spis.Visible = False
		Form1.SplitContainer1.Visible = False
		My.Application.DoEvents()

		If Not IsNothing(JK_JPK_PkPiR.PKPIR_Spisy_v02) Then
			If JK_JPK_PkPiR.PKPIR_Spisy_v02.Count > 0 Then

				'- - - - - - - - - - - -
				'- wczytanie nagłówków -
				'- - - - - - - - - - - -
				Try
					' Spisy block: this runs only when Spisy_v02 has at least one item.
					Form1.TS_ProgressBar.Visible = True
					Form1.TSL_Status.Text = "Wczytywanie danych spisu..."
					My.Application.DoEvents()

					' A wParam of 0 stops this grid from repainting. Repainting resumes when the
					' same message is sent with a non-zero value after the batch.
					SendMessage(Form1.DGV_Spis.Handle, WM_SETREDRAW, 0, 0)
					My.Application.DoEvents()

					' Empties the table first, so after the batch it holds only the current
					' import.
					Tabela_WykonajPolecenie("delete from dbo.JK_JPK_PkPiR_v02_Spisy", False, 0)

					Dim rowN As DataRow
					' Only the table's columns are used: the rows made from it act as typed
					' templates and are never added to data_N.
					Dim data_N As DataTable = Tabela_Select("*", "dbo.JK_JPK_PkPiR_v02_Spisy", "", "", False, 0)
					My.Application.DoEvents()

					Dim ipom As Integer = 0
					Dim ile As Integer = JK_JPK_PkPiR.PKPIR_Spisy_v02.Count
					Dim sSQL As New Text.StringBuilder

					For Each it In JK_JPK_PkPiR.PKPIR_Spisy_v02
						Try
							' Assigning through the DataRow converts each value to its column
							' type. An item whose value does not fit raises here, is logged by the
							' inner handler and is left out of the batch while the loop continues.
							rowN = data_N.NewRow
							ipom += 1
							Form1.TSL_Status.Text = "Wczytuję zapis pozycji " & ipom & " z " & ile

							'----------------------------------------------------------------------------------------
							rowN("Lp") = it.ID
							rowN("P_5A") = it.P_5A_Data
							' The INSERT line is built from the row's ToString values, which
							' follow the current culture. Replacing "," with "." turns a decimal
							' like 12,50 into 12.50 for SQL, and doubling quotes makes a'b into
							' 'a''b'.
							rowN("P_5B") = it.P_5B_Kwota
							'----------------------------------------------------------------------------------------
							sSQL.AppendLine("INSERT INTO dbo.JK_JPK_PkPiR_v02_Spisy (Lp, P_5A, P_5B) VALUES( " & rowN("Lp").ToString.Replace(",", ".") & ",'" & rowN("P_5A").ToString.Trim.Replace("'", "''") & "'," & rowN("P_5B").ToString.Replace(",", ".") & " )")
							'----------------------------------------------------------------------------------------
						Catch ex2 As Exception
							LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Spis) => " & ex2.Message, "", "Ścieżka do plików LOG")
							Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Spis) => " & ex2.Message, False, "", False, False)
						End Try
						' Pumps messages on every 52nd pass. The counter climbs from 0 to 51
						' without pumping, and on the next pass it is above 50, so it pumps and
						' resets.
						If Licznik_Application_DoEvents > 50 Then
							My.Application.DoEvents()
							Licznik_Application_DoEvents = 0
						Else
							Licznik_Application_DoEvents += 1
						End If
					Next
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
					Using connection2 As New SqlConnection(connStr)
						' AppendLine put each INSERT on its own line, so the whole block goes to
						' the server as one batch on a separate connection. The scalar result is
						' ignored, and Using closes the connection even if the batch raises. If
						' every item failed, the command text is empty and ExecuteScalar raises
						' into the outer handler.
						connection2.Open()
						Dim sqlcommand2 As New SqlCommand(sSQL.ToString, connection2)
						sqlcommand2.ExecuteScalar()
					End Using
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

					Form1.DGV_Spis.Visible = True
					SendMessage(Form1.DGV_Spis.Handle, WM_SETREDRAW, -1, 0)
					Form1.TSL_Status.Text = ""
					My.Application.DoEvents()

					' After the Spisy data is stored, the v01 rows grid is refreshed through its
					' JKDGV_Class wrapper.
					JKDGV_Wiersze_v01.Odswiez_DGV(True, Nothing, False)

					Rezultat = "Wczytano spis."
					Rezultat = "OK"
				Catch ex As Exception
					LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Spis) => " & ex.Message, "", "Ścieżka do plików LOG")
					Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Spis) => " & ex.Message, False, "", False, False)
					' The return leaves redraw disabled and the grids hidden. Data stored by
					' earlier blocks stays in its tables.
					Rezultat = "Błąd!"
					Return Rezultat
				End Try
			End If
		End If
		' Ledger rows v01: these use the columns K_1 to K_16 with a single remarks column.
		If Not IsNothing(JK_JPK_PkPiR.PKPIRWiersze_v01) Then
			If JK_JPK_PkPiR.PKPIRWiersze_v01.Count > 0 Then

				'- - - - - - - - - - - - 
				'- wczytywanie wierszy -
				'- - - - - - - - - - - - 
				Try
					Form1.TS_ProgressBar.Visible = True
					Form1.TSL_Status.Text = "Wczytywanie danych wierszy..."
					My.Application.DoEvents()

					SendMessage(Form1.DGV_Wiersze_v01.Handle, WM_SETREDRAW, 0, 0)
					My.Application.DoEvents()

					' As with the Spisy table, the old contents are removed before the new batch
					' is built.
					Tabela_WykonajPolecenie("delete from dbo.JK_JPK_PkPiR_v01_Wiersze", False, 0)

					Dim rowN As DataRow
					Dim data_N As DataTable = Tabela_Select("*", "dbo.JK_JPK_PkPiR_v01_Wiersze", "", "", False, 0)
					My.Application.DoEvents()

					Dim ipom As Integer = 0
					Dim ile As Integer = JK_JPK_PkPiR.PKPIRWiersze_v01.Count
					Dim sSQL As New Text.StringBuilder
					For Each it In JK_JPK_PkPiR.PKPIRWiersze_v01
						Try
							rowN = data_N.NewRow
							ipom += 1
							' ipom counts from 1, so the label reads for example "… 3 z 40" on the
							' third of 40 items.
							Form1.TSL_Status.Text = "Wczytuję zapis nagłówka " & ipom & " z " & ile

							'----------------------------------------------------------------------------------------
							rowN("K_1") = it.K_1_Lp
							rowN("K_2") = it.K_2_Data
							rowN("K_3") = it.K_3_NrDowoduKsiegowego
							rowN("K_4") = it.K_4_Knt_Nazwa
							rowN("K_5") = it.K_5_Knt_Adres
							rowN("K_6") = it.K_6_Opis
							rowN("K_7") = it.K_7_Przychod_Towary_Uslugi
							rowN("K_8") = it.K_8_Przychod_Pozostle
							rowN("K_9") = it.K_9_Przychod_Razem
							rowN("K_10") = it.K_10_Zakup_Towarow
							rowN("K_11") = it.K_11_Zakup_Uboczne
							rowN("K_12") = it.K_12_Wynagrodzenia
							rowN("K_13") = it.K_13_Koszty_Pozostale
							rowN("K_14") = it.K_14_Koszty_Razem
							rowN("K_15") = it.K_15_Wydatki_Inne
							' In the INSERT line, K_2 is written as a yyyy-MM-dd literal so the
							' server reads it without depending on locale. K_1 and the amount
							' columns K_7 to K_15 go unquoted with decimal commas turned into
							' dots. The text columns are quoted with their apostrophes doubled.
							rowN("K_16") = it.K_16_Uwagi
							'----------------------------------------------------------------------------------------
							sSQL.AppendLine("INSERT INTO dbo.JK_JPK_PkPiR_v01_Wiersze (K_1, K_2, K_3, K_4, K_5, K_6, K_7, K_8, K_9, K_10, K_11, K_12, K_13, K_14, K_15, K_16) " _
											& " VALUES( " & rowN("K_1") _
													& "," & "'" & Format(rowN("K_2"), "yyyy-MM-dd") _
													& "'," & "'" & rowN("K_3").ToString.Replace("'", "''") _
													& "'," & "'" & rowN("K_4").ToString.Replace("'", "''") _
													& "'," & "'" & rowN("K_5").ToString.Replace("'", "''") _
													& "'," & "'" & rowN("K_6").ToString.Replace("'", "''") _
													& "'," & rowN("K_7").ToString.Replace(",", ".") _
													& "," & rowN("K_8").ToString.Replace(",", ".") _
													& "," & rowN("K_9").ToString.Replace(",", ".") _
													& "," & rowN("K_10").ToString.Replace(",", ".") _
													& "," & rowN("K_11").ToString.Replace(",", ".") _
													& "," & rowN("K_12").ToString.Replace(",", ".") _
													& "," & rowN("K_13").ToString.Replace(",", ".") _
													& "," & rowN("K_14").ToString.Replace(",", ".") _
													& "," & rowN("K_15").ToString.Replace(",", ".") _
													& "," & "'" & rowN("K_16").ToString.Replace("'", "''") _
													& "'" & " )")
							'----------------------------------------------------------------------------------------
						Catch ex2 As Exception
							LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Wiersze) => " & ex2.Message, "", "Ścieżka do plików LOG")
							Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Wiersze) => " & ex2.Message, False, "", False, False)
						End Try
						' This pacing uses the same shared counter as the previous loop, so the
						' first pump here may come sooner than 52 passes.
						If Licznik_Application_DoEvents > 50 Then
							My.Application.DoEvents()
							Licznik_Application_DoEvents = 0
						Else
							Licznik_Application_DoEvents += 1
						End If
					Next
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
					Using connection2 As New SqlConnection(connStr)
						connection2.Open()
						Dim sqlcommand2 As New SqlCommand(sSQL.ToString, connection2)
						sqlcommand2.ExecuteScalar()
					End Using
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = ==

					Form1.DGV_Wiersze_v01.Visible = True
					SendMessage(Form1.DGV_Wiersze_v01.Handle, WM_SETREDRAW, -1, 0)
					Form1.TSL_Status.Text = ""
					My.Application.DoEvents()

					' This sets "OK" even when some items were only logged and skipped inside the
					' loop.
					Rezultat = "OK"
				Catch ex As Exception
					LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Wiersze) => " & ex.Message, "", "Ścieżka do plików LOG")
					Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Wiersze) => " & ex.Message, False, "", False, False)
					Rezultat = "Błąd!"
					Return Rezultat
				End Try
			End If
		End If
		' Ledger rows v02 differ from v01 by the columns K_16A (text) and K_16B (amount) and by
		' the remarks moving to K_17.
		If Not IsNothing(JK_JPK_PkPiR.PKPIRWiersze_v02) Then
			If JK_JPK_PkPiR.PKPIRWiersze_v02.Count > 0 Then

				'- - - - - - - - - - - - 
				'- wczytywanie wierszy -
				'- - - - - - - - - - - - 
				Try
					Form1.TS_ProgressBar.Visible = True
					Form1.TSL_Status.Text = "Wczytywanie danych wierszy..."
					My.Application.DoEvents()

					SendMessage(Form1.DGV_Wiersze_v02.Handle, WM_SETREDRAW, 0, 0)
					My.Application.DoEvents()

					' The v02 table is emptied and refilled on its own. Its success or failure
					' does not undo the tables written before it.
					Tabela_WykonajPolecenie("delete from dbo.JK_JPK_PkPiR_v02_Wiersze", False, 0)

					Dim rowN As DataRow
					Dim data_N As DataTable = Tabela_Select("*", "dbo.JK_JPK_PkPiR_v02_Wiersze", "", "", False, 0)
					My.Application.DoEvents()

					Dim ipom As Integer = 0
					Dim ile As Integer = JK_JPK_PkPiR.PKPIRWiersze_v02.Count
					Dim sSQL As New Text.StringBuilder
					For Each it In JK_JPK_PkPiR.PKPIRWiersze_v02
						Try
							rowN = data_N.NewRow
							ipom += 1
							Form1.TSL_Status.Text = "Wczytuję zapis nagłówka " & ipom & " z " & ile

							'----------------------------------------------------------------------------------------
							rowN("K_1") = it.K_1_Lp
							rowN("K_2") = it.K_2_Data
							rowN("K_3") = it.K_3_NrDowoduKsiegowego
							rowN("K_4") = it.K_4_Knt_Nazwa
							rowN("K_5") = it.K_5_Knt_Adres
							rowN("K_6") = it.K_6_Opis
							rowN("K_7") = it.K_7_Przychod_Towary_Uslugi
							rowN("K_8") = it.K_8_Przychod_Pozostle
							rowN("K_9") = it.K_9_Przychod_Razem
							rowN("K_10") = it.K_10_Zakup_Towarow
							rowN("K_11") = it.K_11_Zakup_Uboczne
							rowN("K_12") = it.K_12_Wynagrodzenia
							rowN("K_13") = it.K_13_Koszty_Pozostale
							rowN("K_14") = it.K_14_Koszty_Razem
							rowN("K_15") = it.K_15_Wydatki_Inne
							rowN("K_16A") = it.K_16A_Koszty_Badawcze_Opis
							rowN("K_16B") = it.K_16B_Koszty_Badawcze_Kwota
							' In the INSERT line, K_16A is quoted like the other text columns and
							' K_16B is unquoted like the other amounts. Their order matches the
							' column list: K_15, K_16A, K_16B, K_17.
							rowN("K_17") = it.K_17_Uwagi
							'----------------------------------------------------------------------------------------
							sSQL.AppendLine("INSERT INTO dbo.JK_JPK_PkPiR_v02_Wiersze (K_1, K_2, K_3, K_4, K_5, K_6, K_7, K_8, K_9, K_10, K_11, K_12, K_13, K_14, K_15, K_16A, K_16B, K_17) " _
											& " VALUES( " & rowN("K_1") _
													& "," & "'" & Format(rowN("K_2"), "yyyy-MM-dd") _
													& "'," & "'" & rowN("K_3").ToString.Replace("'", "''") _
													& "'," & "'" & rowN("K_4").ToString.Replace("'", "''") _
													& "'," & "'" & rowN("K_5").ToString.Replace("'", "''") _
													& "'," & "'" & rowN("K_6").ToString.Replace("'", "''") _
													& "'," & rowN("K_7").ToString.Replace(",", ".") _
													& "," & rowN("K_8").ToString.Replace(",", ".") _
													& "," & rowN("K_9").ToString.Replace(",", ".") _
													& "," & rowN("K_10").ToString.Replace(",", ".") _
													& "," & rowN("K_11").ToString.Replace(",", ".") _
													& "," & rowN("K_12").ToString.Replace(",", ".") _
													& "," & rowN("K_13").ToString.Replace(",", ".") _
													& "," & rowN("K_14").ToString.Replace(",", ".") _
													& "," & rowN("K_15").ToString.Replace(",", ".") _
													& "," & "'" & rowN("K_16A").ToString.Replace("'", "''") _
													& "'," & rowN("K_16B").ToString.Replace(",", ".") _
													& "," & "'" & rowN("K_17").ToString.Replace("'", "''") _
													& "'" & " )")
							'----------------------------------------------------------------------------------------
						Catch ex2 As Exception
							LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Wiersze) => " & ex2.Message, "", "Ścieżka do plików LOG")
							Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Wiersze) => " & ex2.Message, False, "", False, False)
						End Try

						If Licznik_Application_DoEvents > 50 Then
							My.Application.DoEvents()
							Licznik_Application_DoEvents = 0
						Else
							Licznik_Application_DoEvents += 1
						End If
					Next
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
					Using connection2 As New SqlConnection(connStr)
						connection2.Open()
						Dim sqlcommand2 As New SqlCommand(sSQL.ToString, connection2)
						' All v02 INSERT lines are sent together here, after the loop, so no row
						' reaches the table until the loop ends.
						sqlcommand2.ExecuteScalar()
					End Using
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = ==

					Form1.DGV_Wiersze_v02.Visible = True
					SendMessage(Form1.DGV_Wiersze_v02.Handle, WM_SETREDRAW, -1, 0)
					Form1.TSL_Status.Text = ""
					My.Application.DoEvents()

					Rezultat = "OK"
				Catch ex As Exception
					LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Wiersze) => " & ex.Message, "", "Ścieżka do plików LOG")
					Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Wiersze) => " & ex.Message, False, "", False, False)
					Rezultat = "Błąd!"
					Return Rezultat
				End Try
			End If
		End If
		' Ledger rows v03 split the document number into K_3A and K_3B, the counterparty into
		' K_4A/K_4B and K_5A/K_5B, and keep the v02 columns from K_6 onward.
		If Not IsNothing(JK_JPK_PkPiR.PKPIRWiersze_v03) Then
			If JK_JPK_PkPiR.PKPIRWiersze_v03.Count > 0 Then

				'- - - - - - - - - - - - 
				'- wczytywanie wierszy -
				'- - - - - - - - - - - - 
				Try
					Form1.TS_ProgressBar.Visible = True
					Form1.TSL_Status.Text = "Wczytywanie danych wierszy..."
					My.Application.DoEvents()

					' The v03 block suspends, shows and resumes the DGV_Wiersze_v02 grid, the same
					' one the v02 block uses.
					SendMessage(Form1.DGV_Wiersze_v02.Handle, WM_SETREDRAW, 0, 0)
					My.Application.DoEvents()

					Tabela_WykonajPolecenie("delete from dbo.JK_JPK_PkPiR_v03_Wiersze", False, 0)

					Dim rowN As DataRow
					Dim data_N As DataTable = Tabela_Select("*", "dbo.JK_JPK_PkPiR_v03_Wiersze", "", "", False, 0)
					My.Application.DoEvents()

					Dim ipom As Integer = 0
					Dim ile As Integer = JK_JPK_PkPiR.PKPIRWiersze_v03.Count
					Dim sSQL As New Text.StringBuilder
					For Each it In JK_JPK_PkPiR.PKPIRWiersze_v03
						Try
							rowN = data_N.NewRow
							ipom += 1
							Form1.TSL_Status.Text = "Wczytuję zapis nagłówka " & ipom & " z " & ile

							'----------------------------------------------------------------------------------------
							rowN("K_1") = it.K_1_Lp
							rowN("K_2") = it.K_2_Data
							rowN("K_3A") = it.K_3A_NrDowoduKsiegowego
							rowN("K_3B") = it.K_3B_NrKSeF
							rowN("K_4A") = it.K_4A_KodKraju
							rowN("K_4B") = it.K_4B_NIP
							rowN("K_5A") = it.K_5A_Knt_Nazwa
							rowN("K_5B") = it.K_5B_Knt_Adres
							rowN("K_6") = it.K_6_Opis
							rowN("K_7") = it.K_7_Przychod_Towary_Uslugi
							rowN("K_8") = it.K_8_Przychod_Pozostle
							rowN("K_9") = it.K_9_Przychod_Razem
							rowN("K_10") = it.K_10_Zakup_Towarow
							rowN("K_11") = it.K_11_Zakup_Uboczne
							rowN("K_12") = it.K_12_Wynagrodzenia
							rowN("K_13") = it.K_13_Koszty_Pozostale
							rowN("K_14") = it.K_14_Koszty_Razem
							rowN("K_15") = it.K_15_Wydatki_Inne
							rowN("K_16A") = it.K_16A_Koszty_Badawcze_Opis
							rowN("K_16B") = it.K_16B_Koszty_Badawcze_Kwota
							' The INSERT line quotes the seven text columns K_3A to K_6, plus
							' K_16A and K_17, and doubles their apostrophes. The numeric columns
							' use dots for decimals, as in the blocks above.
							rowN("K_17") = it.K_17_Uwagi
							'----------------------------------------------------------------------------------------
							sSQL.AppendLine("INSERT INTO dbo.JK_JPK_PkPiR_v03_Wiersze (K_1, K_2, K_3A, K_3B, K_4A, K_4B, K_5A, K_5B, K_6, K_7, K_8, K_9, K_10, K_11, K_12, K_13, K_14, K_15, K_16A, K_16B, K_17) " _
											& " VALUES( " & rowN("K_1") _
													& "," & "'" & Format(rowN("K_2"), "yyyy-MM-dd") _
													& "'," & "'" & rowN("K_3A").ToString.Replace("'", "''") _
													& "'," & "'" & (rowN("K_3B").ToString.Replace("'", "''")) _
													& "'," & "'" & (rowN("K_4A").ToString.Replace("'", "''")) _
													& "'," & "'" & (rowN("K_4B").ToString.Replace("'", "''")) _
													& "'," & "'" & (rowN("K_5A").ToString.Replace("'", "''")) _
													& "'," & "'" & (rowN("K_5B").ToString.Replace("'", "''")) _
													& "'," & "'" & (rowN("K_6").ToString.Replace("'", "''")) _
													& "'," & rowN("K_7").ToString.Replace(",", ".") _
													& "," & rowN("K_8").ToString.Replace(",", ".") _
													& "," & rowN("K_9").ToString.Replace(",", ".") _
													& "," & rowN("K_10").ToString.Replace(",", ".") _
													& "," & rowN("K_11").ToString.Replace(",", ".") _
													& "," & rowN("K_12").ToString.Replace(",", ".") _
													& "," & rowN("K_13").ToString.Replace(",", ".") _
													& "," & rowN("K_14").ToString.Replace(",", ".") _
													& "," & rowN("K_15").ToString.Replace(",", ".") _
													& "," & "'" & rowN("K_16A").ToString.Replace("'", "''") _
													& "'," & rowN("K_16B").ToString.Replace(",", ".") _
													& "," & "'" & rowN("K_17").ToString.Replace("'", "''") _
													& "'" & " )")
							'----------------------------------------------------------------------------------------
						Catch ex2 As Exception
							LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Wiersze) => " & ex2.Message, "", "Ścieżka do plików LOG")
							Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Wiersze) => " & ex2.Message, False, "", False, False)
						End Try

						If Licznik_Application_DoEvents > 50 Then
							My.Application.DoEvents()
							Licznik_Application_DoEvents = 0
						Else
							Licznik_Application_DoEvents += 1
						End If
					Next
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
					Using connection2 As New SqlConnection(connStr)
						connection2.Open()
						Dim sqlcommand2 As New SqlCommand(sSQL.ToString, connection2)
						' This is the same single-batch execution as before. A failure raises into
						' the handler below, and the v03 table stays emptied.
						sqlcommand2.ExecuteScalar()
					End Using
					'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = ==

					Form1.DGV_Wiersze_v02.Visible = True
					SendMessage(Form1.DGV_Wiersze_v02.Handle, WM_SETREDRAW, -1, 0)
					Form1.TSL_Status.Text = ""
					My.Application.DoEvents()

					Rezultat = "OK"
				Catch ex As Exception
					LOG_Zapisz_do_LOGu("Błąd! (Wczytaj_Wiersze) => " & ex.Message, "", "Ścieżka do plików LOG")
					Form_Status_Dodaj_Opis("#CBłąd! (Wczytaj_Wiersze) => " & ex.Message, False, "", False, False)
					Rezultat = "Błąd!"
					' This is the last early return. Beyond it, the only step left is restoring
					' the container and the progress bar.
					Return Rezultat
				End Try
			End If
		End If

		' This is reached only when no block failed. It shows the container hidden at the start
		' and hides the progress bar shown by whichever blocks ran.
		Form1.SplitContainer1.Visible = True
		My.Application.DoEvents()
		Form1.TS_ProgressBar.Visible = False

		' Rezultat is still "Brak danych." when none of the four blocks had items to process.
		Return Rezultat
	End Function

End Module
