Imports System.IO
Imports System.Reflection
Imports Sample.Gui

''' <summary>
''' Form1 shown on the test display over a fresh database; each job is reached through Form1's own
''' buttons, menu items and handlers. Events that a user raises by mouse or key are raised through
''' the tree's own protected On... methods.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' One Form1 per test. xUnit makes a new FormTests for each test, so the form, its trees and
    ''' the database all start fresh.
    ''' </summary>
    Private ReadOnly form As Sample.Form1
    Private ReadOnly tree1 As DataTreeView
    Private ReadOnly tree2 As DataTreeView

    Public Sub New()
        ' The database is rebuilt before Form1 exists, so the trees read the fresh rows. DoEvents
        ' lets Show finish before the trees are looked up by control name.
        FreshDatabase()
        form = New Sample.Form1()
        form.Show()
        Application.DoEvents()
        tree1 = CType(form.Controls("DataTreeView1"), DataTreeView)
        tree2 = CType(form.Controls("DataTreeView2"), DataTreeView)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        ' The trees keep writing from background threads after the form is gone. Waiting here
        ' keeps the next test's FreshDatabase from running while those writes are still pending.
        QuietDatabase()
    End Sub

    ''' <summary>
    ''' Walks down from the root by exact node text, one level per argument. Single throws when a
    ''' level has no such child or has more than one, so a missing node fails the test right there.
    ''' </summary>
    Private Shared Function Node(ByVal tree As DataTreeView, ParamArray path As String()) As TreeNode
        Dim found As TreeNode = tree.Nodes(0)
        For Each text As String In path
            found = found.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = text)
        Next
        Return found
    End Function

    Private Shared Function Row(ByVal node As TreeNode) As DataRow
        ' Each node keeps its DataRow in Tag; the tests read and change rows through it.
        Return CType(node.Tag, DataRow)
    End Function

    Private Sub Click(ByVal name As String)
        CType(form.Controls(name), Button).PerformClick()
    End Sub

    Private Shared Sub Menu(ByVal tree As DataTreeView, ByVal node As TreeNode, ByVal item As String)
        ' The node is selected first because the menu items act on the selected node. The item is
        ' found by its exact text, and DoEvents runs any work queued on the UI thread.
        tree.SelectedNode = node
        tree.ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = item).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub Raise(ByVal tree As DataTreeView, ByVal name As String, ParamArray args As Object())
        ' Picks the tree's non-public instance method by name and argument count, which tells
        ' overloads with different counts apart.
        GetType(DataTreeView).GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic).Single( _
            Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length).Invoke(tree, args)
    End Sub

    ''' <summary>
    ''' Drags node over target twice, as a mouse that moves on over it does, and drops it there when
    ''' the tree allows the move.
    ''' </summary>
    Private Shared Function Drag(ByVal node As TreeNode, ByVal target As TreeNode) As DragDropEffects
        ' The point is two pixels inside the target's bounds, so the hit test lands on that node.
        ' The tree used is the target's own, which may be the other tree.
        Return Drag(node, CType(target.TreeView, DataTreeView), New Point(target.Bounds.X + 2, target.Bounds.Y + 2))
    End Function

    Private Shared Function Drag(ByVal node As TreeNode, ByVal tree As DataTreeView, ByVal at As Point) As DragDropEffects
        Dim p As Point = tree.PointToScreen(at)
        ' The data carries the TreeNode itself, Move is the only allowed effect and the effect
        ' starts as None, so only the tree's own handlers can turn it into Move.
        Dim e As New DragEventArgs(New DataObject(node), 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.None)
        Raise(tree, "OnDragEnter", e)
        Raise(tree, "OnDragOver", e)
        Raise(tree, "OnDragOver", e)
        ' The effect is returned so that a refused drag, still at None, can be checked.
        If e.Effect = DragDropEffects.Move Then Raise(tree, "OnDragDrop", e)
        Return e.Effect
    End Function

    Private Shared Function Modal() As Boolean
        ' True while any open form is shown modally.
        Return Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal)
    End Function

    Private Shared Function Seq(ByVal id As Integer) As Object
        ' Counts and keys come back as Long, so callers compare with 0L, 1L and so on; Equals
        ' between a boxed Long and an Integer is always False.
        Return Scalar("SELECT [Sequence] FROM [Cars] WHERE [CarID]=" & id)
    End Function

    <Fact>
    Public Sub StartShowsBothTreesFromTheDatabase()
        ' Both trees show the same rows in the same order, under one Dealers root that starts
        ' expanded.
        For Each tree As DataTreeView In New DataTreeView() {tree1, tree2}
            Assert.Equal("Dealers", tree.Nodes(0).Text)
            Assert.True(tree.Nodes(0).IsExpanded)
            Assert.Equal(New String() {"City Motors", "Hillside Autos", "Harbour Cars"}, TreeTests.Texts(tree.Nodes(0).Nodes))
            Assert.Equal(New String() {"Sedan", "Coupe", "Wagon"}, TreeTests.Texts(Node(tree, "City Motors").Nodes))
            Assert.Equal(New String() {"Sedan LX", "Sedan GT"}, TreeTests.Texts(Node(tree, "City Motors", "Sedan").Nodes))
            Assert.Equal(New String() {"Van Camper"}, TreeTests.Texts(Node(tree, "Hillside Autos", "Van").Nodes))
        Next
    End Sub

    <Fact>
    Public Sub EachTreeStandsAboveItsOwnLabelAndButtons()
        ' label2 marks the middle of the form. Each control of the left tree must end at or before
        ' its left edge, and each control of the right tree must start at or after it.
        Dim middle As Integer = form.Controls("label2").Left
        For Each name As String In New String() {"label1", "btnAccept1", "btnCancel1", "DataTreeView1"}
            Assert.True(form.Controls(name).Right <= middle, name)
        Next
        For Each name As String In New String() {"btnAccept2", "btnCancel2", "DataTreeView2"}
            Assert.True(form.Controls(name).Left >= middle, name)
        Next
    End Sub

    <Fact>
    Public Sub ReloadReadsBothTreesAgain()
        Dim db As New Sample.Database.AccessDb()
        ' The change goes straight to the file, so the trees can only show it after the reload.
        db.Update("UPDATE [Dealers] SET [Name]=""Harbour Motors"" WHERE [DealerID]=3")
        Click("btnReload")
        Assert.NotNull(Node(tree1, "Harbour Motors"))
        Assert.NotNull(Node(tree2, "Harbour Motors"))
    End Sub

    <Fact>
    Public Sub RightClickShowsTheMenuAndLeftClickMovesTheSelection()
        Dim coupe As TreeNode = Node(tree1, "City Motors", "Coupe")
        tree1.Nodes(0).ExpandAll()
        ' Releasing the right button shows the tree's context menu.
        Raise(tree1, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.True(tree1.ContextMenuStrip.Visible)
        tree1.ContextMenuStrip.Close()

        tree1.SelectedNode = tree1.Nodes(0)
        ' The root is selected first, so the assert shows that a left press inside Coupe's bounds
        ' moved the selection.
        Raise(tree1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, coupe.Bounds.X + 2, coupe.Bounds.Y + 2, 0))
        Assert.Same(coupe, tree1.SelectedNode)
    End Sub

    <Fact>
    Public Sub InsertStoresAnUntitledDealerOrCarAtOnce()
        Dim hillside As TreeNode = Node(tree1, "Hillside Autos")
        ' Insert on a dealer node stores a new Dealers row named Untitled at once; it gets
        ' DealerID 4 after the sample's three and appears under the selected node.
        Menu(tree1, hillside, "Insert")
        Assert.Equal(4L, Scalar("SELECT [DealerID] FROM [Dealers] WHERE [Name]=""Untitled"""))
        Assert.Equal(4, CInt(Row(Node(tree1, "Hillside Autos", "Untitled"))("DealerID")))

        Menu(tree2, Node(tree2, "Hillside Autos", "Van"), "Insert")
        Dim car As DataRow = Row(Node(tree2, "Hillside Autos", "Van", "Untitled"))
        Assert.Equal(12, CInt(car("CarID")))
        ' The new car takes Hillside's DealerID 2, the Van's CarID 7 as ParentID and Sequence 2,
        ' and it is CarID 12 after the eleven sample cars.
        Assert.Equal("2 7 2", String.Join(" ", Scalar("SELECT [DealerID] FROM [Cars] WHERE [CarID]=12"), _
            Scalar("SELECT [ParentID] FROM [Cars] WHERE [CarID]=12"), Seq(12)))

        Menu(tree1, tree1.Nodes(0), "Insert")
        tree2.SelectedNode = Nothing
        tree2.ContextMenuStrip.Items(0).PerformClick()
        ' Insert on the root and Insert with no node selected store nothing, so the counts stay at
        ' four dealers and twelve cars.
        Assert.Equal(4L, Scalar("SELECT COUNT(*) FROM [Dealers]"))
        Assert.Equal(12L, Scalar("SELECT COUNT(*) FROM [Cars]"))
    End Sub

    ''' <summary>
    ''' Types label into the edit box that the Edit item opened and ends the edit as Enter does;
    ''' returns the titles of the messages shown.
    ''' </summary>
    Private Shared Function Rename(ByVal node As TreeNode, ByVal label As String) As String()
        Return Dialogs(Sub()
                           ' Single needs exactly one TextBox in the tree, which holds only while
                           ' the edit that Edit opened is still in progress.
                           node.TreeView.Controls.OfType(Of TextBox).Single().Text = label
                           node.EndEdit(False)
                       End Sub)
    End Function

    <Fact>
    Public Sub EditRenamesTheNodeRowAndStoresIt()
        Dim wagon As TreeNode = Node(tree2, "City Motors", "Wagon")
        ' Renames in a row: each is stored by the update that it starts, as no other write follows.
        For Each name As String In New String() {"Estate Wagon", "Wagon 2", "Wagon 3", "Wagon 4", "Wagon 5", "Wagon 6"}
            ' Edit turns LabelEdit on and starts editing the selected node.
            Menu(tree2, wagon, "Edit")
            Assert.True(tree2.LabelEdit)
            Assert.Empty(Rename(wagon, name))
            Assert.Equal(name, wagon.Text)
            Assert.Equal(name, Row(wagon)("Name"))
            ' The row is written in the background, so the test waits for the stored name of CarID
            ' 3, the Wagon, instead of reading it once.
            Assert.True(WaitFor(Function() name.Equals(Scalar("SELECT [Name] FROM [Cars] WHERE [CarID]=3"))), name)
        Next
    End Sub

    <Fact>
    Public Sub EditRefusesBadLabelsAndKeepsTheRootLabel()
        Dim sedan As TreeNode = Node(tree1, "City Motors", "Sedan")
        Menu(tree1, sedan, "Edit")
        ' Each label is refused with exactly one message titled Node Label Edit. The edit stays
        ' open, which is why Rename can be called again without a new Edit.
        For Each label As String In New String() {"", "Sedan.", "Sedan@", "Sedan,", "Sedan!"}
            Assert.Equal(New String() {"Node Label Edit"}, Rename(sedan, label))
        Next
        ' EndEdit(True) cancels the edit that is still open; neither the node nor its row took any
        ' refused label.
        sedan.EndEdit(True)
        Assert.Equal("Sedan", sedan.Text)
        Assert.Equal("Sedan", Row(sedan)("Name"))

        Menu(tree1, tree1.Nodes(0), "Edit")
        ' Renaming the root shows no message but keeps the text Dealers.
        Assert.Empty(Rename(tree1.Nodes(0), "Cars"))
        Assert.Equal("Dealers", tree1.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub NudgeMovesANodeAmongItsSiblingsAndStoresTheOrder()
        ' Sedan swaps with Coupe on screen at once, and the stored order follows in the
        ' background: Coupe (2) gets 0, Sedan (1) gets 1 and Wagon (3) stays at 2.
        Menu(tree1, Node(tree1, "City Motors", "Sedan"), "Nudge Down")
        Assert.Equal(New String() {"Coupe", "Sedan", "Wagon"}, TreeTests.Texts(Node(tree1, "City Motors").Nodes))
        Assert.True(WaitFor(Function() Seq(2).Equals(0L) AndAlso Seq(1).Equals(1L) AndAlso Seq(3).Equals(2L)))

        ' The first Nudge Up puts Sedan back on top. The second one, on the first sibling, and
        ' Nudge Down on Wagon, the last sibling, change nothing.
        Menu(tree1, Node(tree1, "City Motors", "Sedan"), "Nudge Up")
        Menu(tree1, Node(tree1, "City Motors", "Sedan"), "Nudge Up")
        Menu(tree1, Node(tree1, "City Motors", "Wagon"), "Nudge Down")
        Assert.Equal(New String() {"Sedan", "Coupe", "Wagon"}, TreeTests.Texts(Node(tree1, "City Motors").Nodes))
        ' Sedan's sub-cars move with it.
        Assert.Equal(New String() {"Sedan LX", "Sedan GT"}, TreeTests.Texts(Node(tree1, "City Motors", "Sedan").Nodes))
        Assert.True(WaitFor(Function() Seq(1).Equals(0L) AndAlso Seq(2).Equals(1L) AndAlso Seq(3).Equals(2L)))

        ' Cars inserted while the nudge's updates run: no update reads the rows as they change.
        Assert.Empty(Dialogs(Sub()
                                 ' Sedan goes down again to Sequence 1, with Coupe at 0, while
                                 ' five inserts under Estate write at the same time.
                                 Menu(tree1, Node(tree1, "City Motors", "Sedan"), "Nudge Down")
                                 For i As Integer = 1 To 5
                                     Menu(tree1, Node(tree1, "Harbour Cars", "Estate"), "Insert")
                                 Next
                                 Assert.True(WaitFor(Function() Seq(1).Equals(1L) AndAlso Seq(2).Equals(0L)))
                                 ' Waiting for the writes to stop inside Dialogs means that any
                                 ' late message is still caught and closed, and Assert.Empty
                                 ' requires that there are none.
                                 QuietDatabase()
                             End Sub))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheNodeItsSubCarsAndTheirRows()
        Dim sedan As TreeNode = Node(tree1, "City Motors", "Sedan")
        ' The rows are kept before the delete so that their state can be checked once the nodes
        ' are gone.
        Dim rows As DataRow() = {Row(sedan), Row(sedan.Nodes(0)), Row(sedan.Nodes(1))}
        Menu(tree1, sedan, "Delete")
        Assert.Equal(New String() {"Coupe", "Wagon"}, TreeTests.Texts(Node(tree1, "City Motors").Nodes))
        ' Deleting a car also deletes its sub-cars: all three rows are marked Deleted, and CarIDs
        ' 1, 4 and 5 leave the table.
        Assert.All(rows, Sub(r) Assert.Equal(DataRowState.Deleted, r.RowState))
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM [Cars] WHERE [CarID] IN (1, 4, 5)"))

        tree2.SelectedNode = Node(tree2, "Harbour Cars")
        ' Releasing the Delete key on the selected node deletes it, as the menu item does.
        Raise(tree2, "OnKeyUp", New KeyEventArgs(Keys.Delete))
        Assert.Equal(New String() {"City Motors", "Hillside Autos"}, TreeTests.Texts(tree2.Nodes(0).Nodes))
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM [Dealers] WHERE [DealerID]=3"))

        ' Delete on the root removes nothing; both remaining dealers stay.
        Menu(tree2, tree2.Nodes(0), "Delete")
        Assert.Equal(2, tree2.Nodes(0).Nodes.Count)
        Assert.Equal(2L, Scalar("SELECT COUNT(*) FROM [Dealers]"))

        ' A delete that the database refuses is reported.
        Dim db As New Sample.Database.AccessDb()
        ' With the Cars table renamed away, the next delete fails in the database, and the tree
        ' reports it in exactly one modal window.
        db.Update("ALTER TABLE [Cars] RENAME TO [Gone]")
        Assert.Single(Dialogs(Sub() Menu(tree1, Node(tree1, "City Motors", "Coupe"), "Delete")))
    End Sub

    <Fact>
    Public Sub DeleteNodeHonoursTheVeto()
        ' A handler that sets Cancel stops DeleteNode before anything leaves the tree or the
        ' table.
        AddHandler tree1.BeforeDeleteNode, Sub(sender, e) e.Cancel = True
        tree1.DeleteNode(Node(tree1, "City Motors"))
        Assert.Equal(3, tree1.Nodes(0).Nodes.Count)
        Assert.Equal(3L, Scalar("SELECT COUNT(*) FROM [Dealers]"))
    End Sub

    <Fact>
    Public Sub DropMovesACarWithinItsTreeOrIntoTheOther()
        tree1.ExpandAll()
        tree2.ExpandAll()
        ' Dropped on a dealer, Wagon (CarID 3) becomes that dealer's last top-level car, with
        ' DealerID 2, ParentID -1 and Sequence 3.
        Assert.Equal(DragDropEffects.Move, Drag(Node(tree1, "City Motors", "Wagon"), Node(tree1, "Hillside Autos")))
        Assert.Equal(New String() {"Pickup", "Van", "Roadster", "Wagon"}, TreeTests.Texts(Node(tree1, "Hillside Autos").Nodes))
        Assert.True(WaitFor(Function() "2 -1 3".Equals(String.Join(" ", _
            Scalar("SELECT [DealerID] FROM [Cars] WHERE [CarID]=3"), Scalar("SELECT [ParentID] FROM [Cars] WHERE [CarID]=3"), Seq(3)))))

        ' Dropped on a car, Coupe (CarID 2) becomes its sub-car and takes the Pickup's CarID 6 as
        ' ParentID.
        Drag(Node(tree1, "City Motors", "Coupe"), Node(tree1, "Hillside Autos", "Pickup"))
        Assert.NotNull(Node(tree1, "Hillside Autos", "Pickup", "Coupe"))
        Assert.True(WaitFor(Function() Scalar("SELECT [ParentID] FROM [Cars] WHERE [CarID]=2").Equals(6L)))

        ' Dropped into the other tree, Estate (CarID 11) leaves tree1 and takes City Motors'
        ' DealerID 1 and Sedan GT's CarID 5 as ParentID.
        Drag(Node(tree1, "Harbour Cars", "Estate"), Node(tree2, "City Motors", "Sedan", "Sedan GT"))
        Assert.Equal(New String() {"Hatchback"}, TreeTests.Texts(Node(tree1, "Harbour Cars").Nodes))
        Assert.NotNull(Node(tree2, "City Motors", "Sedan", "Sedan GT", "Estate"))
        Assert.True(WaitFor(Function() "1 5".Equals(String.Join(" ", _
            Scalar("SELECT [DealerID] FROM [Cars] WHERE [CarID]=11"), Scalar("SELECT [ParentID] FROM [Cars] WHERE [CarID]=11")))))

        ' Onto a dealer of the other tree, with its sub-cars: every original row leaves its table.
        Dim sedan As TreeNode = Node(tree1, "City Motors", "Sedan")
        Dim rows As DataRow() = {Row(sedan), Row(sedan.Nodes(0)), Row(sedan.Nodes(1))}
        ' Sedan (CarID 1) ends under dealer 3 as a top-level car. Sedan GT (CarID 5) also gets
        ' DealerID 3 and stays under Sedan with ParentID 1.
        Drag(sedan, Node(tree2, "Harbour Cars"))
        Assert.Equal(New String() {"Sedan LX", "Sedan GT"}, TreeTests.Texts(Node(tree2, "Harbour Cars", "Sedan").Nodes))
        Assert.All(rows, Sub(r) Assert.Equal(DataRowState.Deleted, r.RowState))
        Assert.True(WaitFor(Function() "3 -1 3 1".Equals(String.Join(" ", Scalar("SELECT [DealerID] FROM [Cars] WHERE [CarID]=1"), _
            Scalar("SELECT [ParentID] FROM [Cars] WHERE [CarID]=1"), Scalar("SELECT [DealerID] FROM [Cars] WHERE [CarID]=5"), _
            Scalar("SELECT [ParentID] FROM [Cars] WHERE [CarID]=5")))))
    End Sub

    <Fact>
    Public Sub DropOntoItselfItsOwnSubCarOrEmptySpaceMovesNothing()
        tree1.ExpandAll()
        Dim sedan As TreeNode = Node(tree1, "City Motors", "Sedan")
        ' A node cannot be dropped on its own sub-car or on itself; the effect stays None and no
        ' drop is raised.
        Assert.Equal(DragDropEffects.None, Drag(sedan, sedan.Nodes(1)))
        Assert.Equal(DragDropEffects.None, Drag(sedan, sedan))
        ' The point is five pixels above the bottom of tree2's client area, and the asserts show
        ' that nothing moved there from either tree.
        Drag(sedan, tree2, New Point(5, tree2.ClientSize.Height - 5))
        Assert.Equal(New String() {"Sedan LX", "Sedan GT"}, TreeTests.Texts(Node(tree1, "City Motors", "Sedan").Nodes))
        Assert.Equal(New String() {"Dealers"}, TreeTests.Texts(tree2.Nodes))
    End Sub

    <Fact>
    Public Sub AcceptStoresTheRowsAfterADeletedOrAnUnwritableOne()
        tree1.DeleteNode(Node(tree1, "City Motors"))
        ' Before Accept, the table holds a deleted dealer, Pickup with a null Sequence, and two
        ' renamed rows that come after Pickup.
        Row(Node(tree1, "Hillside Autos", "Pickup"))("Sequence") = DBNull.Value
        Row(Node(tree1, "Harbour Cars"))("Name") = "Harbour Motors"
        Row(Node(tree1, "Harbour Cars", "Estate"))("Name") = "Estate Plus"
        Click("btnAccept1")
        ' The row that cannot be written is reported once the rows after it are stored.
        Assert.True(WaitFor(AddressOf Modal))
        ' Dialogs closes the message while WaitFor runs the message loop and counts exactly one.
        ' Both renames are stored anyway.
        Assert.Single(Dialogs(Sub() WaitFor(Function() Not Modal())))
        Assert.Equal("Harbour Motors", Scalar("SELECT [Name] FROM [Dealers] WHERE [DealerID]=3"))
        Assert.Equal("Estate Plus", Scalar("SELECT [Name] FROM [Cars] WHERE [CarID]=11"))
    End Sub

    <Fact>
    Public Sub RejectRebuildsTheTreeFromTheOriginalRows()
        tree2.DeleteNode(Node(tree2, "Hillside Autos", "Van"))
        Row(Node(tree2, "City Motors"))("Name") = "Town Motors"
        Click("btnCancel2")
        ' Cancel discards the changes: the deleted Van and its sub-car come back, and the rename
        ' is undone in the rebuilt tree.
        Assert.Equal("City Motors", tree2.Nodes(0).Nodes(0).Text)
        Assert.Equal(New String() {"Van Camper"}, TreeTests.Texts(Node(tree2, "Hillside Autos", "Van").Nodes))
    End Sub

    <Fact>
    Public Sub ExportWritesBothTreesAsDiffGrams()
        For Each name As String In New String() {"treeview1.xml", "treeview2.xml"}
            ' Old exports are removed first, so the asserts read only files written by this click.
            File.Delete(Folder & name)
        Next
        Row(Node(tree2, "City Motors"))("Name") = "Town Motors"
        Click("btnExport")
        ' Each tree goes to its own file as a DiffGram, which carries unsaved changes such as the
        ' Town Motors rename.
        Assert.Contains("diffgr:diffgram", File.ReadAllText(Folder & "treeview1.xml"))
        Assert.Contains("Town Motors", File.ReadAllText(Folder & "treeview2.xml"))
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        Click("btnExit")
        ' Exit closes the form, and closing a form that was not shown modally disposes it.
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub TheTreesOtherPublicCalls()
        Dim root As TreeNode = tree1.Nodes(0)
        ' Checking the root checks every descendant and expands the branches on the way, as Sedan
        ' shows.
        tree1.CheckAllChildNodes(root, True)
        Assert.True(Node(tree1, "City Motors", "Sedan", "Sedan GT").Checked)
        Assert.True(Node(tree1, "City Motors", "Sedan").IsExpanded)
        ' CollapseTreeBranch collapses the children but leaves the given node expanded.
        tree1.CollapseTreeBranch(root)
        Assert.False(Node(tree1, "City Motors").IsExpanded)
        Assert.True(root.IsExpanded)

        Dim shown As Control = Nothing
        Dim popup As New ContextMenu()
        AddHandler popup.Popup, Sub(sender, e) shown = popup.SourceControl
        tree1.SelectedNode = Node(tree1, "Hillside Autos")
        ' The Popup handler records which control the menu was shown over.
        tree1.ShowContextMenu(tree1, popup)
        Assert.Same(tree1, shown)

        ' The name joins the parent table and column with the child table and column.
        Assert.Equal("Dealers_DealerID_Cars_DealerID", tree1.FindForeignKeyRelationName(Row(Node(tree1, "Hillside Autos")).Table))
    End Sub

    <Fact>
    Public Sub RuleConvertersAndTheDesigner()
        ' Each rule converts to the name of its table.
        Assert.Equal("Dealers", TypeDescriptor.GetConverter(tree1.PrimaryRule).ConvertToString(tree1.PrimaryRule))
        Assert.Equal("Cars", TypeDescriptor.GetConverter(tree1.ForeignRule).ConvertToString(tree1.ForeignRule))
        ' The converter is not public, so reflection creates it; it renders a rule as the fixed
        ' text Treeview Rule.
        Dim collection As TypeConverter = CType(Activator.CreateInstance(GetType(DataTreeView).Assembly.GetType("Sample.Rules.RuleCollectionConverter")), TypeConverter)
        Assert.Equal("Treeview Rule", collection.ConvertToString(tree1.ForeignRule))

        Dim properties As New Hashtable From {{"Nodes", Nothing}, {"Text", Nothing}}
        ' PostFilterProperties removes Nodes from the designer's properties and keeps Text.
        GetType(DataTreeDesigner).GetMethod("PostFilterProperties", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New DataTreeDesigner(), New Object() {properties})
        Assert.Equal(New Object() {"Text"}, properties.Keys.Cast(Of Object).ToArray())

        ' On a design surface, Visible and Enabled act on the designer, not on the control.
        Using surface As New Design.DesignSurface(GetType(Form))
            Dim host As Design.IDesignerHost = CType(surface.GetService(GetType(Design.IDesignerHost)), Design.IDesignerHost)
            Dim designed As Control = CType(host.CreateComponent(GetType(DataTreeView)), Control)
            TypeDescriptor.GetProperties(designed)("Visible").SetValue(designed, False)
            TypeDescriptor.GetProperties(designed)("Enabled").SetValue(designed, False)
            Assert.True(designed.Visible AndAlso designed.Enabled)
        End Using
    End Sub

End Class
