''' <summary>
''' Typed DataSet for the Northwind Products table that frmGrid1 fills and its DataGrid shows.
''' </summary>
<System.ComponentModel.DesignerCategory("code")> _
Public Class Products
    Inherits DataSet

    Private tableProducts As ProductsDataTable

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "Products"
        Me.tableProducts = New ProductsDataTable
        Me.Tables.Add(Me.tableProducts)
    End Sub

    Public ReadOnly Property Products() As ProductsDataTable
        Get
            Return Me.tableProducts
        End Get
    End Property

    Public Class ProductsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Products")
            ' Columns.Add returns the new column, which is kept here so it can be made
            ' auto-incrementing and used as the primary key.
            Dim id As DataColumn = Me.Columns.Add("ProductID", GetType(Integer))
            id.AutoIncrement = True
            Me.Columns.Add("ProductName", GetType(String))
            Me.Columns.Add("SupplierID", GetType(Integer))
            Me.Columns.Add("CategoryID", GetType(Integer))
            Me.Columns.Add("QuantityPerUnit", GetType(String))
            Me.Columns.Add("UnitPrice", GetType(Decimal))
            ' The three stock columns are Short, so setting a value outside -32768 to 32767 fails.
            Me.Columns.Add("UnitsInStock", GetType(Short))
            Me.Columns.Add("UnitsOnOrder", GetType(Short))
            Me.Columns.Add("ReorderLevel", GetType(Short))
            Me.Columns.Add("Discontinued", GetType(Boolean))
            ' A single-column key, so Rows.Find takes one ProductID, and adding a row with an
            ' existing ProductID throws a ConstraintException.
            Me.PrimaryKey = New DataColumn() {id}
        End Sub
    End Class
End Class
