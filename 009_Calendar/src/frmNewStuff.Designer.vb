<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewStuff
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.vp = New ZALVINIA.FenreVia
        Me.Pict = New System.Windows.Forms.PictureBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'vp
        '
        Me.vp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.vp.Location = New System.Drawing.Point(0, 40)
        Me.vp.Name = "vp"
        Me.vp.Size = New System.Drawing.Size(520, 440)
        Me.vp.TabIndex = 0
        Me.vp.ZoomMode = ZALVINIA.FenreVia.ZoomModeSettings.zmPageWidth
        '
        'Pict
        '
        ' A blank placeholder picture: the samples only show how it is placed.
        Me.Pict.Image = New System.Drawing.Bitmap(96, 64)
        System.Drawing.Graphics.FromImage(Me.Pict.Image).Clear(System.Drawing.Color.SteelBlue)
        Me.Pict.Location = New System.Drawing.Point(472, 4)
        Me.Pict.Name = "Pict"
        Me.Pict.Size = New System.Drawing.Size(40, 32)
        Me.Pict.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pict.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(8, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(96, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Pictures"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(112, 8)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(96, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Styles"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(216, 8)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(96, 23)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "Tags"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(320, 8)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(120, 23)
        Me.Button4.TabIndex = 4
        Me.Button4.Text = "Sample document"
        '
        'frmNewStuff
        '
        Me.ClientSize = New System.Drawing.Size(520, 480)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button4, Me.Button3, Me.Button2, Me.Button1, Me.Pict, Me.vp})
        Me.Name = "frmNewStuff"
        Me.Text = "Four samples in one"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents vp As ZALVINIA.FenreVia
    Friend WithEvents Pict As System.Windows.Forms.PictureBox
End Class
