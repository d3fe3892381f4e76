Imports Sample.Database
Imports Sample.Database.Business
Imports Sample.Database.DataAccess

''' <summary>
''' Tests of the data layer. xUnit builds a new instance for each test, so the constructor rebuilds
''' the database from sample.sql before every test and no test sees another's writes.
''' </summary>
Public Class DataTests

    Public Sub New()
        FreshDatabase()
    End Sub

    <Fact>
    Public Sub DealerFacadeStoresReadsAndDeletesDealers()
        Dim facade As New DealerFacade()
        ' The sample holds three dealers, so the first new one gets DealerID 4; the count of 3
        ' after the delete below agrees with that.
        Dim id As Integer = facade.InsertDealer(New Dealer(0, "Lakeside", 7))
        Assert.Equal(4, id)
        Assert.Equal("Lakeside", facade.GetDealer(id).Name)

        ' The name holds double quotes and an apostrophe, and it must come back unchanged through
        ' the quoting that the facade and the SQL layer apply.
        facade.UpdateDealer(New Dealer(id, "Lake ""Side"" O'Hara", 8))
        Dim stored As Dealer = facade.GetDealer(id)
        Assert.Equal("Lake ""Side"" O'Hara", stored.Name)
        Assert.Equal(8, stored.Sequence)
        Assert.Equal(4, facade.GetAllDealers().Count)

        facade.DeleteDealer(id)
        Assert.Equal(3, facade.GetAllDealers().Count)
        ' Once the row is gone, GetDealer gives Nothing rather than throwing.
        Assert.Null(facade.GetDealer(id))
    End Sub

    <Fact>
    Public Sub DealerFacadeGivesADealerWithItsCarsAndKeepsThem()
        Dim facade As New DealerFacade()
        Dim dto As Sample.Database.Transition.DealerDTO = facade.GetDealerWithCars(2)
        Assert.Equal("Hillside Autos", dto.Name)
        ' Cast is needed because Cars is untyped; the names must come back in this exact order.
        Assert.Equal(New String() {"Pickup", "Van", "Roadster", "Van Camper"}, dto.Cars.Cast(Of Car).Select(Function(c) c.Name).ToArray())

        Dim carID As Integer = facade.InsertCars(New Car(0, 2, "Tow Truck", 6, 1))
        ' The update moves the car to dealer 3 with ParentID -1 and Sequence 2; reading it back
        ' through CarFacade checks that every changed column was written, not only the name.
        facade.UpdateCars(New Car(carID, 3, "Tow Truck XL", -1, 2))
        Dim stored As Car = New CarFacade().GetCar(carID)
        Assert.Equal("3 Tow Truck XL -1 2", String.Join(" ", stored.DealerID, stored.Name, stored.ParentID, stored.Sequence))
        facade.DeleteCars(carID)
        ' The expected count is written as 0L because Scalar returns Object and the comparison
        ' uses Equals, under which a boxed Integer 0 never equals a boxed Long 0.
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM [Cars] WHERE [CarID]=" & carID))
    End Sub

    <Fact>
    Public Sub CarFacadeStoresReadsAndDeletesCars()
        Dim facade As New CarFacade()
        Dim id As Integer = facade.InsertCar(New Car(0, 1, "Limousine", -1, 3))
        ' The sample has eleven cars, so the new car is CarID 12 and the count is 12 until it is
        ' deleted.
        Assert.Equal(12, id)
        Assert.Equal("Limousine", facade.GetCar(id).Name)
        facade.UpdateCar(New Car(id, 1, "Stretch", 2, 0))
        Assert.Equal(2, facade.GetCar(id).ParentID)
        Assert.Equal(12, facade.GetAllCars().Count)

        facade.DeleteCar(id)
        Assert.Equal(11, facade.GetAllCars().Count)
        Assert.Null(facade.GetCar(id))
    End Sub

    <Fact>
    Public Sub DaosSelectAndDeleteWhere()
        Dim cars As New CarDAO()
        ' Conditions are passed as SQL text with bracketed names; cars 4 and 5 are the two with
        ' ParentID 1.
        Assert.Equal(New Integer() {4, 5}, cars.GetCarsWhere("[ParentID]=1").Select(Function(c) c.CarID).ToArray())
        Dim table As DataTable = cars.GetCarsTableWhere("[DealerID]=2")
        Assert.Equal("Cars", table.TableName)
        Assert.Equal(4, table.Rows.Count)
        cars.DeleteWhere("[ParentID]=1")
        Assert.Empty(cars.GetCarsWhere("[ParentID]=1"))

        Dim dealers As New DealerDAO()
        ' Only Harbour Cars has a Sequence above 1; Single would throw if any other dealer
        ' matched.
        Assert.Equal("Harbour Cars", dealers.GetDealersWhere("[Sequence]>1").Single().Name)
        Assert.Equal("Dealers", dealers.GetDealersTableWhere("[DealerID]<3").TableName)
        Assert.Equal(2, dealers.GetDealersTableWhere("[DealerID]<3").Rows.Count)
        Assert.Equal(2, dealers.GetCars(dealers.GetByPrimaryKey(3)).Count)
        ' The double-quoted literal is Jet syntax; under the SQLite stub it becomes a
        ' single-quoted string, so it matches the name by value instead of being read as a column.
        dealers.DeleteWhere("[Name]=""Harbour Cars""")
        Assert.Empty(dealers.GetDealersWhere("[DealerID]=3"))
    End Sub

    <Fact>
    Public Sub DealerCarsListAddAndRemoveThroughTheDatabase()
        ' GetDealer builds the dealer with the parameterless constructor.
        Dim dealer As Dealer = New DealerFacade().GetDealer(3)
        ' Dealer 3 starts with exactly these two cars, in this order.
        Assert.Equal(New String() {"Hatchback", "Estate"}, dealer.Cars.Cars.Cast(Of Car).Select(Function(c) c.Name).ToArray())

        dealer.Cars.AddCar(New Car(0, 3, "Minibus", -1, 2))
        ' AddCar writes at once: the row is in the table without any separate save.
        Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM [Cars] WHERE [DealerID]=3 AND [Name]=""Minibus"""))

        dealer.Cars.RemoveCar(CType(dealer.Cars.Cars(0), Car))
        ' Hatchback, the first car listed, is CarID 10, and its row is gone. Three cars minus one
        ' leaves two, which shows that AddCar also added Minibus to the list.
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM [Cars] WHERE [CarID]=10"))
        Assert.Equal(2, dealer.Cars.Cars.Count)

        ' Car 4 reaches its dealer through the Dealer property.
        Assert.Equal("City Motors", New CarFacade().GetCar(4).Dealer.Name)

        ' A list given to a proxy before any read is the one that it keeps.
        Dim proxy As New Sample.Database.Proxy.CarProxy(dealer)
        Dim given As New ArrayList
        proxy.Cars = given
        Assert.Same(given, proxy.Cars)
    End Sub

    <Fact>
    Public Sub AccessDbReadsAndWrites()
        Dim db As New AccessDb()
        ' True asks Insert for the new key, here DealerID 4. The Sequence '5' is quoted text, yet
        ' the lookup by [Sequence]=6 below still finds the second dealer.
        Dim id As Long = db.Insert("INSERT INTO [Dealers] ([Name], [Sequence]) VALUES (""Uptown"", '5')", True)
        Assert.Equal(4L, id)
        db.Insert("INSERT INTO [Dealers] ([Name], [Sequence]) VALUES (""Downtown"", '6')")
        ' Update returns the number of rows changed, one here.
        Assert.Equal(1, db.Update("UPDATE [Dealers] SET [Name]=""Midtown"" WHERE [DealerID]=4"))

        Assert.Equal("Midtown", db.GetDataRow("SELECT * FROM [Dealers] WHERE [DealerID]=4")("Name"))
        ' A query that matches no row gives Nothing, not an exception.
        Assert.Null(db.GetDataRow("SELECT * FROM [Dealers] WHERE [DealerID]=99"))
        ' Three sample dealers plus the two inserted.
        Assert.Equal(5, db.GetDataTable("SELECT * FROM [Dealers]").Rows.Count)
        Assert.Equal(11, db.GetDataSet("SELECT * FROM [Cars]").Tables(0).Rows.Count)
        Assert.Equal("Downtown", db.GetScalar("SELECT [Name] FROM [Dealers] WHERE [Sequence]=6"))
    End Sub

    <Fact>
    Public Sub SetHierarchyRelationshipsRelatesDealersToTheirCars()
        Dim db As New AccessDb()
        Dim ds As New DataSet
        ds.Tables.Add(db.GetDataTable("SELECT * FROM [Dealers]").Copy())
        ds.Tables(0).TableName = "Dealers"
        ds.Tables.Add(db.GetDataTable("SELECT * FROM [Cars]").Copy())
        ds.Tables(1).TableName = "Cars"
        ' Both copies carry the database table names before the call, and the call adds a single
        ' relation on DealerID.
        db.SetHierarchyRelationships(ds)

        Dim relation As DataRelation = ds.Relations.Cast(Of DataRelation).Single()
        Assert.Equal("DealerID", relation.ParentColumns.Single().ColumnName)
        Assert.Equal("Cars", relation.ChildTable.TableName)
        ' City Motors, the first dealer, has five cars by DealerID: Sedan, Coupe and Wagon, plus
        ' Sedan's two sub-cars.
        Assert.Equal(5, ds.Tables("Dealers").Rows(0).GetChildRows(relation).Length)
    End Sub

End Class
