''' <summary>
''' Typed DataSet for the Northwind Orders and Order Details tables that frmGrid3 fills, with the one
''' relation Orders to Order_Details that its Sum(Child.Summa) column and its detail grid follow.
''' </summary>
<System.ComponentModel.DesignerCategory("code")> _
Public Class OrdDetail
    Inherits DataSet

    ''' <summary>
    ''' Both tables are created once in the constructor and then only handed out by the Orders and
    ''' Order_Details properties, so callers get the same instances the relation ties together.
    ''' </summary>
    Private tableOrders As OrdersDataTable
    Private tableOrder_Details As Order_DetailsDataTable

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "OrdDetail"
        Me.tableOrders = New OrdersDataTable
        Me.tableOrder_Details = New Order_DetailsDataTable
        ' The tables must be in Tables before the relation is added, since a DataRelation joins
        ' only tables of its own DataSet and Relations.Add throws otherwise.
        Me.Tables.Add(Me.tableOrders)
        Me.Tables.Add(Me.tableOrder_Details)
        ' This overload of Relations.Add also creates constraints: a unique one on Orders.OrderID
        ' and a foreign key on Order_Details.OrderID. While EnforceConstraints is True, a detail
        ' whose OrderID has no order row is rejected.
        Me.Relations.Add("OrdersOrder_Details", Me.tableOrders.Columns("OrderID"), Me.tableOrder_Details.Columns("OrderID"))
    End Sub

    Public ReadOnly Property Orders() As OrdersDataTable
        Get
            Return Me.tableOrders
        End Get
    End Property

    Public ReadOnly Property Order_Details() As Order_DetailsDataTable
        Get
            Return Me.tableOrder_Details
        End Get
    End Property

    Public Class OrdersDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Orders")
            Dim id As DataColumn = Me.Columns.Add("OrderID", GetType(Integer))
            ' With the default seed 0 and step 1, a row added without an OrderID takes the next
            ' number from the column's counter.
            id.AutoIncrement = True
            Me.Columns.Add("CustomerID", GetType(String))
            Me.Columns.Add("EmployeeID", GetType(Integer))
            Me.Columns.Add("OrderDate", GetType(Date))
            Me.Columns.Add("RequiredDate", GetType(Date))
            Me.Columns.Add("ShippedDate", GetType(Date))
            Me.Columns.Add("ShipVia", GetType(Integer))
            Me.Columns.Add("Freight", GetType(Decimal))
            Me.Columns.Add("ShipName", GetType(String))
            Me.Columns.Add("ShipAddress", GetType(String))
            Me.Columns.Add("ShipCity", GetType(String))
            Me.Columns.Add("ShipRegion", GetType(String))
            Me.Columns.Add("ShipPostalCode", GetType(String))
            Me.Columns.Add("ShipCountry", GetType(String))
            Me.PrimaryKey = New DataColumn() {id}
        End Sub
    End Class

    Public Class Order_DetailsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Order_Details")
            Dim order As DataColumn = Me.Columns.Add("OrderID", GetType(Integer))
            Dim product As DataColumn = Me.Columns.Add("ProductID", GetType(Integer))
            Me.Columns.Add("UnitPrice", GetType(Decimal))
            ' Quantity is a Short, so setting a value outside -32768 to 32767 fails the column's
            ' conversion.
            Me.Columns.Add("Quantity", GetType(Short))
            Me.Columns.Add("Discount", GetType(Single))
            ' The key is the pair, so one order may list many products but each product only once.
            ' A second row (10248, 11) throws a ConstraintException, while (10248, 42) is
            ' accepted.
            Me.PrimaryKey = New DataColumn() {order, product}
        End Sub
    End Class
End Class
