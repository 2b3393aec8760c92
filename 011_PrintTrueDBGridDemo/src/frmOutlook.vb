' Loads orders from an Access database into a grid shown in group-by view, then offers two ways to
' print it. One path uses the grid's own print preview with a styled header and footer; the other
' builds a print document with a title and the grid and shows it in a separate preview form. Both
' print buttons are enabled only after data loads, so both print paths run against a bound grid.
Imports C1.Win.C1TrueDBGrid
Imports C1.C1PrintDocument
Imports System.Drawing.Printing

Public Class frmOutlook
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call
	End Sub

	''' <summary>
	''' Read only when data is loaded, so changing it afterwards affects printing only after the
	''' next load.
	''' </summary>
	Public pb As PrintInfo.PageBreaksEnum

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Dim st As New Style()
		st.Font = New Font(FontFamily.GenericSerif, 18)
		With C1TrueDBGrid1.PrintInfo
			.PageFooter = "This is a footer"
			.PageHeaderStyle = st
			.PageHeaderHeight = 70
			' The grid's print engine fills in the page placeholders in this text when it renders
			' each page header.
			.PageHeader = "This is page \p of \P"
			.PageFooterHeight = 100
			.RepeatGridHeader = True
			.RepeatColumnHeaders = True
			.UseGridColors = True
			.PrintPreview()
		End With
	End Sub

	Private Sub btnGetData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetData.Click
		' Set up the path and new data adapter object
		Dim strFolder As String = "C:\Program files\ComponentOne Studio.NET\Common"
		Dim objConn As New System.Data.OleDb.OleDbConnection()
		Dim daOrders As New System.Data.OleDb.OleDbDataAdapter()
		Dim dsOrders As New DataSet()

		' Adjust the string to fit your configuration
		objConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Password=""" & _
			"" & """;User ID=Admin;Data Source=" & _
			strFolder & "\NWIND.MDB" & ";Mode=Share Deny None;Extended Properties=""" & _
			"" & """;Jet OLEDB:System database=""" & _
			"" & """;Jet OLEDB:Registry Path=""" & _
			"" & """;Jet OLEDB:Database Password=""" & _
			"" & """;Jet OLEDB:Engine Type=4;Jet OLEDB:Database Locking Mode=0" & _
			";Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Global Bulk Transactions=1" & _
			";Jet OLEDB:New Database Password=""" & _
			"" & """;Jet OLEDB:Create System Database=False;Jet OLEDB:Encrypt Database" & _
			"=False;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact With" & _
			"out Replica Repair=False;Jet OLEDB:SFP=False"

		Dim strSQL As String = "Select * from Orders where ShipVia=3"
		daOrders.SelectCommand = New OleDb.OleDbCommand(strSQL, objConn)

		' Fill opens and closes the connection itself; if the database file is missing it throws,
		' and the print buttons stay disabled.
		daOrders.Fill(dsOrders)

		C1TrueDBGrid1.DataSource = dsOrders.Tables(0)
		C1TrueDBGrid1.DataView = DataViewEnum.GroupBy
		C1TrueDBGrid1.RecordSelectors = False
		C1TrueDBGrid1.AllowColSelect = False
		C1TrueDBGrid1.PrintInfo.PageBreak = Me.pb

		Button1.Enabled = True
		Button2.Enabled = True
	End Sub

	Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
		Dim doc As C1PrintDocument = New C1PrintDocument()

		With doc
			.DefaultUnit = UnitTypeEnum.Inch

			.StartDoc()
			.RenderBlockText("This is C1TrueDBGrid")
			' Passing the body width in inches, set above, makes the grid render to fit the page
			' width.
			.RenderBlockC1Printable(C1TrueDBGrid1, .BodyAreaSize.Width)
			.EndDoc()
		End With
		' Show the document in the preview window
		Dim pp As New frmPreview()
		pp.C1PrintPreview1.Document = doc
		pp.ShowDialog()
		' A form shown with ShowDialog is not disposed on close, so it is released here.
		pp.Dispose()
	End Sub
End Class
