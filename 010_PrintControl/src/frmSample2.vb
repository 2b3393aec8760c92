''' <summary>
''' Lets the user pick a birthday month from a list, which moves the calendar to that month, and
''' prints a greeting document. The document holds instructions, images of the list, the calendar
''' and the name box, and a greeting. Printing sets up page layout, opens the document and paints a
''' shaded rectangle on the background layer. It then renders foreground text and control images,
''' closes the document and previews it modally.
''' </summary>
Public Class frmSample2
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' List positions map to months by adding one, so index 2 selects March 1 of the current
        ' year; a selected item is assumed.
        Dim MonthDate As New Date(Date.Now.Year, ListBox1.SelectedIndex + 1, 1)
        MonthCalendar1.SetDate(MonthDate)
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Dim Doc As New C1.C1PrintDocument.C1PrintDocument
        Dim Style As New C1.C1PrintDocument.C1DocStyle(Doc)
        Style.Font = New Font("Times New Roman", 14, FontStyle.Bold)
        Style.TextColor = Color.DarkRed
        Style.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Right

        Dim StyleList As New C1.C1PrintDocument.C1DocStyle(Doc)
        StyleList.Font = New Font("Times New Roman", 12, FontStyle.Regular)
        StyleList.TextColor = Color.ForestGreen
        StyleList.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Left

        With Doc
            .DefaultUnit = C1.C1PrintDocument.UnitTypeEnum.Mm
            ' Because DefaultUnit is millimetres, the header and footer each take 10 mm.
            .PageHeader.Height = 10
            .PageFooter.Height = 10
            .PageHeader.RenderText.Style.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Center
            .PageHeader.RenderText.Text = "Printing header...Page [@@PageNo@@] of [@@PageCount@@]"
            .PageFooter.RenderText.Style.TextAlignHorz = C1.C1PrintDocument.AlignHorzEnum.Center
            .PageFooter.RenderText.Style.TextAlignVert = C1.C1PrintDocument.AlignVertEnum.Center
            .PageFooter.RenderText.Text = "Printing footer...Page [@@PageNo@@] of [@@PageCount@@]"

            .StartDoc()

            Dim StyleRect As Object
            StyleRect = New C1.C1PrintDocument.C1DocStyle(Doc)
            StyleRect.ShapeLine = New C1.C1PrintDocument.LineDef(Color.CadetBlue, 1)
            StyleRect.ShapeFillColor = Color.AliceBlue

            With Doc
                ' Drawing on the background layer puts the rectangle behind the text and images
                ' rendered afterwards; switching back to Foreground below keeps later blocks off
                ' that layer.
                .PageLayer = C1.C1PrintDocument.DocumentPageLayerEnum.Background

                Dim x2 As Double = .BodyAreaSize.Width
                ' The rectangle starts below the header, so with a 10 mm header it runs from y 10
                ' to 10 plus the body height, across the full body width.
                Dim y As Double = .PageHeader.Height
                Dim y2 As Double = y + .BodyAreaSize.Height

                .RenderDirectRectangle(0, y, x2, y2, StyleRect)

                .PageLayer = C1.C1PrintDocument.DocumentPageLayerEnum.Foreground
            End With

            'RENDER IMAGE AND TEXT
            StyleList.Spacing.Left = 10 'Indent from left

            .RenderBlockText("How to get happy birthday", Style)
            .RenderBlockText(" ")
            .RenderBlockText("In this control you must select a month of your birthday", StyleList)
            .RenderBlockControlImage(ListBox1, , , StyleList) 'PRINT IMAGE

            .RenderBlockText(" ")
            .RenderBlockText("Here you must select a day of your birthday", StyleList)
            .RenderBlockControlImage(MonthCalendar1, , , StyleList) 'PRINT IMAGE

            .RenderBlockText(" ")
            .RenderBlockText("Here you must enter your name", StyleList)
            .RenderBlockControlImage(TextBox1, , , StyleList) 'PRINT IMAGE

            .RenderBlockText(" ")
            ' The name is read from TextBox1 at print time, so an empty box yields just "! Happy
            ' birthday to you."
            .RenderBlockText(TextBox1.Text & "! Happy birthday to you.", Style)

            .EndDoc()

        End With

        Dim PreviewForm As New frmPreview
        PreviewForm.C1PrintPreview1.Document = Doc
        PreviewForm.ShowDialog()
        ' The preview form is disposed after its modal dialog closes, since ShowDialog leaves it
        ' undisposed.
        PreviewForm.Dispose()

    End Sub
End Class
