Partial Class frmImpTable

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.vp = New ZALVINIA.FenreVia()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbBorders = New System.Windows.Forms.ComboBox()
        Me.chkCustomBorders = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.chkKeepRows = New System.Windows.Forms.CheckBox()
        Me.chkOwnerDraw = New System.Windows.Forms.CheckBox()
        Me.chkColSpan = New System.Windows.Forms.CheckBox()
        Me.chkRowSpan = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'vp
        '
        Me.vp.AbortWindowPos = CType(0, ZALVINIA.FenreVia.AbortWindowPosSettings)
        Me.vp.Action = CType(0, ZALVINIA.FenreVia.ActionEnum)
        Me.vp.BackStyle = CType(0, ZALVINIA.FenreVia.DrawBackStyleSettings)
        Me.vp.BrushColor = System.Drawing.Color.Transparent
        Me.vp.BrushStyle = CType(1, ZALVINIA.FenreVia.BrushStyleSettings)
        Me.vp.Collate = False
        Me.vp.ColorMode = CType(2, ZALVINIA.FenreVia.ColorModeSettings)
        Me.vp.Device = "HP DeskJet 670C"
        Me.vp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.vp.EmptyColor = System.Drawing.SystemColors.ControlDark
        Me.vp.ExportFile = Nothing
        Me.vp.ExportFormat = CType(0, ZALVINIA.FenreVia.ExportFormatSettings)
        Me.vp.FontSize = 12.0!
        Me.vp.Footer = ""
        Me.vp.HdrColor = System.Drawing.Color.Black
        Me.vp.HdrFont = New System.Drawing.Font("Arial", 12.0!)
        Me.vp.Header = ""
        Me.vp.IndentFirst = Nothing
        Me.vp.IndentLeft = 0
        Me.vp.IndentRight = 0
        Me.vp.LineSpacing = 100.0!
        Me.vp.Location = New System.Drawing.Point(0, 101)
        Me.vp.MarginFooter = "1440tw"
        Me.vp.MarginHeader = "1440tw"
        Me.vp.Name = "vp"
        Me.vp.NavBar = CType(3, ZALVINIA.FenreVia.NavBarSettings)
        Me.vp.Orientation = CType(0, ZALVINIA.FenreVia.OrientationSettings)
        Me.vp.PageBorder = CType(0, ZALVINIA.FenreVia.PageBorderSettings)
        Me.vp.PaperBin = CType(7, ZALVINIA.FenreVia.PaperBinSettings)
        Me.vp.PaperSize = CType(9, ZALVINIA.FenreVia.PaperSizeSettings)
        Me.vp.PenColor = System.Drawing.Color.Black
        Me.vp.PenStyle = CType(0, ZALVINIA.FenreVia.PenSettings)
        Me.vp.PenWidth = "1pt"
        Me.vp.Picture = Nothing
        Me.vp.PrintQuality = CType(0, ZALVINIA.FenreVia.PrintQualitySettings)
        Me.vp.Size = New System.Drawing.Size(568, 400)
        Me.vp.TabIndex = 0
        Me.vp.TableBorder = CType(7, ZALVINIA.FenreVia.TableBorderSettings)
        Me.vp.TextAlign = CType(0, ZALVINIA.FenreVia.TextAlignSettings)
        Me.vp.TextColor = System.Drawing.Color.Black
        Me.vp.Zoom = 5
        Me.vp.ZoomMax = 10
        Me.vp.ZoomMin = 0
        Me.vp.ZoomMode = CType(4, ZALVINIA.FenreVia.ZoomModeSettings)
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label1.Location = New System.Drawing.Point(24, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Table border"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label2.Location = New System.Drawing.Point(197, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(187, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Special effects"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbBorders
        '
        Me.cmbBorders.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBorders.Items.AddRange(New Object() {"0 - tbNone", "1 - tbBottom", "2 - tbTop", "3 - tbTopBottom", "4 - tbBox", "5 - tbColumns", "6 - tbColTopBottom", "7 - tbAll", "8 - tbBoxRows", "9 - tbBoxColumns", "10 - tbBelowHeader", "11 - tbRows"})
        Me.cmbBorders.Location = New System.Drawing.Point(24, 25)
        Me.cmbBorders.Name = "cmbBorders"
        Me.cmbBorders.Size = New System.Drawing.Size(104, 21)
        Me.cmbBorders.TabIndex = 3
        '
        'chkCustomBorders
        '
        Me.chkCustomBorders.Location = New System.Drawing.Point(24, 51)
        Me.chkCustomBorders.Name = "chkCustomBorders"
        Me.chkCustomBorders.Size = New System.Drawing.Size(112, 16)
        Me.chkCustomBorders.TabIndex = 4
        Me.chkCustomBorders.Text = "&Custom Borders"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(24, 72)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 23)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Generate"
        '
        'chkKeepRows
        '
        Me.chkKeepRows.Location = New System.Drawing.Point(197, 24)
        Me.chkKeepRows.Name = "chkKeepRows"
        Me.chkKeepRows.Size = New System.Drawing.Size(136, 24)
        Me.chkKeepRows.TabIndex = 6
        Me.chkKeepRows.Text = "&Keep rows together"
        '
        'chkOwnerDraw
        '
        Me.chkOwnerDraw.Location = New System.Drawing.Point(197, 48)
        Me.chkOwnerDraw.Name = "chkOwnerDraw"
        Me.chkOwnerDraw.TabIndex = 8
        Me.chkOwnerDraw.Text = "&OwnerDraw"
        '
        'chkColSpan
        '
        Me.chkColSpan.Location = New System.Drawing.Point(312, 24)
        Me.chkColSpan.Name = "chkColSpan"
        Me.chkColSpan.TabIndex = 9
        Me.chkColSpan.Text = "&ColSpan"
        '
        'chkRowSpan
        '
        Me.chkRowSpan.Location = New System.Drawing.Point(312, 48)
        Me.chkRowSpan.Name = "chkRowSpan"
        Me.chkRowSpan.TabIndex = 10
        Me.chkRowSpan.Text = "&RowSpan"
        '
        'frmImpTable
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(568, 501)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkRowSpan, Me.chkColSpan, Me.chkOwnerDraw, Me.chkKeepRows, Me.Button1, Me.chkCustomBorders, Me.cmbBorders, Me.Label2, Me.Label1, Me.vp})
        Me.Name = "frmImpTable"
        Me.Text = "ImpTable"
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents vp As ZALVINIA.FenreVia
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbBorders As System.Windows.Forms.ComboBox
    Friend WithEvents chkCustomBorders As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepRows As System.Windows.Forms.CheckBox
    Friend WithEvents chkOwnerDraw As System.Windows.Forms.CheckBox
    Friend WithEvents chkColSpan As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents chkRowSpan As System.Windows.Forms.CheckBox

End Class
