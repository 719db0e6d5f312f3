' Stands in for the maker's shared library Fenbenex.AllSystem: ConnectionInfo, the database
' connection details a program hands to the library's screens (here the about window).
' It holds the details only; it opens no database connection of its own.
Namespace Fenbenex.AllSystem

    Public Class ConnectionInfo
        Implements IDisposable

        Friend Property Server As String = String.Empty
        Friend Property Database As String = String.Empty
        Friend Property UserName As String = String.Empty
        Friend Property Password As String = String.Empty
        Friend Property ConnectionType As String = String.Empty
        Friend Property IsOpen As Boolean = False

        ''' <summary>Takes the server, database, login and connection type (e.g. "macmss").</summary>
        Public Sub Parameters(ByVal sServer As String, ByVal sDatabase As String, ByVal sUserName As String, ByVal sPassword As String, ByVal sConnectionType As String)
            Server = If(sServer, String.Empty)
            Database = If(sDatabase, String.Empty)
            UserName = If(sUserName, String.Empty)
            Password = If(sPassword, String.Empty)
            ConnectionType = If(sConnectionType, String.Empty)
            IsOpen = True
        End Sub

        ''' <summary>
        ''' Ends the connection: the details, password included, are forgotten. This stand-in keeps
        ''' one set of details, so any connection number closes it. Returns 0, or 1 when nothing
        ''' was open (with a note in sError).
        ''' </summary>
        Public Function CloseFenbenexConnection(ByVal iConnection As Integer, ByRef sError As String) As Integer
            If Not IsOpen Then
                sError = "Connection " & iConnection & " is not open."
                Return 1
            End If
            Server = String.Empty
            Database = String.Empty
            UserName = String.Empty
            Password = String.Empty
            ConnectionType = String.Empty
            IsOpen = False
            Return 0
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If IsOpen Then CloseFenbenexConnection(0, String.Empty)
        End Sub

    End Class

End Namespace
