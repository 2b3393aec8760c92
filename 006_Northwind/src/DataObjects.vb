' Typed rows over the C1DataRow objects of DataClass's schema (DataClass.resx): each property
' reads or writes the field of its name, giving Nothing for DBNull and storing DBNull for
' Nothing.
Namespace DataObjects

    ''' <summary>
    ''' The two functions undo each other for DBNull and Nothing only. FromDb turns DBNull into
    ''' Nothing for the getters, and ToDb turns Nothing back into DBNull for the setters. Every
    ''' other value passes through unchanged.
    ''' </summary>
    Friend Module FieldValue
        Public Function FromDb(ByVal value As Object) As Object
            If value Is DBNull.Value Then Return Nothing
            Return value
        End Function

        ''' <summary>
        ''' Only a Nothing reference maps to DBNull, so assigning "" to a string property stores an
        ''' empty string rather than a null field.
        ''' </summary>
        Public Function ToDb(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            Return value
        End Function
    End Module

    'A row of the table Order Details.
    Public Class Order_DetailsRow
        ''' <summary>
        ''' The wrapper keeps no copy of the fields, so every get and set goes straight to this
        ''' row's current values.
        ''' </summary>
        Private ReadOnly Row As C1DataRow

        ''' <summary>
        ''' Protected, so outside code gets a wrapper only through Obj or a derived class.
        ''' </summary>
        Protected Sub New(ByVal row As C1DataRow)
            Me.Row = row
        End Sub

        ''' <summary>
        ''' Builds a fresh wrapper on each call, so two calls over one row give two distinct objects
        ''' that share that row; compare the rows, not the wrappers.
        ''' </summary>
        Public Shared Function Obj(ByVal row As C1DataRow) As Order_DetailsRow
            Return New Order_DetailsRow(row)
        End Function

        'The product of the detail, its parent row through the relation Products - Order Details;
        'Nothing when the product is not in the data set.
        Public Function GetProductsRow() As ProductsRow
            Dim Parent As C1DataRow = Row.GetParentRow("Products - Order Details")
            ' Checked so that a detail without a parent row yields Nothing rather than a wrapper
            ' around Nothing.
            If Parent Is Nothing Then Return Nothing
            Return ProductsRow.Obj(Parent)
        End Function
    End Class

    'A row of the table Products.
    Public Class ProductsRow
        ''' <summary>
        ''' Like Order_DetailsRow, this holds only the row, and all property access reads or writes
        ''' it directly.
        ''' </summary>
        Private ReadOnly Row As C1DataRow

        Protected Sub New(ByVal row As C1DataRow)
            Me.Row = row
        End Sub

        ''' <summary>
        ''' As with Order_DetailsRow.Obj, each call makes a new wrapper over the same row.
        ''' </summary>
        Public Shared Function Obj(ByVal row As C1DataRow) As ProductsRow
            Return New ProductsRow(row)
        End Function

        Public Property UnitsInStock() As Short
            Get
                ' A DBNull stock comes back from FromDb as Nothing, and CType(Nothing, Short)
                ' yields 0. A null field therefore reads as 0, the same as a real count of zero.
                Return CType(FromDb(Row("UnitsInStock")), Short)
            End Get
            Set(ByVal Value As Short)
                ' A Short can never be Nothing, so the value is written as is without ToDb, and
                ' this setter never stores DBNull.
                Row("UnitsInStock") = Value
            End Set
        End Property

        Public Property UnitsOnOrder() As Short
            Get
                ' As with UnitsInStock, a null count reads as 0.
                Return CType(FromDb(Row("UnitsOnOrder")), Short)
            End Get
            Set(ByVal Value As Short)
                Row("UnitsOnOrder") = Value
            End Set
        End Property
    End Class

    'A row of the view CustOrdersDetails of the data set ProductsOrders: an order with its customer's fields.
    Public Class CustOrdersDetailsRow_tableView
        ''' <summary>
        ''' Holds only the row. The ship fields below can be read and written, while the customer
        ''' fields have getters only.
        ''' </summary>
        Private ReadOnly Row As C1DataRow

        Protected Sub New(ByVal row As C1DataRow)
            Me.Row = row
        End Sub

        Public Shared Function Obj(ByVal row As C1DataRow) As CustOrdersDetailsRow_tableView
            Return New CustOrdersDetailsRow_tableView(row)
        End Function

        ''' <summary>
        ''' Asks the row directly, without going through FromDb, so a caller can test for a null
        ''' field before reading or changing it.
        ''' </summary>
        Public ReadOnly Property IsShipNameNull() As Boolean
            Get
                Return Row.IsNull("ShipName")
            End Get
        End Property

        Public ReadOnly Property IsShipAddressNull() As Boolean
            Get
                Return Row.IsNull("ShipAddress")
            End Get
        End Property

        Public ReadOnly Property IsShipCityNull() As Boolean
            Get
                Return Row.IsNull("ShipCity")
            End Get
        End Property

        Public ReadOnly Property IsShipRegionNull() As Boolean
            Get
                Return Row.IsNull("ShipRegion")
            End Get
        End Property

        Public ReadOnly Property IsShipPostalCodeNull() As Boolean
            Get
                Return Row.IsNull("ShipPostalCode")
            End Get
        End Property

        Public ReadOnly Property IsShipCountryNull() As Boolean
            Get
                Return Row.IsNull("ShipCountry")
            End Get
        End Property

        Public Property ShipName() As String
            Get
                Return CStr(FromDb(Row("ShipName")))
            End Get
            Set(ByVal Value As String)
                ' Assigning Nothing makes the field DBNull; any string, the empty one included, is
                ' stored unchanged.
                Row("ShipName") = ToDb(Value)
            End Set
        End Property

        Public Property ShipAddress() As String
            Get
                Return CStr(FromDb(Row("ShipAddress")))
            End Get
            Set(ByVal Value As String)
                Row("ShipAddress") = ToDb(Value)
            End Set
        End Property

        Public Property ShipCity() As String
            Get
                Return CStr(FromDb(Row("ShipCity")))
            End Get
            Set(ByVal Value As String)
                Row("ShipCity") = ToDb(Value)
            End Set
        End Property

        Public Property ShipRegion() As String
            Get
                Return CStr(FromDb(Row("ShipRegion")))
            End Get
            Set(ByVal Value As String)
                Row("ShipRegion") = ToDb(Value)
            End Set
        End Property

        Public Property ShipPostalCode() As String
            Get
                Return CStr(FromDb(Row("ShipPostalCode")))
            End Get
            Set(ByVal Value As String)
                Row("ShipPostalCode") = ToDb(Value)
            End Set
        End Property

        Public Property ShipCountry() As String
            Get
                Return CStr(FromDb(Row("ShipCountry")))
            End Get
            Set(ByVal Value As String)
                Row("ShipCountry") = ToDb(Value)
            End Set
        End Property

        ''' <summary>
        ''' Read-only: the customer's fields have no setter in this class, so code using these
        ''' wrappers can change only the ship fields of the view.
        ''' </summary>
        Public ReadOnly Property CompanyName() As String
            Get
                Return CStr(FromDb(Row("CompanyName")))
            End Get
        End Property

        Public ReadOnly Property Address() As String
            Get
                Return CStr(FromDb(Row("Address")))
            End Get
        End Property

        Public ReadOnly Property City() As String
            Get
                Return CStr(FromDb(Row("City")))
            End Get
        End Property

        Public ReadOnly Property Region() As String
            Get
                Return CStr(FromDb(Row("Region")))
            End Get
        End Property

        Public ReadOnly Property PostalCode() As String
            Get
                Return CStr(FromDb(Row("PostalCode")))
            End Get
        End Property

        Public ReadOnly Property Country() As String
            Get
                Return CStr(FromDb(Row("Country")))
            End Get
        End Property
    End Class

End Namespace
