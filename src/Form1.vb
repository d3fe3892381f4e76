' A window that shows two data-bound trees, whose nodes carry DataRows in their Tag, and keeps the
' rows and a database in step through dealer and car facades. On load it builds the right-click
' menus, fills DataTreeView1 and DataTreeView2 from GetHierarchy(1) and GetHierarchy(2), and then
' subscribes to the trees' events. Menu commands act on the selected node: inserts go straight to
' a facade to obtain a key, while renames change only the row. The accept buttons pass a tree's
' DataSet to UpdateHierarchy, and the NodeDeleted and TreeUpdated events the trees raise are
' answered with facade calls. Most buttons find a tree's DataSet through the row on the first
' child of the first root node, so each needs that child to exist.
Imports Sample.Gui
Imports Sample.Database.Business
Imports Sample.Database
Imports Sample.Rules
Imports System.Data
Imports System.IO

Public Class Form1

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()


		'Add any initialization after the InitializeComponent() call
		SetStyle(ControlStyles.DoubleBuffer, True)
		SetStyle(ControlStyles.AllPaintingInWmPaint, True)
		SetStyle(ControlStyles.ResizeRedraw, True)
	End Sub

#Region " Private Variables"
	Private DBConStr As String = ""
	''' <summary>
	''' Filled by the export button with the folder given by AccessDb.ParentDirectory, where the XML
	''' files are written.
	''' </summary>
	Private AppPath As String = ""
#End Region

#Region "Form Helper Functions"
	''' <summary>
	''' The order matters: both trees are loaded before any handler is attached, so nothing the
	''' trees raise during this first load reaches the facades.
	''' </summary>
	Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.InitializeMenus()
		Me.LoadAllTrees()
		Me.InitializeHandlers()

	End Sub

	''' <summary>
	''' Each menu drives one tree: the handlers on ctxMenu1 act on DataTreeView1 and those on
	''' ctxMenu2 act on DataTreeView2.
	''' </summary>
	Private Sub InitializeMenus()
		Me.ctxMenu1.Items.Add("Insert", Nothing, New EventHandler(AddressOf Me.miInsert1_Click))
		Me.ctxMenu1.Items.Add("Edit", Nothing, New EventHandler(AddressOf Me.miEdit1_Click))
		Me.ctxMenu1.Items.Add("Nudge Up", Nothing, New EventHandler(AddressOf Me.miNudgeUp1_Click))
		Me.ctxMenu1.Items.Add("Nudge Down", Nothing, New EventHandler(AddressOf Me.miNudgeDown1_Click))
		Me.ctxMenu1.Items.Add("Delete", Nothing, New EventHandler(AddressOf Me.miDelete1_Click))

		Me.ctxMenu2.Items.Add("Insert", Nothing, New EventHandler(AddressOf Me.miInsert2_Click))
		Me.ctxMenu2.Items.Add("Edit", Nothing, New EventHandler(AddressOf Me.miEdit2_Click))
		Me.ctxMenu2.Items.Add("Nudge Up", Nothing, New EventHandler(AddressOf Me.miNudgeUp2_Click))
		Me.ctxMenu2.Items.Add("Nudge Down", Nothing, New EventHandler(AddressOf Me.miNudgeDown2_Click))
		Me.ctxMenu2.Items.Add("Delete", Nothing, New EventHandler(AddressOf Me.miDelete2_Click))
	End Sub

	''' <summary>
	''' Both trees share the same two handlers: OnTreeUpdated tells them apart by its sender, while
	''' OnDeleteNode relies only on the edit type it receives.
	''' </summary>
	Private Sub InitializeHandlers()
		AddHandler Me.DataTreeView1.NodeDeleted, AddressOf Me.OnDeleteNode
		AddHandler Me.DataTreeView1.TreeUpdated, AddressOf Me.OnTreeUpdated
		AddHandler Me.DataTreeView2.NodeDeleted, AddressOf Me.OnDeleteNode
		AddHandler Me.DataTreeView2.TreeUpdated, AddressOf Me.OnTreeUpdated
	End Sub
