''' <summary>
''' These xUnit tests drive the program's real Form1 against the SqlServer module, which the shared
''' constructor starts once on port 14330. Its databases live in a new temporary folder, so every
''' run builds them fresh from the schema script. Okno always returns the same shown default
''' instance, so all tests share one form, one Connection_Baza and data left behind by earlier
''' imports. The database-failure test points Connection_Baza at a separate JK_Awaria database and
''' drops a table there so the import fails. It restores the connection in Finally so later tests
''' still reach JK_Firma, and checks only the log text appended since it began.
''' </summary>
Public Class Form1_Testy

	Private Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

	''' <summary>
	''' The SQL Server stand-in on the port of App.config, with its databases in a new folder.
	''' </summary>
	Shared Sub New()
		SqlServer.Start(14330, IO.Path.Combine(IO.Path.GetTempPath(), "JK_Testy_" & Guid.NewGuid.ToString("N")), IO.Path.Combine(Folder, "JK_JPK_PkPiR.sql"))
	End Sub

	''' <summary>
	''' Okno główne programu (domyślne wystąpienie Form1, jak w module), pokazane: Load już przebiegł.
	''' </summary>
	Private Function Okno() As JK_Import_JPK_PKPiR.Form1
		Dim Form1 = JK_Import_JPK_PKPiR.My.MyProject.Forms.Form1
		If Not Form1.Visible Then Form1.Show()
		Return Form1
	End Function

	Private Function Plik(Nazwa As String) As String
		Return IO.Path.Combine(Folder, "Dane", Nazwa)
	End Function

	<Fact>
	Public Sub Start_pokazuje_Form1_z_ustawieniami()
		Dim Form1 = Okno()
		Assert.True(Form1.Visible)
		Assert.Contains("Initial Catalog=JK_Firma", Connection_Baza.ConnectionString)
		Assert.Same(Form1.DGV_Wiersze_v01, JK_Import_JPK_PKPiR.JKDGV_Wiersze_v01.DGV)
		Assert.NotEmpty(JK_Import_JPK_PKPiR.pImageByteArray_Zapisano)
	End Sub

	<Fact>
	Public Sub Plik_wariantu_2_trafia_do_tabel_i_siatek()
		Dim Form1 = Okno()
		Assert.Equal("OK", Form1.Wczytaj_Plik(Plik("JPK_PKPiR_v2.xml")))
		Assert.Equal({1, "2024-01-01", 1500.5D}, Tabela_Select("*", "dbo.JK_JPK_PkPiR_v02_Spisy", "", "", False, 0).Rows(0).ItemArray)
		Dim Wiersze = Tabela_Select("K_1, K_2, K_3, K_4, K_6, K_7, K_10, K_16A, K_16B, K_17", "dbo.JK_JPK_PkPiR_v02_Wiersze", "", "K_1", False, 0)
		Assert.Equal(2, Wiersze.Rows.Count)
		Assert.Equal({1, #1/15/2024#, "FV/1/2024", "Firma O'Neill", "Sprzedaż", 1000D, 0D, "Prace B+R", 12.34D, ""}, Wiersze.Rows(0).ItemArray)
		Assert.Equal({2, #1/20/2024#, "FZ/7", "", "Zakup", 0D, 250.75D, "", 0D, "uwaga"}, Wiersze.Rows(1).ItemArray)
		Assert.Equal(1, CType(Form1.DGV_Spis.DataSource, DataTable).Rows.Count)
		Assert.Equal(2, CType(Form1.DGV_Wiersze_v02.DataSource, DataTable).Rows.Count)
		Assert.Equal("OK", Form1.TSL_Status.Text)
	End Sub

	<Theory>
	<InlineData("JPK_PKPiR_v1.xml", "dbo.JK_JPK_PkPiR_v01_Wiersze", "K_16", "DGV_Wiersze_v01")>
	<InlineData("JPK_PKPiR_v3.xml", "dbo.JK_JPK_PkPiR_v03_Wiersze", "K_3B", "DGV_Wiersze_v02")>
	Public Sub Wiersze_wariantu_1_i_3_trafiaja_do_swoich_tabel(Nazwa As String, Tabela As String, Kolumna As String, Siatka As String)
		Dim Form1 = Okno()
		Assert.Equal("OK", Form1.Wczytaj_Plik(Plik(Nazwa)))
		Dim Wiersze = Tabela_Select("K_1, K_2, K_6, K_7, " & Kolumna, Tabela, "", "", False, 0)
		Assert.Equal({7, #3/1/2024#, "Usługa", 99.99D, "X"}, Wiersze.Rows.Cast(Of DataRow).Single.ItemArray)
		Dim DGV As DataGridView = Form1.Controls.Find(Siatka, True).Single
		Assert.True(DGV.Visible)
		Assert.Equal("X", CType(DGV.DataSource, DataTable).Rows(0)(Kolumna))
	End Sub

	<Fact>
	Public Sub Plik_bez_wierszy_i_spisu_to_Brak_danych()
		Assert.Equal("Brak danych.", Okno().Wczytaj_Plik(Plik("JPK_PKPiR_pusty.xml")))
	End Sub

	<Fact>
	Public Sub Blad_bazy_daje_Blad_i_linie_w_LOGu()
		Dim Form1 = Okno()
		Dim LOG As String = IO.Path.Combine("LOG", "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt")
		Dim Dotad As Integer = If(IO.File.Exists(LOG), IO.File.ReadAllText(LOG).Length, 0)
		Dim Baza = Connection_Baza
		Connection_Baza = New SqlConnection(Baza.ConnectionString.Replace("JK_Firma", "JK_Awaria"))
		Try
			Tabela_WykonajPolecenie("DROP TABLE dbo.JK_JPK_PkPiR_v02_Spisy", False, 0)
			Assert.Equal("Błąd!", Form1.Wczytaj_Plik(Plik("JPK_PKPiR_v2.xml")))
		Finally
			Connection_Baza = Baza
		End Try
		Assert.Contains("Błąd! (Wczytaj_Spis) => ", IO.File.ReadAllText(LOG).Substring(Dotad))
	End Sub

End Class
