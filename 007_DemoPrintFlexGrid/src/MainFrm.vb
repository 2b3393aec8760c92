' Acts as the MDI parent that opens the demo child forms from its menu and offers two ways to
' print a C1FlexGrid that a child form passes in. ShowGrid builds a report in the form-level
' C1PrintDocument doc. That report sets header and footer text with page-number fields, then
' renders text, the grid and more text, and shows it in a modal preview window. While the document
' is built, doc_NewPageStarted paints coloured header, body and footer bands on the background
' layer of every new page. InternalPrintGrid instead uses the grid's own printing, with landscape
' pages and a print dialog.
Imports C1.C1PrintDocument
Imports C1.Win.C1PrintPreview

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region
#Region "Grid printing"

    ''' <summary>
    ''' Reuses the shared doc, so each call restyles and rebuilds it before it is previewed.
    ''' </summary>
    Public Sub ShowGrid(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' The same style is used for the two text blocks and for the grid block below.
        Dim newStyle As C1DocStyle = New C1DocStyle(doc)
        newStyle.ShapeLine = New LineDef(Color.NavajoWhite, 1)
        newStyle.ShapeFillColor = Color.PapayaWhip
        newStyle.TextAlignHorz = AlignHorzEnum.Right
        newStyle.Font = New Font("Times New Roman", 14, FontStyle.Bold)
        newStyle.TextColor = Color.Coral
        With doc
            ' Millimetres make the header and footer heights 20 mm and the grid's 30 mm inset
            ' below.
            .DefaultUnit = UnitTypeEnum.Mm
            .PageHeader.Height = 20
            .PageFooter.Height = 20
            .PageHeader.RenderText.Style.TextAlignHorz = AlignHorzEnum.Center
            .PageHeader.RenderText.Text = "Printing header...Page [@@PageNo@@] of [@@PageCount@@]"
            .PageFooter.RenderText.Style.TextAlignHorz = AlignHorzEnum.Center
            .PageFooter.RenderText.Style.TextAlignVert = AlignVertEnum.Center
            .PageFooter.RenderText.Text = "Printing footer...Page [@@PageNo@@] of [@@PageCount@@]"

            ' Header, footer and unit settings are made before StartDoc; all rendering must sit
            ' between StartDoc and EndDoc.
            .StartDoc()
            .RenderBlockText("Here we can print C1FlexGrid.", newStyle)
            .RenderBlockText(" ")
            ' Fits the grid into the body area less 30 mm each way; for example, a 190 mm wide
            ' body leaves 160 mm.
            .RenderBlockC1Printable(grid, .BodyAreaSize.Width - 30, .BodyAreaSize.Height - 30, Nothing, newStyle)
            .RenderBlockText(" ")
            .RenderBlockText("This is text after C1FlexGrid.", newStyle)
            .EndDoc()
        End With

        Dim pp As New frmPreview
        pp.C1PrintPreview1.Document = doc
        pp.ShowDialog()
        ' Detaches the document before disposal, so the preview control no longer refers to the
        ' form's doc.
        pp.C1PrintPreview1.Document = Nothing
        pp.Dispose()
    End Sub

    ''' <summary>
    ''' The styles are declared As Object, so their properties are set late-bound.
    ''' </summary>
    Private Sub doc_NewPageStarted(ByVal sender As C1.C1PrintDocument.C1PrintDocument, ByVal e As C1.C1PrintDocument.NewPageStartedEventArgs) Handles doc.NewPageStarted
        Dim headerBackStyle As Object = New C1DocStyle(doc)
        headerBackStyle.ShapeLine = New LineDef(Color.LimeGreen, 1)
        headerBackStyle.ShapeFillColor = Color.Honeydew
        Dim footerBackStyle As Object = New C1DocStyle(doc)
        footerBackStyle.ShapeLine = New LineDef(Color.NavajoWhite, 1)
        footerBackStyle.ShapeFillColor = Color.PapayaWhip
        Dim newStyle As Object = New C1DocStyle(doc)
        newStyle.ShapeLine = New LineDef(Color.CadetBlue, 1)
        newStyle.ShapeFillColor = Color.AliceBlue

        With doc
            ' Drawing on the background layer keeps the bands behind the text and grid rendered on
            ' the page.
            .PageLayer = DocumentPageLayerEnum.Background
            Dim w As Double = .BodyAreaSize.Width
            Dim h1 As Double = .PageHeader.Height
            Dim h2 As Double = .BodyAreaSize.Height
            Dim h3 As Double = .PageFooter.Height

            ' The arguments follow a left, top, right, bottom pattern. With a 20 mm header and a
            ' 250 mm body, the bands span 0–20, 20–270 and 270–290 mm.
            .RenderDirectRectangle(0, 0, w, h1, headerBackStyle)
            .RenderDirectRectangle(0, h1, w, h1 + h2, newStyle)
            .RenderDirectRectangle(0, h1 + h2, w, h1 + h2 + h3, footerBackStyle)
            ' Switches back so later rendering in ShowGrid lands in the foreground.
            .PageLayer = DocumentPageLayerEnum.Foreground
        End With
    End Sub

    Public Sub InternalPrintGrid(ByVal flexgrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim pd As System.Drawing.Printing.PrintDocument = flexgrid.PrintParameters.PrintDocument
        With pd.DefaultPageSettings
            .Landscape = True
            ' Page margins are in hundredths of an inch, so 150 is 1.5 inches.
            .Margins.Left = 150
        End With
        flexgrid.PrintParameters.HeaderFont = New Font("Arial Black", 14, FontStyle.Bold)
        flexgrid.PrintParameters.FooterFont = New Font("Arial Narrow", 8, FontStyle.Italic)
        ' Tabs split the header and footer into sections, placing the date and the page text in
        ' the last section; {0} and {1} take the page number and page count.
        flexgrid.PrintGrid("VB Tutorial", C1.Win.C1FlexGrid.PrintGridFlags.FitToPage Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog, _
                            "VB Tutorial" & vbTab & vbTab & Format(Date.Now, "d"), vbTab & vbTab & "Page {0} of {1}")
    End Sub

#End Region

#Region "mnuCellMerge"
    ''' <summary>
    ''' Each click opens a new, non-modal instance as an MDI child.
    ''' </summary>
    Private Sub mnuCellMerge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCellMerge.Click
        Dim frm As New frmCellMerg
        frm.MdiParent = Me
        frm.Show()
    End Sub
#End Region

#Region "mnuXML"
    Private Sub mnuXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuXML.Click
        Dim frm As New frmXmlTree
        frm.MdiParent = Me
        frm.Show()
    End Sub
#End Region

#Region "mnuSubtotals"
    Private Sub mnuSubtotals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSubtotals.Click
        Dim frm As New frmSubtotals
        frm.MdiParent = Me
        frm.Show()
    End Sub
#End Region


End Class
