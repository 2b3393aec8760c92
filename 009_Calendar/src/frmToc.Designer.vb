Partial Public Class frmToc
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

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents vp As ZALVINIA.FenreVia

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.vp = New ZALVINIA.FenreVia()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'vp
        '
        Me.vp.AbortWindowPos = CType(0, ZALVINIA.FenreVia.AbortWindowPosSettings)
        Me.vp.Action = CType(0, ZALVINIA.FenreVia.ActionEnum)
        Me.vp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.vp.BackStyle = CType(0, ZALVINIA.FenreVia.DrawBackStyleSettings)
        Me.vp.BrushColor = System.Drawing.Color.Transparent
        Me.vp.BrushStyle = CType(1, ZALVINIA.FenreVia.BrushStyleSettings)
        Me.vp.ColorMode = CType(2, ZALVINIA.FenreVia.ColorModeSettings)
        Me.vp.Device = "HP DeskJet 670C"
        Me.vp.EmptyColor = System.Drawing.SystemColors.ControlDark
        Me.vp.ExportFile = Nothing
        Me.vp.ExportFormat = CType(0, ZALVINIA.FenreVia.ExportFormatSettings)
        Me.vp.FontSize = 12
        Me.vp.Footer = ""
        Me.vp.HdrColor = System.Drawing.Color.Black
        Me.vp.HdrFont = New System.Drawing.Font("Arial", 12.0!)
        Me.vp.Header = ""
        Me.vp.LineSpacing = 100
        Me.vp.Location = New System.Drawing.Point(0, 37)
        Me.vp.MarginFooter = "1440tw"
        Me.vp.MarginHeader = "1440tw"
        Me.vp.Name = "vp"
        Me.vp.NavBar = CType(1, ZALVINIA.FenreVia.NavBarSettings)
        Me.vp.Orientation = CType(0, ZALVINIA.FenreVia.OrientationSettings)
        Me.vp.PageBorder = CType(0, ZALVINIA.FenreVia.PageBorderSettings)
        Me.vp.PaperBin = CType(15, ZALVINIA.FenreVia.PaperBinSettings)
        Me.vp.PaperSize = CType(9, ZALVINIA.FenreVia.PaperSizeSettings)
        Me.vp.PenColor = System.Drawing.Color.Black
        Me.vp.PenStyle = CType(0, ZALVINIA.FenreVia.PenSettings)
        Me.vp.PenWidth = "1pt"
        Me.vp.Picture = CType(Nothing, System.Drawing.Image)
        Me.vp.PrintQuality = CType(0, ZALVINIA.FenreVia.PrintQualitySettings)
        Me.vp.Size = New System.Drawing.Size(400, 400)
        Me.vp.TabIndex = 0
        Me.vp.TableBorder = CType(7, ZALVINIA.FenreVia.TableBorderSettings)
        Me.vp.TextAlign = CType(0, ZALVINIA.FenreVia.TextAlignSettings)
        Me.vp.TextColor = System.Drawing.Color.Black
        Me.vp.X1 = -1
        Me.vp.X2 = 0
        Me.vp.Y1 = 0
        Me.vp.Y2 = 0
        Me.vp.Zoom = 5.0!
        Me.vp.ZoomMax = 10
        Me.vp.ZoomMin = 0
        Me.vp.ZoomMode = CType(4, ZALVINIA.FenreVia.ZoomModeSettings)
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(16, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(184, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Create Document and Build TOC"
        '
        'frmToc
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(400, 437)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button1, Me.vp})
        Me.Name = "frmToc"
        Me.Text = "Toc"
        Me.ResumeLayout(False)

    End Sub

End Class
