Namespace My.Resources

	''' <summary>
	''' Ikony programu z Resources.resx.
	''' </summary>
	Friend Module Resources

		Friend ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("JK_Import_JPK_PKPiR.Resources", GetType(Resources).Assembly)

		Friend ReadOnly Property Uwaga_16x16() As Bitmap
			Get
				Return CType(ResourceManager.GetObject("Uwaga_16x16"), Bitmap)
			End Get
		End Property

		Friend ReadOnly Property OK_16x16() As Bitmap
			Get
				Return CType(ResourceManager.GetObject("OK_16x16"), Bitmap)
			End Get
		End Property

		Friend ReadOnly Property DZWONEK_16x16() As Bitmap
			Get
				Return CType(ResourceManager.GetObject("DZWONEK_16x16"), Bitmap)
			End Get
		End Property

		Friend ReadOnly Property Zapisz_do_Optimy_16x16() As Bitmap
			Get
				Return CType(ResourceManager.GetObject("Zapisz_do_Optimy_16x16"), Bitmap)
			End Get
		End Property

	End Module

End Namespace
