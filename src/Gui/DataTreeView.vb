Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Threading
Imports Sample.Rules
Imports Sample.Database
Imports System.Text
Imports System.Data.OleDb


Namespace Gui

    <Serializable(), DefaultEvent("AfterSelect"), DesignerAttribute(GetType(DataTreeDesigner)), DefaultProperty("PrimaryKey"), ToolboxItem(True)> _
    Partial Public NotInheritable Class DataTreeView
        Inherits System.Windows.Forms.TreeView
        Implements ISupportInitialize

        ''' <summary>
        ''' The tree always has one root node, Nodes(0), labeled with the primary table name and
        ''' with no Tag. Every node under it carries its DataRow in Tag, and delete, drop, reorder
        ''' and rename all read that row back.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Public Sub BeginInit() _
           Implements ISupportInitialize.BeginInit

        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit

        End Sub

#Region " Class Members "
        ''' <summary>
        ''' DoDragDrop is handed the TreeNode itself, so its data is stored under the TreeNode's
        ''' full type name. This constant must match that name for GetDataPresent and GetData to
        ''' find it.
        ''' </summary>
        Private Const NodeObject As String = "System.Windows.Forms.TreeNode"

        Private _AllowRootNodeDelete As Boolean = True

        Private _PrimaryRule As Rules.PrimaryRule = Nothing
        Private _ForeignRule As Rules.ForeignRule = Nothing

#End Region

#Region " Public Properties "
        <Category("Custom Binding"), _
         Bindable(True), _
         Description("Determines the rules for the treeview to live by.")> _
        Public Property PrimaryRule() As Sample.Rules.PrimaryRule
            Get
                Return _PrimaryRule
            End Get
            Set(ByVal Value As Sample.Rules.PrimaryRule)
                _PrimaryRule = Value
            End Set
        End Property

        <Category("Custom Binding"), _
         Bindable(True), _
         Description("Determines the rules for the treeview to live by.")> _
        Public Property ForeignRule() As Sample.Rules.ForeignRule
            Get
                Return _ForeignRule
            End Get
            Set(ByVal Value As Sample.Rules.ForeignRule)
                _ForeignRule = Value
            End Set
        End Property

        <Description("Permits deletion of root node objects")> _
        Public Property AllowRootNodeDelete() As Boolean
            Get
                Return _AllowRootNodeDelete
            End Get
            Set(ByVal Value As Boolean)
                _AllowRootNodeDelete = Value
            End Set
        End Property
#End Region

#Region " Custom Events "
        ' Deletion
        Public Event BeforeDeleteNode(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
        Public Enum EditType
            Foreign
            Primary
        End Enum
        ''' <summary>
        ''' ID is the primary key value read from the deleted row, using the column of the rule
        ''' named by EditType.
        ''' </summary>
        Public Event NodeDeleted(ByVal e As EditType, ByVal ID As Integer)

        'DataSet Editing (drag and drop)
        Public Event TreeUpdated As DataTreeEventHandler
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' Each Checked assignment raises BeforeCheck and AfterCheck with action Unknown. Checked
        ''' branches are expanded fully and unchecked ones collapsed.
        ''' </summary>
        Public Sub CheckAllChildNodes(ByVal treeNode As Windows.Forms.TreeNode, ByVal nodeChecked As Boolean)
            For Each node As TreeNode In treeNode.Nodes
                node.Checked = nodeChecked
                If node.Nodes.Count > 0 Then
                    Me.CheckAllChildNodes(node, nodeChecked)
                End If
                If Not node.Checked Then
                    node.Collapse()
                Else
                    node.ExpandAll()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only the immediate children are collapsed; parentNode itself keeps its state.
        ''' </summary>
        Public Sub CollapseTreeBranch(ByVal parentNode As TreeNode)
            Try
                If parentNode.Nodes.Count < 1 Then Exit Sub
                For n As Integer = 0 To parentNode.Nodes.Count - 1
                    parentNode.Nodes(n).Collapse()
                Next
            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Sub ShowContextMenu(ByVal tv As System.Windows.Forms.TreeView, ByVal menu As System.Windows.Forms.ContextMenu)
            Try
                ' Requires tv.SelectedNode to be set. The menu opens just below the node's
                ' bottom-left corner.
                Dim p As New Point(tv.SelectedNode.Bounds.Left, tv.SelectedNode.Bounds.Bottom)
                menu.Show(tv, p)
            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Sub LoadFromDataSet(ByVal ds As DataSet)
            Dim node As TreeNode
            Dim row As DataRow
            Dim rootNode As TreeNode
            Dim rootText As String
            Try
                ' Clear the treeview
                Me.Nodes.Clear()
                ' Get the table to be the root node.
                rootText = ds.Tables(PrimaryRule.TableName).TableName
                rootNode = New TreeNode(rootText)
                Me.Nodes.Add(rootNode)

                ' With fewer than two tables only the root node is shown.
                If ds.Tables.Count < 2 Then Exit Sub
                If ds.Tables(PrimaryRule.TableName).Rows.Count <= 0 Then Exit Sub


                Dim childText As String
                Dim childID As Integer
                For i As Integer = 0 To ds.Tables(PrimaryRule.TableName).Rows.Count - 1
                    row = ds.Tables(PrimaryRule.TableName).Rows(i)
                    childID = row(PrimaryRule.PrimaryKeyColumn)
                    childText = row(PrimaryRule.TextColumn)
                    ' Primary rows use image index 0 and selected image 1; detail rows use 2 for
                    ' both.
                    node = New TreeNode(childText, 0, 1)
                    node.Tag = row
                    rootNode.Nodes.Add(node)
                    ' childID is this primary row's key; detail rows whose foreign key equals it
                    ' hang below this node.
                    AddChildren(ds, node, childID)
                Next
            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Sub AddChildren(ByVal ds As DataSet, ByVal parentNode As TreeNode, ByVal PrimaryValue As Integer)
            Try
                Dim childText As String
                Dim childID As Integer
                Dim filter As String = _
                "[" + ForeignRule.ForeignKeyColumn + "]=" + PrimaryValue.ToString
                filter = _
                filter + " AND [" + _
                ForeignRule.ParentIDColumn + "] < 0" 'If left < 0 then it is a root node.
                ' Only top-level detail rows are picked, which are those with a negative parent
                ' ID. For a primary key of 7 the filter reads "[FK]=7 AND [ParentID] < 0", sorted
                ' by the sort column.
                Dim foreignRows() As DataRow = ds.Tables(ForeignRule.TableName).Select(filter, ForeignRule.SortByColumn + " ASC")


                Dim childRow As DataRow
                For Each childRow In foreignRows
                    childID = childRow(ForeignRule.PrimaryKeyColumn)
                    childText = childRow(ForeignRule.TextColumn)
                    Dim childNode As New TreeNode(childText, 2, 2)
                    childNode.Tag = childRow
                    parentNode.Nodes.Add(childNode)
                    'now add child relationships to this node
                    Me.AddGrandChildren(ds, childNode, childID)
                Next childRow

            Catch ex As Exception
                Throw
            End Try

        End Sub


        ''' <summary>
        ''' Adds one level only. Rows found here are not searched for children of their own, so the
        ''' tree is at most three levels below the root.
        ''' </summary>
        Private Sub AddGrandChildren(ByVal ds As DataSet, ByVal parentNode As TreeNode, ByVal ParentValue As Integer)
            Try
                Dim filter As String

                Dim childText As String
                filter = _
                "[" + ForeignRule.ParentIDColumn + "]=" + ParentValue.ToString
                Dim childRows() As DataRow = ds.Tables(ForeignRule.TableName).Select(filter, ForeignRule.SortByColumn + " ASC")
                Dim row As DataRow


                For Each row In childRows
                    childText = row(ForeignRule.TextColumn)
                    Dim node As New TreeNode(childText, 2, 2)
                    node.Tag = row
                    parentNode.Nodes.Add(node)
                Next row
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ' MouseDown triggers actions, but does not select the node.
        Public Sub SetSelectedNodeByPosition(ByVal mouseX As Integer, ByVal mouseY As Integer)
            Dim nodeAtPoint As TreeNode = Nothing
            Try
                Dim pt As Point = New Point(mouseX, mouseY)
                Me.PointToClient(pt)
                nodeAtPoint = MyBase.GetNodeAt(pt)

                ' A click away from any node clears the selection.
                Me.SelectedNode = nodeAtPoint

                If nodeAtPoint Is Nothing Then Exit Sub
                If Not nodeAtPoint.Bounds.Contains(pt) Then Exit Sub
            Catch ex As Exception
            End Try
        End Sub

        Public Sub DeleteNode(ByVal node As TreeNode)
            ' Use this to delete a node
            ' (if LabelEdit is True, user can "rename" node label only)
            Try
                If node Is Nothing Then Exit Sub
                Dim cancelDelete As Boolean = False
                Dim e As TreeViewCancelEventArgs = _
                  New TreeViewCancelEventArgs(node, _
                    cancelDelete, TreeViewAction.Unknown)
                ' Listeners can veto the delete by setting e.Cancel.
                RaiseEvent BeforeDeleteNode(Me, e)
                If e.Cancel Then Exit Sub

                ' Okay to delete...
                Dim row As DataRow
                If node Is Nodes(0) Then
                    ' Is root node.
                    If Not _AllowRootNodeDelete Then Exit Sub
                    ' Mark each child node for deletion
                    Dim childNodes As System.Windows.Forms.TreeNodeCollection = node.Nodes
                    Dim currentNode As TreeNode
                    For Each currentNode In childNodes
                        row = CType(currentNode.Tag, DataRow)
                        If Not IsNothing(row) Then
                            ' The key is read before Delete because a row marked deleted throws
                            ' when its current values are read.
                            Dim id As Integer = row(PrimaryRule.PrimaryKeyColumn)
                            row.Delete()
                            '  Fire the event.Rule used is IDColumn.
                            RaiseEvent NodeDeleted(EditType.Primary, id)
                        End If
                    Next
                    ' Remove all the root node's children nodes.
                    node.Nodes.Clear()
                    Exit Sub
                End If


                ' The delete goes primary row, or detail row plus its direct child nodes, matching
                ' the depth built by AddGrandChildren.
                row = CType(node.Tag, DataRow)
                '  The update writes only a subset of the data.
                '  There is one row mark for delete.
                '  And every one of its children is too.

                If Not IsNothing(row) Then
                    Dim tableName As String = row.Table.TableName

                    ' Adjust the marked row to the proper level.
                    ' They may be multiple children to one foreign too.
                    If tableName = ForeignRule.TableName Then
                        Dim childNodes As System.Windows.Forms.TreeNodeCollection = node.Nodes
                        Dim currentNode As TreeNode
                        For Each currentNode In childNodes
                            row = CType(currentNode.Tag, DataRow)
                            If Not IsNothing(row) Then
                                Dim id As Integer = row(ForeignRule.PrimaryKeyColumn)
                                row.Delete()
                                '  Fire the event.Rule used is IDColumn.
                                RaiseEvent NodeDeleted(EditType.Foreign, id)
                            End If
                        Next
                        ' Get the foreign key value for the root folder.
                        row = CType(node.Tag, DataRow)
                        If Not IsNothing(row) Then
                            Dim id As Integer = row(ForeignRule.PrimaryKeyColumn)
                            row.Delete()
                            '  Fire the event.Rule used is IDColumn.
                            RaiseEvent NodeDeleted(EditType.Foreign, id)
                        End If
                    Else
                        ' Just a first level root node, one child...
                        Dim id As Integer = row(PrimaryRule.PrimaryKeyColumn)
                        row.Delete()
                        '  Fire the event.Rule used is IDColumn.
                        RaiseEvent NodeDeleted(EditType.Primary, id)
                    End If
                End If
                ' The node leaves the tree even when its Tag holds no row.
                node.Remove()
            Catch ex As Exception
                Throw
            End Try
        End Sub

