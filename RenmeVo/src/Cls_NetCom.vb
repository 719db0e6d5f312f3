Imports Microsoft.Win32
Imports System.IO

''' <summary>
''' Wraps the framework tools GACUTIL, REGASM and INSTALLUTIL. Tool folders are looked up once per
''' instance and then cached, so create a new instance to search again.
''' </summary>
Class Cls_NetCom
    ' ======================================================================
    '   Provides a class wraper for 
    '   Net environments as follows, 
    '   GACUTIL 
    '   RegAsm 
    '   InstallUtil 
    '------------------------------------------------------------------------
    Private pInt_Found As Integer = 0 'Framework found
    ''' <summary>
    ''' This field and the one above hold a search state: 0 means not searched yet, -1 means
    ''' searched and not found, and 1 means found. Only the first call of each check searches. Later
    ''' calls return the cached answer and leave vResult untouched.
    ''' </summary>
    Private pInt_GacFnd As Integer = 0 'Framework found
    Private pStr_Dir As String = "" 'Framework folder
    ''' <summary>
    ''' Empty when there is no 32 bit framework folder beside a 64 bit one. ProcessFile then skips
    ''' the 32 bit registration.
    ''' </summary>
    Private pStr_D32 As String = "" 'Framework folder for 32
    Private pStr_Ret As String = "" 'Framework V#folder
    Private pStr_GacDir As String = "" 'GACUTIL Folder
    Private pReg_FileKey As RegistryKey 'Registry Key to access Files
    ''' <summary>
    ''' This is relative to the system drive root and has no leading separator, so "C:\" &amp; this
    ''' gives the full tool folder. Set it before the first IsGacAvailable call, because the folder
    ''' found there is cached. CreateFenbenexNetReg reads it on every call.
    ''' </summary>
    Private c_sWISYSNETFOLDER As String = "Program Files\Fenbenex\Bin"

#Region "REGISTRY CONSTANTS"
    Private Const CNETKEY = "SOFTWARE\Microsoft\.NETFramework" 'Convenience Regkey
    Private Const CINSROOT = "INSTALLROOT" 'Get My Del Dir to Read from
    Private Const CGACUTIL As String = "\GACUTIL.exe"
    Private Const CREGASM As String = "\REGASM.exe"
    Private Const CINSTALLUTIL As String = "\INSTALLUTIL.exe"
    Private Const CNETFOLDER As String = "SOFTWARE\Microsoft\.NETFramework\AssemblyFolders"
    Private Const C64NETFOLDER As String = "SOFTWARE\Wow6432Node\Microsoft\.NETFramework\AssemblyFolders"
