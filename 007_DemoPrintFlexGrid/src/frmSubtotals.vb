' Fills a four-column grid with random product, region, associate and sales values, then groups it
' with sum subtotals shown as an outline tree. ShowTotals clears the old subtotal rows, sorts, and
' inserts a grand total plus totals by the first and second columns. It runs again after a column
' drag, because grouping is by position. Sales cells of 50000 or more get the LargeValue style.
' The print buttons cast MdiParent to MainFrm, so the form must be opened as a child of it.
Imports C1.Win.C1FlexGrid

Partial Public Class frmSubtotals
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
#Region "Subtotals"
    Private Sub frmSubtotals_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'prepara grid
        fg.Tree.Column = 0
        fg.Tree.Style = TreeStyleFlags.Simple

        ' The grand total and level-0 and level-1 subtotal rows get their own colours, reusing one
        ' variable.
        Dim backStyle As CellStyle = fg.Styles(CellStyleEnum.GrandTotal)
        backStyle.BackColor = Color.Black
        backStyle.ForeColor = Color.White
        backStyle.Font = New Font(Font, FontStyle.Bold)
        backStyle = fg.Styles(CellStyleEnum.Subtotal0)
        backStyle.BackColor = Color.DarkRed
        backStyle.ForeColor = Color.White
        backStyle.Font = New Font(Font, FontStyle.Bold)
        backStyle = fg.Styles(CellStyleEnum.Subtotal1)
        backStyle.BackColor = Color.DarkBlue
        backStyle.ForeColor = Color.White

        ' Named style applied in fg_CellChanged.
        Dim valueStyle As CellStyle = fg.Styles.Add("LargeValue")
        valueStyle.Font = New Font(Font, FontStyle.Italic)
        valueStyle.BackColor = Color.Gold

        ' Row 0 stays the header row and receives the titles in FillColumn.
        fg.Cols.Fixed = 0
        fg.Cols.Count = 4
        fg.ExtendLastCol = True

        ' Decimal data lets the sums be numeric, and "c" shows them as currency.
        fg.Cols(3).DataType = GetType(System.Decimal)
        fg.Cols(3).Format = "c"

        'completa con datos aleatorios
        FillColumn(0, "Product", "Drums|Flutes|Guitars|Pianos|Organs|Saxophones")
        FillColumn(1, "Region", "North|East|West|South")
        FillColumn(2, "Associate", "John|Mike|Paul|Sylvia|Marcia|Trudy")
        FillColumn(3, "Sales", "1232|22344|31455|14566|53675|36788|27898")

        Me.ShowTotals()

        'permite arrastrar las columnas
        fg.AllowDragging = AllowDraggingEnum.Columns
        ' Sales must stay in column 3, because every Subtotal call sums column 3.
        fg.Cols(3).AllowDragging = False

    End Sub
    'pone los totales
    Private Sub ShowTotals()
        'borra los totales anteriores
        fg.Subtotal(AggregateEnum.Clear)

        'hace un grand total del campo "sales" = t3
        fg.Sort(SortFlags.Ascending, 0, 3)
        ' The sort over columns 0 to 3 makes equal products, and equal regions within them,
        ' adjacent, so each subtotal covers one run. A group column of -1 gives a single grand
        ' total.
        fg.Subtotal(AggregateEnum.Sum, -1, -1, 3, "Grand Total")

        'hace totales por producto (columna 0)
        fg.Subtotal(AggregateEnum.Sum, 0, 0, 3, "Total {0}")

        'hace totales por región (columna 1)
        fg.Subtotal(AggregateEnum.Sum, 1, 1, 3, "Total {0}")

        'agranda las columnas
        fg.AutoSizeCols()
    End Sub

    'completa una columna con datos aleatorios
    Private Sub FillColumn(ByVal col As Integer, ByVal title As String, ByVal data As String)
        fg.Cols(col).Name = title
        fg(0, col) = title
        ' Each pipe-separated item is one possible value for the column.
        Dim arr() As String = data.Split("|"c)
        Dim r As Integer, i As Integer
        ' Starts at 1 to skip the title row.
        For i = 1 To fg.Rows.Count - 1
            ' Rnd is below 1, so the product runs from 0 to 1000. For example, 0.7055 becomes 706,
            ' and 706 Mod 4 gives 2, which is "West".
            r = CInt(Rnd() * 1000) Mod arr.Length
            fg(i, col) = arr(r)
        Next i
    End Sub

    Private Sub fg_CellChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.CellChanged
        Dim cs As CellStyle
        ' Row 0 is titles, and column 0 is left unstyled.
        If e.Row > 0 AndAlso e.Col > 0 Then
            ' Subtotal rows are nodes and keep their subtotal style.
            If fg.Rows(e.Row).IsNode Then Exit Sub
            ' Val turns text such as names into 0, so only large numbers qualify; other cells are
            ' passed Nothing instead of a style.
            If Val(fg(e.Row, e.Col)) >= 50000 Then
                cs = fg.Styles("LargeValue")
            End If
            fg.SetCellStyle(e.Row, e.Col, cs)
        End If
    End Sub

    Private Sub fg_AfterDragColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles fg.AfterDragColumn
        ' Regroups because dragging changes which data sits in columns 0 and 1.
        Me.ShowTotals()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        CType(MdiParent, MainFrm).InternalPrintGrid(fg)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        CType(MdiParent, MainFrm).ShowGrid(fg)
    End Sub

    Private Sub btnLevel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLevel1.Click
        ' These buttons choose the outline depth shown: 0, 1 or 2.
        fg.Tree.Show(0)
    End Sub

    Private Sub btnLevel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLevel2.Click
        fg.Tree.Show(1)
    End Sub

    Private Sub btnLevel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLevel3.Click
        fg.Tree.Show(2)
    End Sub
#End Region

End Class
