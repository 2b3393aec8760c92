' When the button is clicked, builds a document on the vp control that lists every installed font
' family in a two-column table. Each row holds a family name and a fixed sentence. The heading is
' written at 16 point, and then the size drops to 12 so that every table row uses that size. All
' formatting is set before StartTable so it carries into the rows.
Option Explicit On 

Public Class frmFontSmp
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Fam As System.Drawing.FontFamily
        Dim strSample As String
        ' Int16 holds row numbers only up to 32767, which bounds how many families the loop can
        ' number.
        Dim I As Int16

        With vp
            .StartDoc()

            .FontName = "Arial"
            .FontSize = 16
            .Paragraph = "This is a sample of all the fonts installed on this system. " & vbLf & "(All samples rendered in 12pt)" & vbCrLf
            .FontSize = 12
            .SpaceBefore = 150
            .SpaceAfter = 150
            .IndentLeft = 100
            .PenColor = Color.Red

            strSample = "The quick brown fox jumped over the lazy dog"

            .StartTable()
            ' Column widths and headers are each passed as one pipe-separated string, so the two
            ' lists must have the same number of entries: here 3000 and 5500 for "Font Name" and
            ' "Sample".
            .AddTable("3000|5500", "Font Name|Sample")

            I = 1
            For Each Fam In FontFamily.Families
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcRows) = I
                ' Only column 2 takes the family's font, so the names in column 1 stay in the
                ' Arial set earlier.
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcFontName, I, 2) = Fam.Name
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcText, I, 1) = Fam.Name
                .TableCell(ZALVINIA.FenreVia.TableCellSettings.tcText, I, 2) = strSample
                I = I + 1
            Next

            .EndTable()

            .EndDoc()
        End With

    End Sub
End Class
