''' <summary>
''' Runs the query chosen in cmbSource through the Data1 control and prints the resulting recordset
''' as a table in a FenreVia document, with the query text as its heading. A selection change sets
''' Data1's RecordSource and refreshes it. It then starts a new document, writes the heading
''' paragraphs and hands the recordset to RenderRecordset, which builds, sizes and closes the table.
''' The handler then ends the document.
''' </summary>
Public Class frmDBAware

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmDBAware_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Selecting the first item raises SelectedIndexChanged, so a table is rendered as soon as
        ' the form opens.
        cmbSource.SelectedIndex = 0
    End Sub

    Private Sub cmbSource_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSource.SelectedIndexChanged
        Dim sSQL As String
        Dim ndx As Integer
        Dim r As ADODB.Recordset

        sSQL = cmbSource.Text
        ' Items may carry a label before a colon, and only the trimmed text after the first colon
        ' is run: "All rows: SELECT * FROM T" runs "SELECT * FROM T". Text with no colon is used
        ' whole.
        ndx = InStr(sSQL, ":")
        If ndx > 0 Then sSQL = Trim(Mid(sSQL, ndx + 1))
        Data1.RecordSource = sSQL
        Data1.Refresh()
        r = Data1.Recordset

        With vp
            .FontName = "Tahoma"
            .FontSize = 9
            .PenColor = Color.FromArgb(190, 190, 190)
            .Footer = "VSPrint7|Recordsets|Page %d"
            .PageBorder = ZALVINIA.FenreVia.PageBorderSettings.pbBox

            .StartDoc()
            .Paragraph = "NorthWind Recordset. Query is:"
            .FontBold = True
            .Paragraph = sSQL
            .FontBold = False
            .Paragraph = ""

            ' Zero turns off the row-height cap in RenderRecordset.
            RenderRecordset(vp, r, 0)

            .EndDoc()
        End With

    End Sub

    ''' <summary>
    ''' Appends rs as one table to a document the caller has already started, with one column per
    ''' field. Widths are fitted to content and scaled to the margins, and when maxh is positive,
    ''' rows taller than maxh are cut to it.
    ''' </summary>
    Public Sub RenderRecordset(ByVal vp As ZALVINIA.FenreVia, ByVal rs As ADODB.Recordset, ByVal maxh As Double)
        Dim sColWidths As String, sColNames As String
        Dim i As Integer, c As Integer, r As Integer
        Dim w As Single

        If rs.BOF And rs.EOF Then Exit Sub
        ' Visiting the last record lets RecordCount cover every row, and returning to the first
        ' lets GetRows read from the start.
        rs.MoveLast()
        rs.MoveFirst()

        r = rs.RecordCount
        If r = 0 Then Exit Sub

        Dim avData As Object
        ' The array is indexed (field, row).
        avData = rs.GetRows(r)

        For c = 0 To rs.Fields.Count - 1
            ' Builds pipe-joined lists, so three fields give the widths "500|500|500"; these
            ' widths are placeholders that are replaced below.
            If c > 0 Then sColNames &= "|" : sColWidths &= "|"
            sColNames &= rs.Fields(c).Name
            sColWidths &= "500"
        Next

        Dim nrow As Integer
        With vp
            .StartTable()

            .AddTableArray(sColWidths, sColNames, avData)

            For c = 0 To rs.Fields.Count - 1
                Select Case rs.Fields(c).Type
                    Case ADODB.DataTypeEnum.adBigInt, _
                        ADODB.DataTypeEnum.adUnsignedTinyInt, _
                        ADODB.DataTypeEnum.adTinyInt, _
                        ADODB.DataTypeEnum.adCurrency, _
                        ADODB.DataTypeEnum.adDecimal, _
                        ADODB.DataTypeEnum.adDouble, _
                        ADODB.DataTypeEnum.adSingle, _
                        ADODB.DataTypeEnum.adSmallInt, _
                        ADODB.DataTypeEnum.adInteger, _
                        ADODB.DataTypeEnum.adNumeric, _
                        ADODB.DataTypeEnum.adSingle, _
                        ADODB.DataTypeEnum.adDate
                        .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColAlign, -1, c + 1) = ZALVINIA.FenreVia.TextAlignSettings.taRightTop
                End Select

                ' Long text fields get a fixed 2.5in. Other columns take the widest of the field
                ' name and the values in rows 0 to 100, times 1.4.
                If rs.Fields(c).Type = ADODB.DataTypeEnum.adLongVarChar Then
                    .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColWidth, -1, c + 1) = "2.5in"
                Else
                    sColNames = ""
                    For nrow = 0 To UBound(avData, 2)
                        If nrow > 100 Then Exit For
                        If Len(sColNames) < Len(avData(c, nrow)) Then sColNames = CStr(avData(c, nrow))
                    Next
                    If Len(rs.Fields(c).Name) > Len(sColNames) Then sColNames = rs.Fields(c).Name
                    .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColWidth, -1, c + 1) = .TextWidth(sColNames) * 1.4
                End If

            Next

            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontBold, 0) = True
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, 0) = Color.Yellow
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcAlign, 0) = ZALVINIA.FenreVia.TextAlignSettings.taCenterTop

            ' Re-scale to fit on the page
            For i = 1 To .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcCols)
                w = w + .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColWidth, , i)
            Next

            .GetMargins()

            If w > .X2 - .X1 Then
                ' w changes from a total width into a scale factor: 10000 available for 20000 of
                ' columns gives 0.475, which keeps 5% slack.
                w = (.X2 - .X1) / w * 0.95
                For i = 1 To .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcCols)
                    .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColWidth, , i) = w * .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColWidth, , i)
                Next
            End If

            If maxh > 0 Then
                ' The loop starts at row 1, so row 0 keeps its own height.
                For nrow = 1 To .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRows)
                    If .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowHeight, nrow) > maxh Then .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowHeight, nrow) = maxh
                Next
            End If

            .EndTable()
        End With

    End Sub

End Class
