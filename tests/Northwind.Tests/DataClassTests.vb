Imports Mono.Data.Sqlite
Imports Northwind
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' DataClass's business rules, each through the data set ProductsOrders that its schema defines,
''' filled from a fresh copy of the Northwind subset (data/nwind.sql) in SQLite.
''' </summary>
Public Class DataClassTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder. The trailing separator lets "nwind.db" be appended
    ''' directly.
    ''' </summary>
    Private ReadOnly Folder As String
    Private ReadOnly Data As DataClass
    Private ReadOnly Ds As C1DataSet

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from a database freshly
    ''' created by running the whole script as one command.
    ''' </summary>
    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "northwind-tests-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Folder)
        Using Conn As New SqliteConnection("Data Source=" & Folder & "nwind.db")
            Conn.Open()
            Dim Cmd As SqliteCommand = Conn.CreateCommand()
            Cmd.CommandText = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "nwind.sql"))
            Cmd.ExecuteNonQuery()
        End Using
        ' The schema's connection names nwind.db in the DataDirectory folder.
        AppDomain.CurrentDomain.SetData("DataDirectory", Folder)
        ' The data set is built from the "ProductsOrders" definition in the schema of Data's
        ' SchemaDef1. Fill runs only after DataDirectory is set, so it reads this copy of the
        ' database.
        Data = New DataClass()
        Ds = New C1DataSet(Data.SchemaDef1.Schema, "ProductsOrders")
        Ds.SchemaDefComp = Data.SchemaDef1
        Ds.Fill()
    End Sub

    ''' <summary>
    ''' The folder and its database are removed after every test, recursively.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Searches the Order Details view by order and product together, and returns Nothing if no row
    ''' matches.
    ''' </summary>
    Private Function Detail(ByVal orderId As Integer, ByVal productId As Integer) As C1DataRow
        For Each Row As C1DataRow In Ds.GetTableView("Order Details").Rows
            If CInt(Row("OrderID")) = orderId AndAlso CInt(Row("ProductID")) = productId Then Return Row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps each change in BeginEdit and EndEdit, so the tests read the row only after the edit
    ''' has ended.
    ''' </summary>
    Private Shared Sub SetField(ByVal row As C1DataRow, ByVal name As String, ByVal value As Object)
        row.BeginEdit()
        row(name) = value
        row.EndEdit()
    End Sub

    ' UnitsInStock and UnitsOnOrder of the product, as the data set's Products view shows them.
    Private Function Stock(ByVal productId As Integer) As Short()
        For Each Row As C1DataRow In Ds.GetTableView("Products").Rows
            If CInt(Row("ProductID")) = productId Then Return New Short() {CShort(Row("UnitsInStock")), CShort(Row("UnitsOnOrder"))}
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub CustomerIdIsStoredUppercase()
        Dim Customers As C1DataTable = Ds.GetTable("Customers")
        ' AddNew gives a row already in edit, so setting the fields and then EndEdit is all that
        ' is needed.
        Dim Row As C1DataRow = Customers.AddNew()
        Row("CustomerID") = "newco"
        Row("CompanyName") = "New Company"
        Row.EndEdit()
        Assert.Equal("NEWCO", Row("CustomerID"))
    End Sub

    <Fact>
    Public Sub QuantityBelowOneBecomesOne()
        Dim Row As C1DataRow = Detail(10248, 1)
        ' Both zero and negative quantities end up as 1.
        SetField(Row, "Quantity", CShort(0))
        Assert.Equal(CShort(1), Row("Quantity"))
        SetField(Row, "Quantity", CShort(-5))
        Assert.Equal(CShort(1), Row("Quantity"))
    End Sub

    <Fact>
    Public Sub DiscountOutsideZeroToOneIsRefused()
        Dim Row As C1DataRow = Detail(10250, 3)
        ' GetBaseException reaches the innermost exception, where the message is checked.
        ' CancelEdit then restores the original 0.15.
        Dim Err As Exception = Record.Exception(Sub() SetField(Row, "Discount", CSng(1.5)))
        Assert.NotNull(Err)
        Assert.Equal("Discount must be between 0 and 1", Err.GetBaseException().Message)
        Row.CancelEdit()
        Assert.Equal(CSng(0.15), Row("Discount"))
        ' The bounds themselves are allowed.
        SetField(Row, "Discount", CSng(1))
        Assert.Equal(CSng(1), Row("Discount"))
        SetField(Row, "Discount", CSng(0))
        Assert.Equal(CSng(0), Row("Discount"))
    End Sub

    <Fact>
    Public Sub QuantityChangeMovesUnitsBetweenStockAndOrder()
        ' Chai: 39 in stock, 0 on order; the detail orders 12.
        Dim Row As C1DataRow = Detail(10248, 1)
        ' Raising the quantity from 12 to 20 moves 8 units: stock goes from 39 to 31 and on order
        ' from 0 to 8. Going back to 12 restores 39 and 0.
        SetField(Row, "Quantity", CShort(20))
        Assert.Equal(New Short() {31, 8}, Stock(1))
        SetField(Row, "Quantity", CShort(12))
        Assert.Equal(New Short() {39, 0}, Stock(1))
    End Sub

    <Fact>
    Public Sub StockDoesNotGoBelowZero()
        ' Chang: 17 in stock, 40 on order; the detail orders 10, raised by 30.
        Dim Row As C1DataRow = Detail(10248, 2)
        ' The raise of 30 would bring stock from 17 to -13, so stock stops at 0, while on order
        ' still rises by the full 30 to 70.
        SetField(Row, "Quantity", CShort(40))
        Assert.Equal(New Short() {0, 70}, Stock(2))
    End Sub

    ' The first column of the first row the query gives on the database file.
    Private Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        ' A separate connection opens the file for each call. The values become positional
        ' parameters for the ? marks, in order.
        Using Conn As New SqliteConnection("Data Source=" & Folder & "nwind.db")
            Conn.Open()
            Dim Cmd As SqliteCommand = Conn.CreateCommand()
            Cmd.CommandText = sql
            For Each Value As Object In values
                Cmd.Parameters.Add(New SqliteParameter(DbType.Object, Value))
            Next
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub UpdateWritesTheChangedValuesToTheDatabase()
        SetField(Detail(10248, 1), "Quantity", CShort(20))
        ' Update writes both the detail's quantity and the product's new stock and on-order
        ' counts.
        Ds.Update()
        Assert.Equal(20L, CLng(Scalar("SELECT Quantity FROM [Order Details] WHERE OrderID = ? AND ProductID = ?", 10248, 1)))
        Assert.Equal(31L, CLng(Scalar("SELECT UnitsInStock FROM Products WHERE ProductID = ?", 1)))
        Assert.Equal(8L, CLng(Scalar("SELECT UnitsOnOrder FROM Products WHERE ProductID = ?", 1)))
    End Sub

    <Fact>
    Public Sub NewOrderGetsTheCustomersShippingFieldsWhereEmpty()
        Dim Orders As C1DataTable = Ds.GetTableView("CustOrdersDetails")
        Dim Row As C1DataRow = Orders.AddNew()
        ' ShipName is given and kept. The other shipping fields are empty, so they are filled from
        ' this customer's record.
        Row("CustomerID") = "BONAP"
        Row("ShipName") = "Own name"
        Row("OrderID") = 11000
        Row.EndEdit()
        Assert.Equal("Own name", Row("ShipName"))
        Assert.Equal("12, rue des Bouchers", Row("ShipAddress"))
        Assert.Equal("Marseille", Row("ShipCity"))
        Assert.Equal("Provence", Row("ShipRegion"))
        Assert.Equal("13008", Row("ShipPostalCode"))
        Assert.Equal("France", Row("ShipCountry"))

        ' A customer without a region leaves the ship region empty.
        Row = Orders.AddNew()
        ' This customer's region is empty, so ShipRegion stays null.
        Row("CustomerID") = "ALFKI"
        Row("OrderID") = 11001
        Row.EndEdit()
        Assert.Equal("Berlin", Row("ShipCity"))
        Assert.True(Row.IsNull("ShipRegion"))
    End Sub

    <Fact>
    Public Sub NewOrderForACustomerWithoutOrdersReachesTheDatabase()
        ' This customer has no orders yet. The new order is still filled from the customer's
        ' record and is written by Update.
        Dim Row As C1DataRow = Ds.GetTableView("CustOrdersDetails").AddNew()
        Row("CustomerID") = "SEVES"
        Row("OrderID") = 11002
        Row.EndEdit()
        Assert.Equal("Seven Seas Imports", Row("ShipName"))
        Assert.Equal("London", Row("ShipCity"))
        Assert.Equal("UK", Row("ShipCountry"))
        Ds.Update()
        Assert.Equal("Seven Seas Imports|London|UK", Scalar("SELECT ShipName || '|' || ShipCity || '|' || ShipCountry FROM Orders WHERE OrderID = ? AND CustomerID = ?", 11002, "SEVES"))
    End Sub
End Class
