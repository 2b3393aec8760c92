' Draws a month calendar as a table in the vp document control and lets the user page through
' months, print the result or export it as HTML. The shared TheDate field holds the month shown.
' Load, the month buttons and export each set up TheDate or the export target and then call
' ShowCalendar, which rebuilds the whole document from scratch.
Imports System.Resources
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class frmCalend

    ''' <summary>
    ''' Any day within the month works, because only the month and year reach the caption and the
    ''' call to BuildCalendar.
    ''' </summary>
    Dim TheDate As Date

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub ShowCalendar()
        Dim i As Short
        Dim j As Short
        ' Filled by BuildCalendar and handed to AddTableArray as the body of the seven-column
        ' table under the weekday headings.
        Dim arrDays(7, 1)

        BuildCalendar(TheDate, arrDays, j, i)
        vp.StartDoc()
        vp.StartTable()

        vp.AddTableArray("||||||", "Sun|Mon|Tue|Wed|Thu|Fri|Sat", arrDays)
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColWidth) = "0.8in"
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowHeight) = "0.8in"

        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcAlign) = ZALVINIA.FenreVia.TextAlignSettings.taCenterMiddle

        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontName) = "Times New Roman"
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontSize) = 24
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontItalic) = True

        ' Leaving the row argument empty and passing 1 as the column colors the whole first (Sun)
        ' column.
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, , 1) = System.Drawing.ColorTranslator.FromOle(RGB(250, 100, 100))


        ' Column 0
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowHeight, 0) = ".5in"
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontBold, 0) = True
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontItalic, 0) = False
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, 0) = System.Drawing.ColorTranslator.FromOle(RGB(100, 100, 250))

        ' j and i are read after BuildCalendar returns; a value of -1 in either one skips the
        ' highlight. Otherwise the cell one row and one column past them is bolded and shaded
        ' gray.
        If j > -1 And i > -1 Then
            vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontBold, j + 1, i + 1) = True
            vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, j + 1, i + 1) = System.Drawing.ColorTranslator.FromOle(RGB(200, 200, 200))
        End If

        ' Add caption for new section
        Dim nRows As Short

        ' Adds one row below the grid to hold the caption.
        nRows = vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRows) + 1
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRows) = nRows
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcText, nRows, 1) = "Calendar for " & Format(TheDate, "MMMM yyyy")
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColSpan, nRows, 1) = 7
        ' Copies the height of row 0 (0.5in), so the caption row is as tall as the heading row.
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowHeight, nRows, _
                     -1) = vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRowHeight, 0)
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcAlign, nRows) = ZALVINIA.FenreVia.TextAlignSettings.taCenterMiddle
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcBackColor, _
                     nRows) = System.Drawing.ColorTranslator.FromOle(RGB(100, 100, 250))  ' Match Column 0
        vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFont, nRows, 1) = _
                 vp.TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFont, 0, 1)  ' Match font name
        vp.EndTable()
        vp.EndDoc()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' DateAdd clamps to the end of a shorter month, so January 31 plus one month gives
        ' February 28 (or 29).
        TheDate = DateAdd(DateInterval.Month, 1, TheDate)
        ' Show Calendar
        ShowCalendar()

    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        TheDate = DateAdd(DateInterval.Month, -1, TheDate)
        ' Show Calendar
        ShowCalendar()
    End Sub

    Private Sub frmCalend_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Today's date
        TheDate = Now

        ' Show Calendar
        ShowCalendar()
    End Sub


    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Prints the calendar shown.
        vp.PrintDoc()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' ExportFile is set only for this one redraw and then cleared, so the month buttons and
        ' print later work without it.
        vp.ExportFile = System.IO.Path.Combine(GetPath(), "cal.htm")
        ShowCalendar()
        vp.ExportFile = ""
    End Sub
End Class
