'==========================================================================================
' Stand-in for the ERP host's CDNBase COM type library, which is not to be had here (no COM).
' It holds only the two types that the program names; nothing calls a member of them.
'==========================================================================================
Namespace CDNBase

	Public Interface Application
	End Interface

	Public Class ApplicationClass
		Implements Application
	End Class

End Namespace
