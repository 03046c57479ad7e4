' STAND-IN for the System.Data.OleDb members that SectionManagerStaad's CDBUtilities calls. Mono's
' OleDb is not implemented and the Jet provider is Windows-only, so the work is handed on to
' Mono.Data.Sqlite: a section database is an SQLite file with the .mdb ending. The given SQL
' passes through unchanged, "Provider=...;" is dropped from the connection string and "\" in the
' Data Source path becomes "/". Compiled into SectionManagerStaad itself, where it wins over the
' same names in System.Data.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly Inner As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim parts As New List(Of String)
            For Each part As String In connectionString.Split(";"c)
                If Not part.Trim.StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) Then parts.Add(part.Replace("\", "/"))
            Next
            Inner = New SqliteConnection(String.Join(";", parts))
        End Sub

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function GetSchema(ByVal collectionName As String) As DataTable
            Return Inner.GetSchema(collectionName)
        End Function
    End Class

    Public Class OleDbCommand
        Private ReadOnly m_inner As SqliteCommand

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            m_inner = New SqliteCommand(sql, connection.Inner)
        End Sub

        Public ReadOnly Property Parameters As SqliteParameterCollection
            Get
                Return m_inner.Parameters
            End Get
        End Property

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(m_inner.ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly m_inner As SqliteDataReader

        Friend Sub New(ByVal inner As SqliteDataReader)
            m_inner = inner
        End Sub

        Public Function Read() As Boolean
            Return m_inner.Read()
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return m_inner.FieldCount
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return m_inner(i)
            End Get
        End Property

        Public Function GetSchemaTable() As DataTable
            Return m_inner.GetSchemaTable()
        End Function

        Public Sub Close()
            m_inner.Close()
        End Sub
    End Class
End Namespace
