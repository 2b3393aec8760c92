''' <summary>
''' Produces a demonstration table on the vp control, with options read from the form's combo box
''' and checkboxes. Load picks the starting border style. The button handler fills a 10-row,
''' 3-column grid, marks a diagonal of cells with a long bold string on green, and then applies
''' optional spans, row keep-together and custom borders before closing the table. While the table
''' renders, AfterTableCell can draw an X over the long cells.
''' </summary>
Public Class frmImpTable
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub ImpTable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbBorders.SelectedIndex = ZALVINIA.FenreVia.TableBorderSettings.tbAll
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim sLongString As String
        Dim I As Integer
        Dim J As Integer

        sLongString = "This is the very long string that will cause some rows to break across pages. "
        ' Three copies joined by line breaks make a string well over 100 characters, which is the
        ' length the AfterTableCell check uses to pick out these cells.
        sLongString = sLongString & vbCrLf & sLongString & vbCrLf & sLongString

        With vp
            .StartDoc()
            .Paragraph = "VSPrinter7 has more powerful tables than previous versions. " & vbCrLf & "New features include breaking rows across pages, vertical text in cells, row spanning, customizable borders, and better events to allow custom painting." & vbCrLf & vbCrLf
            .PageBorder = ZALVINIA.FenreVia.PageBorderSettings.pbAll
            .TableBorder = CType(cmbBorders.SelectedIndex, ZALVINIA.FenreVia.TableBorderSettings)
            .TablePenLR = 40
            .TablePenTB = 40
            .StartTable()
            .AddTable("2300|2300|2300", _
                "Column 1|Column 2|Column 3", , _
                ColorTranslator.FromOle(RGB(200, 200, 250)))

            ' The row count is fixed at 10 before the loop, so indexes 1 to 10 by 1 to 3 exist
            ' when the cells are written.
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRows, -1) = 10
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcAlign, -1) = _
                    ZALVINIA.FenreVia.TextAlignSettings.taJustMiddle

            For I = 1 To 10
                For J = 1 To 3
                    If (I + J) Mod 7 = 0 Then
                        .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcText, I, J) = sLongString
                        .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, I, J) = _
                            ColorTranslator.FromOle(RGB(100, 250, 100))
                        .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontBold, I, J) = True
                    Else
                        .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcText, I, J) = _
                            " Row " & I & " Col " & J & " "
                    End If
                Next
            Next

            ' This is set once, after all cells are filled, with no row or column given.
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowKeepTogether) = chkKeepRows.Checked

            If chkColSpan.Checked Then
                ' Cell (1,1) is widened over columns 1 and 2 and recoloured red so the span stands
                ' out.
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColSpan, 1, 1) = 2
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, 1, 1) = _
                    ColorTranslator.FromOle(RGB(250, 100, 100))
            End If

            If chkRowSpan.Checked Then
                ' Cell (3,2) is stretched over rows 3 and 4 in column 2 and marked red in the same
                ' way.
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowSpan, 3, 2) = 2
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, 3, 2) = _
                    ColorTranslator.FromOle(RGB(250, 100, 100))
            End If

            If chkCustomBorders.Checked Then
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowBorderAbove, 2) = 80
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowBorderBelow, 2) = 80
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowBorderColor, 2) = ColorTranslator.FromOle(RGB(0, 0, 100))

                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColBorderLeft, , 2) = 40
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColBorderRight, , 2) = 40
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColBorderColor, , 2) = ColorTranslator.FromOle(RGB(0, 100, 0))

            End If

            .EndTable()
            .EndDoc()
        End With
    End Sub

    Private Sub vp_AfterTableCell(ByVal Row As Long, ByVal Col As Long, ByVal Left As Double, ByVal Top As Double, ByVal Right As Double, ByVal Bottom As Double, ByVal Text As String, ByVal KeepFiring As Boolean) Handles vp.AfterTableCell
        If chkOwnerDraw.Checked Then
            KeepFiring = True
            ' Only the cells filled with the long string pass this test, so the two lines join
            ' opposite corners of each such cell and cross them with an X.
            If Len(Text) > 100 Then
                vp.DrawLine(Left, Top, Right, Bottom)
                vp.DrawLine(Left, Bottom, Right, Top)
            End If
        End If
    End Sub
End Class
