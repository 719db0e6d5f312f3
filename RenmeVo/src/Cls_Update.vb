' Finds where two installed products keep their SQL server, install folder and drive by reading
' registry values and, for the second product, a config file. It also has small helpers for the
' Windows drive, a time-of-day value, an app registry key, and writing a byte array to a file.
' GetESInfo and GetProgressionInfo return results through ByRef arguments and use their Boolean
' result for success. SetDebug stores a writer and turns on a flag kept in fields.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.IO
Imports System.Data.SqlClient

Class Cls_Update

    ''' <summary>
    ''' Each of CEXACTCONN and CEXACTPATHS is appended to CEXACTINFO to form a subkey path, so
    ''' CEXACTINFO must end in a backslash.
    ''' </summary>
    Const CEXACTINFO As String = "Software\Exact\Exact for Windows\4.0\"
    Const CEXACTCONN As String = "Connection"
    Const CEXACTSERVER As String = "Server"
    Const CEXACTPATHS As String = "Paths"
    Const CEXACTROOT As String = "Root"

    Const CPROGWFE As String = "SOFTWARE\Macola\Versions\Progression Workflow Explorer"
    Const CPROGMAIN As String = "SOFTWARE\Macola\Versions\Progression"
    Const CPROGPATH As String = "Path"
    Const CPROGLANG As String = "[ENGLISH]"
    Const CPROGCFG As String = "Macsql.cfg"

