Public Class Form1_Testy

	''' <summary>
	''' Okno główne programu (domyślne wystąpienie Form1, jak w module), pokazane: Load już przebiegł.
	''' </summary>
	Private Function Okno() As JK_Import_JPK_PKPiR.Form1
		Dim Form1 = JK_Import_JPK_PKPiR.My.MyProject.Forms.Form1
		If Not Form1.Visible Then Form1.Show()
		Return Form1
	End Function

	<Fact>
	Public Sub Start_pokazuje_Form1_z_ustawieniami()
		Dim Form1 = Okno()
		Assert.True(Form1.Visible)
		Assert.Contains("Initial Catalog=JK_Firma", JK_Bibliotekax_4.Connection_Baza.ConnectionString)
		Assert.Same(Form1.DGV_Wiersze_v01, JK_Import_JPK_PKPiR.JKDGV_Wiersze_v01.DGV)
		Assert.NotEmpty(JK_Import_JPK_PKPiR.pImageByteArray_Zapisano)
	End Sub

End Class
