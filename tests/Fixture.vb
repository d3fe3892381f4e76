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

    ''' <summary>
    ''' Waits, with a time limit, until the trees' background writes have stopped.
    ''' </summary>
    Friend Sub QuietDatabase()
        Dim last As DateTime
        WaitFor(Function()
                    Dim now As DateTime = File.GetLastWriteTimeUtc(Folder & "sample.mdb")
                    Dim quiet As Boolean = now = last
                    last = now
                    Thread.Sleep(400)
                    Return quiet
                End Function)
    End Sub

    ''' <summary>
    ''' Runs action, closing each modal window that it opens; returns their titles.
    ''' </summary>
    Friend Function Dialogs(ByVal action As Action) As String()
        Dim seen As New List(Of String)
        Using closer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each w As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
                                            seen.Add(w.Text)
                                            w.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
        Return seen.ToArray()
    End Function

    Friend Function Scalar(ByVal sql As String) As Object
        Return New AccessDb().GetScalar(sql)
    End Function

End Module
