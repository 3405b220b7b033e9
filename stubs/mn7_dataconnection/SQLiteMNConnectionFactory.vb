' Stand-in for the maker's data-connection library: connections to the SQLite databases of
' the data and user directories.
Imports System.Data.SQLite

Public Class SQLiteMNConnectionFactory

    ''' <summary>File name of the main station and climate database in the data directory.</summary>
    Private Const MainDatabaseFileName As String = "climate.sqlite"

    ''' <summary>Connection to the main database of the data directory datadir.</summary>
    Public Shared Function Meteonorm7Connection(datadir As String) As SQLiteConnection
        Return GenericConnection(datadir, MainDatabaseFileName)
    End Function

    ''' <summary>Connection to the database file fileName in directory; every caller opens it itself.</summary>
    Public Shared Function GenericConnection(directory As String, fileName As String) As SQLiteConnection
        Dim path = System.IO.Path.Combine(directory.TrimEnd("\"c, "/"c), fileName)
        Return New SQLiteConnection("Data Source=" & path & ";FailIfMissing=True")
    End Function

End Class
