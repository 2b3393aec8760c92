' Loads product rows into the form's dataset and then offers three ways to print the grid, each
' building a C1PrintDocument between StartDoc and EndDoc and showing it modally in a frmPreview.
' btnPrint renders DataGrid1 as a printable block whose page-break, row-height and header-repeat
' options come from the combo boxes, check box and rh. btnCtrlPrint renders the grid as a control
' image between styled text, with centered header and footer. btnSmart renders the entire form.
Option Strict On
Option Explicit On 

Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports C1.C1PrintDocument
Imports C1.C1PrintDocument.ControlPrinters

Public Class frmGrid1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub btnData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnData.Click
        ' Enabling the print buttons only after the fill ties printing to having loaded data.
        Adapter.Fill(Products1.Products)
        btnPrint.Enabled = True
        btnCtrlPrint.Enabled = True
        btnSmart.Enabled = True
    End Sub
    
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim doc As New C1PrintDocument
        doc.DefaultUnit = UnitTypeEnum.Twip
        doc.StartDoc()
        Dim dgPrintInfo As New DataGridPrintInfo()
        ' The combo index maps to the enum in list order; with no selection (-1) no case matches
        ' and PageBreak keeps its default.
        Select Case ComboBox1.SelectedIndex
            Case 0 : dgPrintInfo.PageBreak = DataGridPrintInfo.PageBreaksEnum.None
            Case 1 : dgPrintInfo.PageBreak = DataGridPrintInfo.PageBreaksEnum.SplitRow
            Case 2 : dgPrintInfo.PageBreak = DataGridPrintInfo.PageBreaksEnum.KeepRow
        End Select
        Select Case ComboBox2.SelectedIndex
            Case 0 : dgPrintInfo.VarRowHeight = DataGridPrintInfo.RowHeightEnum.FixedHeight
            Case 1 : dgPrintInfo.VarRowHeight = DataGridPrintInfo.RowHeightEnum.VariableHeight
            Case 2
                dgPrintInfo.VarRowHeight = DataGridPrintInfo.RowHeightEnum.RestrictedHeight
                ' The limit is read from rh only in the restricted case; CInt rounds to even, so
                ' 300.5 becomes 300.
                dgPrintInfo.MaxRowHeight = CInt(rh.Value)
        End Select


        dgPrintInfo.RepeatColumnHeaders = CheckBox1.Checked

        doc.RenderBlockText("This is text before MS DataGrid", 50, 30)
        ' The grid is sized to the full body width; the omitted argument keeps its default.
        doc.RenderBlockC1Printable(Me.DataGrid1, doc.BodyAreaSize.Width, , dgPrintInfo)
        doc.RenderBlockText("This is text after MS DataGrid", 50, 30)
        doc.EndDoc()

        Dim res As New frmPreview()
        res.C1PrintPreview1.Document = doc
        res.ShowDialog()
        ' Detaches the document from the preview control before the preview form is disposed.
        res.C1PrintPreview1.Document = Nothing
        res.Dispose()
    End Sub

    Private Sub btnCtrlPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtrlPrint.Click
        Dim doc As New C1PrintDocument
        Dim style As New C1DocStyle(doc)
        style.Font = New Font("Times New Roman", 14, FontStyle.Bold)
        style.TextColor = Color.Coral

        With doc
            ' Set before the header and footer heights below, so those heights are taken in twips.
            .DefaultUnit = UnitTypeEnum.Twip
            .PageHeader.Height = 20
            .PageFooter.Height = 20
            .PageHeader.RenderText.Style.TextAlignHorz() = AlignHorzEnum.Center
            .PageHeader.RenderText.Text = "Printing header...Page [@@PageNo@@] of [@@PageCount@@]"
            .PageFooter.RenderText.Style.TextAlignHorz() = AlignHorzEnum.Center
            .PageFooter.RenderText.Style.TextAlignVert() = AlignVertEnum.Center
            .PageFooter.RenderText.Text = "Printing footer...Page [@@PageNo@@] of [@@PageCount@@]"
            .StartDoc()
            .RenderBlockText("Here we can print DataGrid as a simple control.", _
                style)
            .RenderBlockText(" ")
            ' Prints the grid as it appears on screen, so only the rows visible in the control are
            ' shown.
            .RenderBlockControlImage(Me.DataGrid1)
            .RenderBlockText(" ")
            .RenderBlockText("This is text after DataGrid.", _
                style)
            .EndDoc()
        End With

        Dim res As New frmPreview()
        res.C1PrintPreview1.Document = doc
        res.ShowDialog()
        res.Dispose()

        Return
    End Sub

    Private Sub frmGrid1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Giving both combos a selection makes each Select Case in btnPrint_Click match a case.
        ComboBox1.SelectedIndex = 0
        ComboBox2.SelectedIndex = 0
    End Sub

    Private Sub btnSmart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSmart.Click
        Dim doc As New C1PrintDocument
        With doc
            .DefaultUnit = UnitTypeEnum.Twip
            .PageHeader.Height = 10
            .PageFooter.Height = 10
            .StartDoc()
            ' Passing Me renders the whole form, not just the grid.
            .RenderBlockControlSmart(Me)
            .EndDoc()
        End With

        Dim res As New frmPreview()
        res.C1PrintPreview1.Document = doc
        res.ShowDialog()
        res.C1PrintPreview1.Document = Nothing
        res.Dispose()
    End Sub
End Class
