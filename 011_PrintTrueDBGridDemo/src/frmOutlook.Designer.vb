<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOutlook
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

    Friend WithEvents C1TrueDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.Container


	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.C1TrueDBGrid1 = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.btnGetData = New System.Windows.Forms.Button()
		Me.Button1 = New System.Windows.Forms.Button()
		Me.Button2 = New System.Windows.Forms.Button()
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
		Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.btnGetData, Me.Button1, Me.Button2})
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(700, 72)
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(8, 8)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(300, 56)
		Me.Label1.Text = "Orders shipped by Federal Shipping. Get the data, drag a column header onto the grouping area to group the orders, then preview."
		'
		'btnGetData
		'
		Me.btnGetData.Location = New System.Drawing.Point(320, 8)
		Me.btnGetData.Name = "btnGetData"
		Me.btnGetData.Size = New System.Drawing.Size(100, 24)
		Me.btnGetData.Text = "Get data"
		'
		'Button1
		'
		Me.Button1.Enabled = False
		Me.Button1.Location = New System.Drawing.Point(432, 8)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(160, 24)
		Me.Button1.Text = "Preview (grid's PrintInfo)"
		'
		'Button2
		'
		Me.Button2.Enabled = False
		Me.Button2.Location = New System.Drawing.Point(432, 40)
		Me.Button2.Name = "Button2"
		Me.Button2.Size = New System.Drawing.Size(160, 24)
		Me.Button2.Text = "Preview (document)"
		'
		'frmOutlook
		'
		Me.ClientSize = New System.Drawing.Size(700, 400)
		Me.Controls.Add(Me.C1TrueDBGrid1)
		Me.Controls.Add(Me.Panel1)
		Me.Name = "frmOutlook"
		Me.Text = "Outline grouping"
		Me.Panel1.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub

End Class
