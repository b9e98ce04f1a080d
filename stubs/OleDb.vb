' Stand-in for the Jet OLE DB provider, which Mono does not implement: just the members that the
' pages call, handing the work on to SQLite (Mono.Data.Sqlite) on the file that the connection
' string's Data Source names. The ? placeholders bind positionally, as unnamed parameters.
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    ''' <summary>
    ''' None of these classes implements IDisposable, unlike the System.Data.OleDb classes, so they
    ''' can't be used in Using blocks.
    ''' </summary>
    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection

        Sub New(ByVal connectionString As String)
            Sqlite = New SqliteConnection(connectionString)
        End Sub

        ReadOnly Property State As ConnectionState
            Get
                Return Sqlite.State
            End Get
        End Property

        Sub Open()
            Sqlite.Open()
        End Sub

        Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Sqlite As SqliteCommand
        Public ReadOnly Parameters As OleDbParameterCollection

        Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Sqlite = New SqliteCommand(commandText, connection.Sqlite)
            Parameters = New OleDbParameterCollection(Sqlite.Parameters)
        End Sub

        Property CommandText As String
            Get
                Return Sqlite.CommandText
            End Get
            Set(ByVal value As String)
                Sqlite.CommandText = value
            End Set
        End Property

        Function ExecuteNonQuery() As Integer
            Return Sqlite.ExecuteNonQuery()
        End Function

        Function ExecuteScalar() As Object
            Return Sqlite.ExecuteScalar()
        End Function

        Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Sqlite.ExecuteReader())
        End Function
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly Sqlite As SqliteParameterCollection

        Friend Sub New(ByVal parameters As SqliteParameterCollection)
            Sqlite = parameters
        End Sub

        Sub Clear()
            Sqlite.Clear()
        End Sub

        ' the name is left out, as Jet's ? placeholders have none
        Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqliteParameter
            Dim parameter As New SqliteParameter()
            parameter.Value = value
            Sqlite.Add(parameter)
            Return parameter
        End Function
    End Class

    ''' <summary>
    ''' Exposes only IsClosed and Close, unlike OleDbDataReader, which also offers Read and field
    ''' access, so rows can't be read through it here.
    ''' </summary>
    Public Class OleDbDataReader
        Private ReadOnly Sqlite As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Sqlite = reader
        End Sub

        ReadOnly Property IsClosed As Boolean
            Get
                Return Sqlite.IsClosed
            End Get
        End Property

        Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Sub New(ByVal selectCommandText As String, ByVal connection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, connection)
        End Sub

        Function Fill(ByVal dataTable As DataTable) As Integer
            Return New SqliteDataAdapter(SelectCommand.Sqlite).Fill(dataTable)
        End Function
    End Class

End Namespace
