Public Module JK_Funkcje_Graficzne

	Public Const WM_SETREDRAW As Integer = &HB

	''' <summary>
	''' Zamienia obrazek na bajty pliku PNG.
	''' </summary>
	Public Function JK_Image_To_Byte_Array(Obrazek As Image) As Byte()
		Using Strumien As New IO.MemoryStream
			Obrazek.Save(Strumien, Imaging.ImageFormat.Png)
			Return Strumien.ToArray
		End Using
	End Function

	Private ReadOnly Wstrzymane As New HashSet(Of Control)

	''' <summary>
	''' Managed in place of user32's SendMessage, which cannot be had under Mono (a Declare would
	''' throw DllNotFoundException). It carries out WM_SETREDRAW on the control behind hWnd:
	''' wParam 0 suspends its layout once, nonzero resumes it and repaints. A control is suspended
	''' at most once, so one nonzero message always frees it and no grid is left unable to draw.
	''' </summary>
	Public Function SendMessage(hWnd As IntPtr, wMsg As Integer, wParam As Integer, lParam As Integer) As Integer
		Dim Kontrolka As Control = Control.FromHandle(hWnd)
		If wMsg <> WM_SETREDRAW OrElse Kontrolka Is Nothing Then Return 0
		If wParam = 0 Then
			If Wstrzymane.Add(Kontrolka) Then Kontrolka.SuspendLayout()
		Else
			If Wstrzymane.Remove(Kontrolka) Then Kontrolka.ResumeLayout(True)
			Kontrolka.Refresh()
		End If
		Return 0
	End Function

End Module
