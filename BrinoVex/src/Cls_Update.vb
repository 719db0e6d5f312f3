Imports Microsoft.Win32
Imports System.IO
Friend Class Cls_Update
    Private pInt_Found As Integer = 0
    Private pStr_Dir As String = ""
    Private pStr_Ret As String = ""
    Private pReg_FileKey As Microsoft.Win32.RegistryKey
    Private pBol_Debug As Boolean = False
    Private pDB_Writer As StreamWriter


    Private Const CEXACTINFO As String = "Software\Exact\Exact for Windows\4.0\"
    Private Const CEXACTCONN As String = "Connection"
    Private Const CEXACTSERVER As String = "Server"
    Private Const CEXACTPATHS As String = "Paths"
    Private Const CEXACTROOT As String = "Root"

    Private Const CPROGWFE As String = "SOFTWARE\Macola\Versions\Progression Workflow Explorer"
    Private Const CPROGMAIN As String = "SOFTWARE\Macola\Versions\Progression"
    Private Const CPROGPATH As String = "Path"
    Private Const CPROGLANG As String = "[ENGLISH]"
    Private Const CPROGCFG As String = "Macsql.cfg"


    Function GetWinDrive() As String
        ' Case holds the Drive Letter.
        Dim a As String
        ' Returns the windows system value
        a = Environment.SystemDirectory
        Return Mid(a, 1, 3)

    End Function
    Function GetSystemDate() As Date
        GetSystemDate = Date.Parse(Now.ToString("1/1/1900 hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture)
        GetSystemDate = DateAdd(DateInterval.Second, 1, GetSystemDate)
    End Function
    Function GetESInfo(ByRef vESServer As String, ByRef vESPath As String, ByRef vESDrive As String) As Boolean
        ' This will get the required information to setup the short cuts if 
        ' if available. 
        Dim bRKey As Microsoft.Win32.RegistryKey
        Try
            ' Get the values from the registry.
            bRKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(CEXACTINFO & "Connection", False)
            If IsNothing(bRKey) Then
                Return False
            End If
            vESServer = bRKey.GetValue(CEXACTSERVER)
            ' Given another usual unneeded twist, on this machine all I find a
            ' \ instead of a space so change it
            If IsNothing(vESServer) Then
                ' Just leave it if we cannot find one.
            Else
                vESServer = vESServer.Trim.Replace(" ", "\")
            End If
            bRKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CEXACTINFO & "Paths")
            vESPath = bRKey.GetValue(CEXACTROOT)
            If Not IsNothing(vESPath) Then
                vESDrive = Mid(vESPath, 1, 3)
            End If
            ' If all are found then return true.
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
    Function GetProgressionInfo(ByRef vProgServer As String, ByRef vProgPath As String, ByRef vProgDrive As String) As Boolean
        ' This will get the required information to setup the short cuts if 
        ' if available. 
        Dim lInt_A As Integer
        Dim lInt_B As Integer
        Dim lInt_Val As Integer
        Dim lStr_Buff As String
        Dim bRKey As Microsoft.Win32.RegistryKey
        Dim vDir As String
        Dim lStr_Text As String
        Dim bReader As StreamReader

        Try
            ' Due to where progress may be installed if it is on a windows system
            ' disk we have to look for it on the S disk. We will reset the vdir
            ' variable to use for this. On a ES server it has to go in the default
            ' S directory if on a client it can be anywhere so we have to use the
            ' information gleened from the registry.
            vDir = Environment.SystemDirectory
            lInt_B = InStr(1, UCase(vDir), "\S")
            ' Take that \ off so when we add it later we do not wind up with \\
            vDir = Mid(vDir, 1, lInt_B - 1)
            lInt_B = 0
            lInt_Val = 0
            bRKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CPROGWFE)
            If IsNothing(bRKey) Then
                bRKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CPROGMAIN)
                If IsNothing(bRKey) Then
                    Return False
                End If
            End If
            vProgPath = bRKey.GetValue(CPROGPATH).ToString
            vProgDrive = Mid(vProgPath, 1, 3)
            ' Get the exact information from the macsql.config file and find the
            ' language to orient us and then get the server name.
            bReader = New StreamReader(vProgPath & "\" & CPROGCFG)
            lStr_Text = bReader.ReadToEnd
            bReader.Close()
            lInt_Val = InStr(1, lStr_Text, CPROGLANG)
            lInt_Val = InStr(lInt_Val + 1, UCase(lStr_Text), "SERVER=")
            lInt_B = InStr(lInt_Val + 1, lStr_Text.Replace(vbCr, vbLf), vbLf)
            If lInt_B = 0 Then lInt_B = Len(lStr_Text) + 1
            vProgServer = Mid(lStr_Text, lInt_Val + 7, lInt_B - lInt_Val - 7)
            ' If all are found then return true.
            If Not IsNothing(vProgServer) And Not IsNothing(vProgPath) And Not IsNothing(vProgDrive) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Function CreateFenbenexReg() As Microsoft.Win32.RegistryKey
        Dim bReg As Microsoft.Win32.RegistryKey

        Try
            ' Get the values from the registry.
            bReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex", True)
            If IsNothing(bReg) Then
                ' We need to add the key
                bReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                bReg = bReg.CreateSubKey("FenbeNex")
            End If
        Catch ex As Exception
            ' Without the rights to write it, the key is only read (Nothing when it is missing).
            bReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\FenbeNex")
        End Try
        Return bReg
    End Function

    Public Function CreateFile(ByVal sTargetDir As String, ByVal sAttachment As Byte()) As Long
        Dim Retval As Integer = 0
        Dim localFileStream As FileStream
        Try
            localFileStream = New System.IO.FileStream(sTargetDir, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Using localFileStream
                localFileStream.Write(sAttachment, 0, sAttachment.Length)
                localFileStream.Flush()
                localFileStream.Close()
            End Using
        Catch ex As Exception
            MsgBox("Create file error " & ex.Message)
            Return 0
        End Try
        Return 1
    End Function
    Public Function CreateFile(ByRef vMsg As String, ByVal sTargetDir As String, ByVal sAttachment As Byte()) As Boolean
        Dim Retval As Integer = 0
        Dim localFileStream As FileStream
        vMsg = ""
        Try

            localFileStream = New System.IO.FileStream(sTargetDir, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Using localFileStream
                localFileStream.Write(sAttachment, 0, sAttachment.Length)
                localFileStream.Flush()
                localFileStream.Close()
            End Using
        Catch ex As Exception
            If Err.Number = 57 Then
                vMsg = "Cannot Copy File:" & vbCr & ex.Message
            Else
                MsgBox("Error in CreateFile for Target:" & vbCr & sTargetDir & vbCr & ex.Message & vbCr & Err.Number)
            End If
            Return False
        End Try
        Return True
    End Function
    Sub SetDebug(ByVal vWriter As StreamWriter)
        pBol_Debug = True
        pDB_Writer = vWriter
    End Sub
    Sub New()
        pInt_Found = 0
    End Sub

End Class
