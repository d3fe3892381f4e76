Namespace Gui

    Partial Class DataTreeView
        Inherits System.Windows.Forms.TreeView

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary> 
        ''' Required method for Designer support - do not modify 
        ''' the contents of this method with the code editor. 
        ''' </summary> 
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            '
            'DataTreeView
            '
            Me.SuspendLayout()
            Me.components = New System.ComponentModel.Container
            Me._PrimaryRule = New Sample.Rules.PrimaryRule()
            Me._ForeignRule = New Sample.Rules.ForeignRule()
            Me.AllowDrop = True
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
