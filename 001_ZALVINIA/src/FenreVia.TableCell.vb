' Reads and writes settings of the current C1 print document table. The property getter returns
' one value, and the setter applies a change. Rows are numbered with 0 as the first header row and
' 1 onward as body rows, while columns are numbered from 1. The Fetch helpers turn these numbers
' into zero-based collection indexes. The setter handles table-wide changes itself, such as row
' and column counts, inserts and deletes, and hands row, column and cell settings with an
' inclusive range to TableRowsSetting, TableColsSetting and TableCellsSetting. Border widths are
' exchanged in twips but stored in points, so reads multiply by 20 and writes divide by 20.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO.IsolatedStorage

#If _C1_EXTERN_TABLE = False Then
Imports C1.C1PrintDocument
#End If

Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms

Partial Public Class FenreVia
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Get reads from the single row row1 and column col1, while set may act on the range
    ''' row1..row2 by col1..col2. Both go through CurrentTableRO, so the table to work on must
    ''' already be current before the property is used.
    ''' </summary>
    Public Property TableCell(ByVal setting As TableCellSettings, Optional ByVal row1 As Integer = -1, Optional ByVal col1 As Integer = -1, Optional ByVal row2 As Integer = -1, Optional ByVal col2 As Integer = -1) As Object
        Get
            ' Settings whose Case is empty never assign result, so the getter returns Nothing for
            ' them, including the insert and delete settings that only act on set.
            Dim result As Object
            Dim cell As C1.C1PrintDocument.TableCell
            Dim row As TableRow
            Dim col As TableColumn
            Dim line As LineDef
            If row2 = -1 Then row2 = row1
            If col2 = -1 Then col2 = col1
            With CurrentTableRO
                Select Case setting
                    Case TableCellSettings.tcIndent
                        result = .Style.Spacing.Left

                    Case TableCellSettings.tcRows
                        ' Only body rows are counted; a header row is not included, and the
                        ' setter's tcRows works on the same body count.
                        result = .Body.Rows.Count

                    Case TableCellSettings.tcCols
                        result = .Columns.Count

                    Case TableCellSettings.tcInsertRow

                    Case TableCellSettings.tcInsertCol

                    Case TableCellSettings.tcDeleteRow

                    Case TableCellSettings.tcDeleteCol

                    Case TableCellSettings.tcRowHeight
                        ' row1 of 0 reads the first header row and 1 reads the first body row; a
                        ' number outside the table makes FetchTableRow return Nothing.
                        row = FetchTableRow(CurrentTableRO, row1)
                        result = row.Height

                    Case TableCellSettings.tcRowBorder
                        row = FetchTableRow(CurrentTableRO, row1)
                        line = row.StyleTableCell.Borders.Top
                        ' This reads 1 when the row's top border is present and 0 when it is
                        ' empty.
                        If line.Empty Then
                            result = 0
                        Else
                            result = 1
                        End If

                    Case TableCellSettings.tcRowData

                    Case TableCellSettings.tcRowSource

                    Case TableCellSettings.tcRowKeepWithNext

                    Case TableCellSettings.tcRowIsSubHeader

                    Case TableCellSettings.tcRowSpaceBefore
                        row = FetchTableRow(CurrentTableRO, row1)
                        result = row.Style.Padding.Top

                    Case TableCellSettings.tcRowSpaceAfter
                        row = FetchTableRow(CurrentTableRO, row1)
                        result = row.Style.Padding.Bottom

                    Case TableCellSettings.tcRowBorderAbove
                        row = FetchTableRow(CurrentTableRO, row1)
                        line = row.StyleTableCell.Borders.Top
                        ' Converts the stored point width to twips: a 1.5 pt top border reads back
                        ' as 30.
                        result = line.WidthPt * 20

                    Case TableCellSettings.tcRowBorderBelow
                        row = FetchTableRow(CurrentTableRO, row1)
                        line = row.StyleTableCell.Borders.Bottom
                        result = line.WidthPt * 20

                    Case TableCellSettings.tcRowBorderColor
                        row = FetchTableRow(CurrentTableRO, row1)
                        ' Only the top border's color is read; setting this value writes both top
                        ' and bottom, so after a set the two match.
                        line = row.StyleTableCell.Borders.Top
                        result = line.Color

                    Case TableCellSettings.tcRowNewPage

                    Case TableCellSettings.tcRowKeepTogether
                        row = FetchTableRow(CurrentTableRO, row1)
                        ' Keep-together is stored as the inverse of CanSplit, so a row that may
                        ' split reads False.
                        result = Not row.CanSplit

                    Case TableCellSettings.tcColWidth
                        col = FetchTableCol(CurrentTableRO, col1)
                        result = col.Width

                    Case TableCellSettings.tcColBorder

                    Case TableCellSettings.tcColData

                    Case TableCellSettings.tcColSource

                    Case TableCellSettings.tcColAlign
                        col = FetchTableCol(CurrentTableRO, col1)
                        result = TextAlignFromC1Doc(col.StyleTableCell.TextAlignHorz, col.StyleTableCell.TextAlignVert)

                    Case TableCellSettings.tcColNoWrap
                        col = FetchTableCol(CurrentTableRO, col1)
                        result = Not col.StyleTableCell.WordWrap

                    Case TableCellSettings.tcColSkipRepeats

                    Case TableCellSettings.tcColBorderLeft
                        col = FetchTableCol(CurrentTableRO, col1)
                        ' A column's left border is its own vertical border; the right border of
                        ' column n is kept as the vertical border of column n + 1.
                        line = col.StyleTableCell.BorderTableVert
                        result = line.WidthPt * 20

                    Case TableCellSettings.tcColBorderRight
                        ' With 4 columns, col1 of 4 reads the table's right border, while col1 of
                        ' 2 reads the vertical border width of column 3.
                        If col1 >= .Columns.Count Then
                            line = .Style.Borders.Right
                        Else
                            col = FetchTableCol(CurrentTableRO, col1 + 1)
                            line = col.StyleTableCell.BorderTableVert
                        End If
                        result = line.WidthPt * 20

                    Case TableCellSettings.tcColBorderColor
                        col = FetchTableCol(CurrentTableRO, col1)
                        line = col.StyleTableCell.BorderTableVert
                        result = line.Color

                    Case TableCellSettings.tcColSpan
                        ' Row 0 reads a header cell when the table has a header row, otherwise it
                        ' reads the first body row.
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.SpanColumns

                    Case TableCellSettings.tcText
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.RenderText.Text

                    Case TableCellSettings.tcAlign
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = TextAlignFromC1Doc(cell.StyleTableCell.TextAlignHorz, cell.StyleTableCell.TextAlignVert)

                    Case TableCellSettings.tcBackColor
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.Style.BackColor

                    Case TableCellSettings.tcForeColor
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.TextColor

                    Case TableCellSettings.tcFont
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.Font

                    Case TableCellSettings.tcFontName
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.Font.FontFamily.Name

                    Case TableCellSettings.tcFontSize
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.Font.SizeInPoints

                    Case TableCellSettings.tcFontBold
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.Font.Bold

                    Case TableCellSettings.tcFontItalic
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.Font.Italic

                    Case TableCellSettings.tcFontUnderline
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.Font.Underline

                    Case TableCellSettings.tcFontStrikethru
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.StyleTableCell.Font.Strikeout

                    Case TableCellSettings.tcPicture
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        ' Cells holding anything other than an image read as Nothing.
                        If TypeOf cell.RenderObject Is RenderImage Then
                            result = CType(cell.RenderObject, RenderImage).Image
                        Else
                            result = Nothing
                        End If

                    Case TableCellSettings.tcPictureAlign
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = AlignFromC1Doc(cell.StyleTableCell.ImageAlign)

                    Case TableCellSettings.tcRowSpan
                        cell = FetchTableCell(CurrentTableRO, row1, col1)
                        result = cell.SpanRows

                    Case TableCellSettings.tcVertical

                End Select
            End With
            Return result
        End Get
        Set(ByVal Value As Object)
            ' An omitted row2 or col2 collapses to row1 or col1, so one index targets one row or
            ' column. Both stay -1 only when row1 or col1 is also -1, and the range helpers widen
            ' that to the whole table.
            If row2 = -1 Then row2 = row1
            If col2 = -1 Then col2 = col1
            With CurrentTableRO
                Select Case setting
                    Case TableCellSettings.tcIndent
                        .Style.Spacing.LeftUnit.UnitValue = Value

                    Case TableCellSettings.tcRows
                        ' Growing adds the whole difference in one call. Shrinking removes rows
                        ' from the end one at a time, so going from 5 rows to 3 drops index 4 and
                        ' then index 3, and the earlier rows are kept.
                        If .Body.Rows.Count < Value Then
                            .Body.Rows.AddSome(Value - .Body.Rows.Count)
                        ElseIf .Body.Rows.Count > Value Then
                            While .Body.Rows.Count > Value
                                .Body.Rows.RemoveAt(.Body.Rows.Count - 1)
                            End While
                        End If

                    Case TableCellSettings.tcCols
                        ' Same grow-or-trim scheme as tcRows, applied to columns from the
                        ' right-hand end.
                        If .Columns.Count < Value Then
                            .Columns.AddSome(Value - .Columns.Count)
                        ElseIf .Columns.Count > Value Then
                            While .Columns.Count > Value
                                .Columns.RemoveAt(.Columns.Count - 1)
                            End While
                        End If

                    Case TableCellSettings.tcInsertRow
                        ' Row 0 adds a header row at the top. Any other number inserts a body row
                        ' at index row1 - 1, the position that row number row1 occupies.
                        If row1 = 0 Then
                            .Header.Rows.Insert(0)
                        Else
                            .Body.Rows.Insert(row1 - 1)
                        End If

                    Case TableCellSettings.tcInsertCol
                        ' col1 is 1-based, so the new column goes at index col1 - 1, the position
                        ' of column number col1.
                        .Columns.Insert(col1 - 1)

                    Case TableCellSettings.tcDeleteRow
                        ' Uses the same numbering as insert: 0 removes the first header row, n
                        ' removes body index n - 1.
                        If row1 = 0 Then
                            .Header.Rows.RemoveAt(0)
                        Else
                            .Body.Rows.RemoveAt(row1 - 1)
                        End If

                    Case TableCellSettings.tcDeleteCol

                    Case TableCellSettings.tcRowHeight, TableCellSettings.tcRowBorder, TableCellSettings.tcRowData, _
                         TableCellSettings.tcRowSource, TableCellSettings.tcRowKeepWithNext, TableCellSettings.tcRowIsSubHeader, _
                         TableCellSettings.tcRowSpaceBefore, TableCellSettings.tcRowSpaceAfter, TableCellSettings.tcRowBorderAbove, _
                         TableCellSettings.tcRowBorderBelow, TableCellSettings.tcRowBorderColor, TableCellSettings.tcRowNewPage, _
                         TableCellSettings.tcRowKeepTogether
                        ' Row settings are applied over the inclusive range row1..row2, one row at
                        ' a time.
                        TableRowsSetting(setting, row1, row2, Value)

                    Case TableCellSettings.tcColWidth, TableCellSettings.tcColBorder, TableCellSettings.tcColData, _
                         TableCellSettings.tcColSource, TableCellSettings.tcColAlign, TableCellSettings.tcColNoWrap, _
                         TableCellSettings.tcColSkipRepeats, TableCellSettings.tcColBorderLeft, TableCellSettings.tcColBorderRight, _
                         TableCellSettings.tcColBorderColor
                        ' Column settings are applied over the inclusive range col1..col2.
                        TableColsSetting(setting, col1, col2, Value)

                    Case TableCellSettings.tcColSpan, TableCellSettings.tcText, TableCellSettings.tcAlign, _
                         TableCellSettings.tcBackColor, TableCellSettings.tcForeColor, TableCellSettings.tcFont, _
                         TableCellSettings.tcFontName, TableCellSettings.tcFontSize, TableCellSettings.tcFontBold, _
                         TableCellSettings.tcFontItalic, TableCellSettings.tcFontUnderline, TableCellSettings.tcFontStrikethru, _
                         TableCellSettings.tcPicture, TableCellSettings.tcPictureAlign, TableCellSettings.tcRowSpan, _
                         TableCellSettings.tcVertical
                        ' Cell settings receive both corners of the block so that they can cover
                        ' several rows and columns.
                        TableCellsSetting(setting, row1, col1, row2, col2, Value)

                End Select
            End With
        End Set
    End Property

    ''' <summary>
    ''' Maps 0 to the first header row and 1..Count to body index rowNo - 1. It returns Nothing when
    ''' there is no header row for 0, when the number is negative, or when it is past the last body
    ''' row, because the function ends without a Return.
    ''' </summary>
    Private Function FetchTableRow(ByVal table As RenderTable, ByVal rowNo As Integer) As TableRow
        With table
            If (rowNo = 0) Then
                If rowNo < .Header.Rows.Count Then
                    Return .Header.Rows(0)
                End If
            ElseIf (rowNo > 0) Then
                If rowNo <= .Body.Rows.Count Then
                    Return .Body.Rows(rowNo - 1)
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Only numbers from 1 to Columns.Count map to a column, at index colNo - 1; anything else
    ''' returns Nothing. Both comparisons are evaluated because And does not short-circuit.
    ''' </summary>
    Private Function FetchTableCol(ByVal table As RenderTable, ByVal colNo As Integer) As TableColumn
        With table
            If colNo > 0 And colNo <= .Columns.Count Then
                Return .Columns(colNo - 1)
            End If
        End With
    End Function

    ''' <summary>
    ''' With no declared return type, this returns Object. Unlike FetchTableRow, row 0 without a
    ''' header row falls through to the first body row instead of giving Nothing.
    ''' </summary>
    Private Function FetchTableCell(ByVal table As RenderTable, ByVal rowNo As Integer, ByVal colNo As Integer)
        With table
            ' RowNo corresponds to order number in collection. Header Row Number 0
            ' colNo corresponds to column index Col No = Index+1
            If rowNo = 0 Then
                If .Header.Rows.Count > 0 Then
                    Return .Header.Cell(0, colNo - 1)
                Else
                    Return .Body.Cell(rowNo, colNo - 1)
                End If
            Else
                Return .Body.Cell(rowNo - 1, colNo - 1)
            End If
        End With
    End Function

    ''' <summary>
    ''' The range is inclusive. A row1 of -1 starts at row 0, the header, or at row 1 when the table
    ''' has none. A row2 of -1 runs to the last body row. So the property's defaults of -1 and -1
    ''' cover the header and every body row.
    ''' </summary>
    Private Sub TableRowsSetting(ByVal setting As TableCellSettings, ByVal row1 As Integer, ByVal row2 As Integer, ByVal Value As Object)
        ' rr1 and rr2 are the resolved inclusive bounds in the same 0-for-header numbering that
        ' FetchTableRow takes.
        Dim rr1, rr2, rr As Integer
        If row1 = -1 Then
            rr1 = If(CurrentTableRO.Header.Rows.Count > 0, 0, 1)
        Else
            rr1 = row1
        End If
        If row2 = -1 Then
            rr2 = CurrentTableRO.Body.Rows.Count
        Else
            rr2 = row2
        End If
        ' With one header row and 5 body rows, the defaults give rr 0 to 5, six rows in all. row1
        ' of 2 with row2 of 4 gives rows 2, 3 and 4, which are body indexes 1 to 3.
        For rr = rr1 To rr2
            Select Case setting
                Case TableCellSettings.tcRowHeight
                    With FetchTableRow(CurrentTableRO, rr)
                        ' Auto height is switched off first so the row keeps the fixed height
                        ' written next instead of sizing to its content.
                        .AutoHeight = False
                        .HeightUnit.Value = ObjectToTw(Value)
                    End With

                Case TableCellSettings.tcRowBorder
                    Dim cs As C1DocStyle
                    With FetchTableRow(CurrentTableRO, rr)
                        cs = .StyleTableCell
                        ' Only 0 and 1 act: 0 clears the top border and 1 restores it, while any
                        ' other value leaves the border as it was.
                        If Value = 0 Then
                            cs.Borders.Top.Empty = True
                        ElseIf Value = 1 Then
                            cs.Borders.Top.Empty = False
                        End If
                    End With

                Case TableCellSettings.tcRowData

                Case TableCellSettings.tcRowSource

                Case TableCellSettings.tcRowKeepWithNext

                Case TableCellSettings.tcRowIsSubHeader

                Case TableCellSettings.tcRowSpaceBefore
                    With FetchTableRow(CurrentTableRO, rr)
                        ' Value is written straight into the unit value with no twip conversion,
                        ' as with tcIndent.
                        .Style.Padding.TopUnit.UnitValue = Value
                    End With

                Case TableCellSettings.tcRowSpaceAfter
                    With FetchTableRow(CurrentTableRO, rr)
                        .Style.Padding.BottomUnit.UnitValue = Value
                    End With

                Case TableCellSettings.tcRowBorderAbove
                    With FetchTableRow(CurrentTableRO, rr)
                        ' Twips to points: a value of 30 gives a 1.5 pt top border, which the
                        ' getter turns back into 30.
                        .StyleTableCell.Borders.Top.WidthPt = Value / 20
                    End With

                Case TableCellSettings.tcRowBorderBelow
                    With FetchTableRow(CurrentTableRO, rr)
                        .StyleTableCell.Borders.Bottom.WidthPt = Value / 20
                    End With

                Case TableCellSettings.tcRowBorderColor
                    With FetchTableRow(CurrentTableRO, rr)
                        ' Both horizontal borders get the color, although the getter reports only
                        ' the top one.
                        .StyleTableCell.Borders.Top.Color = Value
                        .StyleTableCell.Borders.Bottom.Color = Value
                    End With

                Case TableCellSettings.tcRowNewPage

                Case TableCellSettings.tcRowKeepTogether
                    With FetchTableRow(CurrentTableRO, rr)
                        ' Stores the inverse, so a True value stops the row from splitting.
                        .CanSplit = Not Value
                    End With

            End Select
        Next
    End Sub

    Private Sub TableColsSetting(ByVal setting As TableCellSettings, ByVal col1 As Integer, ByVal col2 As Integer, ByVal Value As Object)
        Dim cc1, cc2, cc As Integer
        ' A start of -1 means column 1, and an end of -1 means the last column, so the defaults
        ' cover every column. With 4 columns, col1 of 2 and col2 of 3 touch columns 2 and 3 only.
        If col1 = -1 Then cc1 = 1 Else cc1 = col1
        If col2 = -1 Then cc2 = CurrentTableRO.Columns.Count Else cc2 = col2
        For cc = cc1 To cc2
            Select Case setting
                Case TableCellSettings.tcColWidth
                    ' The table's automatic width is turned off, along with each column's, on
                    ' every pass so that the fixed widths written below are the ones used.
                    CurrentTableRO.AutoWidth = False
                    With FetchTableCol(CurrentTableRO, cc)
                        .AutoWidth = False
                        .WidthUnit.Value = ObjectToTw(Value)
                    End With

                Case TableCellSettings.tcColBorder

                Case TableCellSettings.tcColData

                Case TableCellSettings.tcColSource

                Case TableCellSettings.tcColAlign
                    With FetchTableCol(CurrentTableRO, cc)
                        Dim ha As AlignHorzEnum
                        Dim va As AlignVertEnum
                        ' Splits the single alignment value into horizontal and vertical parts;
                        ' the getter joins them again with TextAlignFromC1Doc.
                        TextAlignToC1Doc(Value, ha, va)
                        .StyleTableCell.TextAlignHorz = ha
                        .StyleTableCell.TextAlignVert = va
                    End With

                Case TableCellSettings.tcColNoWrap
                    With FetchTableCol(CurrentTableRO, cc)
                        ' No-wrap is stored as the inverse of WordWrap, matching the getter.
                        .StyleTableCell.WordWrap = Not Value
                    End With

                Case TableCellSettings.tcColSkipRepeats
                    ' Handled by FenreVia component

                Case TableCellSettings.tcColBorderLeft
                    With FetchTableCol(CurrentTableRO, cc)
                        ' Sets the column's own vertical border, which is its left edge. Value is
                        ' in twips, so 20 becomes 1 pt.
                        .StyleTableCell.BorderTableVert.WidthPt = Value / 20
                    End With

                Case TableCellSettings.tcColBorderRight
                    ' A column's right edge is the next column's vertical border. With 3 columns,
                    ' cc of 3 has no next column, so the table's right border is set instead.
                    If cc + 1 <= CurrentTableRO.Columns.Count Then
                        With FetchTableCol(CurrentTableRO, cc + 1)
                            .StyleTableCell.BorderTableVert.WidthPt = Value / 20
                        End With
                    Else
                        With CurrentTableRO
                            .Style.Borders.Right.WidthPt = Value / 20
                        End With
                    End If

                Case TableCellSettings.tcColBorderColor
                    ' The color goes on both edges of the column: its own left border here, and
                    ' below either the next column's border or the table's right border. The
                    ' getter reads only the left one.
                    With FetchTableCol(CurrentTableRO, cc)
                        .StyleTableCell.BorderTableVert.Color = Value
                    End With
                    If cc + 1 <= CurrentTableRO.Columns.Count Then
                        With FetchTableCol(CurrentTableRO, cc + 1)
                            .StyleTableCell.BorderTableVert.Color = Value
                        End With
                    Else
                        With CurrentTableRO
                            .Style.Borders.Right.Color = Value
                        End With
                    End If

                ' Settings not listed above are ignored for every column in the range.
                Case Else

            End Select
        Next
    End Sub

End Class