#Region "Get Info"
    Public Function GetWinDrive() As String
        Dim vPath As String
        vPath = Environment.SystemDirectory
        ' Keeps the drive root with its backslash, e.g. C:\Windows\system32 gives C:\.
        Return Mid(vPath, 1, 3)
    End Function

    Public Function GetSystemDate() As DateTime
        Dim vDate As DateTime
        ' Keeps only the time of day by placing the current time after the fixed date 1/1/1900 and
        ' converting the string back. For example, 2:05:09 PM becomes 1/1/1900 2:05:09 PM, and the
        ' next step makes it 2:05:10 PM.
        vDate = Format(Now, "1/1/1900 hh:mm:ss tt")
        'by adding 1 second
        vDate = DateAdd(DateInterval.Second, 1, vDate)
        Return vDate
    End Function

    ''' <summary>
    ''' The server comes from a current-user key and the path from a local-machine key. The drive is
    ''' taken from the path. It returns False without a message if the first key is missing. If the
    ''' second key is missing, the GetValue call throws, and the catch shows a message box.
    ''' </summary>
    Public Function GetESInfo(ByRef vESServer As String, ByRef vESPath As String, ByRef vESDrive As String) As Boolean
        Dim vReg As RegistryKey
        Try
            vReg = Registry.CurrentUser.OpenSubKey(CEXACTINFO & CEXACTCONN, False)
            If IsNothing(vReg) Then
                Return False
            Else
                vESServer = vReg.GetValue(CEXACTSERVER)
                vReg.Close()
                If IsNothing(vESServer) Then
                Else
                    ' A space-separated server and instance becomes a backslash path, e.g. "SQL01
                    ' INST" gives "SQL01\INST".
                    vESServer = vESServer.Trim.Replace(" ", "\")
                End If
            End If

            vReg = Registry.LocalMachine.OpenSubKey(CEXACTINFO & CEXACTPATHS)
            vESPath = vReg.GetValue(CEXACTROOT)
            vReg.Close()
            If Not IsNothing(vESPath) Then
                vESDrive = Mid(vESPath, 1, 3)
            End If

            ' And evaluates every test, and True needs all three values to be set.
            If Not IsNothing(vESServer) And Not IsNothing(vESPath) And Not IsNothing(vESDrive) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox("GetESInfo: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function GetProgressionInfo(ByRef vProgServer As String, ByRef vProgPath As String, ByRef vProgDrive As String) As Boolean
        Dim vReg As RegistryKey
        Dim vSR As StreamReader
        Dim vTemp As String, vDir As String
        Dim S As Integer, E As Integer
        Try
            'get the config file
            vDir = Environment.SystemDirectory
            S = InStr(1, UCase(vDir), "\S", CompareMethod.Binary)
            vDir = Mid(vDir, 1, S - 1)

            S = 0 : E = 0
            ' The first registry key is preferred, and the second is only a fallback when the
            ' first is absent.
            vReg = Registry.LocalMachine.OpenSubKey(CPROGWFE)
            If IsNothing(vReg) Then
                vReg = Registry.LocalMachine.OpenSubKey(CPROGMAIN)
            End If
            If IsNothing(vReg) Then
                Return False
            End If

            vProgPath = vReg.GetValue(CPROGPATH).ToString
            vReg.Close()
            vProgDrive = Mid(vProgPath, 1, 3)

            'open the macsql.cfg file
            vSR = New StreamReader(vProgPath & "\" & CPROGCFG)
            vTemp = vSR.ReadToEnd
            vSR.Close()

            ' If the language marker is absent, S is 0, and the next search starts at the file's
            ' first character.
            S = InStr(1, vTemp, CPROGLANG, CompareMethod.Binary)
            ' The search runs on an upper-case copy of the same length, so S still indexes the
            ' original text and any letter case of "server=" is found.
            S = InStr(S + 1, UCase(vTemp), "SERVER=", CompareMethod.Binary)
            ' Turning LF into CR keeps the length and lets either line ending end the value.
            E = InStr(S + 1, Replace(vTemp, vbLf, vbCr), vbCr, CompareMethod.Binary)
            If E = 0 Then E = Len(vTemp) + 1
            ' The 7 skips the "SERVER=" text itself; e.g. "SERVER=SQL01" then a line end (CR or
            ' LF) or the end of the file gives "SQL01".
            vProgServer = Mid(vTemp, S + 7, E - S - 7)

            If Not IsNothing(vProgServer) And Not IsNothing(vProgPath) And Not IsNothing(vProgDrive) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

    Public Function CreateFenbenexReg() As RegistryKey
        Dim RootKey As RegistryKey
        Dim vReg As RegistryKey
        Try

            ' issue with if the user does not have rights this was throwing an error which popped up a msgbox
            vReg = Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
            ' When the key is absent, it is created under SOFTWARE. The key is returned open for
            ' writing, and the caller closes it.
            If IsNothing(vReg) Then
                RootKey = Registry.LocalMachine
                vReg = RootKey.OpenSubKey("SOFTWARE", True)
                vReg = vReg.CreateSubKey("FenbeNex")
            End If

        Catch ex As Exception
            ' Without the rights to write it, the key is only read (Nothing when it is absent).
            RootKey = Registry.LocalMachine
            vReg = RootKey.OpenSubKey("SOFTWARE\FenbeNex", False)
        End Try

        Return vReg

    End Function

    ''' <summary>
    ''' FileMode.Create overwrites an existing file. The function returns 1 on success, and on
    ''' failure it shows a message box and returns 0.
    ''' </summary>
    Public Function CreateFile(ByVal sTargetDir As String, ByVal sAttachment() As Byte) As Long
        Try

            Using mStream As New System.IO.FileStream(sTargetDir, IO.FileMode.Create, IO.FileAccess.Write)
                mStream.Write(sAttachment, 0, sAttachment.Length)
                mStream.Flush()
                mStream.Close()
            End Using

        Catch ex As Exception
            MsgBox("Create file error " & ex.Message)
            Return 0
        End Try
        Return 1
    End Function

    Public Function CreateFile(ByRef vMsg As String, ByVal sTargetDir As String, ByVal sAttachment() As Byte) As Boolean
        vMsg = ""
        Try

            Using mStream As New System.IO.FileStream(sTargetDir, IO.FileMode.Create, IO.FileAccess.Write)
                mStream.Write(sAttachment, 0, sAttachment.Length)
                mStream.Flush()
                mStream.Close()
            End Using

        Catch ex As Exception
            ' For Err.Number 57, the text is passed back in vMsg with no box. Any other error
            ' shows a box and leaves vMsg empty.
            If Err.Number = 57 Then
                vMsg = "Cannot Copy File:" & vbCr & ex.Message
            Else
                MsgBox("Error in CreateFile for Target:" & vbCr & sTargetDir & vbCr & ex.Message & vbCr & Err.Number)
            End If
            Return False
        End Try
        Return True
    End Function

    Private pInt_Found As Integer = 0
    Private pStr_Dir As String = ""
    Private pStr_Ret As String = ""

    Private pReg_FileKey As RegistryKey
    Private pBol_Debug As Boolean = False
    Private pDB_Writer As StreamWriter

    ''' <summary>
    ''' The writer is stored and the debug flag is set together, so the flag is only True once a
    ''' writer has been given.
    ''' </summary>
    Public Sub SetDebug(ByVal vWriter As StreamWriter)
        pBol_Debug = True
        pDB_Writer = vWriter
    End Sub

    Public Sub New()
        pInt_Found = 0
    End Sub

End Class