#End Region

    Public Property FenbeNexNetFolder() As String
        Get
            Return c_sWISYSNETFOLDER
        End Get
        Set(ByVal value As String)
            c_sWISYSNETFOLDER = value
        End Set
    End Property

    ''' <summary>
    ''' Finds a framework version folder under the install root that holds REGASM.exe and keeps it
    ''' in pStr_Dir and pStr_Ret. ProcessFile relies on these for types 4 and 5 and does not call
    ''' this itself, so call this first.
    ''' </summary>
    Public Function IsAvailable(ByVal vType As Integer, ByRef vResult As String) As Boolean
        'FIND INSTALL ROOT 
        Dim pStrLocal As String
        If pInt_Found = 0 Then
            pInt_Found = -1
            pStr_D32 = ""
            'REG FILEKEY TO ACCESS COMMON NET
            pReg_FileKey = Registry.LocalMachine.OpenSubKey(CNETKEY, False)
            If Not pReg_FileKey Is Nothing Then
                pStr_Dir = pReg_FileKey.GetValue(CINSROOT) 'dir to read from 
                pReg_FileKey.Close()
                Debug.WriteLine(pStr_Dir)
                If pStr_Dir.Length > 0 Then
                    ' The install root is joined without adding a separator, so the registry value
                    ' must end in a backslash. V4 folders are preferred. V2 is searched only when
                    ' no V4 folder matches at all.
                    pStr_Ret = Dir(pStr_Dir & "V4*", FileAttribute.Directory) 'FIND SOME DIR MATCHING V?
                    If String.IsNullOrEmpty(pStr_Ret) Then pStr_Ret = Dir(pStr_Dir & "V2*", FileAttribute.Directory) 'FIND SOME DIR MATCHING V?
                    While Not String.IsNullOrEmpty(pStr_Ret)
                        ' The first matching folder that holds REGASM.exe wins. If V4 folders
                        ' exist but none of them holds REGASM.exe, the V2 folders are never tried.
                        If File.Exists(pStr_Dir & pStr_Ret & CREGASM) Then
                            pInt_Found = 1 'found said file 
                            pStrLocal = pStr_Dir
                            'CHECK THAT WE ARE IN 64 [ IF SO SAVE PATH ]
                            If pStrLocal.Contains("64") Then
                                '=================================================================================
                                ' TIDY This as MAINTENANCE NIGHTMARE -- Just assume it is this folder and check 
                                ' If not true, loose folder !!!!!!!
                                '=================================================================================
                                'RIGHT SHIFT CHAR
                                pStr_D32 = pStrLocal.Remove(pStrLocal.Length - 3) & "\"
                                ' The line above drops the last three characters of the 64 bit
                                ' root, so "C:\Windows\Microsoft.NET\Framework64\" becomes
                                ' "C:\Windows\Microsoft.NET\Framework\". That folder is kept only
                                ' if the same version folder there holds REGASM.exe.
                                If Not File.Exists(pStr_D32 & pStr_Ret & CREGASM) Then pStr_D32 = "" 'if not there then drop folder 
                            End If
                            Exit While
                        End If
                        ' Dir with no argument continues the last pattern given, so after the
                        ' fallback this walks only the V2 matches.
                        pStr_Ret = Dir() 'CHECK NEXT MATCHING V?
                        Debug.WriteLine(pStr_Ret)
                    End While
                    If pInt_Found <> 1 Then vResult = "Regasm.exe not found at " & pStr_Dir
                Else
                    vResult = ".Net Framework Install Directory not registered"
                End If
            Else
                vResult = ".Net Framework not registered"
            End If
        End If
        Return (pInt_Found = 1)
    End Function
    'Checks for gacutil
    Public Function IsGacAvailable(ByVal vType As Integer, ByRef vResult As String) As Boolean
        'FIND INSTALL ROOT 
        Dim vDrv As String
        ' The tool is looked for only in the fixed folder on the system drive, never in the
        ' framework folders. vDrv is the first three characters of the system directory, for
        ' example "C:\".
        If pInt_GacFnd = 0 Then
            pInt_GacFnd = -1
            vDrv = Mid(Environment.SystemDirectory, 1, 3)
            If File.Exists(vDrv & c_sWISYSNETFOLDER & CGACUTIL) Then
                pStr_GacDir = vDrv & c_sWISYSNETFOLDER
                pInt_GacFnd = 1
            Else
                vResult = " Gacutil not found :" & vDrv & c_sWISYSNETFOLDER & CGACUTIL
            End If
        End If
        Return (pInt_GacFnd = 1)
    End Function

    ' [ FILENAME TO PROCESS , Whethe to output and validate result], RESULT MSG FOR DISPLAY]
    Public Function ProcessFile(ByVal vType As Integer, ByVal vFileName As String, ByVal vValidate As Boolean, ByRef vResult As String) As Boolean

        ' vType 3 re-adds the assembly to the GAC, 4 adds it to the GAC and then registers it for
        ' COM, and 5 runs INSTALLUTIL. Any other type returns False. Every type needs GACUTIL to
        ' be found, otherwise the call returns False with the message from IsGacAvailable.
        Dim vPath As String = ""
        Dim vName As String = ""
        Dim vOk As Boolean = False
        Dim vdeclare = False
        vResult = ""
        'GAC AND REGISTER
        If IsGacAvailable(vType, vResult) Then
            If File.Exists(vFileName) Then
                ' The dot is kept, so "C:\x\Lib.dll" gives "C:\x\Lib." and the outputs become
                ' "Lib.GAC", "Lib.UNG", "Lib.TXT" and the type library "Lib.Tlb". This assumes a
                ' three character extension.
                vPath = Left(vFileName, vFileName.Length - 3) 'remove file suffix
                Try
                    'Register only for TLB else GAC assembly 
                    If vType = 3 Or vType = 4 Then
                        'If Framework gac need to see if framwork already exists
                        If vType = 3 Then
                            Dim aFI As FileInfo = New FileInfo(vFileName)
                            vName = aFI.Name 'file name only 
                            ' The name without its four character extension is what gacutil /u is
                            ' given, so "Lib.dll" gives "Lib". The uninstall is not validated, and
                            ' its result is overwritten by the install below.
                            If vName.Length > 4 Then 'if <4 then cant be a valid name and will error
                                'Is uninstall whether something gets uninstalled or not the problem is rare
                                'UNINSTALL GAC
                                'Note 20070121 -- This was not flagging when gac ut is not there
                                vOk = RunProg(pStr_GacDir & CGACUTIL, " /u """ & Mid(vName, 1, vName.Length - 4) & """", vPath & "UNG", vType, False, vResult)   'removed Auto Version uninstall
                            End If
                        End If
                        ' Validation type 3 is passed even for vType 4, so the output is checked
                        ' against the GACUTIL messages. /if forces the install over an existing
                        ' copy. CreateFenbenexNetReg runs whether or not this step succeeded, and
                        ' its return value does not affect the result.
                        vOk = RunProg(pStr_GacDir & CGACUTIL, " /if """ & vFileName & """", vPath & "GAC", 3, vValidate, vResult)  'added auto Version registration
                        'the next bit after GAC should not cause the error to re-appear
                        CreateFenbenexNetReg()
                    End If
                Catch ex As Exception
                    vOk = False
                    vResult = ex.ToString
                End Try
                ' For type 4 a failed GAC step still fails the whole call through the check at the
                ' end, even if REGASM succeeds.
                vdeclare = vOk
                'REGISTER
                If vType = 4 Then
                    Try
                        ' When the framework path contains "WINNT", REGASM is skipped and vOk
                        ' stays the GAC result.
                        If InStr(UCase(pStr_Dir), "WINNT") = 0 Then 'Only do this for non winnt or windows directories [ Avoid the stupid 32Bit reg error for access ]
                            ' The unregister is not validated and its result is ignored, so it may
                            ' fail quietly when nothing was registered.
                            RunProg(pStr_Dir & pStr_Ret & CREGASM, " /u """ & vFileName & """", "", vType, False, vResult)
                            vOk = RunProg(pStr_Dir & pStr_Ret & CREGASM, """" & vFileName & """ /tlb:""" & vPath & "Tlb""", vPath & "TXT", vType, vValidate, vResult)
                            'DO IF HERE only if 64bit is installed, so there is a 
                            If pStr_D32.Length > 0 Then 'do the 32 bit too and stay silent
                                ' The 32 bit registration writes its own type library and log, and
                                ' its result does not change vOk.
                                RunProg(pStr_D32 & pStr_Ret & CREGASM, """" & vFileName & """ /tlb:""" & vPath & "T32""", vPath & "x86", vType, vValidate, vResult)
                            End If
                        End If
                    Catch ex As Exception
                        vOk = False
                        vResult = ex.ToString
                    End Try
                End If
                'INSTALL ???
                If vType = 5 Then
                    ' For type 5 no GAC step runs, so only the INSTALLUTIL result counts.
                    Try
                        vdeclare = True 'requires no prior registration
                        RunProg(pStr_Dir & pStr_Ret & CINSTALLUTIL, " /u """ & vFileName & """", "", vType, False, vResult)   'UI does not fail on uninstall
                        vOk = RunProg(pStr_Dir & pStr_Ret & CINSTALLUTIL, """" & vFileName & """ /tlb:""" & vPath & "Tlb""", vPath & "TXT", vType, vValidate, vResult)
                    Catch ex As Exception
                        vOk = False
                        vResult = ex.ToString
                    End Try
                End If

            Else
                vResult = "ProcessFile:File Not Found :" & vFileName
            End If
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
    Private Function RunProg(ByVal vExeName As String, ByVal vArg As String, ByVal vOut As String, ByVal vtype As Integer, ByVal vValidate As Boolean, ByRef vResult As String) As Boolean
        ' With vValidate False the tool runs through Shell, which waits for it to end, and the
        ' call reports True whatever the tool did. With vValidate True and an empty vOut it
        ' reports True once the tool exits. With a vOut it reports True only when the expected
        ' success line appears at its fixed position and standard error stays empty.
        Dim pPrc As New Process
        Dim pStr_line As String
        Dim pInt_Fnd As Integer = 0
        Dim bRet As Boolean = False
        Dim pStr_Err As String = ""
        Dim FBStream As TextReader = Nothing
        Dim tErr As Threading.Tasks.Task(Of String) = Nothing
        Dim pStr_Out As StreamWriter
        Try


            'RUN PROG
            If vValidate Then
                With pPrc
                    ' The quotes make a path with spaces, such as one under Program Files, start
                    ' as a single file name.
                    .StartInfo.FileName = """" & vExeName & """" 'regasm
                    .StartInfo.Arguments = vArg 'regtlbpath/tlb
                    .StartInfo.UseShellExecute = False
                    If vOut.Length > 0 Then
                        .StartInfo.RedirectStandardOutput = True
                        .StartInfo.RedirectStandardError = True
                    End If
                    .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    If .Start Then
                    End If
                    ' Both redirected streams are read before the wait: a tool that fills a pipe
                    ' nobody reads would block and never exit.
                    If vOut.Length > 0 Then
                        tErr = .StandardError.ReadToEndAsync()
                        FBStream = New StringReader(.StandardOutput.ReadToEnd())
                    End If
                    'Wait until it exits as the gac can take a while
                    .WaitForExit(-1)
                    bRet = True

                    If vOut.Length > 0 Then
                        bRet = False 'force validation
                        If Not FBStream Is Nothing Then
                            ' The log is replaced on each run, so it only ever shows the latest
                            ' output.
                            If File.Exists(vOut) Then File.Delete(vOut) 'REM DELETE PREVIOUS
                            pStr_Out = File.CreateText(vOut)
                            Do
                                pStr_line = FBStream.ReadLine
                                If Not pStr_line Is Nothing Then
                                    pInt_Fnd += 1
                                    pStr_Out.WriteLine(pStr_line)
                                    ' For REGASM only the exact text on the fourth output line
                                    ' counts. The same text on any other line is ignored.
                                    If vtype = 4 And pInt_Fnd = 4 Then
                                        If pStr_line = "Types registered successfully" Then bRet = True
                                        If pStr_line = "Types unregistered successfully" Then bRet = True
                                    End If
                                    If vtype = 3 Then
                                        Debug.Print("pStr_line = " & pInt_Fnd & ">" & pStr_line)
                                        If pInt_Fnd = 4 Then
                                            If pStr_line = "Assembly successfully added to the cache" Then bRet = True
                                        End If
                                        If pInt_Fnd = 5 Then
                                            If InStr(pStr_line, "Assembly: ") > 0 Then bRet = True 'cos at 5 !!!
                                        End If
                                    End If

                                    If vtype = 5 Then
                                        If pStr_line = "The transacted install has completed." Then bRet = True
                                    End If
                                End If
                            Loop Until pStr_line Is Nothing
                            If Not bRet Then
                                If vtype = 3 Then
                                    vResult = "GACUTIL error encountered, see file for details :" & vbCr & vOut
                                Else
                                    If vtype = 4 Then
                                        vResult = "REGASM error encountered, see file for details :" & vbCr & vOut
                                    Else
                                        If vtype = 5 Then
                                            vResult = "INSTALLUTIL error encountered, see file for details :" & vbCr & vOut
                                        End If
                                    End If
                                End If
                            End If
                            ' Any non-blank standard error text fails the call even after a
                            ' success line was seen. It is appended to vResult and to the log.
                            pStr_line = tErr.Result 'REM CHECK ERR
                            If Not pStr_line Is Nothing Then
                                If pStr_line.Trim.Length > 0 Then
                                    bRet = False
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
            Else 'non validated i.e execute without any interrogation 
                ' With Wait True this blocks until the tool exits. The returned value is not
                ' checked.
                pInt_Fnd = Shell("""" & vExeName & """ " & vArg, AppWinStyle.Hide, True) 'REM Run as normal shell 
                vResult = ""
                bRet = True
            End If
        Catch ex As Exception
            vResult = ex.ToString
            bRet = False
        End Try
        Return bRet
    End Function

    'Registers the assembly folder for the framework
    Public Function CreateFenbenexNetReg() As Long
        Try

            'Windows xp 32bit directory
            Dim Key As Microsoft.Win32.RegistryKey

            'REM Check 32bit version
            Key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\.NETFramework\AssemblyFolders\FenbeNex", True)
            ' The key is created under the native AssemblyFolders key. Its default value is set to
            ' the tool folder on the system drive, for example "C:\Program Files\Fenbenex\Bin", and
            ' is written only when the current value differs.
            If IsNothing(Key) Then
                Key = Registry.LocalMachine.OpenSubKey(CNETFOLDER, True)
                Key.CreateSubKey("FenbeNex").Close()
                Key.Close()
                Key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\.NETFramework\AssemblyFolders\FenbeNex", True)
            End If

            If Not IsNothing(Key) Then
                Dim s As String, drv As String
                s = Key.GetValue("")
                Debug.Write(s)
                drv = Mid(Environment.SystemDirectory, 1, 3)
                If s <> drv & c_sWISYSNETFOLDER Then
                    Key.SetValue("", drv & c_sWISYSNETFOLDER)
                End If
                Key.Close()
            End If


            'windows xp 64 bit directory 
            Key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\.NETFramework\AssemblyFolders\FenbeNex", True)

            ' If this parent key is missing, the exception makes the function return -1, after the
            ' native key has already been written.
            If IsNothing(Key) Then
                Key = Registry.LocalMachine.OpenSubKey(C64NETFOLDER, True)
                Key.CreateSubKey("FenbeNex").Close()
                Key.Close()
                Key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\.NETFramework\AssemblyFolders\FenbeNex", True)
            End If


            If Not IsNothing(Key) Then
                Dim s As String, drv As String
                s = Key.GetValue("")
                Debug.Write(s)
                drv = Mid(Environment.SystemDirectory, 1, 3)
                If s <> drv & c_sWISYSNETFOLDER Then
                    Key.SetValue("", drv & c_sWISYSNETFOLDER)
                End If
                Key.Close()
            End If

        Catch ex As Exception
            ' Any failure, such as no write access to HKLM, returns -1. Success returns 0.
            Return -1
        End Try
        Return 0
    End Function
    Sub New()
        pInt_Found = 0
        pInt_GacFnd = 0
    End Sub
End Class

''' <summary>Framework versions that callers hand to Cls_NetCom.IsAvailable.</summary>
Enum NetComFramework
    ver_4_0 = 40
End Enum

Enum DotNetMajorVersion
    ver_35 = 35
End Enum
