' Stands in for the maker's shared library Fenbenex.AllSystem: DesktopConnection, the desktop
' side of the library. Initialize takes the program's switch string ("-V<version> -R<server>
' -U<user> -D<database>"); ShowAboutScreen shows a plain WinForms about window with the title,
' the program's version, this library's version and the connection.
Namespace Fenbenex.AllSystem

    Public Class DesktopConnection
        Implements IDisposable

        ' Switch letter (upper case) to value, from Initialize.
        Private ReadOnly m_oSwitches As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Reads switches of the form "-Xvalue" separated by spaces. A word that does not start
        ''' with "-" belongs to the value before it. Returns 0, or -1 with sError set when the
        ''' string holds no switch.
        ''' </summary>
        Public Function Initialize(ByVal sSwitches As String, ByRef sError As String) As Integer
            Dim sLast As String = Nothing

            m_oSwitches.Clear()
            For Each sWord As String In If(sSwitches, String.Empty).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If sWord.Length >= 2 AndAlso sWord(0) = "-"c Then
                    sLast = sWord.Substring(1, 1)
                    m_oSwitches(sLast) = sWord.Substring(2)
                ElseIf sLast IsNot Nothing Then
                    m_oSwitches(sLast) &= " " & sWord
                End If
            Next

            If m_oSwitches.Count = 0 Then
                sError = "No switches in """ & sSwitches & """."
                Return -1
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Shows the about window modally. sProgramPath is the program whose version is shown.
        ''' Returns 0 once the window is closed, or -1 with sError set when the program file is
        ''' missing or the window cannot be shown.
        ''' </summary>
        Public Function ShowAboutScreen(ByVal sTitle As String, ByVal sProgramPath As String, ByVal oConnection As ConnectionInfo, ByRef sError As String) As Integer
            Try
                If String.IsNullOrEmpty(sProgramPath) OrElse Not File.Exists(sProgramPath) Then
                    sError = "Program not found: " & sProgramPath
                    Return -1
                End If

                Dim oProgram As FileVersionInfo = FileVersionInfo.GetVersionInfo(sProgramPath)
                Dim oLibrary As FileVersionInfo = FileVersionInfo.GetVersionInfo(GetType(DesktopConnection).Assembly.Location)
                Dim oLines As New List(Of String)
                oLines.Add("Version: " & If(String.IsNullOrEmpty(oProgram.FileVersion), oProgram.ProductVersion, oProgram.FileVersion))
                oLines.Add("Program: " & sProgramPath)
                oLines.Add("Fenbenex.AllSystem: " & oLibrary.FileVersion)
                oLines.Add(String.Empty)
                If oConnection IsNot Nothing AndAlso oConnection.IsOpen Then
                    oLines.Add("Server: " & oConnection.Server)
                    oLines.Add("Database: " & oConnection.Database)
                    oLines.Add("User: " & oConnection.UserName)
                    oLines.Add("Connection type: " & oConnection.ConnectionType)
                Else
                    oLines.Add("Server: " & SwitchValue("R"))
                    oLines.Add("Database: " & SwitchValue("D"))
                    oLines.Add("User: " & SwitchValue("U"))
                End If
                If m_oSwitches.ContainsKey("V") Then oLines.Add("Macola version: " & SwitchValue("V"))

                Using oForm As New Form()
                    oForm.Text = "About " & sTitle
                    oForm.FormBorderStyle = FormBorderStyle.FixedDialog
                    oForm.MaximizeBox = False
                    oForm.MinimizeBox = False
                    oForm.ShowInTaskbar = False
                    oForm.StartPosition = FormStartPosition.CenterScreen
                    oForm.ClientSize = New Size(420, 250)

                    Dim lblTitle As New Label()
                    lblTitle.Text = sTitle
                    lblTitle.Font = New Font(oForm.Font.FontFamily, 12.0F, FontStyle.Bold)
                    lblTitle.SetBounds(12, 12, 396, 26)

                    Dim lblDetails As New Label()
                    lblDetails.Name = "lblDetails"
                    lblDetails.Text = String.Join(Environment.NewLine, oLines)
                    lblDetails.SetBounds(12, 44, 396, 160)

                    Dim btnOK As New Button()
                    btnOK.Text = "OK"
                    btnOK.DialogResult = DialogResult.OK
                    btnOK.SetBounds(333, 215, 75, 25)

                    oForm.Controls.AddRange(New Control() {lblTitle, lblDetails, btnOK})
                    oForm.AcceptButton = btnOK
                    oForm.CancelButton = btnOK
                    oForm.ShowDialog()
                End Using
                Return 0
            Catch ex As Exception
                sError = ex.Message
                Return -1
            End Try
        End Function

        Private Function SwitchValue(ByVal sLetter As String) As String
            Dim sValue As String = Nothing
            Return If(m_oSwitches.TryGetValue(sLetter, sValue), sValue, String.Empty)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_oSwitches.Clear()
        End Sub

    End Class

End Namespace
