' Wires business rules onto data objects whose schema is loaded from this component's resources.
' Two table logic objects and one dataset logic object share the single SchemaDef1 schema, and the
' handlers below intercept their events. Customer IDs are uppercased, order-detail quantities are
' held at one or more, and discounts outside 0 to 1 are rejected. A quantity change moves the
' difference between product stock and units on order, and a new CustOrdersDetails row fills empty
' shipping fields from the customer's contact fields. RemoteService adds no members to its base
' class.
Imports App.Data

Public Class RemoteService
    Inherits App.Data.RemoteDataService
End Class

Public Class DataClass
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Adding itself to the container lets that container dispose this component along with the
    ''' others it holds.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()
        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on explicit disposal, not when called from
        ' finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents is required for the Handles clauses below to attach to these objects' events.
    ''' </summary>
    Friend WithEvents table_Customers As App.Data.C1TableLogic
    Friend WithEvents table_Order_Details As App.Data.C1TableLogic
    Friend WithEvents dataset_ProductsOrders As App.Data.C1DataSetLogic
    'Note: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DataClass))
        Me.SchemaDef1 = New App.Data.C1SchemaDef
        Me.table_Customers = New App.Data.C1TableLogic
        Me.table_Order_Details = New App.Data.C1TableLogic
        Me.dataset_ProductsOrders = New App.Data.C1DataSetLogic
        CType(Me.SchemaDef1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SchemaDef1
        '
        Me.SchemaDef1.DummyImage = CType(resources.GetObject("SchemaDef1.DummyImage"), System.Drawing.Bitmap)
        Me.SchemaDef1.SerializedSchemaXML = Me.SchemaDef1.GetSchemaFromResources(resources, "SchemaDef1", Me)
        '
        'table_Customers
        '
        Me.table_Customers.SchemaComponent = Me.SchemaDef1
        Me.table_Customers.SchemaPersist = Me.SchemaDef1
        Me.table_Customers.Table = "Customers"
        '
        'table_Order_Details
        '
        Me.table_Order_Details.SchemaComponent = Me.SchemaDef1
        Me.table_Order_Details.SchemaPersist = Me.SchemaDef1
        Me.table_Order_Details.Table = "Order Details"
        '
        'dataset_ProductsOrders
        '
        Me.dataset_ProductsOrders.DataSetDef = "ProductsOrders"
        Me.dataset_ProductsOrders.SchemaComponent = Me.SchemaDef1
        Me.dataset_ProductsOrders.SchemaPersist = Me.SchemaDef1
        CType(Me.SchemaDef1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' All three logic objects point at this one schema for both lookup and persistence.
    ''' </summary>
    Public WithEvents SchemaDef1 As App.Data.C1SchemaDef

#End Region

    'table_Customers
    Private Sub table_Customers_BeforeFieldChange(ByVal sender As Object, _
        ByVal e As App.Data.FieldChangeEventArgs) _
        Handles table_Customers.BeforeFieldChange
        ' Make CustomerID uppercase:
        If e.Field.Name = "CustomerID" Then
            ' Replacing e.NewValue before the change changes what gets stored, so "alfki" is saved
            ' as "ALFKI".
            e.NewValue = CType(e.NewValue, String).ToUpper
        End If
    End Sub

    'table_Order_Details
    Private Sub table_Order_Details_BeforeFieldChange(ByVal sender As Object, _
        ByVal e As App.Data.FieldChangeEventArgs) _
        Handles table_Order_Details.BeforeFieldChange
        If e.Field.Name = "Quantity" Then
            ' Quantity must be a positive number.
            If CType(e.NewValue, Short) < 1 Then
                ' A value of 0 or -3 is stored as 1, and values of 1 or more pass unchanged.
                e.NewValue = CType(1, Short)
            End If
        ElseIf e.Field.Name = "Discount" Then
            If CType(e.NewValue, Single) < 0 Or CType(e.NewValue, Single) > 1 Then
                ' Throwing here rejects the edit; 0 and 1 themselves are accepted, and 1.5 raises.
                Throw New ApplicationException("Discount must be between 0 and 1")
            End If
        End If
    End Sub

    Private Sub table_Order_Details_AfterFieldChange(ByVal sender As Object, _
    ByVal e As App.Data.FieldChangeEventArgs) _
    Handles table_Order_Details.AfterFieldChange

        ' Adjust quantity in stock when quantity ordered changes:
        If e.Field.Name = "Quantity" Then
            ' From a quantity of 5 to 8, the difference is 3: stock drops by 3 and units on order
            ' rise by 3. Going from 8 to 5 reverses this.
            Dim OrdRow As DataObjects.Order_DetailsRow = DataObjects.Order_DetailsRow.Obj(e.Row)
            Dim ProdRow As DataObjects.ProductsRow = OrdRow.GetProductsRow()
            Dim AddedToInventory As Short
            If Not ProdRow Is Nothing Then
                ' A null old quantity counts as zero, so the whole new quantity is taken from
                ' stock.
                If e.OldValue Is DBNull.Value Then
                    AddedToInventory = 0
                Else
                    AddedToInventory = CType(e.OldValue, Short)
                End If
                AddedToInventory = CType(e.NewValue, Short) - AddedToInventory
                ProdRow.UnitsInStock -= AddedToInventory
                ' Stock is floored at zero, but units on order still receive the full difference.
                If ProdRow.UnitsInStock < 0 Then ProdRow.UnitsInStock = 0
                ProdRow.UnitsOnOrder += AddedToInventory
            End If
        End If
    End Sub

    'dataset_ProductsOrders
    Private Sub dataset_ProductsOrders_AfterEndAddNew(ByVal sender As Object, _
    ByVal e As App.Data.RowChangeEventArgs) _
    Handles dataset_ProductsOrders.AfterEndAddNew
        ' Set default shipping information in new master orders
        ' to customer's main contact information:
        If e.DataTable.SchemaTable.Name = "CustOrdersDetails" Then
            Dim Ord As DataObjects.CustOrdersDetailsRow_tableView = _
            DataObjects.CustOrdersDetailsRow_tableView.Obj(e.Row)

            ' Only null ship fields are overwritten, so values already entered are kept.
            If Ord.IsShipNameNull Then Ord.ShipName = Ord.CompanyName
            If Ord.IsShipAddressNull Then Ord.ShipAddress = Ord.Address
            If Ord.IsShipCityNull Then Ord.ShipCity = Ord.City
            If Ord.IsShipRegionNull Then Ord.ShipRegion = Ord.Region
            If Ord.IsShipPostalCodeNull Then Ord.ShipPostalCode = Ord.PostalCode
            If Ord.IsShipCountryNull Then Ord.ShipCountry = Ord.Country
        End If
    End Sub
End Class
