''' <summary>
''' Wiąże jeden DataGridView z jedną tabelą.
''' </summary>
Public Class JKDGV_Class

	Public DGV As DataGridView
	Public Tabela As String

	Public Sub New(DGV As DataGridView, Tabela As String)
		Me.DGV = DGV
		Me.Tabela = Tabela
	End Sub

	''' <summary>
	''' Czyta tabelę ponownie (Warunek: WHERE, Nothing gdy bez) i pokazuje ją w siatce;
	''' Zachowaj_Pozycje zostawia siatkę przewiniętą jak była.
	''' </summary>
	Public Sub Odswiez_DGV(Zachowaj_Pozycje As Boolean, Warunek As Object, Pokaz_Blad As Boolean)
		Dim Pozycja As Integer = DGV.FirstDisplayedScrollingRowIndex
		DGV.DataSource = Tabela_Select("*", Tabela, If(Warunek, "").ToString, "", Pokaz_Blad, 0)
		If Zachowaj_Pozycje AndAlso Pozycja > 0 AndAlso Pozycja < DGV.RowCount Then DGV.FirstDisplayedScrollingRowIndex = Pozycja
	End Sub

End Class
