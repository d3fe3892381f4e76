''' <summary>
''' Enables visual styles, then runs Form1 as the main window on an STA thread.
''' </summary>
Friend Class EntryPoint

    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.Run(New Form1)
    End Sub

End Class