#End Region

#Region " Drag and Drop Events "
        Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
            Try
                ' Use a test if the data object was written into the DataObject by the register event
                If e.Data.GetDataPresent(NodeObject, True) Then
                    e.Effect = DragDropEffects.Move
                Else
                    e.Effect = DragDropEffects.None
                End If
            Catch ex As Exception
                Throw
            End Try
        End Sub

        Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
            Try
                If Not e.Data.GetDataPresent(NodeObject, True) Then Exit Sub

                Dim p As Point = Me.PointToClient(New Point(e.X, e.Y))
                Dim target As TreeNode = MyBase.GetNodeAt(p)
                ' The node under the cursor is selected when it changes; the ancestor check runs on
                ' every call.
                If Not SelectedNode Is target Then

                    '   Select the node currently under the cursor
                    SelectedNode = target
                End If

                '   Check that the selected node is not the dragged node or 
                '   a descendant of the dragged node
                Dim n As TreeNode = _
                  CType(e.Data.GetData(NodeObject), TreeNode)
                ' Walking up to the top stops a node from being dropped onto itself or one of
                ' its descendants.
                Do Until target Is Nothing
                    If target Is n Then
                        e.Effect = System.Windows.Forms.DragDropEffects.None
                        Exit Sub
                    Else
                        target = target.Parent ' Recurse to top even!
                    End If
                Loop

                e.Effect = System.Windows.Forms.DragDropEffects.Move
            Catch ex As Exception
                Throw
            End Try

        End Sub

        ' This is a draggable node by definition.
        Protected Sub DataTreeView_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles Me.DragDrop
            Try
                If Not e.Data.GetDataPresent(NodeObject, True) Then Exit Sub
                Dim node As TreeNode = CType(e.Data.GetData(NodeObject), TreeNode)

                ' Cannot drag root node.
                If node Is node.TreeView.Nodes(0) Then Exit Sub

                ' On way to catching drop item, does not drop on item, but in treeview.
                If node Is SelectedNode Then Exit Sub

                ' The drop target is the node selected during OnDragOver, not the node under the
                ' drop point. Dropping on the root ends here because the root has no row, and
                ' dropping on empty space because no node is selected there.
                If SelectedNode Is Nothing Then Exit Sub
                Dim targetRow As DataRow = CType(SelectedNode.Tag, DataRow)

                If IsNothing(targetRow) Then Exit Sub
                Dim parentTable As DataTable = targetRow.Table
                Dim row As DataRow = CType(node.Tag, DataRow)
                If IsNothing(row) Then Exit Sub


                '   If the selected node is from the same treeview, 
                '   DataRelation columns need to be updated.
                If SelectedNode.TreeView Is node.TreeView Then
                    Dim thisID As Integer = -1

                    ' Both Foreign and Primary comparable
                    row(ForeignRule.ForeignKeyColumn) = targetRow(PrimaryRule.PrimaryKeyColumn)
                    Try
                        ' A primary row has no detail key column, so thisID stays -1. The row then
                        ' becomes a top-level detail row, which AddChildren loads by the "< 0"
                        ' rule. Dropping on detail row 12 sets the parent ID to 12 instead.
                        thisID = CType(targetRow(ForeignRule.PrimaryKeyColumn), Integer)
                    Catch ex As Exception
                    End Try
                    row(ForeignRule.ParentIDColumn) = thisID

                Else

                    ' The nodes are not from the same treeview,
                    ' so the rows are copied into the target table.
                    Me.SetNewDataRowReferencesForNode(node, row, targetRow, True)

                    '  Then delete the original row
                    row.Delete()
                End If


                ' The node is detached before it is added again, because a TreeNode can sit in
                ' only one collection.
                node.Remove()
                If SelectedNode Is Nothing Then
                    Me.Nodes.Add(node)
                Else
                    SelectedNode.Nodes.Add(node)
                End If
                ' Every sibling at the new position gets its index, 0 to n-1, written into the
                ' sort column.
                Me.ReOrderSiblings(node)
                node.EnsureVisible()
                Me.SelectedNode = node

                'Fire the event to the listener,
                ' passing it the dataset to update.
                Dim ds As DataSet = CType(SelectedNode.Tag, DataRow).Table.DataSet
                If Not UpdateHierarchy(ds) Then
                    MsgBox("Failed to update")
                End If
            Catch ex As Exception
                Throw New Exception("Error occured: OnDragDrop")
            End Try
        End Sub

        Private Sub SetNewDataRowReferencesForNode(ByVal node As TreeNode, ByVal oldRow As DataRow, ByVal newParentRow As DataRow, ByVal resetThisParentID As Boolean)
            Try
                Dim row As DataRow = Nothing
                ' The copy goes into the detail table of the drop target's DataSet, also when the
                ' target is a primary row.
                Dim parentTable As DataTable = newParentRow.Table.DataSet.Tables(ForeignRule.TableName)

                ' unlink row from old table and link to newParent
                row = CopyRowToNewTable(oldRow, parentTable)

                ' reset foreignkey to the newParent's
                row(ForeignRule.ForeignKeyColumn) = newParentRow(ForeignRule.ForeignKeyColumn)

                ' Only the top dragged row is attached to the drop target. Descendants keep the
                ' parent ID copied from their old rows, while every copied row takes the target
                ' row's foreign key. Dropped on a primary row, the top row becomes a top-level
                ' detail row, with parent ID -1.
                If resetThisParentID Then row(ForeignRule.ParentIDColumn) = If(newParentRow.Table Is parentTable, newParentRow(ForeignRule.PrimaryKeyColumn), -1)

                ' link row to parentTable
                parentTable.Rows.Add(row)

                ' update the tag value for the node.
                node.Tag = row

                ' continue recurring; each child's original row is deleted once it is copied, as
                ' DataTreeView_DragDrop deletes the top one.
                Dim child As TreeNode
                For Each child In node.Nodes
                    Dim childRow As DataRow = CType(child.Tag, DataRow)
                    Me.SetNewDataRowReferencesForNode(child, childRow, newParentRow, False)
                    childRow.Delete()
                Next
            Catch ex As Exception
                Throw New Exception("Error occured: SetNewDataRowReferencesForNode")
            End Try
        End Sub

        Private Function CopyRowToNewTable(ByVal oldRow As DataRow, ByVal newParentTable As DataTable) As DataRow
            Dim newRow As DataRow = Nothing
            Try
                newRow = newParentTable.NewRow()
                ' ItemArray copies values by position, so both tables need the same column layout.
                newRow.ItemArray = oldRow.ItemArray
            Catch ex As Exception
                Throw New Exception("Error occured: CopyRowToNewTable")
            End Try
            Return newRow
        End Function

        Public Function FindForeignKeyRelationName(ByVal dt As DataTable) As String
            Dim relationName As String = String.Empty
            Try
                Dim ds As DataSet = dt.DataSet
                ' Returns the first relation in the dataset, whatever table is passed. An empty
                ' Relations collection ends in the wrapped exception.
                Dim dr As DataRelation = ds.Relations(0)
                relationName = dr.RelationName
            Catch ex As Exception
                Throw New Exception("Error occured: FindForeignKeyRelationName")
            End Try
            Return relationName
        End Function


