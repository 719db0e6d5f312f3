Imports Microsoft.Win32
Imports System.IO

''' <summary>
''' Runs a script through cscript.exe or registers a COM library through Regsvr32.exe. Neither run
''' is awaited or checked, so True only means the process was started.
''' </summary>
Class Cls_Shell
    '=================================================================================
    ' A REGISTER  CLASS THAT CAN USE EITHER REGSVR32 OR CSCRIPT.EXE
    ' CAN BE EITHER SHELLEXECUTE OR DIRECT EXECUTE OF VB CODE
    ' CAN MONITOR FOR SUCCESS OR FAIL OR NOT AT ALL 
    ' RETURNS FAIL OR SUCCESS DEPENDING ON WHETHER EXECUTE EXITS WITH ANY 
    ' ERROR CODE VS 0 -- MAYBE LATER CAN DO MORE - 20101022
    '=================================================================================
    Private pInt_Found As Integer = 0 'Framework found
    Private pInt_GacFnd As Integer = 0 'Framework found
    Private pStr_Dir As String = "" 'Framework folder
    Private pStr_Ret As String = "" 'Framework V#folder
    Private pStr_GacDir As String = "" 'GACUTIL Folder
    Private pReg_FileKey As RegistryKey 'Registry Key to access Files

    Private Const CCSCRIPT = "cscript.exe" 'CScript.exe
    Private Const CREGASM As String = "\REGASM.exe"
    Private Const CINSTALLUTIL As String = "\INSTALLUTIL.exe"
    Private Const CWISYSSCRIPTFOLDER As String = "Program Files\Fenbenex\MSScript"
    Private Const CREGSRV32 As String = "Regsvr32.exe"


    ' [ FILENAME TO PROCESS , Whethe to output and validate result], RESULT MSG FOR DISPLAY]
    Public Function ProcessFile(ByVal vType As Integer, ByVal vFileName As String, ByRef vResult As String) As Boolean
        ' vType 8 runs the file as a script and 21 registers it silently with /s. Any other type
        ' returns False with an empty vResult.
        Dim vPath As String = ""
        Dim vFileExe As String = ""
        Dim vFileArg As String = ""
        Dim vOk As Boolean = False
        Dim vdeclare = False
        vResult = "" 'added 20070226 for 74/27 
        If File.Exists(vFileName) Then
            vPath = Left(vFileName, vFileName.Length - 3) 'removed file suffix 
            If vType = 8 Or vType = 21 Then
                Try
                    vdeclare = True 'requires no prior registration
                    'case type is only one variable so 8=script 21=regsvr32
                    If vType = 8 Then
                        vFileExe = CCSCRIPT
                    Else
                        vFileExe = CREGSRV32
                        vFileArg = " /s"
                    End If
                    ' No output file is passed, so RunProg starts the tool through the shell and
                    ' does not wait. The tool's own result is never seen, and the bare tool names
                    ' are found through the search path.
                    vOk = RunProg(vFileExe, """" & vFileName & """" & vFileArg, "", vType, vResult)
                Catch ex As Exception
                    vOk = False
                    vResult = ex.ToString
                End Try
            End If
        Else
            vResult = "ProcessFile:File Not Found :" & vFileName
        End If
        'stops the error of having the grid when something is in gac already ?? -- Bug
        'fix for fails to show it exists at all
        If vdeclare = False Then vOk = False
        Return vOk
    End Function
    '-----------------------------------------------------------------------------------------------------
    ' Runs a process according to executename and args
    ' IF VOUT is specified then it will create a file based 
    ' on these results and validation wi be done on the last 4 lines 
    ' (if the files process has gone OK
    '-----------------------------------------------------------------------------------------------------
    Private Function RunProg(ByVal vExeName As String, ByVal vArg As String, ByVal vOut As String, ByVal vtype As Integer, ByRef vResult As String) As Boolean
        Dim pPrc As New Process
        Dim pStr_line As String
        Dim pInt_Fnd As Integer = 0
        ' Holds -1 for success and 0 for failure, so Not bRet below flips it bitwise: Not 0 is -1
        ' and Not -1 is 0.
        Dim bRet As Integer = 0
        Dim pStr_Err As String = ""
        Dim FBStream As StreamReader
        Dim pStr_Out As StreamWriter
        Try
            'RUN PROG
            With pPrc
                .StartInfo.FileName = vExeName 'regasm
                .StartInfo.Arguments = vArg 'regtlbpath/tlb
                ' Shell execute stays on only when output is not redirected, because redirection
                ' requires it off.
                .StartInfo.UseShellExecute = True
                If vOut.Length > 0 Then
                    .StartInfo.UseShellExecute = False
                    .StartInfo.RedirectStandardOutput = True
                    .StartInfo.RedirectStandardError = True
                End If
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .Start()
                'Wait until it exits when output is checked
                If vOut.Length > 0 Then
                    .WaitForExit(-1)
                Else
                    ' WaitForExit(0) returns at once, so the result is set before the tool
                    ' finishes.
                    .WaitForExit(0) 'do not wait for the process
                End If
                bRet = -1

                If vOut.Length > 0 Then
                    bRet = 0 'force validation
                    FBStream = .StandardOutput
                    If Not FBStream Is Nothing Then
                        If File.Exists(vOut) Then File.Delete(vOut) 'REM DELETE PREVIOUS
                        pStr_Out = File.CreateText(vOut)
                        Do
                            pStr_line = FBStream.ReadLine
                            If Not pStr_line Is Nothing Then
                                pInt_Fnd += 1
                                pStr_Out.WriteLine(pStr_line)
                                ' For scripts any output line counts as success. Only standard
                                ' error text fails the run.
                                If vtype = 8 Then 'script 
                                    'Currently nothing to check success on
                                    bRet = -1
                                End If
                            End If
                        Loop Until pStr_line Is Nothing
                        If Not bRet Then
                            If vtype = 8 Then
                                vResult = "MSScripting error encountered, see file for details :" & vbCr & vOut
                            End If
                        End If
                        pStr_line = .StandardError.ReadToEnd 'REM CHECK ERR
                        If Not pStr_line Is Nothing Then
                            If pStr_line.Trim.Length > 0 Then
                                bRet = 0
                                vResult &= vbCr & pStr_line
                                pStr_Out.WriteLine(pStr_line)
                            End If
                        End If
                        FBStream.Close()
                        pStr_Out.Close()
                    End If
                End If
                pPrc.Close()
                pPrc.Dispose()
                pPrc = Nothing
            End With
        Catch ex As Exception
            vResult = ex.ToString
            bRet = 0
        End Try
        Return bRet <> 0
    End Function


    Sub New()
        pInt_Found = 0
        pInt_GacFnd = 0
    End Sub
End Class
