' Shows large-freight orders in a grid and lets the user switch how records are laid out before
' printing. Whatever code creates the form can set pb; it is applied as the page-break mode each
' time data is loaded. The radio buttons change the grid's DataView, and the print button adds a
' styled page header and footer before previewing. The second button passes the grid to the MDI
' parent.
Imports C1.Win.C1TrueDBGrid
Imports System.Data.OleDb

Partial Public Class frmViews
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	''' <summary>
	''' Holds the enum's default (zero) value until someone assigns it. It is read only in
	''' btnGetData_Click.
	''' </summary>
	Public pb As C1.Win.C1TrueDBGrid.PrintInfo.PageBreaksEnum

	Private Sub optNormal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMultiline.CheckedChanged, optInverted.CheckedChanged, optCard.CheckedChanged, optNormal.CheckedChanged
		Dim rb As Control = (CType(sender, Control))
		' Matches on the caption text, not on the control, so renaming a button breaks this
		' mapping. Unmatched text does nothing. Checked is not tested, so a button being cleared
		' also applies its own view.
		Select Case rb.Text
			Case "Normal"
				C1TrueDBGrid1.DataView = C1.Win.C1TrueDBGrid.DataViewEnum.Normal
			Case "Inverted"
				C1TrueDBGrid1.DataView = C1.Win.C1TrueDBGrid.DataViewEnum.Inverted
			Case "Card"
				C1TrueDBGrid1.DataView = C1.Win.C1TrueDBGrid.DataViewEnum.Form
            ' The red heading and record-selector colours on split 0 are never reset when another
            ' view is chosen.
            C1TrueDBGrid1.Splits(0).HeadingStyle.BackColor = Color.IndianRed
            C1TrueDBGrid1.Splits(0).RecordSelectorStyle.BackColor = Color.IndianRed
			Case "Multiline"
				C1TrueDBGrid1.DataView = C1.Win.C1TrueDBGrid.DataViewEnum.MultipleLines

		End Select
	End Sub

    Private Sub btnGetData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetData.Click
        Dim sPath As String = "C:\Program files\ComponentOne Studio.NET\Common"

        Dim cn As New OleDbConnection
        Dim da As New OleDbDataAdapter
        Dim ds As New DataSet()
        cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Password="""";User ID=Admin;Data Source=" + sPath + "\NWIND.MDB;Mode=Share Deny None;Extended Properties="""";Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";Jet OLEDB:Engine Type=4;Jet OLEDB:Database Locking Mode=0;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:New Database Password="""";Jet OLEDB:Create System Database=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:SFP=False"
        da.SelectCommand = New OleDbCommand("Select * from Orders where ShipVia=3 and Freight>300", cn)
        da.Fill(ds)
        C1TrueDBGrid1.DataSource = ds.Tables(0)

        ' Applied after binding, so pb takes effect even if binding resets the print settings.
        C1TrueDBGrid1.PrintInfo.PageBreak = pb

        Button1.Enabled = True
        Button2.Enabled = True

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim stl As New Style
        ' This 18-point serif style is used only for the page header; the footer keeps its default
        ' style.
        stl.Font = New Font(FontFamily.GenericSerif, 18)

        With C1TrueDBGrid1.PrintInfo
            .PageFooter = "This is a footer"
            .PageHeaderStyle = stl
            .PageHeaderHeight = 70
            ' The \p and \P sequences are page-number placeholders that the grid fills in when it
            ' prints.
            .PageHeader = "This is page \p of \P"
            .PageFooterHeight = 100
            .RepeatGridHeader = True
            .RepeatColumnHeaders = True
            .UseGridColors = True
            .PrintPreview()
        End With
    End Sub
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' As in frmSplits, this needs MainFrm as the MDI parent, otherwise the cast throws.
        CType(MdiParent, MainFrm).ShowGrid(C1TrueDBGrid1)
    End Sub

End Class
