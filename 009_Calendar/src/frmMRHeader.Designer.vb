Partial Public Class frmMRHeader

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
        Me.vp = New ZALVINIA.FenreVia
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'vp
        '
        Me.vp.AbortWindowPos = ZALVINIA.FenreVia.AbortWindowPosSettings.awAppWindow
        Me.vp.Action = ZALVINIA.FenreVia.ActionEnum.paNone
        Me.vp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vp.BackStyle = ZALVINIA.FenreVia.DrawBackStyleSettings.bkTransparent
        Me.vp.BrushColor = System.Drawing.Color.Transparent
        Me.vp.BrushStyle = ZALVINIA.FenreVia.BrushStyleSettings.bsTransparent
        Me.vp.ColorMode = ZALVINIA.FenreVia.ColorModeSettings.cmColor
        Me.vp.Device = "HP DeskJet 670C"
        Me.vp.EmptyColor = System.Drawing.SystemColors.ControlDark
        Me.vp.ExportFile = Nothing
        Me.vp.ExportFormat = ZALVINIA.FenreVia.ExportFormatSettings.vpxPlainHTML
        Me.vp.FontSize = 12
        Me.vp.Footer = Nothing
        Me.vp.HdrColor = System.Drawing.Color.Black
        Me.vp.HdrFont = New System.Drawing.Font("Arial", 12)
        Me.vp.Header = Nothing
        Me.vp.LineSpacing = 100
        Me.vp.Location = New System.Drawing.Point(0, 32)
        Me.vp.MarginFooter = "0tw"
        Me.vp.MarginHeader = "0tw"
        Me.vp.Name = "vp"
        Me.vp.NavBar = ZALVINIA.FenreVia.NavBarSettings.vpnbTopPrint
        Me.vp.Orientation = ZALVINIA.FenreVia.OrientationSettings.orPortrait
        Me.vp.PageBorder = ZALVINIA.FenreVia.PageBorderSettings.pbNone
        Me.vp.PaperBin = ZALVINIA.FenreVia.PaperBinSettings.binAuto
        Me.vp.PaperSize = ZALVINIA.FenreVia.PaperSizeSettings.pprA4
        Me.vp.PenColor = System.Drawing.Color.Black
        Me.vp.PenStyle = ZALVINIA.FenreVia.PenSettings.psSolid
        Me.vp.PenWidth = "1pt"
        Me.vp.Picture = Nothing
        Me.vp.PrintQuality = ZALVINIA.FenreVia.PrintQualitySettings.Other
        Me.vp.Size = New System.Drawing.Size(448, 376)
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
        Me.vp.ZoomMode = ZALVINIA.FenreVia.ZoomModeSettings.zmWholePage
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(24, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Do it"
        '
        'frmMRHeader
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(448, 413)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button1, Me.vp})
        Me.Name = "frmMRHeader"
        Me.Text = "MRHeader"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents vp As ZALVINIA.FenreVia
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
