Module FontHelper

#Region "Constants"
	Const WM_FONTCHANGE As Integer = &H1D
	Const HWND_BROADCAST As Integer = &HFFFF&
#End Region

#Region "Functions"
	''' <summary>
	''' Loads the font for the current session only; it is not kept after logoff or restart, so the
	''' profile entry is also written.
	''' </summary>
	Declare Auto Function AddFontResource Lib "gdi32" Alias "AddFontResource" (ByVal lpFileName As String) As Integer
#End Region

#Region "Sub Routines"
	''' <summary>
	''' Installs the font into the current user's font table.
	''' </summary>
	''' <param name="sFontPath">The full path to the font file.</param>
	''' <param name="sFontName">The name of the font in the Fonts control panel.</param>
	''' <remarks>
	''' The font name is written as Arial (TrueType) if you open your fonts control
	''' panel. Your font name should then be Arial. If not, read the heading above
	''' each font installed. The font name should be in brackets e.g. (TrueType).
	''' </remarks>
#End Region

	Declare Auto Function SendMessage Lib "user32.dll" Alias _
	 "SendMessage" (ByVal hWnd As Integer, ByVal Msg As UInt32, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
	Declare Auto Function WriteProfileString Lib "kernel32.dll" (ByVal lpszSection As String, ByVal lpszKeyName As String, ByVal lpszString As String) As Integer
	''' <summary>
	''' Pass sFontName without a type suffix, because " (TrueType)" is always appended. For example,
	''' Arial becomes the key "Arial (TrueType)".
	''' </summary>
	Function InstallFont(ByVal sFontPath As String, ByVal sFontName As String) As Boolean

		' The full path goes into the profile entry, so a font outside the Fonts folder is found
		' after a restart too.
		Dim oFInfo As New System.IO.FileInfo(sFontPath)
		Dim Result As Integer
		' This installs the font into our app.
		Result = AddFontResource(sFontPath)
		If Result = 0 Then Return False
		' This installs the font into windows.
		Result = WriteProfileString("fonts", sFontName & " (TrueType)", oFInfo.FullName)
		SendMessage(HWND_BROADCAST, WM_FONTCHANGE, 0, 0)
		Return Result <> 0
	End Function
End Module
