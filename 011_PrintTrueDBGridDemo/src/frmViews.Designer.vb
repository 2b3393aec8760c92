Partial Class frmViews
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
    Private components As System.ComponentModel.Container

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optNormal As System.Windows.Forms.RadioButton
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents optInverted As System.Windows.Forms.RadioButton
    Friend WithEvents optCard As System.Windows.Forms.RadioButton
    Friend WithEvents optMultiline As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents C1TrueDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        ' The grid comes first: setting a radio button's Checked runs the handler that sets its DataView.
        Me.C1TrueDBGrid1 = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnGetData = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optNormal = New System.Windows.Forms.RadioButton()
        Me.optInverted = New System.Windows.Forms.RadioButton()
        Me.optCard = New System.Windows.Forms.RadioButton()
        Me.optMultiline = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1TrueDBGrid1
        '
        Me.C1TrueDBGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1TrueDBGrid1.Name = "C1TrueDBGrid1"
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.btnGetData, Me.GroupBox1, Me.Button1, Me.Button2})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(700, 96)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 80)
        Me.Label1.Text = "Orders shipped by Federal Shipping with freight over 300, shown in four views. Get the data, choose a view, then preview."
        '
        'btnGetData
        '
        Me.btnGetData.Location = New System.Drawing.Point(216, 8)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(100, 24)
        Me.btnGetData.Text = "Get data"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.optNormal, Me.optInverted, Me.optCard, Me.optMultiline})
        Me.GroupBox1.Location = New System.Drawing.Point(328, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(184, 84)
        Me.GroupBox1.Text = "View"
        '
        'optNormal
        '
        Me.optNormal.Location = New System.Drawing.Point(8, 20)
        Me.optNormal.Name = "optNormal"
        Me.optNormal.Size = New System.Drawing.Size(80, 24)
        Me.optNormal.Text = "Normal"
        Me.optNormal.Checked = True
        '
        'optInverted
        '
        Me.optInverted.Location = New System.Drawing.Point(96, 20)
        Me.optInverted.Name = "optInverted"
        Me.optInverted.Size = New System.Drawing.Size(80, 24)
        Me.optInverted.Text = "Inverted"
        '
        'optCard
        '
        Me.optCard.Location = New System.Drawing.Point(8, 50)
        Me.optCard.Name = "optCard"
        Me.optCard.Size = New System.Drawing.Size(80, 24)
        Me.optCard.Text = "Card"
        '
        'optMultiline
        '
        Me.optMultiline.Location = New System.Drawing.Point(96, 50)
        Me.optMultiline.Name = "optMultiline"
        Me.optMultiline.Size = New System.Drawing.Size(80, 24)
        Me.optMultiline.Text = "Multiline"
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(524, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(160, 24)
        Me.Button1.Text = "Preview (grid's PrintInfo)"
        '
        'Button2
        '
        Me.Button2.Enabled = False
        Me.Button2.Location = New System.Drawing.Point(524, 40)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(160, 24)
        Me.Button2.Text = "Preview (document)"
        '
        'frmViews
        '
        Me.ClientSize = New System.Drawing.Size(700, 400)
        Me.Controls.Add(Me.C1TrueDBGrid1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmViews"
        Me.Text = "Multiple views"
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

#End Region

End Class
