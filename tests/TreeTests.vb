Imports Sample.Gui

''' <summary>
''' Builds a small dealers-and-cars DataSet, loads it into the DataTreeView on Form1, and checks the
''' node hierarchy, sibling order and row tags it produces. It then drops the Cars table, reloads
''' the same tree, and expects only an empty "Dealers" root.
''' </summary>
Public Class TreeTests

    Private Shared Function DealersAndCars() As DataSet
        Dim ds As New DataSet
        Dim dealers As DataTable = ds.Tables.Add("Dealers")
        dealers.Columns.Add("DealerID", GetType(Integer))
        dealers.Columns.Add("Name")
        dealers.Columns.Add("Sequence", GetType(Integer))
        dealers.Rows.Add(1, "North", 0)
        dealers.Rows.Add(2, "South", 1)
        Dim cars As DataTable = ds.Tables.Add("Cars")
        cars.Columns.Add("CarID", GetType(Integer))
        cars.Columns.Add("DealerID", GetType(Integer))
        cars.Columns.Add("Name")
        cars.Columns.Add("ParentID", GetType(Integer))
        cars.Columns.Add("Sequence", GetType(Integer))
        ' Zephyr has Sequence 1 but is added before Yeti (Sequence 0), so the expected order Yeti,
        ' Zephyr must come from Sequence, not insertion order.
        cars.Rows.Add(10, 1, "Zephyr", -1, 1)
        cars.Rows.Add(11, 1, "Yeti", -1, 0)
        ' ParentID 11 is Yeti's CarID, so Yeti Sport is expected under Yeti; rows with -1 sit
        ' directly under their dealer.
        cars.Rows.Add(12, 1, "Yeti Sport", 11, 0)
        cars.Rows.Add(13, 2, "Whippet", -1, 0)
        Return ds
    End Function

    Friend Shared Function Texts(ByVal nodes As TreeNodeCollection) As String()
        ' Flattens one level of nodes to their texts so sibling order can be compared as an array.
        Return nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    <Fact>
    Public Sub LoadFromDataSetShowsDealersTheirCarsInSequenceAndSubCars()
        Using form As New Sample.Form1()
            Dim tree As DataTreeView = CType(form.Controls("DataTreeView1"), DataTreeView)
            Dim ds As DataSet = DealersAndCars()
            tree.LoadFromDataSet(ds)

            Assert.Equal(New String() {"Dealers"}, Texts(tree.Nodes))
            Dim root As TreeNode = tree.Nodes(0)
            Assert.Equal(New String() {"North", "South"}, Texts(root.Nodes))
            Assert.Equal(New String() {"Yeti", "Zephyr"}, Texts(root.Nodes(0).Nodes))
            Assert.Equal(New String() {"Yeti Sport"}, Texts(root.Nodes(0).Nodes(0).Nodes))
            Assert.Equal(New String() {"Whippet"}, Texts(root.Nodes(1).Nodes))
            ' Rows(2) is the Yeti Sport row; Assert.Same requires that exact DataRow instance as
            ' the Tag.
            Assert.Same(ds.Tables("Cars").Rows(2), root.Nodes(0).Nodes(0).Nodes(0).Tag)

            ' Reloading the same tree checks that earlier nodes are replaced.
            ds.Tables.Remove("Cars")
            tree.LoadFromDataSet(ds)
            Assert.Equal(New String() {"Dealers"}, Texts(tree.Nodes))
            Assert.Empty(tree.Nodes(0).Nodes)
        End Using
    End Sub

End Class
