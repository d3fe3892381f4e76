Partial Class Form1
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
		Me.label1 = New System.Windows.Forms.Label
		Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
		Me.btnReload = New System.Windows.Forms.Button
		Me.btnExport = New System.Windows.Forms.Button
		Me.label2 = New System.Windows.Forms.Label
		Me.btnAccept1 = New System.Windows.Forms.Button
		Me.btnCancel1 = New System.Windows.Forms.Button
		Me.btnCancel2 = New System.Windows.Forms.Button
		Me.btnAccept2 = New System.Windows.Forms.Button
		Me.ctxMenu1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ctxMenu2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.DataTreeView1 = New Sample.Gui.DataTreeView
		Me.DataTreeView2 = New Sample.Gui.DataTreeView
		Me.btnExit = New System.Windows.Forms.Button
		CType(Me.DataTreeView1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DataTreeView2, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'label1
		'
		Me.label1.Location = New System.Drawing.Point(12, 9)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(256, 16)
		Me.label1.TabIndex = 4
		Me.label1.Text = "Tree 1"
		'
		'imageList1
		'
		Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imageList1.TransparentColor = System.Drawing.Color.Transparent
		Me.imageList1.Images.SetKeyName(0, "cl16.ico")
		Me.imageList1.Images.SetKeyName(1, "addpr16.ico")
		Me.imageList1.Images.SetKeyName(2, "car1.ico")
		'
		'btnReload
		'
		Me.btnReload.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnReload.Location = New System.Drawing.Point(328, 362)
		Me.btnReload.Name = "btnReload"
		Me.btnReload.Size = New System.Drawing.Size(104, 24)
		Me.btnReload.TabIndex = 19
		Me.btnReload.Text = "Reload Test Data"
		'
		'btnExport
		'
		Me.btnExport.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnExport.Location = New System.Drawing.Point(440, 362)
		Me.btnExport.Name = "btnExport"
		Me.btnExport.Size = New System.Drawing.Size(152, 24)
		Me.btnExport.TabIndex = 20
		Me.btnExport.Text = "Save Xml To  Root Folder"
		'
		'label2
		'
		Me.label2.Location = New System.Drawing.Point(328, 9)
		Me.label2.Name = "label2"
		Me.label2.Size = New System.Drawing.Size(256, 16)
		Me.label2.TabIndex = 22
		Me.label2.Text = "Tree 2"
		'
		'btnAccept1
		'
		Me.btnAccept1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnAccept1.Location = New System.Drawing.Point(8, 330)
		Me.btnAccept1.Name = "btnAccept1"
		Me.btnAccept1.Size = New System.Drawing.Size(112, 24)
		Me.btnAccept1.TabIndex = 23
		Me.btnAccept1.Text = "Accept Changes"
		'
		'btnCancel1
		'
		Me.btnCancel1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel1.Location = New System.Drawing.Point(128, 330)
		Me.btnCancel1.Name = "btnCancel1"
		Me.btnCancel1.Size = New System.Drawing.Size(112, 24)
		Me.btnCancel1.TabIndex = 24
		Me.btnCancel1.Text = "Reject Changes"
		'
		'btnCancel2
		'
		Me.btnCancel2.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel2.Location = New System.Drawing.Point(435, 330)
		Me.btnCancel2.Name = "btnCancel2"
		Me.btnCancel2.Size = New System.Drawing.Size(96, 24)
		Me.btnCancel2.TabIndex = 26
		Me.btnCancel2.Text = "Reject Changes"
		'
		'btnAccept2
		'
		Me.btnAccept2.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnAccept2.Location = New System.Drawing.Point(328, 330)
		Me.btnAccept2.Name = "btnAccept2"
		Me.btnAccept2.Size = New System.Drawing.Size(96, 24)
		Me.btnAccept2.TabIndex = 25
		Me.btnAccept2.Text = "Accept Changes"
		'
		'ctxMenu1
		'
		Me.ctxMenu1.Name = "ctxMenu1"
		Me.ctxMenu1.Size = New System.Drawing.Size(61, 4)
		'
		'ctxMenu2
		'
		Me.ctxMenu2.Name = "ctxMenu2"
		Me.ctxMenu2.Size = New System.Drawing.Size(61, 4)
		'
		'DataTreeView1
		'
		Me.DataTreeView1.AllowDrop = True
		Me.DataTreeView1.AllowRootNodeDelete = False
		Me.DataTreeView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.DataTreeView1.ContextMenuStrip = Me.ctxMenu1
		Me.DataTreeView1.ForeignRule = CType(resources.GetObject("DataTreeView1.ForeignRule"), Sample.Rules.ForeignRule)
		Me.DataTreeView1.ImageIndex = 0
		Me.DataTreeView1.ImageList = Me.imageList1
		Me.DataTreeView1.Location = New System.Drawing.Point(12, 36)
		Me.DataTreeView1.Name = "DataTreeView1"
		Me.DataTreeView1.PrimaryRule = CType(resources.GetObject("DataTreeView1.PrimaryRule"), Sample.Rules.PrimaryRule)
		Me.DataTreeView1.SelectedImageIndex = 0
		Me.DataTreeView1.Size = New System.Drawing.Size(228, 272)
		Me.DataTreeView1.TabIndex = 27
		'
		'DataTreeView2
		'
		Me.DataTreeView2.AllowDrop = True
		Me.DataTreeView2.AllowRootNodeDelete = False
		Me.DataTreeView2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.DataTreeView2.ContextMenuStrip = Me.ctxMenu2
		Me.DataTreeView2.ForeignRule = CType(resources.GetObject("DataTreeView2.ForeignRule"), Sample.Rules.ForeignRule)
		Me.DataTreeView2.ImageIndex = 0
		Me.DataTreeView2.ImageList = Me.imageList1
		Me.DataTreeView2.Location = New System.Drawing.Point(331, 36)
		Me.DataTreeView2.Name = "DataTreeView2"
		Me.DataTreeView2.PrimaryRule = CType(resources.GetObject("DataTreeView2.PrimaryRule"), Sample.Rules.PrimaryRule)
		Me.DataTreeView2.SelectedImageIndex = 0
		Me.DataTreeView2.Size = New System.Drawing.Size(228, 272)
		Me.DataTreeView2.TabIndex = 28
		'
		'btnExit
		'
		Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnExit.Location = New System.Drawing.Point(517, 415)
		Me.btnExit.Name = "btnExit"
		Me.btnExit.Size = New System.Drawing.Size(75, 23)
		Me.btnExit.TabIndex = 29
		Me.btnExit.Text = "E&xit"
		Me.btnExit.UseVisualStyleBackColor = True
		'
		'Form1
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.ClientSize = New System.Drawing.Size(632, 455)
		Me.Controls.Add(Me.btnExit)
		Me.Controls.Add(Me.DataTreeView2)
		Me.Controls.Add(Me.DataTreeView1)
		Me.Controls.Add(Me.btnCancel2)
		Me.Controls.Add(Me.btnAccept2)
		Me.Controls.Add(Me.btnCancel1)
		Me.Controls.Add(Me.btnAccept1)
		Me.Controls.Add(Me.label2)
		Me.Controls.Add(Me.btnExport)
		Me.Controls.Add(Me.btnReload)
		Me.Controls.Add(Me.label1)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MaximizeBox = False
		Me.Name = "Form1"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "DataTreeView Sample"
		CType(Me.DataTreeView1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DataTreeView2, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

#End Region

	Private label1 As System.Windows.Forms.Label
	Private label2 As System.Windows.Forms.Label
	Private imageList1 As System.Windows.Forms.ImageList
	Private WithEvents btnReload As System.Windows.Forms.Button
	Private WithEvents btnExport As System.Windows.Forms.Button
	Private WithEvents ctxMenu1 As System.Windows.Forms.ContextMenuStrip
	Private WithEvents ctxMenu2 As System.Windows.Forms.ContextMenuStrip
	Private WithEvents btnAccept1 As System.Windows.Forms.Button
	Private WithEvents btnCancel1 As System.Windows.Forms.Button
	Private WithEvents btnCancel2 As System.Windows.Forms.Button
	Private WithEvents btnAccept2 As System.Windows.Forms.Button
	Friend WithEvents DataTreeView1 As Sample.Gui.DataTreeView
	Friend WithEvents btnExit As System.Windows.Forms.Button
	Friend WithEvents DataTreeView2 As Sample.Gui.DataTreeView
End Class
