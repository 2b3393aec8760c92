Imports System.IO
Imports System.Reflection
Imports C1.C1PrintDocument
Imports C1.C1PrintDocument.Export

''' <summary>
''' The samples run as MDI children of a shown MainFrm, as the menu opens them. Their "Get data"
''' reads NWIND.MDB through OleDb, which Mono lacks, so the grids get a DataTable here.
''' </summary>
Public Class GridSampleTests

    ''' <summary>
    ''' Builds the form through the factory and shows it as an MDI child of main. The grid gets its
    ''' data only afterwards, from the caller.
    ''' </summary>
    Private Shared Function Open(Of T As Form)(main As MainFrm, make As Func(Of T)) As T
        Dim frm As T = make()
        frm.MdiParent = main
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' Nested containers are searched and the first name match is taken. A name with no match
    ''' throws on the (0) index.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(frm As Form, name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Run(frm As Form, method As String)
        ' Calls a private, parameterless instance method of the form by name, so the test can
        ' drive the form's own option code. An unknown name makes GetMethod return Nothing, and
        ' the call then throws.
        frm.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
    End Sub

    ''' <summary>
    ''' Builds count rows with ids from 20000, names from "Ship 0" and freight from 300, each going
    ''' up by one. Orders(3), for example, gives ids 20000, 20001 and 20002. These ids are what
    ''' AssertRowsOnPages looks for.
    ''' </summary>
    Private Shared Function Orders(count As Integer) As DataTable
        Dim t As New DataTable("Orders")
        t.Columns.Add("OrderID", GetType(Integer))
        t.Columns.Add("ShipName", GetType(String))
        t.Columns.Add("Freight", GetType(Decimal))
        For i As Integer = 0 To count - 1
            t.Rows.Add(20000 + i, "Ship " & i, 300D + i)
        Next
        Return t
    End Function

    ''' <summary>Clicks the button, and while the modal preview shows takes its document and page images, then closes it.</summary>
    Private Shared Function Preview(button As Button, pages As List(Of Bitmap)) As C1PrintDocument
        Dim doc As C1PrintDocument = Nothing
        ' The timer is not in a Using block; it is disposed by hand once the click returns. The
        ' 200 ms interval only sets how often the open forms are polled.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ' Any open form holding a C1PrintPreview with a document
                                   ' counts. A preview whose document is not yet set is passed
                                   ' over until a later tick.
                                   For Each f As Form In Application.OpenForms
                                       Dim pp = f.Controls.OfType(Of C1.Win.C1PrintPreview.C1PrintPreview)().FirstOrDefault()
                                       If pp Is Nothing OrElse pp.Document Is Nothing Then Continue For
                                       timer.Stop()
                                       doc = pp.Document
                                       ' Each page image is copied into a new Bitmap before the
                                       ' form closes, so the caller keeps images that do not
                                       ' depend on the closed preview.
                                       For i As Integer = 0 To pp.PageCount - 1
                                           pages.Add(New Bitmap(pp.Pages(i).PageImage))
                                       Next
                                       ' Closing the modal form ends its dialog and lets
                                       ' PerformClick return. Exit For leaves before the loop
                                       ' reads OpenForms again, a collection that the close
                                       ' changes.
                                       f.Close()
                                       Exit For
                                   Next
                               End Sub
        timer.Start()
        ' PerformClick raises Click only when the button can be selected, so it is enabled here,
        ' whatever state the form left it in.
        button.Enabled = True
        ' Blocks while the modal preview is open; the Tick handler runs inside that dialog's
        ' message loop.
        button.PerformClick()
        timer.Dispose()
        ' Nothing when no preview with a document appeared during the click.
        Return doc
    End Function

    ''' <summary>The text and tables of each page, through the document's HTML export.</summary>
    Private Shared Function PageTexts(doc As C1PrintDocument) As String()
        ' A GUID in "N" form gives each export its own file name, and the file is deleted as soon
        ' as it has been read.
        Dim file As String = Path.Combine(Path.GetTempPath(), "tdbg-" & Guid.NewGuid().ToString("N") & ".html")
        Dim export As New HtmlExporter With {.Document = doc, .OutputFileName = file}
        export.Export()
        Dim html As String = IO.File.ReadAllText(file)
        IO.File.Delete(file)
        ' Splitting at the start of each page div and skipping the text before the first one
        ' leaves one string per page, in page order. A document with no such div gives an empty
        ' array.
        Return html.Split(New String() {"<div class=""page"""}, StringSplitOptions.None).Skip(1).ToArray()
    End Function

    ''' <summary>Every order id stands on exactly one page.</summary>
    Private Shared Sub AssertRowsOnPages(texts As String(), count As Integer)
        For i As Integer = 0 To count - 1
            ' Angle brackets on both sides match only an element whose whole text is the id, so
            ' 20001 cannot match inside a longer number. Counting the pages that contain it
            ' catches a row that is missing (count 0) or printed on two pages (count 2).
            Dim id As String = ">" & (20000 + i) & "<"
            Assert.Equal(1, texts.Count(Function(t) t.Contains(id)))
        Next
    End Sub

    <Fact>
    Public Sub SplitsOptionsGoToTheControlsAndBack()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmSplits)
            Dim grid = Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1")
            grid.DataSource = Orders(3)
            ' PrintInfo is set straight on the grid, and SetPrintOpt must then copy each value
            ' into the form's controls.
            Dim pi As PrintInfo = grid.PrintInfo
            pi.RepeatColumnFooters = True
            pi.RepeatColumnHeaders = False
            pi.RepeatGridHeader = True
            pi.RepeatSplitHeaders = False
            pi.PageBreak = PrintInfo.PageBreaksEnum.OnColumn
            pi.FillAreaWidth = PrintInfo.FillEmptyEnum.ExtendAll
            pi.VarRowHeight = PrintInfo.RowHeightEnum.RestrictedHeight
            pi.WrapText = PrintInfo.WrapTextEnum.NoWrap
            pi.MaxRowHeight = 250
            Run(frm, "SetPrintOpt")
            Assert.Equal("Between columns", Find(Of ComboBox)(frm, "cmbBreak").Text)
            Assert.Equal("Extend all columns", Find(Of ComboBox)(frm, "cmbLast").Text)
            Assert.Equal("Fit up to maximum", Find(Of ComboBox)(frm, "cmbVarRow").Text)
            Assert.Equal("No wrap", Find(Of ComboBox)(frm, "cmbWrap").Text)
            Assert.Equal(250D, Find(Of NumericUpDown)(frm, "udMaxHeight").Value)
            Assert.True(Find(Of CheckBox)(frm, "chkColFooter").Checked)
            Assert.False(Find(Of CheckBox)(frm, "chkColHeader").Checked)

            ' Every value is now changed on the grid, so GetPrintOpt passes only if it restores
            ' each of them from the controls.
            pi.RepeatColumnFooters = False
            pi.RepeatGridHeader = False
            pi.PageBreak = PrintInfo.PageBreaksEnum.ClipAtPage
            pi.FillAreaWidth = PrintInfo.FillEmptyEnum.None
            pi.VarRowHeight = PrintInfo.RowHeightEnum.FixedHeight
            pi.WrapText = PrintInfo.WrapTextEnum.GridSetting
            pi.MaxRowHeight = 0
            Run(frm, "GetPrintOpt")
            Assert.True(pi.RepeatColumnFooters)
            Assert.True(pi.RepeatGridHeader)
            Assert.False(pi.RepeatColumnHeaders)
            Assert.Equal(PrintInfo.PageBreaksEnum.OnColumn, pi.PageBreak)
            Assert.Equal(PrintInfo.FillEmptyEnum.ExtendAll, pi.FillAreaWidth)
            Assert.Equal(PrintInfo.RowHeightEnum.RestrictedHeight, pi.VarRowHeight)
            Assert.Equal(PrintInfo.WrapTextEnum.NoWrap, pi.WrapText)
            Assert.Equal(250, pi.MaxRowHeight)

            ' Each entry of each list survives a trip to the grid and back.
            For Each name As String In {"cmbBreak", "cmbLast", "cmbVarRow", "cmbWrap"}
                Dim combo = Find(Of ComboBox)(frm, name)
                For i As Integer = 0 To combo.Items.Count - 1
                    ' Select entry i, write it to the grid, clear the selection to -1, then read
                    ' the grid back. SetPrintOpt must select i again, which fails if two entries
                    ' map to the same grid value.
                    combo.SelectedIndex = i
                    Run(frm, "GetPrintOpt")
                    combo.SelectedIndex = -1
                    Run(frm, "SetPrintOpt")
                    Assert.Equal(i, combo.SelectedIndex)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ViewsRadioButtonsSwitchTheDataView()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmViews)
            Dim grid = Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1")
            grid.DataSource = Orders(5)
            Assert.Equal(DataViewEnum.Normal, grid.DataView)
            ' Setting Checked raises CheckedChanged, and the form then sets DataView, so no click
            ' is needed.
            Find(Of RadioButton)(frm, "optInverted").Checked = True
            Assert.Equal(DataViewEnum.Inverted, grid.DataView)
            ' In the inverted view Rows.Count is 3, the number of columns in Orders, not its 5
            ' records. Back in Normal it is 5 again.
            Assert.Equal(3, grid.Rows.Count)
            Find(Of RadioButton)(frm, "optCard").Checked = True
            Assert.Equal(DataViewEnum.Form, grid.DataView)
            ' The card view also colors the heading and record selector of split 0.
            Assert.Equal(Color.IndianRed, grid.Splits(0).HeadingStyle.BackColor)
            Assert.Equal(Color.IndianRed, grid.Splits(0).RecordSelectorStyle.BackColor)
            Find(Of RadioButton)(frm, "optMultiline").Checked = True
            Assert.Equal(DataViewEnum.MultipleLines, grid.DataView)
            Find(Of RadioButton)(frm, "optNormal").Checked = True
            Assert.Equal(DataViewEnum.Normal, grid.DataView)
            Assert.Equal(5, grid.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PrintInfoPreviewPagesHoldTheRowsUnderNumberedHeaders()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmViews)
            ' 80 rows are more than one page holds, so the checks run over at least two pages.
            Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1").DataSource = Orders(80)
            Dim pages As New List(Of Bitmap)
            Dim doc = Preview(Find(Of Button)(frm, "Button1"), pages)
            Dim texts = PageTexts(doc)
            Assert.True(texts.Length >= 2)
            ' One image is taken per previewed page, so the preview and the HTML export must agree
            ' on the page count.
            Assert.Equal(texts.Length, pages.Count)
            For p As Integer = 0 To texts.Length - 1
                ' Element p is page p + 1, so with 3 pages the second must read "This is page 2 of
                ' 3".
                Assert.Contains("This is page " & (p + 1) & " of " & texts.Length, texts(p))
                Assert.Contains("This is a footer", texts(p))
                ' RepeatColumnHeaders is set, so each page's table starts with the headings.
                Assert.Contains("<tr><td>OrderID</td><td>ShipName</td><td>Freight</td></tr>", texts(p))
            Next
            AssertRowsOnPages(texts, 80)
        End Using
    End Sub

    <Fact>
    Public Sub ShowGridPagesHoldTheRowsWithBandsOnEachPage()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmViews)
            ' Button2 builds a document of its own around the grid, and 40 rows still need at
            ' least two pages.
            Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1").DataSource = Orders(40)
            Dim pages As New List(Of Bitmap)
            Dim doc = Preview(Find(Of Button)(frm, "Button2"), pages)
            Dim texts = PageTexts(doc)
            Assert.True(texts.Length >= 2)
            For p As Integer = 0 To texts.Length - 1
                Assert.Contains("Printing header...Page " & (p + 1) & " of " & texts.Length, texts(p))
            Next
            AssertRowsOnPages(texts, 40)
            ' A4 with 1 inch margins at 96 dpi; header and footer 20 mm high.
            For Each page As Bitmap In pages
                ' 96 pixels is the 1 inch margin at 96 dpi. 20 mm is 20 / 25.4 × 96 ≈ 76 pixels,
                ' so footerTop is where the footer band starts above the bottom margin.
                Dim left As Integer = 96, top As Integer = 96, right As Integer = page.Width - 96
                Dim footerTop As Integer = page.Height - 96 - 76
                ' Samples are taken 60 pixels into the header band, 300 pixels down the page near
                ' its right edge (below the header), and 30 pixels into the footer band. Each must
                ' show its band's color exactly.
                Assert.Equal(Color.Honeydew.ToArgb(), page.GetPixel(left + 8, top + 60).ToArgb())
                Assert.Equal(Color.AliceBlue.ToArgb(), page.GetPixel(right - 20, top + 300).ToArgb())
                Assert.Equal(Color.PapayaWhip.ToArgb(), page.GetPixel(left + 8, footerTop + 30).ToArgb())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub MenuOpensEachSampleAsChild()
        Using main As New MainFrm
            main.Show()
            ' Clicks the first two items of the first menu, then the second top-level item. The
            ' array comparison checks both how many children opened and the order MdiChildren
            ' lists them in.
            main.Menu.MenuItems(0).MenuItems(0).PerformClick()
            main.Menu.MenuItems(0).MenuItems(1).PerformClick()
            main.Menu.MenuItems(1).PerformClick()
            Dim kinds = main.MdiChildren.Select(Function(f) f.GetType()).ToArray()
            Assert.Equal({GetType(frmViews), GetType(frmOutlook), GetType(frmSplits)}, kinds)
        End Using
    End Sub

    <Fact>
    Public Sub OutlookDocumentPreviewHoldsTextAndRows()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmOutlook)
            ' With 30 rows, the document's opening text must be on the first page.
            Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1").DataSource = Orders(30)
            Dim texts = PageTexts(Preview(Find(Of Button)(frm, "Button2"), New List(Of Bitmap)))
            Assert.Contains("This is C1TrueDBGrid", texts(0))
            AssertRowsOnPages(texts, 30)
        End Using
    End Sub

    <Fact>
    Public Sub OutlineGroupHeadingsPrintWholeAcrossTheRow()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmOutlook)
            Dim grid = Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1")
            Dim orders5 = Orders(5)
            ' The computed column gives Austria for ids 20000 and 20001 and Switzerland for 20002
            ' to 20004, so the groups hold 2 and 3 rows.
            orders5.Columns.Add("ShipCountry", GetType(String), "IIF(OrderID < 20002, 'Austria', 'Switzerland')")
            grid.DataSource = orders5
            grid.DataView = DataViewEnum.GroupBy
            ' ShipCountry's heading dragged up onto the group area.
            Dim heading As Rectangle = grid.GetCellDisplayRectangle(3, -1, False)
            ' OnMouseDown and OnMouseUp are protected, so reflection reaches them to drag without
            ' real mouse input: press 3 pixels inside the heading's lower left corner, release at
            ' (3, 3) near the grid's top left.
            Dim handler = Function(name As String) GetType(C1TrueDBGrid).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
            handler("OnMouseDown").Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, heading.X + 3, heading.Bottom - 3, 0)})
            handler("OnMouseUp").Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, 3, 3, 0)})
            For Each button As String In {"Button1", "Button2"}
                Dim texts = PageTexts(Preview(Find(Of Button)(frm, button), New List(Of Bitmap)))
                ' colspan 4 spans all four columns, and the number in brackets is the group's row
                ' count.
                Assert.Contains("<td colspan=""4"">ShipCountry: Austria (2)</td>", texts(0))
                Assert.Contains("<td colspan=""4"">ShipCountry: Switzerland (3)</td>", texts(0))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SplitsPreviewFollowsTheChosenPageBreak()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmSplits)
            Dim grid = Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1")
            Dim wide = Orders(5)
            ' Eight constant columns make eleven in all, wider than one page.
            For i As Integer = 1 To 8
                wide.Columns.Add("Extra" & i, GetType(String), "'x'")
            Next
            grid.DataSource = wide
            ' "Between columns": the columns that do not fit the page width go on to the next page.
            Find(Of ComboBox)(frm, "cmbBreak").SelectedIndex = 2
            Dim texts = PageTexts(Preview(Find(Of Button)(frm, "Button1"), New List(Of Bitmap)))
            Assert.Equal(2, texts.Length)
            Assert.Contains(">OrderID<", texts(0))
            Assert.DoesNotContain(">Extra8<", texts(0))
            Assert.Contains(">Extra8<", texts(1))
            ' "Clip at page edge": they are left out.
            Find(Of ComboBox)(frm, "cmbBreak").SelectedIndex = 0
            texts = PageTexts(Preview(Find(Of Button)(frm, "Button1"), New List(Of Bitmap)))
            Assert.Equal(1, texts.Length)
            Assert.DoesNotContain(">Extra8<", texts(0))
        End Using
    End Sub

    <Fact>
    Public Sub SplitsRepeatOptionsRepeatGridSplitAndColumnPartsOnEachPage()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmSplits)
            Find(Of C1TrueDBGrid)(frm, "C1TrueDBGrid1").DataSource = Orders(80)
            Const columns As String = "<tr><td>OrderID</td><td>ShipName</td><td>Freight</td></tr>"
            ' The grid's own preview (Button1), and ShowGrid's document (Button2), which prints the grid as it does.
            For Each button As String In {"Button1", "Button2"}
                For Each repeat As Boolean In {True, False}
                    For Each name As String In {"chkColHeader", "chkColFooter", "chkGridHeader", "chkSplitHeader"}
                        ' All four repeat boxes are set together, so each pass tests either
                        ' everything repeated or nothing repeated.
                        Find(Of CheckBox)(frm, name).Checked = repeat
                    Next
                    Dim texts = PageTexts(Preview(Find(Of Button)(frm, button), New List(Of Bitmap)))
                    Assert.True(texts.Length >= 2)
                    For p As Integer = 0 To texts.Length - 1
                        ' first is True on every page when repeating, otherwise only on page 0.
                        ' last follows the same rule for the final page, where the column footers
                        ' belong.
                        Dim first As Boolean = repeat OrElse p = 0, last As Boolean = repeat OrElse p = texts.Length - 1
                        ' The grid header (the table's name) and the split header (its first and last column) top the page.
                        Assert.Equal(first, texts(p).Contains(">Orders</td>"))
                        Assert.Equal(first, texts(p).Contains(">OrderID "))
                        ' The column headers above the rows, the column footers below them.
                        Assert.Equal(If(first, 1, 0) + If(last, 1, 0), texts(p).Split({columns}, StringSplitOptions.None).Length - 1)
                    Next
                Next
            Next
        End Using
    End Sub

End Class