#End Region

#Region " NUDGE Methods "

        Public Sub NudgeUp(ByVal node As TreeNode)
            Dim intNewIndex As Integer = 0
            Dim newNode As TreeNode = Nothing
            If node.Parent Is Nothing Then
                ' Root node
            Else
                Try
                    If node Is Nothing Then
                        Exit Sub
                    ElseIf node.Index = 0 Then
                        ' cannot nudge child node to position 0 of parent node.
                        Exit Sub
                    End If

                    intNewIndex = node.Index - 1
                    ' The clone is inserted before the original is removed. If the insert throws,
                    ' the node is still in place.
                    newNode = CType(node.Clone, TreeNode)

                    'CRITICAL: In case of failure, no deletion occured.
                    node.Parent.Nodes.Insert(intNewIndex, newNode)
                    node.Parent.Nodes.Remove(node)

                    ' Set the new SortOrder int values
                    ReOrderSiblings(newNode)
                    newNode.TreeView.SelectedNode = newNode

                Catch ex As Exception
                    Throw New Exception("Error occured: NudgeUp")
                End Try
            End If
        End Sub

        Public Sub NudgeDown(ByVal node As TreeNode)
            ' Get the current node's sortOrder and add 2 to it to determine the new insertionpoint.
            ' Insert this at that point, when done remove the original.
            Dim intNewIndex As Integer = 0
            Dim newNode As TreeNode = Nothing

            If node.Parent Is Nothing Then
                ' Root node
            Else
                Try
                    If node Is Nothing Then Exit Sub

                    ' Index+2 is used because the original is still in the collection during the
                    ' insert. With 4 siblings and the node at 1, the clone goes in at 3, the
                    ' original at 1 is removed, and the clone ends at 2.
                    intNewIndex = node.Index + 2

                    ' Can node nudge child down?
                    If intNewIndex > node.Parent.Nodes.Count Then Exit Sub


                    ' Continue
                    newNode = CType(node.Clone, TreeNode)
                    'CRITICAL: In case of failure, no deletion occured.
                    node.Parent.Nodes.Insert(intNewIndex, newNode)
                    node.Parent.Nodes.Remove(node)
                    '  Set the new SortOrder int values
                    ReOrderSiblings(newNode)
                    newNode.TreeView.SelectedNode = newNode

                Catch ex As Exception
                    Throw New Exception("Error occured: NudgeDown")

                End Try
            End If
        End Sub

        ' Note that SortByColumn for PrimaryRule and ForeignRule are different.
        Private Sub SetRowSortOrder(ByVal node As TreeNode, ByVal newIndex As Integer)
            Try
                Dim row As DataRow = CType(node.Tag, DataRow)
                Dim rule As IRule = PrimaryRule
                ' Rows from any table other than the detail table are treated as primary rows.
                If row.Table.TableName = ForeignRule.TableName Then
                    rule = ForeignRule
                End If

                row(rule.SortByColumn) = newIndex
                ' Each row change queues its own update. Reordering 3 siblings in a two-table
                ' dataset raises TreeUpdated 6 times.
                UpdateHierarchy(row.Table.DataSet)
            Catch ex As Exception
                Throw New Exception("Error occured: SetRowSortOrder")
            End Try
        End Sub

        Private Sub ReOrderSiblings(ByVal node As TreeNode)
            ' Basically changes to any/all node/siblings of the TreenNode row.
            Dim sibling As TreeNode = Nothing
            Try
                For i As Integer = 0 To node.Parent.Nodes.Count - 1
                    sibling = node.Parent.Nodes(i)
                    SetRowSortOrder(sibling, i)

                Next
            Catch ex As Exception
                Throw New Exception("Error occured: ReOrderSiblings")
            End Try
        End Sub


