Partial Class frmFindText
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents vp As ZALVINIA.FenreVia
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.vp = New ZALVINIA.FenreVia
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.txtFind = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'vp
        '
        Me.vp.AbortWindowPos = ZALVINIA.FenreVia.AbortWindowPosSettings.awScreenCenter
        Me.vp.Action = ZALVINIA.FenreVia.ActionEnum.paNone
        Me.vp.BackStyle = ZALVINIA.FenreVia.DrawBackStyleSettings.bkOpaque
        Me.vp.BrushColor = System.Drawing.Color.Transparent
        Me.vp.BrushStyle = ZALVINIA.FenreVia.BrushStyleSettings.bsTransparent
        Me.vp.ColorMode = ZALVINIA.FenreVia.ColorModeSettings.cmMonochrome
        Me.vp.Device = "HP DeskJet 670C"
        Me.vp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.vp.EmptyColor = System.Drawing.SystemColors.ControlDark
        Me.vp.ExportFile = Nothing
        Me.vp.ExportFormat = ZALVINIA.FenreVia.ExportFormatSettings.vpxPlainHTML
        Me.vp.FontSize = 12.0!
        Me.vp.Footer = ""
        Me.vp.HdrColor = System.Drawing.Color.Black
        Me.vp.HdrFont = New System.Drawing.Font("Arial", 12.0!)
        Me.vp.Header = ""
        Me.vp.LineSpacing = 100
        Me.vp.Location = New System.Drawing.Point(0, 37)
        Me.vp.MarginFooter = "1440tw"
        Me.vp.MarginHeader = "1440tw"
        Me.vp.Name = "vp"
        Me.vp.NavBar = ZALVINIA.FenreVia.NavBarSettings.vpnbTopPrint
        Me.vp.Orientation = ZALVINIA.FenreVia.OrientationSettings.orPortrait
        Me.vp.PageBorder = ZALVINIA.FenreVia.PageBorderSettings.pbNone
        Me.vp.PaperBin = ZALVINIA.FenreVia.PaperBinSettings.binUser
        Me.vp.PaperSize = ZALVINIA.FenreVia.PaperSizeSettings.pprA4
        Me.vp.PenColor = System.Drawing.Color.Black
        Me.vp.PenStyle = ZALVINIA.FenreVia.PenSettings.psSolid
        Me.vp.PenWidth = "1pt"
        Me.vp.Picture = Nothing
        Me.vp.PrintQuality = ZALVINIA.FenreVia.PrintQualitySettings.pqHigh
        Me.vp.Size = New System.Drawing.Size(464, 400)
        Me.vp.TabIndex = 0
        Me.vp.TableBorder = ZALVINIA.FenreVia.TableBorderSettings.tbAll
        Me.vp.TextAlign = ZALVINIA.FenreVia.TextAlignSettings.taLeftTop
        Me.vp.TextColor = System.Drawing.Color.Black
        Me.vp.X1 = -1
        Me.vp.X2 = 0
        Me.vp.Y1 = 0
        Me.vp.Y2 = 0
        Me.vp.Zoom = 5
        Me.vp.ZoomMax = 10
        Me.vp.ZoomMin = 0
        Me.vp.ZoomMode = ZALVINIA.FenreVia.ZoomModeSettings.zmPageWidth
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(8, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Find first"
        '
        'Button2
        '
        Me.Button2.Enabled = False
        Me.Button2.Location = New System.Drawing.Point(96, 8)
        Me.Button2.Name = "Button2"
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Find Next"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(315, 8)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(133, 23)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "Copy page to clipboard"
        '
        'txtFind
        '
        Me.txtFind.Location = New System.Drawing.Point(192, 8)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.TabIndex = 4
        Me.txtFind.Text = ""
        '
        'frmFindText
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(464, 437)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtFind, Me.Button3, Me.Button2, Me.Button1, Me.vp})
        Me.Name = "frmFindText"
        Me.Text = "Find Text"
        Me.ResumeLayout(False)

    End Sub

End Class
