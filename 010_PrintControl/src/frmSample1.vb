''' <summary>
''' Builds a print document that shows this form as an image between two lines of styled text, then
''' shows it in a modal preview. The click handler sets units, header and footer before StartDoc,
''' renders the blocks, closes with EndDoc, and only then passes the finished document to the
''' preview form.
''' </summary>
Public Class frmSample1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Dim Doc As New C1.C1PrintDocument.C1PrintDocument
        Dim Style As New C1.C1PrintDocument.C1DocStyle(Doc)
        Style.Font = New Font("Times New Roman", 14, FontStyle.Bold)
        Style.TextColor = Color.Coral

        With Doc
            .DefaultUnit = C1.C1PrintDocument.UnitTypeEnum.Mm
            .PageHeader.Height = 20
            .PageFooter.Height = 20
            .PageHeader.RenderText.Style.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Center
            ' The [@@PageNo@@] and [@@PageCount@@] tags are filled in on each page, so the first
            ' of two pages reads "Page 1 of 2".
            .PageHeader.RenderText.Text = "Printing header...Page [@@PageNo@@] of [@@PageCount@@]"
            .PageFooter.RenderText.Style.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Center
            .PageFooter.RenderText.Style.TextAlignVert = C1.C1PrintDocument.AlignVertEnum.Center
            .PageFooter.RenderText.Text = "Printing footer...Page [@@PageNo@@] of [@@PageCount@@]"

            .StartDoc()

            .RenderBlockText("Here we can print sample form.", Style)
            .RenderBlockText(" ")
            .RenderBlockControlImage(Me) 'THIS LINE PRINTS FORM IMAGE
            .RenderBlockText(" ")
            .RenderBlockText("This is text after sample form.", Style)

            .EndDoc()

        End With

        Dim PreviewForm As New frmPreview
        PreviewForm.C1PrintPreview1.Document = Doc
        PreviewForm.ShowDialog()
        ' ShowDialog does not dispose the form when it closes, so it is disposed here.
        PreviewForm.Dispose()

    End Sub
End Class
