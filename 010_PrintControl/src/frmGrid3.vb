Imports C1.C1PrintDocument
Partial Public Class frmGrid3

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' This event is called when the Print screen button is clicked.
        Dim doc As New C1PrintDocument()
        With doc
            ' Change the default units for the document.
            .DefaultUnit = UnitTypeEnum.Mm
            ' Set the height of the page header to 10 units.
            .PageHeader.Height = 10
            ' Set the height of the page footer to 10 units.
            .PageFooter.Height = 10

            ' Render (i.e. print) the controls that comprise our customer order data.
            ' We could alternatively set the container property of these controls 
            ' to the panel1 control and then just call the RenderBlockControlSmart
            ' method for panel1 but this technique would probably be best suited for use
            ' in situations where we decide to just "transform" a done control into a
            ' a render only control. Note that when using a render only control it is
            ' important to remember the control does not take event input.
            .StartDoc()
            .RenderBlockControlSmart(TabPage2)
            .EndDoc()
        End With

        ' Show the preview form with the C1PrintDocument instance
        ' doc set as the Document property of its preview control. 
        Dim dlg As New frmPreview()
        dlg.C1PrintPreview1.Document = doc
        dlg.ShowDialog()
        'Fix to the memory leak from showdialog
        dlg.C1PrintPreview1.Document = Nothing
        dlg.Dispose()
    End Sub


    Private Sub frmGrid3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fill the components on the form
        Adapter1.Fill(OrdDetail1.Orders)
        ' Both tables are filled before the expression columns are added, and line items come
        ' after orders.
        Adapter2.Fill(OrdDetail1.Order_Details)

        ' Add an extra column to the line items to calculate the actual charge for each line
        Dim Summa As New DataColumn()
        Summa.DataType = System.Type.GetType("System.Decimal")
        Summa.ColumnName = "Summa"
        ' For example, UnitPrice 10, Quantity 3 and Discount 0.1 give 27. A null in any of the
        ' three gives a null charge.
        Summa.Expression = "UnitPrice * Quantity * (1 - Discount)"
        OrdDetail1.Order_Details.Columns.Add(Summa)

        ' Add an extra column to the orders to total the line items.
        Dim SubTotal As New DataColumn()
        SubTotal.DataType = System.Type.GetType("System.Decimal")
        SubTotal.ColumnName = "SubTotal"
        ' Depends on Summa already existing and on Orders having exactly one child relation,
        ' because "Child" names no relation. An order with no line items gets a null SubTotal, so
        ' its Total is null too.
        SubTotal.Expression = "Sum(Child.Summa)"
        OrdDetail1.Orders.Columns.Add(SubTotal)

        ' Add an extra column to the orders to calculate the order total (line items + delivery charge)
        Dim Total As New DataColumn()
        Total.DataType = System.Type.GetType("System.Decimal")
        Total.ColumnName = "Total"
        Total.Expression = "SubTotal + Freight"
        OrdDetail1.Orders.Columns.Add(Total)

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim bm As BindingManagerBase
        ' This must be the same binding context and data member the bound controls use, or they
        ' will not follow the move. Stepping past either end stays on the first or last order.
        bm = Me.BindingContext(OrdDetail1, "Orders")
        bm.Position -= 1
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim bm As BindingManagerBase
        bm = Me.BindingContext(OrdDetail1, "Orders")
        bm.Position += 1
    End Sub

    Private Sub btnPrintAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintAll.Click
        ' This event is called when the Print all button is clicked.
        Dim doc As New C1PrintDocument()
        With doc
            ' Change the default units for the document.
            .DefaultUnit = UnitTypeEnum.Mm
            ' Set the height of the page header to 10 units.
            .PageHeader.Height = 10
            ' Set the height of the page footer to 10 units.
            .PageFooter.Height = 10

            ' Render (i.e. print) the controls that comprise our customer order data.
            ' We could alternatively set the container property of these controls 
            ' to the panel1 control and then just call the RenderBlockControlSmart
            ' method for panel1 but this technique would probably be best suited for use
            ' in situations where we decide to just "transform" a done control into a
            ' a render only control. Note that when using a render only control it is
            ' important to remember the control does not take event input.
            Dim i As Integer
            .StartDoc()
            ' Each pass moves the shared Orders position, so the controls bound on TabPage2 show
            ' that order when it is rendered. Afterwards the screen stays on the last order. With
            ' no orders the loop is skipped and the document is empty.
            For i = 0 To BindingContext(OrdDetail1, "Orders").Count - 1
                BindingContext(OrdDetail1, "Orders").Position = i
                .RenderBlockControlSmart(TabPage2)
                ' Skipping the page break after the last order avoids a blank trailing page.
                If i <> BindingContext(OrdDetail1, "Orders").Count - 1 Then
                    .NewPage()
                End If
            Next
            .EndDoc()

        End With

        ' Show the preview form with the C1PrintDocument instance
        ' doc set as the Document property of its preview control. 
        Dim dlg As New frmPreview()
        dlg.C1PrintPreview1.Document = doc
        dlg.ShowDialog()
        'Fix to the memory leak from showdialog
        dlg.C1PrintPreview1.Document = Nothing
        dlg.Dispose()
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Both printouts render TabPage2, the second tab, so printing is offered only while it is
        ' shown.
        btnPrint.Enabled = (TabControl1.SelectedIndex = 1)
        btnPrintAll.Enabled = (TabControl1.SelectedIndex = 1)
    End Sub
End Class
