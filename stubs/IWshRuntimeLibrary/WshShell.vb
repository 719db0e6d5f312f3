' Stands in for the Windows Script Host object model (the IWshRuntimeLibrary COM interop):
' WshShell/WshShellClass.CreateShortcut and IWshShortcut with TargetPath, WorkingDirectory and
' Save. A shortcut file here is plain UTF-8 text of "Key=Value" lines (TargetPath=...,
' WorkingDirectory=..., and any other keys, which are kept as they are), not a Windows .lnk.
Namespace IWshRuntimeLibrary

    Public Interface WshShell
        Function CreateShortcut(ByVal PathLink As String) As IWshShortcut
    End Interface

    Public Interface IWshShortcut
        Property TargetPath As String
        Property WorkingDirectory As String
        Sub Save()
    End Interface

    Public Class WshShellClass
        Implements WshShell

        ''' <summary>
        ''' The shortcut at PathLink: read from the file when it exists, otherwise empty. Nothing
        ''' is written until Save.
        ''' </summary>
        Public Function CreateShortcut(ByVal PathLink As String) As IWshShortcut Implements WshShell.CreateShortcut
            Return New WshShortcut(PathLink)
        End Function
    End Class

    Friend Class WshShortcut
        Implements IWshShortcut

        Private Const TARGET_PATH As String = "TargetPath"
        Private Const WORKING_DIRECTORY As String = "WorkingDirectory"

        Private ReadOnly m_sFile As String
        ' Keys in file order, compared without case; lines without "=" are dropped.
        Private ReadOnly m_oKeys As New List(Of String)
        Private ReadOnly m_oValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal sFile As String)
            m_sFile = sFile
            Value(TARGET_PATH) = String.Empty
            Value(WORKING_DIRECTORY) = String.Empty
            If System.IO.File.Exists(sFile) Then
                For Each sLine As String In System.IO.File.ReadAllLines(sFile)
                    Dim iEquals As Integer = sLine.IndexOf("="c)
                    If iEquals > 0 Then Value(sLine.Substring(0, iEquals).Trim()) = sLine.Substring(iEquals + 1)
                Next
            End If
        End Sub

        Private Property Value(ByVal sKey As String) As String
            Get
                Return m_oValues(sKey)
            End Get
            Set(ByVal sValue As String)
                If Not m_oValues.ContainsKey(sKey) Then m_oKeys.Add(sKey)
                m_oValues(sKey) = If(sValue, String.Empty).Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "")
            End Set
        End Property

        Public Property TargetPath As String Implements IWshShortcut.TargetPath
            Get
                Return Value(TARGET_PATH)
            End Get
            Set(ByVal sValue As String)
                Value(TARGET_PATH) = sValue
            End Set
        End Property

        Public Property WorkingDirectory As String Implements IWshShortcut.WorkingDirectory
            Get
                Return Value(WORKING_DIRECTORY)
            End Get
            Set(ByVal sValue As String)
                Value(WORKING_DIRECTORY) = sValue
            End Set
        End Property

        ''' <summary>Writes every key, TargetPath and WorkingDirectory first, to the file.</summary>
        Public Sub Save() Implements IWshShortcut.Save
            Dim oLines As New List(Of String)
            For Each sKey As String In m_oKeys
                oLines.Add(sKey & "=" & m_oValues(sKey))
            Next
            System.IO.File.WriteAllLines(m_sFile, oLines)
        End Sub
    End Class

End Namespace
