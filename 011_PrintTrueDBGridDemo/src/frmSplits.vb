' Lets the user pick how a bound grid is printed, then previews the grid or hands it to the parent
' window. Loading data fills the grid with every row of the products table, copies the grid's
' current print settings into the option controls, and only then enables the two print buttons.
' Both buttons first write the controls back into the grid's PrintInfo. SetPrintOpt and
' GetPrintOpt use matching index mappings, so a value read in and written back out is unchanged.
Imports C1.Win.C1TrueDBGrid
Imports System.Data.OleDb


Partial Public Class frmSplits
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	''' <summary>
	''' Turns off the options dialog and the progress form, so the preview uses only the settings
	''' taken from this form.
	''' </summary>
	Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
		With C1TrueDBGrid1.PrintInfo
			.ShowOptionsDialog = False
			.ShowProgressForm = False
         ' Runs before PrintPreview so that the preview reflects any edits made in the controls
         ' after loading.
         GetPrintOpt()
			.PrintPreview()
		End With

	End Sub

	Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
      GetPrintOpt()
      ' The form must be an MDI child of MainFrm, or the cast throws InvalidCastException.
      CType(MdiParent, MainFrm).ShowGrid(C1TrueDBGrid1)
   End Sub

   Private Sub btnGetData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetData.Click

      ' NWIND.MDB is read from this folder through the Jet provider. Fill opens the closed
      ' connection and closes it again when it is done.
      Dim sPath As String = "C:\Program files\ComponentOne Studio.NET\Common"

      Dim cn As New OleDbConnection
      Dim da As New OleDbDataAdapter
      Dim ds As New DataSet()
      cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Password="""";User ID=Admin;Data Source=" + sPath + "\NWIND.MDB;Mode=Share Deny None;Extended Properties="""";Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";Jet OLEDB:Engine Type=4;Jet OLEDB:Database Locking Mode=0;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:New Database Password="""";Jet OLEDB:Create System Database=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:SFP=False"
      da.SelectCommand = New OleDbCommand("Select * from products", cn)
      da.Fill(ds)
      ' An untyped Fill names its only result table "Table", so index 0 is the products query.
      C1TrueDBGrid1.DataSource = ds.Tables(0)

      ' Fills the controls from the grid's current PrintInfo. The print buttons become usable only
      ' after this step.
      SetPrintOpt()
      Button1.Enabled = True
      Button2.Enabled = True

    End Sub

    ''' <summary>
    ''' Loads the grid's print settings into the controls. PageBreak and FillAreaWidth become combo
    ''' indexes through the same mapping that GetPrintOpt reads them back with.
    ''' </summary>
    Private Sub SetPrintOpt()
		With C1TrueDBGrid1.PrintInfo
         chkColFooter.Checked = .RepeatColumnFooters
         chkColHeader.Checked = .RepeatColumnHeaders
         chkGridHeader.Checked = .RepeatGridHeader
         chkSplitHeader.Checked = .RepeatSplitHeaders
         ' The array position is the combo index. For example, a PageBreak numeric value of 2 is
         ' at position 1, so the second item is selected. A value not in the array gives -1, which
         ' leaves the combo with no selection.
         cmbBreak.SelectedIndex = Array.IndexOf(New Integer() {0, 2, 3}, CInt(.PageBreak))
         cmbLast.SelectedIndex = Array.IndexOf(New Integer() {0, 2, 1}, CInt(.FillAreaWidth))
         ' This assigns the enum value directly, so each combo position must equal the enum's
         ' numeric value. That is the same order GetPrintOpt uses.
         cmbVarRow.SelectedIndex = .VarRowHeight
         cmbWrap.SelectedIndex = .WrapText
         udMaxHeight.Value = Convert.ToDecimal(.MaxRowHeight)
		End With

	End Sub

   Private Sub GetPrintOpt()
		Dim pi As C1.Win.C1TrueDBGrid.PrintInfo = C1TrueDBGrid1.PrintInfo

      pi.RepeatColumnFooters = chkColFooter.Checked
      pi.RepeatColumnHeaders = chkColHeader.Checked
      pi.RepeatGridHeader = chkGridHeader.Checked
      pi.RepeatSplitHeaders = chkSplitHeader.Checked
      ' None of these Select blocks has a Case Else. When a combo has no selection (index -1), the
      ' matching PrintInfo property keeps its previous value.
      Select Case cmbBreak.SelectedIndex
         Case 0
            pi.PageBreak = C1.Win.C1TrueDBGrid.PrintInfo.PageBreaksEnum.ClipAtPage
         Case 1
            pi.PageBreak = C1.Win.C1TrueDBGrid.PrintInfo.PageBreaksEnum.OnSplit
         Case 2
            pi.PageBreak = C1.Win.C1TrueDBGrid.PrintInfo.PageBreaksEnum.OnColumn
      End Select
      Select Case cmbLast.SelectedIndex
         Case 0
            pi.FillAreaWidth = C1.Win.C1TrueDBGrid.PrintInfo.FillEmptyEnum.None
         Case 1
            pi.FillAreaWidth = C1.Win.C1TrueDBGrid.PrintInfo.FillEmptyEnum.ExtendLast
         Case 2
            pi.FillAreaWidth = C1.Win.C1TrueDBGrid.PrintInfo.FillEmptyEnum.ExtendAll
      End Select
		Select Case cmbVarRow.SelectedIndex
			Case 0
            pi.VarRowHeight = C1.Win.C1TrueDBGrid.PrintInfo.RowHeightEnum.FixedHeight
			Case 1
            pi.VarRowHeight = C1.Win.C1TrueDBGrid.PrintInfo.RowHeightEnum.VariableHeight
			Case 2
            pi.VarRowHeight = C1.Win.C1TrueDBGrid.PrintInfo.RowHeightEnum.RestrictedHeight
		End Select
		Select Case cmbWrap.SelectedIndex
			Case 0
            pi.WrapText = C1.Win.C1TrueDBGrid.PrintInfo.WrapTextEnum.GridSetting
			Case 1
            pi.WrapText = C1.Win.C1TrueDBGrid.PrintInfo.WrapTextEnum.Wrap
			Case 2
            pi.WrapText = C1.Win.C1TrueDBGrid.PrintInfo.WrapTextEnum.NoWrap
		End Select
      ' Convert.ToInt32 rounds a fractional Decimal to the nearest even integer, so 2.5 becomes 2.
      pi.MaxRowHeight = Convert.ToInt32(udMaxHeight.Value)

	End Sub

End Class
