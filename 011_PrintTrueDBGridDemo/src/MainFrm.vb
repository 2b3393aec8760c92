' An MDI main form that opens a new child demo window for each menu click, and can print a given
' grid into the shared print document `doc` before showing it in a modal preview. `ShowGrid` sets
' up the page header and footer, then writes a title, the grid and closing text between `StartDoc`
' and `EndDoc`. While that runs, `doc_NewPageStarted` paints coloured header, body and footer
' backgrounds on each new page. `doc` holds the state both methods share.
Partial Public Class MainFrm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Each click builds a fresh child, so repeated clicks open several independent windows inside
    ''' this parent.
    ''' </summary>
    Private Sub mnuViews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViews.Click
        Dim nfrm As frmViews = New frmViews()
        nfrm.MdiParent = Me
        nfrm.Show()
    End Sub

    Private Sub mnuOutline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOutline.Click
        Dim nfrm As frmOutlook = New frmOutlook()
        nfrm.MdiParent = Me
        nfrm.Show()

    End Sub

    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions.Click
        Dim nfrm As frmSplits = New frmSplits()
        nfrm.MdiParent = Me
        nfrm.Show()

    End Sub

    Public Sub ShowGrid(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Dim documentStyle As New C1.C1PrintDocument.C1DocStyle(Me.doc)
        documentStyle.ShapeLine = New C1.C1PrintDocument.LineDef(Color.NavajoWhite, 1)
        documentStyle.ShapeFillColor = Color.PapayaWhip
        documentStyle.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Right
        documentStyle.Font = New Font("Times New Roman", 14, FontStyle.Bold)
        documentStyle.TextColor = Color.Coral

        With Me.doc

            ' reserve the room for the page header and footer
            .DefaultUnit = C1.C1PrintDocument.UnitTypeEnum.Mm
            ' The heights count as millimetres only because `DefaultUnit` is set just before them.
            .PageHeader.Height = 20
            .PageFooter.Height = 20
            .PageHeader.RenderText.Style.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Center
            ' The bracketed tags sit in the text so each page's header can show its own page
            ' number and the total.
            .PageHeader.RenderText.Text = "Printing header...Page [@@PageNo@@] of [@@PageCount@@]"
            .PageFooter.RenderText.Style.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Center
            .PageFooter.RenderText.Style.TextAlignVert = C1.C1PrintDocument.AlignVertEnum.Center
            .PageFooter.RenderText.Text = "Printing footer...Page [@@PageNo@@] of [@@PageCount@@]"

            ' Pages begin after this call, so `doc_NewPageStarted` fires while the blocks below
            ' are rendered.
            .StartDoc()
            .RenderBlockText("Here we can print C1TrueDBGrid.", documentStyle)
            .RenderBlockText(" ")
            ' The grid gets the body area less 30 mm in each direction. The omitted argument keeps
            ' its default.
            .RenderBlockC1Printable(grid, _
            .BodyAreaSize.Width - 30, _
            .BodyAreaSize.Height - 30, , _
            documentStyle)
            .RenderBlockText(" ")
            .RenderBlockText("This is text after C1TrueDBGrid.", documentStyle)
            .EndDoc()
        End With

        ' `ShowDialog` blocks, so the detach and dispose below run only after the user closes the
        ' preview.
        Dim prwForm As New frmPreview
        prwForm.C1PrintPreview1.Document = doc
        prwForm.ShowDialog()
        ' Unhooking `doc` before disposal leaves the disposed form holding no reference to the
        ' shared document.
        prwForm.C1PrintPreview1.Document = Nothing
        prwForm.Dispose()

    End Sub

    ''' <summary>
    ''' Every page gets the same three backgrounds, because the styles are rebuilt on each call.
    ''' </summary>
    Private Sub doc_NewPageStarted(ByVal sender As C1.C1PrintDocument.C1PrintDocument, ByVal e As C1.C1PrintDocument.NewPageStartedEventArgs) Handles doc.NewPageStarted

        ' bright green background of the header
        Dim styleHeader As Object = New C1.C1PrintDocument.C1DocStyle(Me.doc)
        styleHeader.ShapeLine = New C1.C1PrintDocument.LineDef(Color.LimeGreen, 1)
        styleHeader.ShapeFillColor = Color.Honeydew

        ' light orange footer background
        Dim styleFooter As Object = New C1.C1PrintDocument.C1DocStyle(Me.doc)
        styleFooter.ShapeLine = New C1.C1PrintDocument.LineDef(Color.NavajoWhite, 1)
        styleFooter.ShapeFillColor = Color.PapayaWhip
        ' light blue body background
        Dim styleBody As Object = New C1.C1PrintDocument.C1DocStyle(Me.doc)
        styleBody.ShapeLine = New C1.C1PrintDocument.LineDef(Color.CadetBlue, 1)
        styleBody.ShapeFillColor = Color.AliceBlue

        With Me.doc
            ' Drawing on the background layer keeps these rectangles underneath the page's text
            ' and grid.
            .PageLayer = C1.C1PrintDocument.DocumentPageLayerEnum.Background
            Dim width As Double = .BodyAreaSize.Width
            Dim headerHeight As Double = .PageHeader.Height
            Dim bodyHeight As Double = .BodyAreaSize.Height
            Dim footerHeight As Double = .PageFooter.Height

            ' The rectangles stack by their y positions. For example, with a 20 mm header the body
            ' starts at 20, and the footer starts at 20 plus the body height.
            .RenderDirectRectangle(0, 0, width, headerHeight, styleHeader)
            .RenderDirectRectangle(0, headerHeight, width, headerHeight + bodyHeight, styleBody)
            .RenderDirectRectangle(0, headerHeight + bodyHeight, width, headerHeight + bodyHeight + footerHeight, styleFooter)
            ' Switching back to the foreground means content rendered after this event is not
            ' drawn into the background.
            .PageLayer = C1.C1PrintDocument.DocumentPageLayerEnum.Foreground
        End With
    End Sub

End Class