#End Region

	''' <summary>
	''' Tree 1 loads first; if it throws, tree 2 is not loaded and a single message box reports the
	''' error.
	''' </summary>
	Private Sub LoadAllTrees()

		Cursor = Cursors.WaitCursor

		Try
			LoadTree(DataTreeView1, DataTreeView1.GetHierarchy(1))
			LoadTree(DataTreeView2, DataTreeView2.GetHierarchy(2))

		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try

	End Sub
	''' <summary>
	''' Errors are rethrown so the caller's message box reports them, while Finally still restores
	''' the cursor. Only the first root node is expanded.
	''' </summary>
	Private Sub LoadTree(ByVal tv As Sample.Gui.DataTreeView, ByVal ds As DataSet)
		Cursor = Cursors.WaitCursor
		Try
			tv.LoadFromDataSet(ds)
			If tv.Nodes.Count > 0 Then
				tv.Nodes(0).Expand()
			End If
		Catch ex As Exception
			Throw
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

#Region "DataTreeView Context Menu"


	Private Sub miDelete1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			' Exit Sub inside Try still runs Finally, so the cursor is reset even when nothing is
			' selected.
			If DataTreeView1.SelectedNode Is Nothing Then Exit Sub
			DataTreeView1.DeleteNode(DataTreeView1.SelectedNode)

		Catch ex As Exception
			MsgBox(ex.Message)

		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miDelete2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			If DataTreeView2.SelectedNode Is Nothing Then Exit Sub
			DataTreeView2.DeleteNode(DataTreeView2.SelectedNode)

		Catch ex As Exception
			MsgBox(ex.Message)

		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miEdit1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			Dim selectednode As TreeNode = DataTreeView1.SelectedNode
			If selectednode Is Nothing Then Exit Sub
			' Label editing is switched on only at this point; the new text arrives in
			' DataTreeView_AfterLabelEdit, which writes it into the row.
			selectednode.TreeView.LabelEdit = True
			selectednode.BeginEdit()
		Catch ex As Exception
			MsgBox(ex.Message)

		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miEdit2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			Dim SelectedNode As TreeNode = DataTreeView2.SelectedNode

			If SelectedNode Is Nothing Then Exit Sub
			SelectedNode.TreeView.LabelEdit = True
			SelectedNode.BeginEdit()
		Catch ex As Exception
			MsgBox(ex.Message)

		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miNudgeUp1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			' Unlike insert, edit and delete, this makes no selection check: SelectedNode goes to
			' NudgeUp as it is, and any exception becomes a message box.
			DataTreeView1.NudgeUp(DataTreeView1.SelectedNode)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miNudgeDown1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			DataTreeView1.NudgeDown(DataTreeView1.SelectedNode)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miNudgeUp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			DataTreeView2.NudgeUp(DataTreeView2.SelectedNode)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miNudgeDown2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			DataTreeView2.NudgeDown(DataTreeView2.SelectedNode)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miInsert1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			Dim SelectedNode As TreeNode = DataTreeView1.SelectedNode
			If SelectedNode Is Nothing Then Exit Sub
			' InsertNewNode rethrows its errors, so they are shown here.
			InsertNewNode(DataTreeView1, SelectedNode)

		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub miInsert2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Cursor = Cursors.WaitCursor
		Try
			Dim SelectedNode As TreeNode = DataTreeView2.SelectedNode
			If SelectedNode Is Nothing Then Exit Sub
			InsertNewNode(DataTreeView2, SelectedNode)

		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub
#End Region
#Region "Node Manipulation Code"

	''' <summary>
	''' Adds a row to the selected row's table and hangs its node under the selected node. The table
	''' name picks the case: a row from the primary rule's table gets a new dealer, and any other
	''' row gets a new car. In each case the sort value is one more than the selected row's, and the
	''' row is added to the table before the facade insert so that the returned key can be written
	''' into it.
	''' </summary>
	Private Sub InsertNewNode(ByVal tv As Sample.Gui.DataTreeView, ByVal SelectedNode As TreeNode)
		Dim dt As DataTable
		Dim dr As DataRow = Nothing
		Dim tn As TreeNode = Nothing
		Dim selectedRow As DataRow = Nothing
		Dim newSequence As Integer = 0

		Try

			' A Tag that is Nothing passes through DirectCast and ends the method here, while a
			' Tag of another type throws InvalidCastException.
			selectedRow = DirectCast(SelectedNode.Tag, DataRow)
			If selectedRow Is Nothing Then Exit Sub
			dt = selectedRow.Table
			dr = dt.NewRow()

			If selectedRow.Table.TableName = tv.PrimaryRule.TableName Then
				Dim facade As New DealerFacade()
				Dim dealer As New Dealer
				' Example: a selected row with sort value 3 gives the new row 4. A DBNull or
				' non-numeric sort value makes Parse throw.
				newSequence = (Integer.Parse(selectedRow(tv.PrimaryRule.SortByColumn).ToString) + 1)
				dr(tv.PrimaryRule.TextColumn) = "Untitled"
				dr(tv.PrimaryRule.SortByColumn) = newSequence

				dt.Rows.Add(dr)
				With dealer
					.Name = CStr(dr(tv.PrimaryRule.TextColumn))
					.Sequence = newSequence
				End With
				' The key returned by InsertDealer becomes the new row's primary key, so the row
				' and the node refer to the database record.
				dealer.DealerID = facade.InsertDealer(dealer)

				dr(tv.PrimaryRule.PrimaryKeyColumn) = dealer.DealerID
				tn = New TreeNode(dealer.Name)
				tn.Tag = dr
				SelectedNode.Nodes.Add(tn)

				facade = Nothing
				dealer = Nothing
			Else
				'ParentID 

				Dim dealerID As Integer = CInt(selectedRow(tv.ForeignRule.ForeignKeyColumn))
				Dim parentID As Integer = CInt(selectedRow(tv.ForeignRule.PrimaryKeyColumn))

				newSequence = (Integer.Parse(selectedRow(tv.ForeignRule.SortByColumn).ToString) + 1)
				dr(tv.ForeignRule.ForeignKeyColumn) = dealerID
				dr(tv.ForeignRule.ParentIDColumn) = parentID

				dr(tv.ForeignRule.TextColumn) = "Untitled"
				dr(tv.ForeignRule.SortByColumn) = newSequence

				dt.Rows.Add(dr)

				Dim facade As New DealerFacade()

				Dim car As New Car
				With car
					.DealerID = dealerID
					.ParentID = parentID
					.Name = CStr(dr(tv.ForeignRule.TextColumn))
					.Sequence = newSequence
				End With

				' The insert goes through DealerFacade.InsertCars, and the key it returns is
				' stored in the row after the row is already in the table.
				car.CarID = facade.InsertCars(car)

				dr(tv.ForeignRule.PrimaryKeyColumn) = car.CarID
				tn = New TreeNode(car.Name)
				tn.Tag = dr
				SelectedNode.Nodes.Add(tn)

				facade = Nothing
				car = Nothing
			End If
		Catch ex As Exception
			' A row that joined the table before a failed insert has no key: it leaves again.
			If Not dr Is Nothing AndAlso dr.RowState = DataRowState.Added Then dr.Table.Rows.Remove(dr)
			Throw
		End Try
	End Sub

	''' <summary>
	''' Writes to the column literally named "Name", not to a rule's TextColumn. Only the row
	''' changes; no facade is called here.
	''' </summary>
	Private Sub EditNode(ByVal node As TreeNode, ByVal newText As String)
		Dim dr As DataRow = Nothing
		Try
			If node Is Nothing Then Exit Sub
			dr = CType(node.Tag, DataRow)
			If dr Is Nothing Then Exit Sub
			dr.Item("Name") = newText
		Catch ex As Exception
			Throw
		End Try
	End Sub
#End Region
#Region "Control Events"

	Private Sub btnReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReload.Click
		'reload test data
		LoadAllTrees()
	End Sub

	''' <summary>
	''' Each tree's whole DataSet is written as a DiffGram, which keeps row states together with
	''' original and current values, so edits that have not been accepted survive in the file. An
	''' old file is deleted first. If tree 1 is empty, the method returns before tree 2's file is
	''' touched.
	''' </summary>
	Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
		Dim ds As DataSet
		Dim fileName As String = ""
		Cursor = Cursors.WaitCursor
		Try
			AppPath = Sample.Database.AccessDb.ParentDirectory
			fileName = Path.Combine(AppPath, "treeview1.xml")
			Dim dr As DataRow
			If File.Exists(fileName) Then
				File.Delete(fileName)
			End If
			If DataTreeView1.Nodes.Count = 0 Then Exit Sub
			' Reads the row of the first child of the first root; a root with no children throws,
			' and the error is shown by the catch below.
			dr = DirectCast(DataTreeView1.Nodes(0).Nodes(0).Tag, DataRow)
			ds = dr.Table.DataSet
			If (Not ds Is Nothing) Then ds.WriteXml(fileName, XmlWriteMode.DiffGram)

			fileName = Path.Combine(AppPath, "treeview2.xml")
			If File.Exists(fileName) Then
				File.Delete(fileName)
			End If
			If DataTreeView2.Nodes.Count = 0 Then Exit Sub
			dr = DirectCast(DataTreeView2.Nodes(0).Nodes(0).Tag, DataRow)
			ds = dr.Table.DataSet
			If (Not ds Is Nothing) Then ds.WriteXml(fileName, XmlWriteMode.DiffGram)

		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub


	Private Sub DataTreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataTreeView1.MouseDown
		' With no selection nothing happens. A right click keeps the current selection so an open
		' label edit survives the context menu, while any other button reselects the node under
		' the pointer.
		If DataTreeView1.SelectedNode Is Nothing Then
		Else
			'Return if right button was clicked because we don't want 
			'to close editing if context menu was clicked.
			If e.Button = MouseButtons.Right Then Exit Sub
			DataTreeView1.SetSelectedNodeByPosition(e.X, e.Y)
		End If
	End Sub

	Private Sub DataTreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataTreeView1.MouseUp
		Select Case e.Button
			Case MouseButtons.Right
				'Display context menu

				Me.ctxMenu1.Show(DataTreeView1, New Point(e.X, e.Y))

		End Select
	End Sub

	Private Sub DataTreeView2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataTreeView2.MouseDown
		If DataTreeView2.SelectedNode Is Nothing Then
		Else
			'Return if right button was clicked because we don't want 
			'to close editing if context menu was clicked.
			If e.Button = MouseButtons.Right Then Exit Sub
			DataTreeView2.SetSelectedNodeByPosition(e.X, e.Y)
		End If
	End Sub

	Private Sub DataTreeView2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataTreeView2.MouseUp
		Select Case e.Button
			Case MouseButtons.Right
				'Display context menu
				Me.ctxMenu2.Show(DataTreeView2, New Point(e.X, e.Y))
		End Select
	End Sub

	Private Sub DataTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles DataTreeView1.AfterLabelEdit, DataTreeView2.AfterLabelEdit
		' Runs after the tree's own check: a label that it did not refuse goes into the node's row.
		If Not e.CancelEdit AndAlso Not e.Label Is Nothing Then EditNode(e.Node, e.Label)
	End Sub

	Private Sub btnAccept1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept1.Click
		Dim dr As DataRow = Nothing
		Cursor = Cursors.WaitCursor
		Try
			If DataTreeView1.Nodes.Count = 0 Then Exit Sub
			dr = DirectCast(DataTreeView1.Nodes(0).Nodes(0).Tag, DataRow)
			' The DataSet that holds the tree's rows is handed to UpdateHierarchy as a whole.
			DataTreeView1.UpdateHierarchy(dr.Table.DataSet)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub btnCancel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel1.Click
		Dim dr As DataRow = Nothing
		Cursor = Cursors.WaitCursor
		Try
			If DataTreeView1.Nodes.Count < 1 Then Exit Sub
			dr = DirectCast(DataTreeView1.Nodes(0).Nodes(0).Tag, DataRow)
			' RejectChanges rolls back every table in the DataSet to its last accepted state and
			' removes added rows; the tree is then rebuilt from that same DataSet.
			dr.Table.DataSet.RejectChanges()
			LoadTree(DataTreeView1, dr.Table.DataSet)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub btnAccept2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept2.Click
		Dim dr As DataRow = Nothing
		Cursor = Cursors.WaitCursor
		Try
			If DataTreeView2.Nodes.Count = 0 Then Exit Sub
			dr = DirectCast(DataTreeView2.Nodes(0).Nodes(0).Tag, DataRow)
			DataTreeView2.UpdateHierarchy(dr.Table.DataSet)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub btnCancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel2.Click
		Dim dr As DataRow = Nothing
		Cursor = Cursors.WaitCursor
		Try
			If DataTreeView2.Nodes.Count < 1 Then Exit Sub
			dr = DirectCast(DataTreeView2.Nodes(0).Nodes(0).Tag, DataRow)
			dr.Table.DataSet.RejectChanges()
			LoadTree(DataTreeView2, dr.Table.DataSet)
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

#End Region
#Region "Events raised by the DataTreeView"
	''' <summary>
	''' The edit type picks the facade: Foreign deletes a car and Primary deletes a dealer, and any
	''' other value does nothing. Errors are shown here and are not passed back to the tree that
	''' raised the event.
	''' </summary>
	Private Sub OnDeleteNode(ByVal e As Gui.DataTreeView.EditType, ByVal ID As Integer)
		Try

			Select Case e
				Case DataTreeView.EditType.Foreign
					Dim carFacade As New CarFacade()
					carFacade.DeleteCar(ID)
				Case DataTreeView.EditType.Primary
					Dim dealerFacade As New DealerFacade()
					dealerFacade.DeleteDealer(ID)
			End Select

		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub


	''' <summary>
	''' Writes every row in e.Table that is not marked deleted back through the facade, one update
	''' call per row. The columns come from the sending tree's rules. A row that cannot be written
	''' is passed over, so the rows after it are still written, and the first error is shown at the end.
	''' </summary>
	Private Sub OnTreeUpdated(ByVal sender As Object, ByVal e As Gui.DataTreeEventArgs)
		' Holds the first error from a single row. An error outside the row loops replaces it,
		' because that kind of error stops the whole run.
		Dim failure As Exception = Nothing
		Try
			Dim tv As DataTreeView = DirectCast(sender, DataTreeView)
			Select Case e.Edit
				Case Gui.DataTreeView.EditType.Foreign
					Dim carFacade As New CarFacade()
					For Each dr As DataRow In e.Table.Rows
						' The fields of a deleted row cannot be read through the current version,
						' so deleted rows are skipped before any value is read.
						If dr.RowState = DataRowState.Deleted Then Continue For
						Try
							Dim car As New Car
							' A DBNull in any of these columns makes CInt throw, and only this row
							' is passed over. Example: with rows A, B and C where B fails, A and C
							' are still written and B's message is shown once at the end.
							Dim carID As Integer = CInt(dr(tv.ForeignRule.PrimaryKeyColumn))
							Dim dealerID As Integer = CInt(dr(tv.ForeignRule.ForeignKeyColumn))
							Dim parentID As Integer = CInt(dr(tv.ForeignRule.ParentIDColumn))
							Dim sequence As Integer = CInt(dr(tv.ForeignRule.SortByColumn))
							Dim name As String = CStr(dr(tv.ForeignRule.TextColumn))
							With car
								.CarID = carID
								.DealerID = dealerID
								.ParentID = parentID
								.Name = name
								.Sequence = sequence
							End With
							carFacade.UpdateCar(car)
						Catch ex As Exception
							If failure Is Nothing Then failure = ex
						End Try
					Next
				Case Gui.DataTreeView.EditType.Primary
					Dim dealerFacade As New DealerFacade()
					For Each dr As DataRow In e.Table.Rows
						If dr.RowState = DataRowState.Deleted Then Continue For
						Try
							Dim dealer As New Dealer
							Dim id As Integer = CInt(dr(tv.PrimaryRule.PrimaryKeyColumn))
							Dim sequence As Integer = CInt(dr(tv.PrimaryRule.SortByColumn))
							Dim name As String = CStr(dr(tv.PrimaryRule.TextColumn))
							With dealer
								.DealerID = id
								.Name = name
								.Sequence = sequence
							End With
							' Every row that is not deleted is written, whether or not it changed.
							dealerFacade.UpdateDealer(dealer)
						Catch ex As Exception
							If failure Is Nothing Then failure = ex
						End Try
					Next
			End Select

		Catch ex As Exception
			failure = ex
		End Try
		If Not failure Is Nothing Then MsgBox(failure.Message)
	End Sub
#End Region

	Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
		' Close shuts this form, and Application.Exit then ends the message loop for every open
		' form.
		Me.Close()
		Application.Exit()
	End Sub
End Class