#End Region

#Region " Data Handling Code "

        Public Function GetHierarchy(ByVal KeyValue As Integer) As DataSet
            Dim ds As DataSet = New DataSet
            Dim dt As DataTable
            Try
                Dim db As New AccessDb()
                dt = db.GetDataTable _
                ("SELECT * FROM [" & PrimaryRule.TableName & "]").Copy
                ' The name is set so lookups by rule table name find the table.
                dt.TableName = PrimaryRule.TableName
                ds.Tables.Add(dt)

                dt = db.GetDataTable _
                ("SELECT * FROM [" & ForeignRule.TableName & "]").Copy
                dt.TableName = ForeignRule.TableName
                ds.Tables.Add(dt)

                db.SetHierarchyRelationships(ds)
            Catch exc As Exception
                Throw
            End Try
            Return ds
        End Function

        Private Function ForeignString(ByVal KeyValue As Integer) As String
            Dim sBuilder As New StringBuilder()
            sBuilder.Append("SELECT * FROM [" & ForeignRule.TableName & "]")
            ' A key of 0 or less selects every detail row. A key of 5 gives "SELECT * FROM [T]
            ' WHERE [FK]=5 ORDER BY [T].[Sort] ASC", with T, FK and Sort standing for the rule's
            ' table, foreign key and sort column.
            If KeyValue > 0 Then
                sBuilder.Append(" WHERE [" & ForeignRule.ForeignKeyColumn & "]=" & KeyValue.ToString)
            End If
            sBuilder.Append(" ORDER BY [" & ForeignRule.TableName & "].[" & ForeignRule.SortByColumn & "] ASC")
            Return sBuilder.ToString
        End Function

        Private Function ParentString(ByVal KeyValue As Integer) As String
            Dim sBuilder As New StringBuilder()
            sBuilder.Append("SELECT * FROM [" & ForeignRule.TableName & "]")
            ' A key of 0 or less selects every detail row. Otherwise only the rows whose parent ID
            ' equals the key are selected.
            If KeyValue > 0 Then
                sBuilder.Append(" WHERE [" & ForeignRule.ParentIDColumn & "]=" & KeyValue.ToString)
            End If
            sBuilder.Append(" ORDER BY [" & ForeignRule.TableName & "].[" & ForeignRule.SortByColumn & "] ASC")
            Return sBuilder.ToString
        End Function

        ' This updates the dataSet
        ' We need to provide a handler to invoke upon thread completion.
        Public Function UpdateHierarchy(ByVal ds As DataSet) As Boolean
            ' True means the update was queued, not that listeners finished. Fewer than two
            ' tables, or a failure to queue, returns False.
            UpdateHierarchy = False
            Try
                If ds.Tables.Count < 2 Then Exit Function
                Dim dlgt As New TaskDelegate(AddressOf DelegateFunction)
                ' BeginInvoke runs DelegateFunction on a thread-pool thread. TreeUpdated handlers
                ' that touch controls must marshal back to the UI thread. EndInvoke is called when
                ' it is done.
                dlgt.BeginInvoke(ds, New AsyncCallback(AddressOf dlgt.EndInvoke), Nothing)
                Return True
            Catch ex As Exception
                ' Return false, a failure
            End Try
        End Function

        Private Delegate Sub TaskDelegate(ByVal ds As DataSet)

        Private Sub DelegateFunction(ByVal ds As DataSet)
            ' Update each table
            Try
                ' One update of a DataSet at a time: the last one to run reads the rows after
                ' every change that queued an update, and no older read is written after it.
                SyncLock ds
                    ' The rows are read from a copy made on the tree's own thread, the one that
                    ' changes them, so that no row changes while it is read. Without a window no
                    ' thread changes them any more, and they are read as they are.
                    Try
                        ds = CType(Me.Invoke(New Func(Of DataSet)(AddressOf ds.Copy)), DataSet)
                    Catch ex As InvalidOperationException
                    End Try
                    Dim dt As DataTable
                    For Each dt In ds.Tables
                        Dim et As EditType = EditType.Foreign
                        ' Any table whose name is not the primary table's is reported as Foreign.
                        If dt.TableName = PrimaryRule.TableName Then
                            et = EditType.Primary
                        End If
                        ' Fire the event
                        RaiseEvent TreeUpdated(Me, New DataTreeEventArgs(et, dt))
                    Next
                End SyncLock
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Sub

