Imports Mono.Data.Sqlite
Imports Northwind

' Creates DataClass, fills its data set ProductsOrders, raises the quantity of an order detail,
' writes the change to the database and prints the product's stock before and after: DataClass's
' rules move the units from stock to on order.
Module Program

    Sub Main()
        Dim Folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("DataDirectory")) & Path.DirectorySeparatorChar
        AppDomain.CurrentDomain.SetData("DataDirectory", Folder)
        If Not File.Exists(Folder & "nwind.db") Then
            ' The first run makes the database from the Northwind script.
            Using Conn As New SqliteConnection("Data Source=" & Folder & "nwind.db")
                Conn.Open()
                Dim Cmd As SqliteCommand = Conn.CreateCommand()
                Cmd.CommandText = File.ReadAllText(Folder & "nwind.sql")
                Cmd.ExecuteNonQuery()
            End Using
        End If

        Dim Data As New DataClass()
        Dim Ds As New C1DataSet(Data.SchemaDef1.Schema, "ProductsOrders")
        Ds.SchemaDefComp = Data.SchemaDef1
        Ds.Fill()

        Dim Detail As C1DataRow = Ds.GetTableView("Order Details").Rows(0)
        Dim Product As C1DataRow = Detail.GetChildRows("Order Details - Products")(0)
        Console.WriteLine("Order {0}, {1}: quantity {2}; {3} in stock, {4} on order", _
            Detail("OrderID"), Product("ProductName"), Detail("Quantity"), Product("UnitsInStock"), Product("UnitsOnOrder"))

        Detail.BeginEdit()
        Detail("Quantity") = CShort(Detail("Quantity")) + CShort(5)
        Detail.EndEdit()
        Ds.Update()
        Console.WriteLine("Order {0}, {1}: quantity {2}; {3} in stock, {4} on order", _
            Detail("OrderID"), Product("ProductName"), Detail("Quantity"), Product("UnitsInStock"), Product("UnitsOnOrder"))
    End Sub

End Module
