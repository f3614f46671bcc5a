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

End Class