#End Region

#Region " Designer Event Code "
        Private Sub DataTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles Me.AfterLabelEdit
            Try

                ' The root label is the table name and cannot be renamed.
                If e.Node Is Me.Nodes(0) Then
                    e.CancelEdit = True
                    e.Node.EndEdit(True)
                    Exit Sub
                End If

                ' Label is Nothing when the user leaves the text unchanged or cancels the edit;
                ' that case keeps LabelEdit as it is.
                If Not e.Label Is Nothing Then
                    If e.Label.Length > 0 Then
                        If e.Label.IndexOfAny(New Char() {"@"c, "."c, ","c, "!"c}) = -1 Then
                            ' Stop editing without canceling the label change.
                            e.Node.EndEdit(False)

                            Dim ds As DataSet = CType(e.Node.Tag, DataRow).Table.DataSet
                            ' Posted to the tree's message loop: the update starts only after every
                            ' AfterLabelEdit handler, Form1's EditNode among them, has set the row.
                            Me.BeginInvoke(New TaskDelegate(AddressOf UpdateHierarchy), ds)
                        Else
                            ' Cancel the label edit action, inform the user, and 
                            ' place the node in edit mode again. 
                            e.CancelEdit = True
                            MessageBox.Show("Invalid tree node label." & ControlChars.Cr & _
                               "The invalid characters are: '@','.', ',', '!'", "Node Label Edit")
                            e.Node.BeginEdit()
                        End If
                    Else
                        ' Cancel the label edit action, inform the user, and 
                        ' place the node in edit mode again. 
                        e.CancelEdit = True
                        MessageBox.Show("Invalid tree node label." & ControlChars.Cr & _
                           "The label cannot be blank", "Node Label Edit")
                        e.Node.BeginEdit()
                    End If
                    ' After any real edit attempt, label editing is switched off and must be
                    ' turned on again before the next rename.
                    Me.LabelEdit = False
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub DataTreeView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
            Try
                If IsNothing(Me.SelectedNode) Then Exit Sub

                ' Going through DeleteNode lets BeforeDeleteNode listeners veto a key delete.
                If e.KeyCode = Keys.Delete Then
                    ' Delete SelectedNode
                    MyClass.DeleteNode(SelectedNode)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub DataTreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles Me.ItemDrag
            ' Only Move is offered. OnDragEnter accepts only data carrying a TreeNode.
            DoDragDrop(e.Item, DragDropEffects.Move)
        End Sub
#End Region

    End Class
End Namespace
