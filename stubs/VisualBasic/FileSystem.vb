' Stands in for one member of Visual Basic's run-time library: My.Computer.FileSystem.DeleteFile.
' Mono's runtime splits and normalises the path in managed code and fails on the "\" in a Windows
' path (IndexOutOfRangeException in GetLongPath), where the Windows path shim cannot reach it. This
' Partial of the compiler's My.MyComputer shadows FileSystem with a class that holds only
' DeleteFile; the file is deleted through System.IO.File, whose calls the shim maps. Linked into
' both programs, under each one's own root namespace.
Namespace My

    Partial Friend Class MyComputer

        Private ReadOnly m_oFileSystem As New FileSystemStandIn

        Public Shadows ReadOnly Property FileSystem As FileSystemStandIn
            Get
                Return m_oFileSystem
            End Get
        End Property

        Friend Class FileSystemStandIn

            ''' <summary>Deletes the file; throws FileNotFoundException when it is not there, as the runtime's member does.</summary>
            Public Sub DeleteFile(ByVal file As String)
                If Not System.IO.File.Exists(file) Then Throw New System.IO.FileNotFoundException("Could not find file '" & file & "'.", file)
                System.IO.File.Delete(file)
            End Sub

        End Class

    End Class

End Namespace
