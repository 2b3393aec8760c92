<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGrid2
#Region "Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then

            If Not components Is Nothing Then
                components.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnSmart As System.Windows.Forms.Button
    Friend WithEvents btnPrintGrid As System.Windows.Forms.Button
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnPrintCtrl As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnPrintForm As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.btnSmart = New System.Windows.Forms.Button
        Me.btnPrintGrid = New System.Windows.Forms.Button
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox
        Me.btnPrintCtrl = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnPrintForm = New System.Windows.Forms.Button
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.PrintControl.My.Resources.Resources.dottedpen
        Me.PictureBox1.Location = New System.Drawing.Point(312, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(120, 120)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'btnSmart
        '
        Me.btnSmart.Location = New System.Drawing.Point(16, 144)
        Me.btnSmart.Name = "btnSmart"
        Me.btnSmart.TabIndex = 0
        Me.btnSmart.Text = "RenderBlockControlSmart"
        '
        'btnPrintGrid
        '
        Me.btnPrintGrid.Location = New System.Drawing.Point(16, 32)
        Me.btnPrintGrid.Name = "btnPrintGrid"
        Me.btnPrintGrid.TabIndex = 4
        Me.btnPrintGrid.Text = "DataGrid"
        '
        'DataGrid1
        '
        Me.DataGrid1.Location = New System.Drawing.Point(16, 32)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.Size = New System.Drawing.Size(296, 216)
        Me.DataGrid1.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckedListBox1)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.DataGrid1)
        Me.Panel1.Location = New System.Drawing.Point(160, 32)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(448, 272)
        Me.Panel1.TabIndex = 6
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.Items.AddRange(New Object() {"Download PrintControl", "Utilize all features of the PrintControl", "Try out each feature, building the test project, CTestGrid2", "Refer back to this CTestGrid2 to see the source code on how each feature", "was implemented.", "Finally, register the PrintControl and use it thoroughly in your projects."})
        Me.CheckedListBox1.Location = New System.Drawing.Point(312, 144)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(120, 109)
        Me.CheckedListBox1.TabIndex = 2
        '
        'btnPrintCtrl
        '
        Me.btnPrintCtrl.Location = New System.Drawing.Point(16, 64)
        Me.btnPrintCtrl.Name = "btnPrintCtrl"
        Me.btnPrintCtrl.TabIndex = 3
        Me.btnPrintCtrl.Text = "Form Controls"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnPrintForm)
        Me.Panel2.Controls.Add(Me.btnPrintCtrl)
        Me.Panel2.Controls.Add(Me.btnPrintGrid)
        Me.Panel2.Controls.Add(Me.btnSmart)
        Me.Panel2.Location = New System.Drawing.Point(16, 32)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(136, 176)
        Me.Panel2.TabIndex = 7
        '
        'btnPrintForm
        '
        Me.btnPrintForm.Location = New System.Drawing.Point(16, 104)
        Me.btnPrintForm.Name = "btnPrintForm"
        Me.btnPrintForm.TabIndex = 6
        Me.btnPrintForm.Text = "Form Print"
        '
        'frmGrid2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(624, 334)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmGrid2"
        Me.Text = "Printing a PictureBox, DataGrid, CheckBoxList, and the Form itself"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
