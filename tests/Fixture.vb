Imports System.IO
Imports System.Threading
Imports Sample.Database

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Gives each test a fresh database built from src/sample.sql. AccessDb reads sample.mdb in the
''' folder above the running host (for tests, the test host's), never the program's own.
''' </summary>
Friend Module Fixture

    Friend ReadOnly Folder As String = AccessDb.ParentDirectory.Replace("\", "/")

    Friend Sub FreshDatabase()
        File.Delete(Folder & "sample.mdb")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.sql"), Folder & "sample.sql", True)
    End Sub

    ''' <summary>
    ''' The trees write from thread-pool threads: waits, with a time limit, until the check holds.
    ''' </summary>
    Friend Function WaitFor(ByVal check As Func(Of Boolean)) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(20)
        Do Until check()
            If DateTime.Now > limit Then Return False
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    Friend Function Scalar(ByVal sql As String) As Object
        Return New AccessDb().GetScalar(sql)
    End Function

End Module
