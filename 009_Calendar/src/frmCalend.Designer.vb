Partial Class frmCalend
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents vp As ZALVINIA.FenreVia
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button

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
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'vp
        '
        Me.vp.AbortWindowPos = CType(0, ZALVINIA.FenreVia.AbortWindowPosSettings)
        Me.vp.Action = CType(0, ZALVINIA.FenreVia.ActionEnum)
        Me.vp.BackStyle = CType(0, ZALVINIA.FenreVia.DrawBackStyleSettings)
        Me.vp.BrushColor = System.Drawing.Color.Transparent
        Me.vp.BrushStyle = CType(1, ZALVINIA.FenreVia.BrushStyleSettings)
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
        Me.vp.LineSpacing = 100.0!
        Me.vp.Location = New System.Drawing.Point(0, 45)
        Me.vp.MarginFooter = "1440tw"
        Me.vp.MarginHeader = "1440tw"
        Me.vp.Name = "vp"
        Me.vp.NavBar = CType(3, ZALVINIA.FenreVia.NavBarSettings)
        Me.vp.Orientation = CType(0, ZALVINIA.FenreVia.OrientationSettings)
        Me.vp.PageBorder = CType(0, ZALVINIA.FenreVia.PageBorderSettings)
        Me.vp.PaperBin = CType(15, ZALVINIA.FenreVia.PaperBinSettings)
        Me.vp.PaperSize = CType(9, ZALVINIA.FenreVia.PaperSizeSettings)
        Me.vp.PenColor = System.Drawing.Color.Black
        Me.vp.PenStyle = CType(0, ZALVINIA.FenreVia.PenSettings)
        Me.vp.PenWidth = "1pt"
        Me.vp.Picture = Nothing
        Me.vp.PrintQuality = CType(0, ZALVINIA.FenreVia.PrintQualitySettings)
        Me.vp.Size = New System.Drawing.Size(408, 344)
        Me.vp.TabIndex = 0
        Me.vp.TableBorder = CType(7, ZALVINIA.FenreVia.TableBorderSettings)
        Me.vp.TextAlign = CType(0, ZALVINIA.FenreVia.TextAlignSettings)
        Me.vp.TextColor = System.Drawing.Color.Black
        Me.vp.Zoom = 5
        Me.vp.ZoomMax = 10
        Me.vp.ZoomMin = 0
        Me.vp.ZoomMode = CType(4, ZALVINIA.FenreVia.ZoomModeSettings)
        '
        'cmdPrev
        '
        Me.cmdPrev.Location = New System.Drawing.Point(6, 8)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(34, 23)
        Me.cmdPrev.TabIndex = 1
        Me.cmdPrev.Text = "<<"
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(52, 8)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(32, 23)
        Me.cmdNext.TabIndex = 2
        Me.cmdNext.Text = ">>"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(112, 8)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(48, 23)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "Print"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(176, 8)
        Me.Button4.Name = "Button4"
        Me.Button4.TabIndex = 4
        Me.Button4.Text = "View HTML"
        '
        'frmCalend
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(408, 389)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button4, Me.Button3, Me.cmdNext, Me.cmdPrev, Me.vp})
        Me.Name = "frmCalend"
        Me.Text = "Calendar"
        Me.ResumeLayout(False)

    End Sub

End Class
