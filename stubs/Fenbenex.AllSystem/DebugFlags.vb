' Stands in for the maker's shared library Fenbenex.AllSystem: DebugFlags, the on/off debug
' switches shared by the Fenbenex programs. They live in a plain INI file,
' <CommonApplicationData>\Fenbenex\DebugFlags.ini: "[Section]" lines, "Name=1" (on) or
' "Name=0" (off) lines, and ";" comment lines. As a table, each section is a row whose
' SettingValue is DBNull, and each flag is a row whose Parent is its section's RecordID
' (0 for a flag above the first section) and whose SettingValue is a Boolean.
Namespace Fenbenex.AllSystem

    Public Class DebugFlags

        Private Shared ReadOnly s_asDefaultFlags As String() = {"LogErrors", "LogSql", "TraceCalls"}

        Private ReadOnly m_sFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Fenbenex", "DebugFlags.ini")

        ''' <summary>
        ''' Reads the INI file into a table with columns RecordID, Parent, Name and SettingValue.
        ''' A missing file gives 0 with bFound False and dtData Nothing. Returns -1 with sMessage
        ''' set when the file cannot be read; otherwise sMessage is the file's path.
        ''' </summary>
        Public Function ReturnFileDataTable(ByRef bFound As Boolean, ByRef dtData As DataTable, ByRef sMessage As String) As Integer
            Try
                bFound = File.Exists(m_sFile)
                dtData = Nothing
                If Not bFound Then
                    sMessage = "Not found: " & m_sFile
                    Return 0
                End If

                Dim dt As New DataTable("DebugFlags")
                dt.Columns.Add("RecordID", GetType(Integer))
                dt.Columns.Add("Parent", GetType(Integer))
                dt.Columns.Add("Name", GetType(String))
                dt.Columns.Add("SettingValue", GetType(Boolean))

                Dim oSections As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                Dim iSection As Integer = 0
                For Each sRaw As String In File.ReadAllLines(m_sFile)
                    Dim sLine As String = sRaw.Trim()
                    If sLine.Length = 0 OrElse sLine.StartsWith(";") OrElse sLine.StartsWith("#") Then Continue For
                    If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                        Dim sName As String = sLine.Substring(1, sLine.Length - 2).Trim()
                        If Not oSections.TryGetValue(sName, iSection) Then
                            iSection = dt.Rows.Count + 1
                            oSections.Add(sName, iSection)
                            dt.Rows.Add(iSection, 0, sName, DBNull.Value)
                        End If
                    ElseIf sLine.Contains("=") Then
                        Dim iEquals As Integer = sLine.IndexOf("="c)
                        dt.Rows.Add(dt.Rows.Count + 1, iSection, sLine.Substring(0, iEquals).Trim(), IsOn(sLine.Substring(iEquals + 1)))
                    End If
                Next

                dt.AcceptChanges()
                dtData = dt
                sMessage = m_sFile
                Return 0
            Catch ex As Exception
                sMessage = m_sFile & ": " & ex.Message
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Writes the INI file with every flag off: a [General] section and one for the running
        ''' program, each with LogErrors, LogSql and TraceCalls. An existing file is left as it
        ''' is. Returns 0, or -1 with sMessage set.
        ''' </summary>
        Public Function BuildDebugOptionFile(ByRef sMessage As String) As Integer
            Try
                If File.Exists(m_sFile) Then
                    sMessage = "Already exists: " & m_sFile
                    Return 0
                End If

                Dim oSections As New List(Of String) From {"General"}
                Dim oEntry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
                If oEntry IsNot Nothing AndAlso Not oSections.Contains(oEntry.GetName().Name) Then oSections.Add(oEntry.GetName().Name)

                Dim oLines As New List(Of String) From {"; Fenbenex debug flags: 1 = on, 0 = off."}
                For Each sSection As String In oSections
                    oLines.Add("[" & sSection & "]")
                    For Each sFlag As String In s_asDefaultFlags
                        oLines.Add(sFlag & "=0")
                    Next
                Next

                Directory.CreateDirectory(Path.GetDirectoryName(m_sFile))
                File.WriteAllLines(m_sFile, oLines)
                sMessage = "Created: " & m_sFile
                Return 0
            Catch ex As Exception
                sMessage = m_sFile & ": " & ex.Message
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Writes the table (a DataTable, or a DataView over one, as ReturnFileDataTable gives it)
        ''' back to the INI file: section rows become "[Name]" lines and flag rows "Name=1" or
        ''' "Name=0" lines under their parent section. Returns 0 with a summary in sMessage, or -1
        ''' with sMessage set.
        ''' </summary>
        Public Function SaveSettings(ByVal oData As Object, ByRef sMessage As String) As Integer
            Try
                Dim dt As DataTable = TryCast(oData, DataTable)
                If dt Is Nothing AndAlso TypeOf oData Is DataView Then dt = DirectCast(oData, DataView).Table
                If dt Is Nothing Then
                    sMessage = "No debug flags table to save."
                    Return -1
                End If
                For Each sColumn As String In New String() {"RecordID", "Parent", "Name", "SettingValue"}
                    If Not dt.Columns.Contains(sColumn) Then
                        sMessage = "The table has no " & sColumn & " column."
                        Return -1
                    End If
                Next

                Dim oRows As New List(Of DataRow)
                For Each dr As DataRow In dt.Rows
                    If dr.RowState <> DataRowState.Deleted Then oRows.Add(dr)
                Next

                Dim oLines As New List(Of String) From {"; Fenbenex debug flags: 1 = on, 0 = off."}
                Dim iFlags As Integer = 0
                ' Flags above the first section, then each section with its flags.
                iFlags += AddFlags(oLines, oRows, 0)
                For Each dr As DataRow In oRows
                    If IsDBNull(dr("SettingValue")) Then
                        oLines.Add("[" & CStr(dr("Name")) & "]")
                        iFlags += AddFlags(oLines, oRows, CInt(dr("RecordID")))
                    End If
                Next

                Directory.CreateDirectory(Path.GetDirectoryName(m_sFile))
                File.WriteAllLines(m_sFile, oLines)
                sMessage = iFlags & " debug flags saved to " & m_sFile
                Return 0
            Catch ex As Exception
                sMessage = m_sFile & ": " & ex.Message
                Return -1
            End Try
        End Function

        Private Shared Function AddFlags(ByVal oLines As List(Of String), ByVal oRows As List(Of DataRow), ByVal iParent As Integer) As Integer
            Dim iCount As Integer = 0
            For Each dr As DataRow In oRows
                If Not IsDBNull(dr("SettingValue")) AndAlso Not IsDBNull(dr("Parent")) AndAlso CInt(dr("Parent")) = iParent Then
                    oLines.Add(CStr(dr("Name")) & "=" & If(CBool(dr("SettingValue")), "1", "0"))
                    iCount += 1
                End If
            Next
            Return iCount
        End Function

        Private Shared Function IsOn(ByVal sValue As String) As Boolean
            Select Case sValue.Trim().ToLowerInvariant()
                Case "1", "true", "yes", "on"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

    End Class

End Namespace
