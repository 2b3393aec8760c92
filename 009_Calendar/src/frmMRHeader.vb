' Builds a demo document on vp inside one StartDoc/EndDoc pair: a paragraph, a two-row header
' drawn as two separate tables, then a 100-row, four-column table. RenderHeader runs before
' StartTable so the header comes first, and a flag marks the span of EndTable for the OnNewPage
' handler.
Imports System.ComponentModel

Public Class frmMRHeader
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Event handlers "
    ''' <summary>
    ''' Declared Integer but set with True and False, so it holds -1 while EndTable runs and 0
    ''' otherwise.
    ''' </summary>
    Private bPrintingTable As Integer

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim i, j As Integer

        With vp
            .StartDoc()
            .Paragraph = "This is a table with a multi-line header." + vbCrLf
            RenderHeader()
            .StartTable()
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcCols) = 4 ' so we can easily see it.
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRows) = 100
            ' This matches the 1440-wide header columns: the header's two 2880-wide cells total
            ' 5760, the same as four of these.
            .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcColWidth) = 1440 ' 1 inch...
            ' Fill the Table
            For i = 1 To 100
                For j = 1 To 4
                    ' The row comes first and the column second, so cell (3, 2) reads "R3 C2".
                    .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcText, i, j) = "R" & i & " C" & j
                Next
            Next
            bPrintingTable = True ' so we can filter the OnNewPage event ...
            .EndTable()
            bPrintingTable = False
            .EndDoc()
        End With

    End Sub

    Private Sub RenderHeader()
        With vp
            .FontBold = True
            .TextColor = System.Drawing.Color.FromArgb(255, 255, 255)
            ' White text stands out on the dark band, and each 2880-wide cell sits over two
            ' 1440-wide columns of the next row.
            .AddTable("^2880|^2880", "", "Cols 1 and 2|Cols 3 and 4", , System.Drawing.Color.FromArgb(50, 50, 50))
            .TextColor = System.Drawing.Color.FromArgb(0, 0, 0)
            ' The semicolon starts a second row of four cells, giving the header its second line.
            .AddTable("^1440|^1440|^1440|^1440", "", "Col 1|Col 2|Col 3|Col 4;AA|BB|CC|DD", , System.Drawing.Color.FromArgb(100, 100, 250))
            ' Restored so any later text in the document is not bold.
            .FontBold = False
        End With
    End Sub

    Private Sub vp_OnNewPage() Handles vp.OnNewPage
    End Sub
#End Region

End Class
