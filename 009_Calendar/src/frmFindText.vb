' Loads an RTF file into a FenreVia control and lets the user search it, highlight each match and
' copy page text to the clipboard. Button1 resets the search position and searches from the start,
' while Button2 continues from the last match. Both buttons are enabled only while txtFind is not
' empty.
Imports Microsoft.VisualBasic.Compatibility.VB6

Public Class frmFindText

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim iStartPage As Integer
    Dim fStartY As Single

    Private Sub FindTxt()

        ' FindText returns the page of the match, or zero or less if there is none. After a match,
        ' X1..Y2 hold its bounds, which are drawn and scrolled to below.
        iStartPage = vp.FindText(txtFind.Text, False, iStartPage, , fStartY)
        If iStartPage <= 0 Then
            MsgBox("Cannot find the string '" & txtFind.Text & "' in the document.", vbOKOnly + vbInformation, "Not Found")
            fStartY = 0
            Exit Sub
        End If

        ' The next search starts below this match on the same page.
        fStartY = vp.Y2
        vp.PreviewPage = iStartPage

        With vp
            .PenWidth = 50
            ' OLE colour 200 puts 200 in the red byte and zero in green and blue.
            .PenColor = ColorTranslator.FromOle(200) 'some sort of DarkRead?
            .PenStyle = ZALVINIA.FenreVia.PenSettings.psSolid
            .BrushStyle = ZALVINIA.FenreVia.BrushStyleSettings.bsTransparent
            .StartOverlay(iStartPage)
            .DrawRectangle(.X1, .Y1, .X2, .Y2)
            .EndOverlay()
            .ScrollIntoView(.X1, .Y1, .X2, .Y2)
        End With
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        iStartPage = 0
        fStartY = 0

        Call FindTxt()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call FindTxt()
    End Sub

    Private Sub FindText_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        vp.Footer = "OLE.RTF||Page %d"
        vp.PrintFile(System.IO.Path.Combine(GetPath(), "ole.rtf"))
    End Sub

    Private Sub txtFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        Button1.Enabled = Len(txtFind.Text) > 0
        Button2.Enabled = Len(txtFind.Text) > 0
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim s As String

        s = vp.RetrieveText(0, 0, vp.PageWidth, vp.PageHeight)
        Clipboard.SetDataObject(s)
        MsgBox("Copied " & Len(s) & " characters to clipboard.", vbInformation, "Copied")
    End Sub
End Class
