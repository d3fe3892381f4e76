Imports Sample.Database.Business
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Data

Namespace Database.DataAccess
  ''' <summary>
  ''' Maps rows of the Cars table to Car objects and back by building SQL text; each method opens a
  ''' new AccessDb and drops it once the query has run.
  ''' </summary>
  <Serializable()> _
  Public Class CarDAO

#Region " Constructors "

    Public Sub New()
      InitializeClass()
    End Sub

#End Region 'Constructors

#Region " Initialization Code "

    Private Sub InitializeClass()

    End Sub




#End Region 'Initialization Code

#Region " Methods "



    ''' <summary>
    ''' Builds, for example, SELECT * FROM [Cars] WHERE  [CarID]=7 and maps only the first row; each
    ''' column goes through Convert, so a DBNull in a numeric column throws, while a null Name
    ''' becomes an empty string.
    ''' </summary>
    Public Function GetByPrimaryKey( _
      ByVal CarID As Integer) As Car

      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("SELECT * FROM [Cars] WHERE ")
      SQL.Append(" [CarID]=" + CarID.ToString())

      Dim db As AccessDb = New AccessDb()

      Dim dt As DataTable = db.GetDataTable(SQL.ToString())

      db = Nothing
      Dim row As DataRow = Nothing

      ' No match returns Nothing, so callers must check the result before using it.
      If dt.Rows.Count = 0 Then Return Nothing
      row = dt.Rows(0)

      Dim biz As New Car()
      biz.CarID = Convert.ToInt32(row("CarID"))
      biz.DealerID = Convert.ToInt32(row("DealerID"))
      biz.Name = Convert.ToString(row("Name"))
      biz.ParentID = Convert.ToInt32(row("ParentID"))
      biz.Sequence = Convert.ToInt32(row("Sequence"))
      Return biz

    End Function


    ''' <summary>
    ''' WhereSQL is appended verbatim after WHERE, so it must be a complete condition such as
    ''' [DealerID]=2; an empty string leaves a bare WHERE and the query fails.
    ''' </summary>
    Public Function GetCarsWhere(ByVal WhereSQL As String) As Car()


      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("SELECT * FROM [Cars] WHERE ")
      SQL.Append(WhereSQL)


      Dim db As AccessDb = New AccessDb()

      Dim dt As DataTable = db.GetDataTable(SQL.ToString())

      db = Nothing
      Dim row As DataRow = Nothing

      Dim list As ArrayList = New ArrayList

      Dim i As Integer = 0

      ' Visits indexes 0 to Count-1; with zero rows the loop is skipped and an empty array is
      ' returned, never Nothing.
      While i <= dt.Rows.Count - 1
        row = dt.Rows(i)
        Dim biz As New Car()
        biz.CarID = Convert.ToInt32(row("CarID"))
        biz.DealerID = Convert.ToInt32(row("DealerID"))
        biz.Name = Convert.ToString(row("Name"))
        biz.ParentID = Convert.ToInt32(row("ParentID"))
        biz.Sequence = Convert.ToInt32(row("Sequence"))

        list.Add(biz)

        i += 1
      End While

      ' ToArray with the Car type yields a Car() array, which is what lets DirectCast succeed.
      Return DirectCast(list.ToArray(GetType(Car)), Car())

    End Function

    ''' <summary>
    ''' Returns the raw table renamed to Cars instead of Car objects; the WhereSQL rules of
    ''' GetCarsWhere apply here too.
    ''' </summary>
    Public Function GetCarsTableWhere(ByVal WhereSQL As String) As DataTable

      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("SELECT * FROM [Cars] WHERE ")
      SQL.Append(WhereSQL)

      Dim db As AccessDb = New AccessDb()
      Dim dt As DataTable = db.GetDataTable(SQL.ToString())
      db = Nothing

      dt.TableName = "Cars"
      Return dt

    End Function

    ''' <summary>
    ''' Applies the same mapping as GetCarsWhere to every row, but returns an untyped ArrayList of
    ''' Car.
    ''' </summary>
    Public Function GetAllCars() As ArrayList

      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("SELECT * FROM [Cars]")

      Dim db As AccessDb = New AccessDb()

      Dim dt As DataTable = db.GetDataTable(SQL.ToString())

      db = Nothing
      Dim row As DataRow = Nothing

      Dim list As ArrayList = New ArrayList

      Dim i As Integer = 0

      While i <= dt.Rows.Count - 1
        row = dt.Rows(i)
        Dim biz As New Car()
        biz.CarID = Convert.ToInt32(row("CarID"))
        biz.DealerID = Convert.ToInt32(row("DealerID"))
        biz.Name = Convert.ToString(row("Name"))
        biz.ParentID = Convert.ToInt32(row("ParentID"))
        biz.Sequence = Convert.ToInt32(row("Sequence"))

        list.Add(biz)

        i += 1
      End While

      Return list

    End Function

    ''' <summary>
    ''' CarID is left out so the database assigns it; the id that db.Insert returns is passed back,
    ''' and biz.CarID is not updated.
    ''' </summary>
    Public Function Insert(ByVal biz As Car) As Integer

      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("INSERT INTO [Cars] ( ")
      SQL.Append("[DealerID], ")
      SQL.Append("[Name], ")
      SQL.Append("[ParentID], ")
      SQL.Append("[Sequence] ")
      SQL.Append(") VALUES ( ")

      SQL.Append("'" + biz.DealerID.ToString() + "'")
      SQL.Append(", ")
      ' Wraps Name in double quotes and doubles any inner ones, so My "X" becomes "My ""X"""; a
      ' Nothing Name throws at this point.
      SQL.Append("""" + biz.Name.ToString().Replace("""", """""") + """")
      SQL.Append(", ")
      SQL.Append("'" + biz.ParentID.ToString() + "'")
      SQL.Append(", ")
      SQL.Append("'" + biz.Sequence.ToString() + "'")
      SQL.Append(")")

      Dim db As AccessDb = New AccessDb()

      Dim newID As Integer = CInt(db.Insert(SQL.ToString(), True))

      db = Nothing

      Return newID

    End Function

    ''' <summary>
    ''' Writes every column from biz to the row with biz.CarID, using the same quoting as Insert; a
    ''' CarID that matches no row changes nothing.
    ''' </summary>
    Public Sub Update(ByVal biz As Car)

      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("UPDATE [Cars] ")
      SQL.Append(" SET ")
      SQL.Append(" [DealerID]='" + biz.DealerID.ToString() + "', ")
      SQL.Append(" [Name]=""" + biz.Name.ToString().Replace("""", """""") + """, ")
      SQL.Append(" [ParentID]='" + biz.ParentID.ToString() + "', ")
      SQL.Append(" [Sequence]='" + biz.Sequence.ToString() + "' ")
      SQL.Append(" WHERE [CarID]=" + biz.CarID.ToString())

      Dim db As AccessDb = New AccessDb()

      db.Update(SQL.ToString())

      db = Nothing
    End Sub

    ''' <summary>
    ''' Removes the row with this CarID, sending the DELETE statement through AccessDb.Update.
    ''' </summary>
    Public Sub Delete(ByVal CarID As Integer)

      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("DELETE * FROM [Cars] WHERE ")
      SQL.Append(" [CarID]=" + CarID.ToString())

      Dim db As AccessDb = New AccessDb()

      db.Update(SQL.ToString())

      db = Nothing
    End Sub

    ''' <summary>
    ''' Deletes every row matching WhereSQL, which follows the same verbatim-append rule as
    ''' GetCarsWhere.
    ''' </summary>
    Public Sub DeleteWhere(ByVal WhereSQL As String)

      Dim SQL As StringBuilder = New StringBuilder()
      SQL.Append("DELETE * FROM [Cars] WHERE ")
      SQL.Append(WhereSQL)

      Dim db As AccessDb = New AccessDb()
      db.Update(SQL.ToString())
      db = Nothing
    End Sub
#End Region 'Methods

  End Class 'CarDAO
End Namespace
