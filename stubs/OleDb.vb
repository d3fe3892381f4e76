' Stand-in for the Jet OLE DB provider, which Mono lacks: only the System.Data.OleDb members that
' src/Database/AccessDb.vb calls, handing the work to SQLite through Mono.Data.Sqlite. It is
' compiled into Sample when the build is not on Windows, where the real provider is used instead.
' The database file named by Data Source is a SQLite file; when it does not exist yet, it is built
' from the .sql file of the same name beside it.
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

	Public NotInheritable Class OleDbSchemaGuid
		Public Shared ReadOnly Foreign_Keys As New Guid("c8b522c4-5cf3-11ce-ade5-00aa0044773d")
	End Class

	Public Class OleDbConnection
		Inherits DbConnection

		Private Shared ReadOnly BuildLock As New Object
		Private m_ConnectionString As String = ""
		Private m_File As String = ""
		Friend ReadOnly Inner As New SqliteConnection

		Public Overrides Property ConnectionString() As String
			Get
				Return m_ConnectionString
			End Get
			Set(ByVal Value As String)
				' Only Data Source is kept and Provider and every other keyword are dropped,
				' whereas the real class hands the whole string to the provider.
				Dim jet As New DbConnectionStringBuilder With {.ConnectionString = Value}
				m_ConnectionString = Value
				m_File = CStr(jet("Data Source")).Replace("\", "/")
				Inner.ConnectionString = New SqliteConnectionStringBuilder With {.DataSource = m_File}.ToString()
			End Set
		End Property

		Public Overrides ReadOnly Property Database() As String
			Get
				Return Inner.Database
			End Get
		End Property

		Public Overrides ReadOnly Property DataSource() As String
			Get
				Return m_File
			End Get
		End Property

		Public Overrides ReadOnly Property ServerVersion() As String
			Get
				Return Inner.ServerVersion
			End Get
		End Property

		Public Overrides ReadOnly Property State() As ConnectionState
			Get
				Return Inner.State
			End Get
		End Property

		Public Overrides Sub Open()
			SyncLock BuildLock
				Dim schema As String = Nothing
				' A missing file is built here from the .sql beside it; the real Jet provider
				' fails to open a file that does not exist.
				If Not File.Exists(m_File) Then schema = File.ReadAllText(Path.ChangeExtension(m_File, ".sql"))
				Inner.Open()
				If schema IsNot Nothing Then
					Using build As New SqliteCommand(schema, Inner)
						build.ExecuteNonQuery()
					End Using
				End If
			End SyncLock
		End Sub

		Public Overrides Sub Close()
			Inner.Close()
		End Sub

		Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
			Inner.ChangeDatabase(databaseName)
		End Sub

		Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
			Return Inner.BeginTransaction(isolationLevel)
		End Function

		Protected Overrides Function CreateDbCommand() As DbCommand
			Return New OleDbCommand With {.Connection = Me}
		End Function

		''' <summary>
		''' Foreign_Keys only: a row per foreign key, read from SQLite's own foreign-key lists.
		''' </summary>
		Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
			' Only Foreign_Keys is answered, restrictions are ignored and just four columns come
			' back; the real method filters by restrictions and returns the provider's full column
			' set.
			If schema <> OleDbSchemaGuid.Foreign_Keys Then Throw New NotSupportedException(schema.ToString())
			Dim keys As New DataTable("Foreign_Keys")
			Using adapter As New SqliteDataAdapter("SELECT f.[table] AS PK_TABLE_NAME, m.name AS FK_TABLE_NAME, " & _
			  "f.[to] AS PK_COLUMN_NAME, f.[from] AS FK_COLUMN_NAME FROM sqlite_master m " & _
			  "JOIN pragma_foreign_key_list(m.name) f WHERE m.type = 'table'", Inner)
				adapter.Fill(keys)
			End Using
			Return keys
		End Function

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then Inner.Dispose()
			MyBase.Dispose(disposing)
		End Sub
	End Class

	''' <summary>
	''' Takes Jet SQL as the callers write it: double-quoted strings, DELETE * FROM and
	''' SELECT @@IDENTITY become SQLite's forms; bracketed names and single-quoted values stay.
	''' </summary>
	Public Class OleDbCommand
		Inherits DbCommand

		Private Shared ReadOnly JetSyntax As New Regex("\[[^\]]*\]|'(?:[^']|'')*'|""((?:[^""]|"""")*)""|@@IDENTITY|\bDELETE\s+\*", RegexOptions.IgnoreCase)
		Private ReadOnly m_Command As New SqliteCommand
		Private m_CommandText As String = ""
		Private m_Connection As OleDbConnection

		Public Overrides Property CommandText() As String
			Get
				Return m_CommandText
			End Get
			Set(ByVal Value As String)
				m_CommandText = Value
				' The text is rewritten into SQLite's forms here, while the real OleDbCommand
				' passes it to the provider unchanged.
				m_Command.CommandText = JetSyntax.Replace(Value, AddressOf ToSqlite)
			End Set
		End Property

		Private Shared Function ToSqlite(ByVal m As Match) As String
			Select Case Char.ToUpperInvariant(m.Value.Chars(0))
				Case """"c
					Return "'" & m.Groups(1).Value.Replace("""""", """").Replace("'", "''") & "'"
				Case "@"c
					Return "last_insert_rowid()"
				Case "D"c
					Return "DELETE"
			End Select
			Return m.Value
		End Function

		Protected Overrides Property DbConnection() As DbConnection
			Get
				Return m_Connection
			End Get
			Set(ByVal Value As DbConnection)
				m_Connection = CType(Value, OleDbConnection)
				m_Command.Connection = m_Connection.Inner
			End Set
		End Property

		Public Overrides Property CommandTimeout() As Integer
			Get
				Return m_Command.CommandTimeout
			End Get
			Set(ByVal Value As Integer)
				m_Command.CommandTimeout = Value
			End Set
		End Property

		''' <summary>
		''' These are only stored and never reach the SQLite command, whereas the real class acts on
		''' CommandType and Transaction.
		''' </summary>
		Public Overrides Property CommandType As CommandType = CommandType.Text
		Public Overrides Property DesignTimeVisible As Boolean
		Public Overrides Property UpdatedRowSource As UpdateRowSource
		Protected Overrides Property DbTransaction As DbTransaction

		Protected Overrides ReadOnly Property DbParameterCollection() As DbParameterCollection
			Get
				Return m_Command.Parameters
			End Get
		End Property

		Protected Overrides Function CreateDbParameter() As DbParameter
			Return m_Command.CreateParameter()
		End Function

		Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
			Return m_Command.ExecuteReader(behavior)
		End Function

		Public Overrides Function ExecuteNonQuery() As Integer
			Return m_Command.ExecuteNonQuery()
		End Function

		Public Overrides Function ExecuteScalar() As Object
			Return m_Command.ExecuteScalar()
		End Function

		Public Overrides Sub Prepare()
			m_Command.Prepare()
		End Sub

		Public Overrides Sub Cancel()
			m_Command.Cancel()
		End Sub
	End Class

	Public Class OleDbDataAdapter
		Inherits DbDataAdapter

		Public Sub New()
		End Sub

		Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
			SelectCommand = New OleDbCommand With {.CommandText = selectCommandText, .Connection = selectConnection}
		End Sub

		Public Shadows Property SelectCommand() As OleDbCommand
			Get
				Return CType(CType(Me, IDbDataAdapter).SelectCommand, OleDbCommand)
			End Get
			Set(ByVal Value As OleDbCommand)
				CType(Me, IDbDataAdapter).SelectCommand = Value
			End Set
		End Property
	End Class

End Namespace
