' Stand-in for System.Data.OleDb and the SQL Server behind it, neither of which can be had under Mono: the
' classes that the code calls, declared in the global namespace so that they are found before the
' imported ones, handing the SQL to SQLite (Mono.Data.Sqlite). The connection string's Provider part is
' dropped; the rest is SQLite's.

Public Class OleDbConnection
    Implements IDisposable
    Friend ReadOnly Connection As SqliteConnection

    Public Sub New(ByVal connectionString As String)
        Connection = New SqliteConnection(String.Join(";", connectionString.Split(";"c).Where(Function(part) Not part.Trim().StartsWith("Provider=", StringComparison.OrdinalIgnoreCase))))
    End Sub

    Public Sub Open()
        Connection.Open()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
    End Sub
End Class

Public Class OleDbCommand
    Implements IDisposable
    Friend ReadOnly Command As SqliteCommand
    Public ReadOnly Property Parameters As OleDbParameterCollection

    Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
        Command = New SqliteCommand(commandText, connection.Connection)
        Parameters = New OleDbParameterCollection(Command.Parameters)
    End Sub

    Public Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(Command.ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return Command.ExecuteNonQuery()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Command.Dispose()
    End Sub
End Class

Public Class OleDbParameterCollection
    Private ReadOnly parameters As SqliteParameterCollection

    Friend Sub New(ByVal parameters As SqliteParameterCollection)
        Me.parameters = parameters
    End Sub

    ''' <summary>OLE DB binds each ? by position, whatever the name: the parameter is added unnamed.</summary>
    Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
        parameters.Add(New SqliteParameter() With {.Value = value})
    End Sub
End Class

Public Class OleDbDataReader
    Implements IDisposable
    Private ReadOnly reader As SqliteDataReader

    Friend Sub New(ByVal reader As SqliteDataReader)
        Me.reader = reader
    End Sub

    Public ReadOnly Property HasRows As Boolean
        Get
            Return reader.HasRows
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return reader(name)
        End Get
    End Property

    Public Function Read() As Boolean
        Return reader.Read()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        reader.Dispose()
    End Sub
End Class

Public Class OleDbDataAdapter
    Private ReadOnly command As OleDbCommand

    Public Sub New(ByVal selectCommand As OleDbCommand)
        command = selectCommand
    End Sub

    Public Function Fill(ByVal dataTable As DataTable) As Integer
        Using reader As SqliteDataReader = command.Command.ExecuteReader()
            dataTable.Load(reader)
        End Using
        Return dataTable.Rows.Count
    End Function
End Class
