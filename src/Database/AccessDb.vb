Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.IO
Imports System.Data.OleDb


Namespace Database
	''' <summary>
	''' Runs raw SQL text against an OLE DB database. Each method creates its own connection from
	''' the shared factory and closes it before returning, so no connection is kept between calls.
	''' Callers such as DealerDAO create a fresh instance for each operation.
	''' </summary>
	Public Class AccessDb

		#Region " Declarations "

		''' <summary>
		''' Holds the single shared factory instance, so every AccessDb builds its connections,
		''' commands and adapters the same way.
		''' </summary>
		Private factory As DbSingletonFactoryOleDb = Nothing

		''' <summary>
		''' Shared across all instances, and each constructor rewrites it. Instance methods read it
		''' only after construction, so it is set before any query runs.
		''' </summary>
		Private Shared ConnectionString As String = ""

		#End Region

		#Region " Constructors "

		Public Sub New()
			InitializeClass()
		End Sub

		#End Region

		#Region " Private Methods "

		Private Sub InitializeClass()
			' The database file is expected one folder above the startup folder. For example, a
			' startup path of C:\App\bin makes the Data Source C:\App\sample.mdb.
			ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + ParentDirectory + "sample.mdb;Persist Security Info=False"
			factory = DbSingletonFactoryOleDb.Instance
		End Sub

		#End Region

		#Region " Public Methods "

		Public Shared ReadOnly Property ParentDirectory() As String
			Get
				Dim currentdir As DirectoryInfo = New DirectoryInfo(System.Windows.Forms.Application.StartupPath)
				' The parent path gets a trailing backslash so that a file name can be appended
				' directly. When the startup folder is a drive root, Parent is Nothing and this
				' line throws.
				Return currentdir.Parent.FullName + "\"
			End Get
		End Property

		''' <summary>
		''' Returns the affected-row count from ExecuteNonQuery; the DAO uses it for both UPDATE and
		''' DELETE. The connection is opened before Try, so if Open fails nothing is closed. The
		''' Finally block closes the connection even when the command throws.
		''' </summary>
		Public Function Update(ByVal sql As String) As Integer

			Dim cn As IDbConnection = factory.CreateConnection
			cn.ConnectionString = ConnectionString

			Dim cmd As IDbCommand = factory.CreateCommand
			cmd.Connection = cn
			cmd.CommandText = sql
			Dim ra As Integer
			cn.Open()
			Try
				ra = cmd.ExecuteNonQuery
			Finally
				cn.Close()
				cn.Dispose()
			End Try

			Return ra
		End Function

		Public Sub Insert(ByVal sql As String)
			' Discards the new identity by passing False, so no SELECT @@IDENTITY is run.
			Insert(sql, False)
		End Sub


		''' <summary>
		''' Returns -1 unless GetID is True.
		''' </summary>
		Public Function Insert(ByVal sql As String, ByVal GetID As Boolean) As Long
			Dim newID As Long = -1

			Dim cn As IDbConnection = factory.CreateConnection
			cn.ConnectionString = ConnectionString

			Dim cmd As IDbCommand = factory.CreateCommand
			cmd.Connection = cn
			cmd.CommandText = sql
			cn.Open()
			Try
				cmd.ExecuteNonQuery()

				If GetID = True Then
					' Reuses the same command on the still-open connection, because @@IDENTITY
					' reports the last identity generated on that connection. A new connection
					' would not see the row just inserted.
					cmd.CommandText = "SELECT @@IDENTITY"
					' The Object from ExecuteScalar is converted to Long implicitly, because this
					' file does not turn on Option Strict.
					newID = cmd.ExecuteScalar
				End If
			Finally
				cn.Close()
				cn.Dispose()
			End Try

			Return newID
		End Function

		''' <summary>
		''' The connection is never opened here. The adapter's Fill opens a closed connection itself
		''' and closes it again afterwards, then the result set lands in the first table of the new
		''' DataSet.
		''' </summary>
		Public Function GetDataSet(ByVal sql As String) As DataSet
			Dim cn As IDbConnection = factory.CreateConnection
			cn.ConnectionString = ConnectionString

			Dim cmd As IDbCommand = factory.CreateCommand
			cmd.Connection = cn
			cmd.CommandText = sql

			Dim da As IDbDataAdapter = factory.CreateDataAdapter
			da.SelectCommand = cmd
			Dim ds As DataSet = New DataSet
			da.Fill(ds)

			cn.Close()
			cn.Dispose()

			Return ds
		End Function

		Public Function GetDataTable(ByVal sql As String) As DataTable
			Return GetDataSet(sql).Tables(0)
		End Function

		''' <summary>
		''' Returns Nothing when the query yields no rows. When it yields several rows, only the
		''' first is returned.
		''' </summary>
		Public Function GetDataRow(ByVal sql As String) As DataRow
			Dim dt As DataTable = GetDataTable(sql)
			If dt.Rows.Count > 0 Then
				Return dt.Rows(0)
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Returns the first column of the first row, or Nothing when the result set is empty.
		''' </summary>
		Public Function GetScalar(ByVal sql As String) As Object
			Dim cn As IDbConnection = factory.CreateConnection
			cn.ConnectionString = ConnectionString

			Dim cmd As IDbCommand = factory.CreateCommand
			cmd.Connection = cn
			cmd.CommandText = sql
			Dim o As Object
			cn.Open()
			Try
				o = cmd.ExecuteScalar
			Finally
				cn.Close()
				cn.Dispose()
			End Try

			Return o
		End Function

		''' <summary>
		''' Reads every foreign key from the provider, since all four restrictions are Nothing. For
		''' each key it makes sure both tables exist in ds as schema only, then adds a relation
		''' named PKTable_PKColumn_FKTable_FKColumn. For example, Dealers.DealerID to Cars.DealerID
		''' gives Dealers_DealerID_Cars_DealerID. A failure on one key, such as a relation name
		''' already present, skips only that relation.
		''' </summary>
		Public Sub SetHierarchyRelationships(ByVal ds As DataSet)
			Try
				Dim adp As OleDbDataAdapter
				Dim cn As OleDbConnection = New OleDbConnection()
				Dim FKTable As DataTable = Nothing
				Try
					cn.ConnectionString = ConnectionString
					cn.Open()
					' Created with empty command text. CreateAndFillSchema sets the text per
					' table, and every table reuses this one open connection.
					adp = New OleDbDataAdapter("", cn)
					Dim restriction() As Object = {Nothing, Nothing, Nothing, Nothing}
					FKTable = cn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Foreign_Keys, restriction)
					Dim dr As DataRow
					For Each dr In FKTable.Rows
						Try

							Dim PKTableName As String = CType(dr("PK_TABLE_NAME"), String)
							Dim FKTableName As String = CType(dr("FK_TABLE_NAME"), String)
							Dim PKColumnName As String = CType(dr("PK_COLUMN_NAME"), String)
							Dim FKColumnName As String = CType(dr("FK_COLUMN_NAME"), String)
							Dim relationName As String = PKTableName + "_" + PKColumnName + "_" + FKTableName + "_" + FKColumnName

							CreateAndFillSchema(ds, adp, PKTableName)
							CreateAndFillSchema(ds, adp, FKTableName)

							Dim PKColumn As DataColumn = ds.Tables(PKTableName).Columns(PKColumnName)
							Dim FKColumn As DataColumn = ds.Tables(FKTableName).Columns(FKColumnName)

							ds.Relations.Add(relationName, PKColumn, FKColumn)

						Catch ex As Exception

						End Try
					Next
				Finally
					cn.Dispose()
				End Try

			Catch ex As Exception

			End Try

			' Runs even when reading the schema failed, and commits any pending row changes in ds.
			ds.AcceptChanges()

		End Sub

		''' <summary>
		''' Loads column definitions only, never rows, and only for a table not already in ds, so
		''' repeated keys on one table do not reload it. SchemaType.Source keeps the database's
		''' column names. The brackets allow table names that contain spaces.
		''' </summary>
		Private Shared Sub CreateAndFillSchema(ByVal ds As DataSet, ByVal adp As OleDbDataAdapter, ByVal TableName As String)
			If Not ds.Tables.Contains(TableName) Then
				adp.SelectCommand.CommandText = "SELECT * FROM [" + TableName + "]"
				adp.FillSchema(ds, SchemaType.Source, TableName)
			End If
			ds.AcceptChanges()

		End Sub

		#End Region


	End Class

	Public Class DbSingletonFactoryOleDb

		#Region " Declarations "

		Private Shared _instance As DbSingletonFactoryOleDb = New DbSingletonFactoryOleDb

		#End Region

		#Region " Public Methods "

		Public Shared ReadOnly Property Instance() As DbSingletonFactoryOleDb
			Get
				Return _instance
			End Get
		End Property

		#End Region

		#Region " Constructors "

		Private Sub New()
			InitializeClass()
		End Sub

		#End Region

		#Region " Private Methods "

		Private Sub InitializeClass()

		End Sub

		#End Region

		#Region " Public Objectory "

		Public Function CreateConnection() As IDbConnection
			Return New OleDbConnection
		End Function

		Public Function CreateCommand() As IDbCommand
			Return New OleDbCommand
		End Function

		Public Function CreateDataReader(ByVal command As IDbCommand) As IDataReader
			Return CType(command, OleDbCommand).ExecuteReader()
		End Function

		Public Function CreateDataAdapter() As IDbDataAdapter
			Return New OleDbDataAdapter
		End Function

		#End Region

	End Class

End Namespace
