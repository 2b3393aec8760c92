Partial Class frmSplits
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents C1TrueDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents groupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSplitHeader As System.Windows.Forms.CheckBox
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents label9 As System.Windows.Forms.Label
	Friend WithEvents chkColHeader As System.Windows.Forms.CheckBox
	Friend WithEvents chkColFooter As System.Windows.Forms.CheckBox
	Friend WithEvents label6 As System.Windows.Forms.Label
	Friend WithEvents cmbBreak As System.Windows.Forms.ComboBox
	Friend WithEvents cmbLast As System.Windows.Forms.ComboBox
	Friend WithEvents label7 As System.Windows.Forms.Label
	Friend WithEvents label8 As System.Windows.Forms.Label
	Friend WithEvents cmbWrap As System.Windows.Forms.ComboBox
	Friend WithEvents label5 As System.Windows.Forms.Label
	Friend WithEvents cmbVarRow As System.Windows.Forms.ComboBox
	Friend WithEvents udMaxHeight As System.Windows.Forms.NumericUpDown
	Friend WithEvents chkGridHeader As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.C1TrueDBGrid1 = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnGetData = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.groupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkColHeader = New System.Windows.Forms.CheckBox()
        Me.chkColFooter = New System.Windows.Forms.CheckBox()
        Me.chkGridHeader = New System.Windows.Forms.CheckBox()
        Me.chkSplitHeader = New System.Windows.Forms.CheckBox()
        Me.label6 = New System.Windows.Forms.Label()
        Me.cmbBreak = New System.Windows.Forms.ComboBox()
        Me.label7 = New System.Windows.Forms.Label()
        Me.cmbLast = New System.Windows.Forms.ComboBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.cmbVarRow = New System.Windows.Forms.ComboBox()
        Me.label8 = New System.Windows.Forms.Label()
        Me.cmbWrap = New System.Windows.Forms.ComboBox()
        Me.label9 = New System.Windows.Forms.Label()
        Me.udMaxHeight = New System.Windows.Forms.NumericUpDown()
        CType(Me.udMaxHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBox3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1TrueDBGrid1
        '
        Me.C1TrueDBGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1TrueDBGrid1.Name = "C1TrueDBGrid1"
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.btnGetData, Me.Button1, Me.Button2, Me.groupBox3})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(760, 152)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 72)
        Me.Label1.Text = "Products. Get the data, set the printing options, then preview."
        '
        'btnGetData
        '
        Me.btnGetData.Location = New System.Drawing.Point(8, 88)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(160, 24)
        Me.btnGetData.Text = "Get data"
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(176, 88)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(160, 24)
        Me.Button1.Text = "Preview (grid's PrintInfo)"
        '
        'Button2
        '
        Me.Button2.Enabled = False
        Me.Button2.Location = New System.Drawing.Point(176, 120)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(160, 24)
        Me.Button2.Text = "Preview (document)"
        '
        'groupBox3
        '
        Me.groupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkColHeader, Me.chkColFooter, Me.chkGridHeader, Me.chkSplitHeader, Me.label6, Me.cmbBreak, Me.label7, Me.cmbLast, Me.label5, Me.cmbVarRow, Me.label8, Me.cmbWrap, Me.label9, Me.udMaxHeight})
        Me.groupBox3.Location = New System.Drawing.Point(344, 0)
        Me.groupBox3.Name = "groupBox3"
        Me.groupBox3.Size = New System.Drawing.Size(408, 148)
        Me.groupBox3.Text = "Printing options"
        '
        'chkColHeader
        '
        Me.chkColHeader.Location = New System.Drawing.Point(8, 16)
        Me.chkColHeader.Name = "chkColHeader"
        Me.chkColHeader.Size = New System.Drawing.Size(160, 20)
        Me.chkColHeader.Text = "Repeat column headers"
        '
        'chkColFooter
        '
        Me.chkColFooter.Location = New System.Drawing.Point(8, 40)
        Me.chkColFooter.Name = "chkColFooter"
        Me.chkColFooter.Size = New System.Drawing.Size(160, 20)
        Me.chkColFooter.Text = "Repeat column footers"
        '
        'chkGridHeader
        '
        Me.chkGridHeader.Location = New System.Drawing.Point(8, 64)
        Me.chkGridHeader.Name = "chkGridHeader"
        Me.chkGridHeader.Size = New System.Drawing.Size(160, 20)
        Me.chkGridHeader.Text = "Repeat grid header"
        '
        'chkSplitHeader
        '
        Me.chkSplitHeader.Location = New System.Drawing.Point(8, 88)
        Me.chkSplitHeader.Name = "chkSplitHeader"
        Me.chkSplitHeader.Size = New System.Drawing.Size(160, 20)
        Me.chkSplitHeader.Text = "Repeat split headers"
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(176, 18)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(90, 20)
        Me.label6.Text = "Page break"
        '
        'cmbBreak (items in the order of GetPrintOpt's mapping: values 0, 2, 3)
        '
        Me.cmbBreak.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBreak.Items.AddRange(New Object() {"Clip at page edge", "On each split", "Between columns"})
        Me.cmbBreak.Location = New System.Drawing.Point(268, 16)
        Me.cmbBreak.Name = "cmbBreak"
        Me.cmbBreak.Size = New System.Drawing.Size(132, 21)
        '
        'label7
        '
        Me.label7.Location = New System.Drawing.Point(176, 44)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(90, 20)
        Me.label7.Text = "Fill page width"
        '
        'cmbLast (items in the order of GetPrintOpt's mapping: values 0, 2, 1)
        '
        Me.cmbLast.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLast.Items.AddRange(New Object() {"None", "Extend last column", "Extend all columns"})
        Me.cmbLast.Location = New System.Drawing.Point(268, 42)
        Me.cmbLast.Name = "cmbLast"
        Me.cmbLast.Size = New System.Drawing.Size(132, 21)
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(176, 70)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(90, 20)
        Me.label5.Text = "Row height"
        '
        'cmbVarRow
        '
        Me.cmbVarRow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVarRow.Items.AddRange(New Object() {"Fixed", "Fit to text", "Fit up to maximum"})
        Me.cmbVarRow.Location = New System.Drawing.Point(268, 68)
        Me.cmbVarRow.Name = "cmbVarRow"
        Me.cmbVarRow.Size = New System.Drawing.Size(132, 21)
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(176, 96)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(90, 20)
        Me.label8.Text = "Wrap text"
        '
        'cmbWrap
        '
        Me.cmbWrap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWrap.Items.AddRange(New Object() {"As in the grid", "Wrap", "No wrap"})
        Me.cmbWrap.Location = New System.Drawing.Point(268, 94)
        Me.cmbWrap.Name = "cmbWrap"
        Me.cmbWrap.Size = New System.Drawing.Size(132, 21)
        '
        'label9
        '
        Me.label9.Location = New System.Drawing.Point(176, 122)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(90, 20)
        Me.label9.Text = "Max row height"
        '
        'udMaxHeight
        '
        Me.udMaxHeight.Location = New System.Drawing.Point(268, 120)
        Me.udMaxHeight.Maximum = New Decimal(1000)
        Me.udMaxHeight.Minimum = New Decimal(0)
        Me.udMaxHeight.Name = "udMaxHeight"
        Me.udMaxHeight.Size = New System.Drawing.Size(132, 20)
        '
        'frmSplits
        '
        Me.ClientSize = New System.Drawing.Size(760, 400)
        Me.Controls.Add(Me.C1TrueDBGrid1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmSplits"
        Me.Text = "Printing options"
        CType(Me.udMaxHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBox3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
#End Region

End Class
