Namespace JK_Struktury

	''' <summary>
	''' Plik JPK_PKPiR: spisy z natury i wiersze księgi w liście swojego wariantu.
	''' </summary>
	Public Class JK_JPK_PkPiR_Class

		''' <summary>
		''' Filled from every PKPIRSpis element, whatever the form variant.
		''' </summary>
		Public Property PKPIR_Spisy_v02 As New List(Of PKPIR_Spis_v02)
		''' <summary>
		''' For each file, only the list matching WariantFormularza gets rows and the other two stay
		''' empty; Form1 relies on this when it checks the variant 3 count.
		''' </summary>
		Public Property PKPIRWiersze_v01 As New List(Of PKPIRWiersz_v01)
		Public Property PKPIRWiersze_v02 As New List(Of PKPIRWiersz_v02)
		Public Property PKPIRWiersze_v03 As New List(Of PKPIRWiersz_v03)

		''' <summary>
		''' Czyta plik XML JPK_PKPiR. Elementy po nazwie lokalnej (warianty mają własne przestrzenie
		''' nazw); WariantFormularza (1, 2 lub 3) wybiera listę wierszy.
		''' </summary>
		Public Shared Function Wczytaj_Plik(Sciezka As String) As JK_JPK_PkPiR_Class
			Dim Plik As XDocument = XDocument.Load(Sciezka)
			Dim Wynik As New JK_JPK_PkPiR_Class
			' First throws when the file has no WariantFormularza element; Trim ignores
			' surrounding whitespace, and any value other than 1, 2 or 3 keeps no rows while
			' inventories are still read.
			Dim Wariant As String = Plik.Descendants.First(Function(e) e.Name.LocalName = "WariantFormularza").Value.Trim
			' Descendants visits elements at every depth in document order, so list order follows
			' the file; Ustaw reads only each element's direct children.
			For Each Element In Plik.Descendants
				Select Case Element.Name.LocalName
					Case "PKPIRSpis"
						' Count is taken before Add, so IDs run 1, 2, 3 in file order; no property
						' starts with "ID_", so Ustaw never overwrites it.
						Wynik.PKPIR_Spisy_v02.Add(Ustaw(New PKPIR_Spis_v02 With {.ID = Wynik.PKPIR_Spisy_v02.Count + 1}, Element))
					Case "PKPIRWiersz"
						If Wariant = "1" Then Wynik.PKPIRWiersze_v01.Add(Ustaw(New PKPIRWiersz_v01, Element))
						If Wariant = "2" Then Wynik.PKPIRWiersze_v02.Add(Ustaw(New PKPIRWiersz_v02, Element))
						If Wariant = "3" Then Wynik.PKPIRWiersze_v03.Add(Ustaw(New PKPIRWiersz_v03, Element))
				End Select
			Next
			Return Wynik
		End Function

		''' <summary>
		''' Każdy element podrzędny (K_1, K_16A, P_5A...) ustawia właściwość o nazwie zaczynającej się
		''' od jego nazwy i "_", w zapisie XML (daty rrrr-MM-dd, kwoty z kropką).
		''' </summary>
		Private Shared Function Ustaw(Of T)(Obiekt As T, Element As XElement) As T
			For Each Pole In Element.Elements
				' GetProperties includes inherited public properties, so the PKPIRWiersz columns
				' match for every row type. The added "_" stops K_1 from matching K_16_Uwagi,
				' because "K_1_" is not its prefix, while K_16A gives "K_16A_". Children with no
				' matching property are skipped.
				Dim Wlasciwosc = GetType(T).GetProperties.FirstOrDefault(Function(p) p.Name.StartsWith(Pole.Name.LocalName & "_"))
				' With the invariant culture, "1500.50" becomes 1500.5 and "2024-01-15" a Date;
				' text that cannot convert to the property type throws out of Wczytaj_Plik.
				If Wlasciwosc IsNot Nothing Then Wlasciwosc.SetValue(Obiekt, Convert.ChangeType(Pole.Value, Wlasciwosc.PropertyType, CultureInfo.InvariantCulture))
			Next
			Return Obiekt
		End Function

	End Class

	Public Class PKPIR_Spis_v02
		Public Property ID As Integer
		''' <summary>
		''' Kept as text, so the date stays exactly as written, e.g. "2024-01-01".
		''' </summary>
		Public Property P_5A_Data As String = ""
		Public Property P_5B_Kwota As Decimal
	End Class

	''' <summary>
	''' Kolumny wspólne dla wszystkich wariantów.
	''' </summary>
	Public Class PKPIRWiersz
		''' <summary>
		''' Declared here, these columns are set by Ustaw for all three variants.
		''' </summary>
		Public Property K_1_Lp As Integer
		Public Property K_2_Data As Date
		Public Property K_6_Opis As String = ""
		Public Property K_7_Przychod_Towary_Uslugi As Decimal
		Public Property K_8_Przychod_Pozostle As Decimal
		Public Property K_9_Przychod_Razem As Decimal
		Public Property K_10_Zakup_Towarow As Decimal
		Public Property K_11_Zakup_Uboczne As Decimal
		Public Property K_12_Wynagrodzenia As Decimal
		Public Property K_13_Koszty_Pozostale As Decimal
		Public Property K_14_Koszty_Razem As Decimal
		Public Property K_15_Wydatki_Inne As Decimal
	End Class

	Public Class PKPIRWiersz_v01
		Inherits PKPIRWiersz
		Public Property K_3_NrDowoduKsiegowego As String = ""
		Public Property K_4_Knt_Nazwa As String = ""
		Public Property K_5_Knt_Adres As String = ""
		Public Property K_16_Uwagi As String = ""
	End Class

	Public Class PKPIRWiersz_v02
		Inherits PKPIRWiersz
		''' <summary>
		''' Variant 2 keeps K_3 to K_5 as in variant 1 but puts K_16A/K_16B before the remarks,
		''' which move to K_17.
		''' </summary>
		Public Property K_3_NrDowoduKsiegowego As String = ""
		Public Property K_4_Knt_Nazwa As String = ""
		Public Property K_5_Knt_Adres As String = ""
		Public Property K_16A_Koszty_Badawcze_Opis As String = ""
		Public Property K_16B_Koszty_Badawcze_Kwota As Decimal
		Public Property K_17_Uwagi As String = ""
	End Class

	Public Class PKPIRWiersz_v03
		Inherits PKPIRWiersz
		''' <summary>
		''' Variant 3 splits the document, country/NIP and contractor columns into A/B pairs, so its
		''' elements are named K_3A, K_3B and so on.
		''' </summary>
		Public Property K_3A_NrDowoduKsiegowego As String = ""
		Public Property K_3B_NrKSeF As String = ""
		Public Property K_4A_KodKraju As String = ""
		Public Property K_4B_NIP As String = ""
		Public Property K_5A_Knt_Nazwa As String = ""
		Public Property K_5B_Knt_Adres As String = ""
		Public Property K_16A_Koszty_Badawcze_Opis As String = ""
		Public Property K_16B_Koszty_Badawcze_Kwota As Decimal
		Public Property K_17_Uwagi As String = ""
	End Class

End Namespace
