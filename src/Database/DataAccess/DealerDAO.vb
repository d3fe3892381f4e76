Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.Text
Imports Sample.Database
Imports Sample.Database.Business

Namespace Database.DataAccess
	''' <summary>
	''' Builds SQL text for the Dealers table and maps each result row to a Business.Dealer. Every
	''' method creates its own AccessDb, so each call opens and closes its own connection.
	''' </summary>
	<Serializable()> _
	Public Class DealerDAO

		#Region " Declarations "

		#End Region

		#Region " Constructors "

		Public Sub New()
			InitializeClass()
		End Sub

		#End Region

		#Region " Private Methods "

		Private Sub InitializeClass()

		End Sub

		#End Region


		#Region " Public CRUD Methods "

		Public Function GetByPrimaryKey(ByVal DealerID As Integer) As Dealer

			Dim sql As StringBuilder = New StringBuilder

			sql.Append("SELECT * FROM [Dealers] WHERE ")
			' The integer ID is written unquoted, e.g. [DealerID]=5.
			sql.Append(" [DealerID]=" & DealerID.ToString)
			Dim db As AccessDb = New AccessDb
			Dim dt As DataTable = db.GetDataTable(sql.ToString)
			db = Nothing

			Dim dr As DataRow = Nothing
			' Returns Nothing when the ID matches no row.
			If dt.Rows.Count = 0 Then Return Nothing
			dr = dt.Rows(0)

			Dim o As New Business.Dealer

			' A DBNull in DealerID or Sequence makes Convert.ToInt32 throw. A DBNull Name becomes
			' an empty string.
			o.DealerID = Convert.ToInt32(dr("DealerID"))
			o.Name = Convert.ToString(dr("Name"))
			o.Sequence = Convert.ToInt32(dr("Sequence"))

			Return o

		End Function

		''' <summary>
		''' WhereSQL is appended verbatim after WHERE, so the caller passes a complete condition,
		''' e.g. "[Sequence] &gt; 2". An empty match gives an empty array.
		''' </summary>
		Public Function GetDealersWhere( ByVal WhereSQL As String ) As Dealer()

			Dim sql As StringBuilder = New StringBuilder

			sql.Append( "SELECT * FROM [Dealers] WHERE " )
			sql.Append( WhereSQL )
			Dim db As AccessDb = New AccessDb
			Dim dt As DataTable = db.GetDataTable(sql.ToString)
			db = Nothing

			Dim dr As DataRow = Nothing

			Dim a As ArrayList = New ArrayList

			Dim i As Integer = 0
			Dim limit As Integer = dt.Rows.Count - 1


			For i = 0 To limit

				dr = dt.Rows(i)
				Dim o As New Business.Dealer

				o.DealerID = Convert.ToInt32(dr("DealerID"))
				o.Name = Convert.ToString(dr("Name"))
				o.Sequence = Convert.ToInt32(dr("Sequence"))

				a.Add(o)

			Next

			' Passing the element type makes ToArray build a Dealer array. An untyped ToArray
			' would give Object(), and this cast would fail.
			Return CType(a.ToArray(GetType(Dealer)), Dealer())

		End Function

		Public Function GetDealersTableWhere( ByVal WhereSQL As String ) As DataTable

			Dim sql As StringBuilder = New StringBuilder

			sql.Append( "SELECT * FROM [Dealers] WHERE " )
			sql.Append( WhereSQL )
			Dim db As AccessDb = New AccessDb
			Dim dt As DataTable = db.GetDataTable(sql.ToString)
			db = Nothing

			' Fill names its table "Table", so this renames it to match the source table.
			dt.TableName = "Dealers"
			
			Return dt

		End Function

		Public Function GetAllDealers() As ArrayList

			Dim sql As StringBuilder = New StringBuilder

			sql.Append("SELECT * FROM [Dealers]")
			Dim db As AccessDb = New AccessDb
			Dim dt As DataTable = db.GetDataTable(sql.ToString)
			db = Nothing

			Dim dr As DataRow = Nothing

			Dim a As ArrayList = New ArrayList

			Dim i As Integer = 0
			Dim limit As Integer = dt.Rows.Count - 1

			For i = 0 To limit

				dr = dt.Rows(i)
				Dim o As New Business.Dealer

				o.DealerID = Convert.ToInt32(dr("DealerID"))
				o.Name = Convert.ToString(dr("Name"))
				o.Sequence = Convert.ToInt32(dr("Sequence"))

				a.Add(o)

			Next

			Return a

		End Function

		Public Function Insert(ByVal biz As Dealer) As Integer

			Dim sql As StringBuilder = New StringBuilder

			sql.Append("INSERT INTO [Dealers] ( ")
			sql.Append("[Name], ")
			sql.Append("[Sequence] ")



			sql.Append(") VALUES ( ")


			' Name goes inside double quotes, with embedded double quotes doubled. For example, He
			' said "Hi" becomes "He said ""Hi""". A Nothing Name throws at ToString.
			sql.Append("""" & biz.Name.ToString.Replace("""", """""") & """" )
			sql.Append(", ")
			' Sequence is written as a quoted literal, e.g. '3'.
			sql.Append("'" & biz.Sequence.ToString & "'" )


			sql.Append(")")

			Dim db As AccessDb = New AccessDb
			' Narrows the Long identity to Integer, which throws OverflowException above
			' Integer.MaxValue.
			Dim newID As Integer = CType(db.Insert(sql.ToString, True), Integer)
			db = Nothing

			Return newID

		End Function

		''' <summary>
		''' The affected-row count is not returned, so an unknown DealerID changes nothing and
		''' raises no error.
		''' </summary>
		Public Sub Update(ByVal biz As Dealer)

			Dim sql As StringBuilder = New StringBuilder

			sql.Append("UPDATE [Dealers] ")
			sql.Append(" SET ")

			sql.Append(" [Name]=""" & biz.Name.ToString.Replace("""", """""") & """, ")
			sql.Append(" [Sequence]='" & biz.Sequence.ToString & "' ")


			sql.Append(" WHERE [DealerID]=" & biz.DealerID.ToString)

			Dim db As AccessDb = New AccessDb
			db.Update(sql.ToString)
			db = Nothing

		End Sub


		Public Sub Delete(ByVal DealerID As Integer)

			Dim sql As StringBuilder = New StringBuilder

			' DELETE * FROM is the Access form of DELETE; it removes the rows that match, and zero
			' matches is not an error.
			sql.Append("DELETE * FROM [Dealers] WHERE ")
			sql.Append(" [DealerID]=" & DealerID.ToString)

			Dim db As AccessDb = New AccessDb
			db.Update(sql.ToString)
			db = Nothing

		End Sub

		Public Sub DeleteWhere( ByVal WhereSQL As String )

			Dim sql As StringBuilder = New StringBuilder

			sql.Append( "DELETE * FROM [Dealers] WHERE " )
			sql.Append(WhereSQL)

			Dim db As AccessDb = New AccessDb
			db.Update(sql.ToString)
			db = Nothing

		End Sub

		#End Region

		#Region " Business Specific Methods "


		''' <summary>
		''' Loads every Cars row whose DealerID equals biz.DealerID and passes biz as the last
		''' constructor argument of each Car. CarProxy.LazyLoad calls this. A DBNull ParentID makes
		''' Convert.ToInt32 throw.
		''' </summary>
		Public Function GetCars(ByVal biz As Dealer) As ArrayList

			Dim sql As StringBuilder = New StringBuilder

			sql.Append("SELECT * FROM [Cars] ")
			sql.Append(" WHERE ")
			sql.Append(" [Cars].[DealerID]=" & biz.DealerID.ToString)

			Dim db As AccessDb = New AccessDb
			Dim dt As DataTable = db.GetDataTable(sql.ToString)
			db = Nothing


			Dim a As ArrayList = New ArrayList

			Dim i As Integer = 0
			Dim limit As Integer = dt.Rows.Count - 1

			Dim CarID As Integer
			Dim DealerID As Integer
			Dim Name As String
			Dim ParentID As Integer
			Dim Sequence As Integer

			For i = 0 To limit

				Dim dr As DataRow = dt.Rows(i)

				CarID = Convert.ToInt32(dr("CarID"))
				DealerID = Convert.ToInt32(dr("DealerID"))
				Name = Convert.ToString(dr("Name"))
				ParentID = Convert.ToInt32(dr("ParentID"))
				Sequence = Convert.ToInt32(dr("Sequence"))

        a.Add(New Business.Car(CarID, DealerID, Name, ParentID, Sequence, biz))

    	Next

			Return a

		End Function

		#End Region

		#Region " Public Properties "


		#End Region

	End Class

End Namespace
