' Declares the Win32 structures, SendMessage overload and constant needed to ask a tab control
' which tab lies under a point.
Imports System.Runtime.InteropServices

Module DTExternals

	Friend Structure POINTAPI
		Dim x As Integer
		Dim y As Integer
	End Structure
	Friend Structure TCHITTESTINFO
		Dim pt As POINTAPI
		Dim flags As Integer
	End Structure
	''' <summary>
	''' Passing lParam ByRef hands the control the structure's address, so TCM_HITTEST can fill in
	''' flags and return the hit tab index, or -1.
	''' </summary>
	<DllImport("user32")> Friend Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As TCHITTESTINFO) As Integer
	End Function
#Region "TabControl Win32 API & constants"
	Friend Const TCM_FIRST = &H1300
	Friend Const TCM_HITTEST = (TCM_FIRST + 13)
#End Region

End Module
