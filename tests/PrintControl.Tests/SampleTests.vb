Imports C1.C1PrintDocument
Imports C1.Win.C1PrintPreview
Imports PrintControl

''' <summary>
''' The samples run as MDI children of a shown MainFrm, as its menu opens them. A Print button
''' shows frmPreview modally; a timer takes the previewed document and closes the preview.
''' </summary>
Public Class SampleTests

    ''' <summary>
    ''' Searches nested containers as well, because of the True argument, and takes the first
    ''' control with that name. A missing name makes the (0) index throw, and a control of another
    ''' type makes CType throw, so a renamed control fails the test at once.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(frm As Form, name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Clicks the form's Print button and returns the document its preview shows.</summary>
    Private Shared Function PrintAndPreview(frm As Form) As C1PrintDocument
        ' Set from the timer's Tick, which runs inside the modal loop that PerformClick blocks on,
        ' so the value is in place once the click returns.
        Dim doc As C1PrintDocument = Nothing
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' Until the dialog is up no frmPreview is open, so the tick returns and the
                    ' next one tries again 50 ms later.
                    Dim preview = Application.OpenForms.OfType(Of frmPreview)().FirstOrDefault()
                    If preview Is Nothing Then Return
                    timer.Stop()
                    ' Single throws unless the preview holds exactly one C1PrintPreview among its
                    ' direct children.
                    doc = preview.Controls.OfType(Of C1PrintPreview)().Single().Document
                    ' Closing the modal preview ends its dialog, so PerformClick returns and Using
                    ' disposes the timer.
                    preview.Close()
                End Sub
            timer.Start()
            Find(Of Button)(frm, "btnPrint").PerformClick()
        End Using
        Assert.NotNull(doc)
        Return doc
    End Function

    ''' <summary>
    ''' Returns the bounds of a text on the page, matched whole against the keys of PageTexts. The
    ''' text must occur exactly once, so the rectangle points to one place.
    ''' </summary>
    Private Shared Function Text(doc As C1PrintDocument, page As Integer, value As String) As RectangleF
        Dim found = doc.PageTexts(page).Where(Function(t) t.Key = value).ToList()
        Assert.True(found.Count = 1, "not once on the page: " & value)
        Return found(0).Value
    End Function

    ''' <summary>
    ''' Renders the page through a fresh preview and counts matching pixels on every second column
    ''' and row, so the result is about a quarter of the matching area. Colors compare by ARGB
    ''' value, alpha included.
    ''' </summary>
    Private Shared Function CountPixels(doc As C1PrintDocument, page As Integer, color As Color) As Integer
        Dim preview As New C1PrintPreview With {.Document = doc}
        Using image As New Bitmap(preview.Pages(page).PageImage)
            Dim n As Integer = 0
            For x As Integer = 0 To image.Width - 1 Step 2
                For y As Integer = 0 To image.Height - 1 Step 2
                    If image.GetPixel(x, y).ToArgb() = color.ToArgb() Then n += 1
                Next
            Next
            Return n
        End Using
    End Function

    ''' <summary>
    ''' MdiParent is set before Show so the form opens as a child of main, and DoEvents lets queued
    ''' window messages run before the test reads the form.
    ''' </summary>
    Private Shared Function Open(Of T As Form)(main As MainFrm, frm As T) As T
        frm.MdiParent = main
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    <Fact>
    Public Sub Sample1PrintsTheFormImageBetweenItsCaptions()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, New frmSample1)
            Dim doc = PrintAndPreview(frm)
            Assert.Equal(1, doc.PageCount)
            Text(doc, 0, "Printing header...Page 1 of 1")
            Text(doc, 0, "Printing footer...Page 1 of 1")
            Dim before = Text(doc, 0, "Here we can print sample form.")
            Dim after = Text(doc, 0, "This is text after sample form.")
            ' The form image (its client area, 289 pixels high: about 76 mm) stands between them.
            Assert.InRange(after.Top - before.Bottom, 76.0F, 90.0F)
            ' More than 500 sampled pixels, which is about 2000 real ones given the sampling, must
            ' carry Panel1's back color, so the form's image was drawn and not only its captions.
            Assert.True(CountPixels(doc, 0, Find(Of Panel)(frm, "Panel1").BackColor) > 500)
        End Using
    End Sub

    <Fact>
    Public Sub MonthListMovesTheCalendarToTheFirstOfTheMonth()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, New frmSample2)
            ' Index 3 is the fourth entry, and the calendar must then start on 1 April of the
            ' current year, so index i selects month i + 1.
            Find(Of ListBox)(frm, "ListBox1").SelectedIndex = 3
            Assert.Equal(New Date(Date.Now.Year, 4, 1), Find(Of MonthCalendar)(frm, "MonthCalendar1").SelectionStart)
        End Using
    End Sub

    <Fact>
    Public Sub Sample2PrintsControlsWithCaptionsOnABackgroundAndGreetsTheName()
        Using main As New MainFrm
            main.Show()
            Dim frm = Open(main, New frmSample2)
            Find(Of TextBox)(frm, "TextBox1").Text = "Anna"
            Dim doc = PrintAndPreview(frm)
            Text(doc, 0, "How to get happy birthday")
            Text(doc, 0, "Anna! Happy birthday to you.")
            Dim captions = {"In this control you must select a month of your birthday", "Here you must select a day of your birthday", "Here you must enter your name"}
            Dim areas = captions.Select(Function(c) Text(doc, 0, c)).ToList()
            For i As Integer = 0 To areas.Count - 1
                ' Indented 10 mm, each followed by its control's image.
                Assert.Equal(10.0F, areas(i).Left, 1)
                ' Each caption's top must lie more than 20 units below the bottom of the previous
                ' caption, which leaves room for the control image between them.
                If i > 0 Then Assert.True(areas(i).Top - areas(i - 1).Bottom > 20)
            Next
            ' The background rectangle fills the body of page 1.
            Assert.True(CountPixels(doc, 0, Color.AliceBlue) > 10000)
        End Using
    End Sub

    <Fact>
    Public Sub Grid2PictureIsTheDottedPenFromTheProjectResources()
        ' Not shown: its Load reads NWIND.MDB through OleDb, which Mono lacks.
        Using frm As New frmGrid2
            Dim picture = Find(Of PictureBox)(frm, "PictureBox1").Image
            Assert.Equal(New Size(32, 32), picture.Size)
        End Using
    End Sub

    <Fact>
    Public Sub OrdDetailComputesSubTotalAndTotalAsGrid3DefinesThem()
        Dim ds As New OrdDetail
        ' Values follow the column order of Orders, and the last one, 5.5, is the freight that
        ' Total adds.
        ds.Orders.Rows.Add(1, "ALFKI", Nothing, Nothing, Nothing, Nothing, Nothing, 5.5D)
        ds.Orders.Rows.Add(2, "ANATR", Nothing, Nothing, Nothing, Nothing, Nothing, 1D)
        ds.Order_Details.Rows.Add(1, 11, 10D, 3, 0.25F)
        ds.Order_Details.Rows.Add(1, 42, 2D, 5, 0F)
        ' The columns frmGrid3_Load adds.
        ds.Order_Details.Columns.Add("Summa", GetType(Decimal), "UnitPrice * Quantity * (1 - Discount)")
        ds.Orders.Columns.Add("SubTotal", GetType(Decimal), "Sum(Child.Summa)")
        ds.Orders.Columns.Add("Total", GetType(Decimal), "SubTotal + Freight")
        ' Order 1 is 10 × 3 × (1 − 0.25) = 22.5 plus 2 × 5 × 1 = 10, which gives 32.5, and 32.5 +
        ' 5.5 freight gives 38.
        Assert.Equal(32.5D, CDec(ds.Orders.Rows(0)("SubTotal")))
        Assert.Equal(38D, CDec(ds.Orders.Rows(0)("Total")))
        ' An order with no line items has no subtotal, so no total.
        Assert.Equal(DBNull.Value, ds.Orders.Rows(1)("Total"))
    End Sub
End Class
