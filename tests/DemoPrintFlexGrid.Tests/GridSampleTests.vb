Imports System.Reflection

''' <summary>
''' The samples run as MDI children of a shown MainFrm, as the menu opens them. Mouse and key input
''' goes through the grid's own handlers (its protected On... methods).
''' </summary>
Public Class GridSampleTests

    Private Shared Function Open(Of T As Form)(main As MainFrm, make As Func(Of T)) As T
        Dim frm As T = make()
        frm.MdiParent = main
        frm.Show()
        Return frm
    End Function

    Private Shared Function Find(Of T As Control)(frm As Form, name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Send(target As Control, handler As String, e As EventArgs)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
    End Sub

    Private Shared Function Mouse(x As Integer, y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    ''' <summary>The left edge of a column, from the grid's column widths.</summary>
    Private Shared Function ColX(fg As C1FlexGrid, col As Integer) As Integer
        Dim x As Integer = 0
        For c As Integer = 0 To col - 1
            x += fg.Cols(c).Width
        Next
        Return x
    End Function

    ''' <summary>The row drawn at the given display line, by a mouse move over it.</summary>
    Private Shared Function RowAt(fg As C1FlexGrid, line As Integer, Optional col As Integer = 0) As Integer
        Send(fg, "OnMouseMove", Mouse(ColX(fg, col) + 3, line * fg.Rows.DefaultSize + 3))
        Return fg.MouseRow
    End Function

    ''' <summary>Every subtotal equals the sum of the Sales of the data rows beneath it, down to the next node of its level or above.</summary>
    Private Shared Sub AssertTotals(fg As C1FlexGrid, sales As Integer)
        Dim levels As New List(Of Integer)
        For r As Integer = 1 To fg.Rows.Count - 1
            If Not fg.Rows(r).IsNode Then Continue For
            Dim level As Integer = fg.Rows(r).Node.Level
            levels.Add(level)
            Dim sum As Decimal = 0
            Dim i As Integer = r + 1
            While i < fg.Rows.Count AndAlso Not (fg.Rows(i).IsNode AndAlso fg.Rows(i).Node.Level <= level)
                If Not fg.Rows(i).IsNode Then sum += CDec(fg(i, sales))
                i += 1
            End While
            Assert.Equal(sum, CDec(fg(r, sales)))
        Next
        Assert.Equal(1, levels.FindAll(Function(l) l = -1).Count)
        Assert.Contains(0, levels)
        Assert.Contains(1, levels)
    End Sub

    <Fact>
    Public Sub SubtotalsLoadGivesGrandTotalAndGroupSums()
        Using main As New MainFrm
            main.Show()
            Dim fg = Find(Of C1FlexGrid)(Open(main, Function() New frmSubtotals), "fg")
            Assert.Equal("Grand Total", fg(1, 0))
            Dim all As Decimal = 0
            For r As Integer = 1 To fg.Rows.Count - 1
                If Not fg.Rows(r).IsNode Then all += CDec(fg(r, 3))
            Next
            Assert.Equal(all, CDec(fg(1, 3)))
            Assert.Equal("Total " & CStr(fg(4, 0)), fg(2, 0))
            AssertTotals(fg, 3)
        End Using
    End Sub

    <Fact>
    Public Sub LevelButtonsHideAndShowRows()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmSubtotals)
            Dim fg = Find(Of C1FlexGrid)(frm, "fg")
            ' A click on the middle of each level button reaches that button, not a control over it.
            For Each name In {"btnLevel1", "btnLevel2", "btnLevel3"}
                Dim button = Find(Of Button)(frm, name)
                Assert.Same(button, button.Parent.GetChildAtPoint(New Point(button.Left + button.Width \ 2, button.Top + button.Height \ 2)))
            Next
            Find(Of Button)(frm, "btnLevel1").PerformClick()
            ' Grand total, then only product totals.
            Assert.Equal(-1, fg.Rows(RowAt(fg, 1)).Node.Level)
            Assert.Equal(0, fg.Rows(RowAt(fg, 2)).Node.Level)
            Assert.Equal(0, fg.Rows(RowAt(fg, 3)).Node.Level)
            Find(Of Button)(frm, "btnLevel2").PerformClick()
            Assert.Equal(1, fg.Rows(RowAt(fg, 3)).Node.Level)
            Assert.True(fg.Rows(RowAt(fg, 4)).IsNode)
            Find(Of Button)(frm, "btnLevel3").PerformClick()
            Assert.Equal(1, fg.Rows(RowAt(fg, 3)).Node.Level)
            Assert.False(fg.Rows(RowAt(fg, 4)).IsNode)
        End Using
    End Sub

    <Fact>
    Public Sub ColumnDragRecomputesTotals()
        Using main As New MainFrm
            main.Show()
            Dim fg = Find(Of C1FlexGrid)(Open(main, Function() New frmSubtotals), "fg")
            ' Region's header dropped on Product's.
            Send(fg, "OnMouseDown", Mouse(ColX(fg, 1) + 3, 3))
            Send(fg, "OnMouseUp", Mouse(3, 3))
            Assert.Equal("Region", fg(0, 0))
            Assert.Equal("Product", fg(0, 1))
            Assert.Equal("Total " & CStr(fg(4, 0)), fg(2, 0))
            Assert.Contains(CStr(fg(4, 0)), {"North", "East", "West", "South"})
            AssertTotals(fg, 3)
            ' Sales may not be dragged, nor displaced.
            Send(fg, "OnMouseDown", Mouse(ColX(fg, 3) + 3, 3))
            Send(fg, "OnMouseUp", Mouse(3, 3))
            Send(fg, "OnMouseDown", Mouse(3, 3))
            Send(fg, "OnMouseUp", Mouse(ColX(fg, 3) + 3, 3))
            Assert.Equal("Region", fg(0, 0))
            Assert.Equal("Sales", fg(0, 3))
        End Using
    End Sub

    <Fact>
    Public Sub EditedLargeValueGetsLargeValueStyle()
        Using main As New MainFrm
            main.Show()
            Dim fg = Find(Of C1FlexGrid)(Open(main, Function() New frmSubtotals), "fg")
            Dim line As Integer = 4
            Dim r As Integer = RowAt(fg, line, 3)
            Assert.False(fg.Rows(r).IsNode)
            Dim cellX As Integer = ColX(fg, 3) + 3, cellY As Integer = line * fg.Rows.DefaultSize + 3
            For Each value In {"60000", "100", "70000"}
                Send(fg, "OnMouseMove", Mouse(cellX, cellY))
                Send(fg, "OnMouseDown", Mouse(cellX, cellY))
                If value = "70000" Then
                    ' Edited from the keyboard, the pointer resting on another row's Region.
                    Send(fg, "OnMouseMove", Mouse(ColX(fg, 1) + 3, cellY + fg.Rows.DefaultSize))
                    Send(fg, "OnKeyDown", New KeyEventArgs(Keys.F2))
                Else
                    Send(fg, "OnDoubleClick", EventArgs.Empty)
                    ' The editor opens under the pointer, which so leaves the grid for it.
                    Cursor.Position = fg.PointToScreen(New Point(cellX, cellY))
                    Send(fg, "OnMouseLeave", EventArgs.Empty)
                End If
                Dim editor = CType(fg.Controls(0), TextBox)
                editor.Text = value
                Send(editor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                Assert.Equal(CDec(value), fg(r, 3))
                ' Another row becomes current, so the edited cell shows its own style.
                Send(fg, "OnMouseDown", Mouse(ColX(fg, 1) + 3, 3 + fg.Rows.DefaultSize))
                Using bmp As New Bitmap(fg.Width, fg.Height)
                    fg.DrawToBitmap(bmp, New Rectangle(Point.Empty, fg.Size))
                    Dim pixel As Color = bmp.GetPixel(cellX + 1, cellY)
                    Assert.Equal(If(value <> "100", Color.Gold.ToArgb(), SystemColors.Window.ToArgb()), pixel.ToArgb())
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub XmlTreeLoadsLevelsAndTogglesNodes()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmXmlTree)
            Dim fg = Find(Of C1FlexGrid)(frm, "fg")
            ' The button's handler finds Test.xml above the program's bin folder; the test host runs
            ' elsewhere, so the load it calls is given the copy beside the tests.
            Dim xml As New System.Xml.XmlDocument
            xml.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Test.xml"))
            frm.GetType().GetMethod("GetXMLData", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {xml.ChildNodes(1), 0})
            fg.AutoSizeCol(0)
            fg.Tree.Show(2)

            Assert.Equal("Orders", fg(1, 0))
            Assert.Equal(0, fg.Rows(1).Node.Level)
            Assert.Equal("Customer", fg(2, 0))
            Assert.Equal(1, fg.Rows(2).Node.Level)
            Assert.Equal("Alfreds Futterkiste", fg.Rows(2).UserData)
            Assert.Equal("Berlin", fg(4, 1))
            Assert.False(fg.Rows(4).IsNode)
            Assert.Equal("Order", fg(5, 0))
            Assert.Equal(2, fg.Rows(5).Node.Level)
            Assert.True(fg.Rows(5).Node.Collapsed)
            Assert.Equal(9, RowAt(fg, 6))

            ' Enter on the current node row expands it; a double click in column 0 collapses it again.
            Send(fg, "OnMouseDown", Mouse(ColX(fg, 1) + 3, 5 * fg.Rows.DefaultSize + 3))
            Send(fg, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
            Assert.False(fg.Rows(5).Node.Collapsed)
            Assert.Equal("Number", fg(RowAt(fg, 6), 0))
            RowAt(fg, 5)
            Send(fg, "OnDoubleClick", EventArgs.Empty)
            Assert.True(fg.Rows(5).Node.Collapsed)
            Assert.Equal(0, fg.Controls.Count)

            ' Node rows cannot be edited; other rows can.
            Send(fg, "OnMouseDown", Mouse(ColX(fg, 1) + 3, 5 * fg.Rows.DefaultSize + 3))
            Send(fg, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal(0, fg.Controls.Count)
            Send(fg, "OnMouseDown", Mouse(ColX(fg, 1) + 3, 3 * fg.Rows.DefaultSize + 3))
            Send(fg, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal(1, fg.Controls.Count)
        End Using
    End Sub

    ''' <summary>Clicks the button, and while the modal preview shows reads its page count and first page, then closes it.</summary>
    Private Shared Function Preview(button As Button, ByRef pageCount As Integer) As Bitmap
        Dim first As Bitmap = Nothing, count As Integer = 0
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       Dim pp = TryCast(f, frmPreview)
                                       If pp Is Nothing Then Continue For
                                       timer.Stop()
                                       Dim pv = Find(Of C1.Win.C1PrintPreview.C1PrintPreview)(pp, "C1PrintPreview1")
                                       count = pv.PageCount
                                       first = New Bitmap(pv.Pages(0).PageImage)
                                       pp.Close()
                                       Exit For
                                   Next
                               End Sub
        timer.Start()
        button.PerformClick()
        timer.Dispose()
        pageCount = count
        Return first
    End Function

    <Fact>
    Public Sub ShowGridPreviewsGridPagesWithBands()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmSubtotals)
            Dim pageCount As Integer = 0
            Dim first As Bitmap = Preview(Find(Of Button)(frm, "Button2"), pageCount)

            Assert.True(pageCount >= 2)
            ' Letter paper with 1 inch margins at 96 dpi; header and footer 20 mm high.
            Dim left As Integer = 96, top As Integer = 96, bandRight As Integer = first.Width - 96
            Dim footerTop As Integer = first.Height - 96 - 76
            Assert.Equal(Color.Honeydew.ToArgb(), first.GetPixel(left + 8, top + 60).ToArgb())
            Assert.Equal(Color.AliceBlue.ToArgb(), first.GetPixel(bandRight - 20, top + 300).ToArgb())
            Assert.Equal(Color.PapayaWhip.ToArgb(), first.GetPixel(left + 8, footerTop + 30).ToArgb())
            ' The grid is drawn as it prints itself: its subtotal rows keep their dark red style.
            Dim darkRed As Integer = 0
            For y As Integer = top + 150 To footerTop - 10 Step 2
                For x As Integer = left To bandRight - 120 Step 2
                    If first.GetPixel(x, y).ToArgb() = Color.DarkRed.ToArgb() Then darkRed += 1
                Next
            Next
            Assert.True(darkRed > 500, "dark red pixels: " & darkRed)
            ' Collapsed to the product totals, the rows left fit one page.
            Find(Of Button)(frm, "btnLevel1").PerformClick()
            Preview(Find(Of Button)(frm, "Button2"), pageCount)
            Assert.Equal(1, pageCount)
        End Using
    End Sub

    <Fact>
    Public Sub InternalPrintGridPrintsLandscapePages()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, Function() New frmSubtotals)
            Dim fg = Find(Of C1FlexGrid)(frm, "fg")
            Dim pd = fg.PrintParameters.PrintDocument
            Dim preview As New Printing.PreviewPrintController
            pd.PrintController = preview
            Dim landscape As New List(Of Boolean)
            Dim lefts As New List(Of Integer)
            AddHandler pd.PrintPage, Sub(s, e)
                                         landscape.Add(e.PageSettings.Landscape)
                                         lefts.Add(e.MarginBounds.Left)
                                     End Sub
            ' The print dialog is accepted as soon as it shows.
            Dim timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms
                                           If f.Modal AndAlso f.AcceptButton IsNot Nothing Then
                                               timer.Stop()
                                               f.AcceptButton.PerformClick()
                                               Exit For
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            Find(Of Button)(frm, "Button1").PerformClick()
            timer.Dispose()

            Dim pages = preview.GetPreviewPageInfo()
            Assert.True(pages.Length >= 2)
            Assert.Equal(pages.Length, landscape.Count)
            Assert.True(landscape.TrueForAll(Function(l) l))
            Assert.True(lefts.TrueForAll(Function(l) l = 150))
            Assert.Equal("VB Tutorial", pd.DocumentName)
        End Using
    End Sub
End Class
