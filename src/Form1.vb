''' <summary>
''' Form1_Load reads the connection settings from App.config into the module fields, builds
''' Connection_Baza with either integrated security or a user and password, and binds three grids to
''' their tables. Load must run before Wczytaj_Plik, because the grid objects it refreshes are
''' created there. The menu item passes the chosen file to Wczytaj_Plik. Wczytaj_Plik parses the
''' file and points the second rows grid at the variant 3 table when variant 3 rows exist, otherwise
''' at the variant 2 table. It then imports through Wczytaj_JPK_PkPiR, shows the result in the
''' status label, and refreshes the grids only on "OK".
''' </summary>
Public Class Form1

	''' <summary>
	''' Ustawienia z App.config, połączenie z bazą i siatki powiązane z tabelami.
	''' </summary>
	Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		With ConfigurationManager.AppSettings
			_Serwer = .Item("Serwer")
			_Serwer_User = .Item("Uzytkownik")
			_Serwer_Haslo = .Item("Haslo")
			_Serwer_Integrated_Security = CBool(.Item("Integrated_Security"))
			_Serwer_SQL_CommandTimeout = CInt(.Item("SQL_CommandTimeout"))
			Connection_Baza = New SqlConnection("Data Source=" & _Serwer & ";Initial Catalog=" & .Item("Baza") & ";" _
				& If(_Serwer_Integrated_Security, "Integrated Security=True", "User ID=" & _Serwer_User & ";Password=" & _Serwer_Haslo))
		End With
		JKDGV_Spis_v02 = New JKDGV_Class(DGV_Spis, "dbo.JK_JPK_PkPiR_v02_Spisy")
		JKDGV_Wiersze_v01 = New JKDGV_Class(DGV_Wiersze_v01, "dbo.JK_JPK_PkPiR_v01_Wiersze")
		JKDGV_Wiersze_v02 = New JKDGV_Class(DGV_Wiersze_v02, "dbo.JK_JPK_PkPiR_v02_Wiersze")
	End Sub

	Private Sub TSMI_Wczytaj_Click(sender As Object, e As EventArgs) Handles TSMI_Wczytaj.Click
		Using Okno As New OpenFileDialog With {.Filter = "JPK_PKPiR (*.xml)|*.xml"}
			If Okno.ShowDialog(Me) = DialogResult.OK Then Wczytaj_Plik(Okno.FileName)
		End Using
	End Sub

	''' <summary>
	''' Czyta plik JPK_PKPiR, ładuje go do tabel (Wczytaj_JPK_PkPiR), pokazuje wynik i odświeża
	''' siatki. DGV_Wiersze_v02 pokazuje wiersze wariantu 2 albo 3.
	''' </summary>
	Public Function Wczytaj_Plik(Sciezka As String) As String
		JK_JPK_PkPiR = JK_Struktury.JK_JPK_PkPiR_Class.Wczytaj_Plik(Sciezka)
		JKDGV_Wiersze_v02.Tabela = If(JK_JPK_PkPiR.PKPIRWiersze_v03.Count > 0, "dbo.JK_JPK_PkPiR_v03_Wiersze", "dbo.JK_JPK_PkPiR_v02_Wiersze")
		Dim Rezultat As String = Wczytaj_JPK_PkPiR()
		TSL_Status.Text = Rezultat
		If Rezultat = "OK" Then
			JKDGV_Spis_v02.Odswiez_DGV(True, Nothing, False)
			JKDGV_Wiersze_v01.Odswiez_DGV(True, Nothing, False)
			JKDGV_Wiersze_v02.Odswiez_DGV(True, Nothing, False)
		End If
		Return Rezultat
	End Function

End Class
