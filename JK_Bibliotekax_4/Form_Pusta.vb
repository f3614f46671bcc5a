''' <summary>
''' Puste okno. Jedno wspólne służy jako okno statusu (Form_Status_Dodaj_Opis).
''' </summary>
Public Class Form_Pusta
	Inherits Form

	Private Shared Okno_Statusu As Form_Pusta
	Private ReadOnly Opisy As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

	''' <summary>
	''' Dopisuje linię do okna statusu i pokazuje je. Początkowe "#C" oznacza błąd: linia
	''' czerwona, bez znacznika.
	''' </summary>
	Public Shared Sub Form_Status_Dodaj_Opis(Opis As String, Wyczysc As Boolean, Tytul As String, Pogrubienie As Boolean, Na_Wierzchu As Boolean)
		If Okno_Statusu Is Nothing OrElse Okno_Statusu.IsDisposed Then
			Okno_Statusu = New Form_Pusta With {.Text = "Status"}
			Okno_Statusu.Controls.Add(Okno_Statusu.Opisy)
		End If
		Okno_Statusu.TopMost = Na_Wierzchu
		Okno_Statusu.Show()
		With Okno_Statusu.Opisy
			If Wyczysc Then .Clear()
			If Tytul <> "" Then Okno_Statusu.Text = Tytul
			.Select(.TextLength, 0)
			.SelectionFont = New Font(.Font, If(Pogrubienie, FontStyle.Bold, FontStyle.Regular))
			.SelectionColor = If(Opis.StartsWith("#C"), Color.Red, .ForeColor)
			.SelectedText = If(Opis.StartsWith("#C"), Opis.Substring(2), Opis) & vbCrLf
		End With
	End Sub

End Class
