Partial Class frmDBAware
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmbSource As System.Windows.Forms.ComboBox
    Friend WithEvents vp As ZALVINIA.FenreVia
    Friend WithEvents Data1 As Microsoft.VisualBasic.Compatibility.VB6.ADODC
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.vp = New ZALVINIA.FenreVia
        Me.cmbSource = New System.Windows.Forms.ComboBox
        Me.Data1 = New Microsoft.VisualBasic.Compatibility.VB6.ADODC
        Me.SuspendLayout()
        '
        'vp
        '
        Me.vp.AbortWindowPos = ZALVINIA.FenreVia.AbortWindowPosSettings.awScreenCenter
        Me.vp.Action = ZALVINIA.FenreVia.ActionEnum.paNone
        Me.vp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.vp.BackStyle = ZALVINIA.FenreVia.DrawBackStyleSettings.bkOpaque
        Me.vp.BrushColor = System.Drawing.Color.Transparent
        Me.vp.BrushStyle = ZALVINIA.FenreVia.BrushStyleSettings.bsTransparent
        Me.vp.Collate = False
        Me.vp.ColorMode = ZALVINIA.FenreVia.ColorModeSettings.cmMonochrome
        Me.vp.Device = "HP DeskJet 670C"
        Me.vp.EmptyColor = System.Drawing.SystemColors.ControlDark
        Me.vp.ExportFile = Nothing
        Me.vp.ExportFormat = ZALVINIA.FenreVia.ExportFormatSettings.vpxPlainHTML
        Me.vp.FontSize = 12.0!
        Me.vp.Footer = Nothing
        Me.vp.HdrColor = System.Drawing.Color.Black
        Me.vp.HdrFont = New System.Drawing.Font("Arial", 12.0!)
        Me.vp.Header = Nothing
        Me.vp.IndentFirst = Nothing
        Me.vp.IndentLeft = 0
        Me.vp.IndentRight = 0
        Me.vp.LineSpacing = 100
        Me.vp.Location = New System.Drawing.Point(0, 32)
        Me.vp.MarginFooter = "0tw"
        Me.vp.MarginHeader = "0tw"
        Me.vp.Name = "vp"
        Me.vp.NavBar = ZALVINIA.FenreVia.NavBarSettings.vpnbTopPrint
        Me.vp.Orientation = ZALVINIA.FenreVia.OrientationSettings.orPortrait
        Me.vp.PageBorder = ZALVINIA.FenreVia.PageBorderSettings.pbNone
        Me.vp.PaperBin = ZALVINIA.FenreVia.PaperBinSettings.binTractor
        Me.vp.PaperSize = ZALVINIA.FenreVia.PaperSizeSettings.pprA4
        Me.vp.PenColor = System.Drawing.Color.Black
        Me.vp.PenStyle = ZALVINIA.FenreVia.PenSettings.psSolid
        Me.vp.PenWidth = "1pt"
        Me.vp.Picture = Nothing
        Me.vp.PrintQuality = ZALVINIA.FenreVia.PrintQualitySettings.pqHigh
        Me.vp.Size = New System.Drawing.Size(480, 440)
        Me.vp.TabIndex = 0
        Me.vp.TableBorder = ZALVINIA.FenreVia.TableBorderSettings.tbAll
        Me.vp.TextAlign = ZALVINIA.FenreVia.TextAlignSettings.taLeftTop
        Me.vp.TextColor = System.Drawing.Color.Black
        Me.vp.Zoom = 5
        Me.vp.ZoomMax = 10
        Me.vp.ZoomMin = 0
        Me.vp.ZoomMode = ZALVINIA.FenreVia.ZoomModeSettings.zmPageWidth
        '
        'cmbSource
        '
        Me.cmbSource.Items.AddRange(New Object() {"Employees: SELECT FirstName, LastName, Title FROM Employees", "Customers: SELECT Country, City, CompanyName AS Company, ContactName As Contact," & _
                " Phone FROM Customers ORDER BY Country, City", "Customers: SELECT CompanyName AS Company, ContactName As Contact, Phone FROM Custo" & _
                "mers ORDER BY CompanyName", "Inventory: SELECT ProductName AS Product, UnitPrice AS Unit, UnitsInStock AS Stoc" & _
                "k, UnitPrice * UnitsInStock AS Inventory FROM Products ORDER BY (UnitPrice * Uni" & _
                "tsInStock) DESC"})
        Me.cmbSource.Location = New System.Drawing.Point(80, 0)
        Me.cmbSource.Name = "cmbSource"
        Me.cmbSource.Size = New System.Drawing.Size(368, 21)
        Me.cmbSource.TabIndex = 1
        Me.cmbSource.Text = "ComboBox1"
        '
        'Data1
        '
        Me.Data1.BackColor = System.Drawing.SystemColors.Control
        Me.Data1.BOFAction = Microsoft.VisualBasic.Compatibility.VB6.ADODC.BOFActionEnum.adDoMoveFirst
        Me.Data1.CommandTimeout = 0
        Me.Data1.CommandType = ADODB.CommandTypeEnum.adCmdText
        Me.Data1.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=c:\Program Files\ComponentOne Studio." & _
            "NET\Common\NWind.mdb"
        Me.Data1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Me.Data1.CursorType = ADODB.CursorTypeEnum.adOpenDynamic
        Me.Data1.EOFAction = Microsoft.VisualBasic.Compatibility.VB6.ADODC.EOFActionEnum.adDoMoveLast
        Me.Data1.Location = New System.Drawing.Point(16, 184)
        Me.Data1.LockType = ADODB.LockTypeEnum.adLockOptimistic
        Me.Data1.Mode = ADODB.ConnectModeEnum.adModeShareDenyRead
        Me.Data1.Name = "Data1"
        Me.Data1.Orientation = Microsoft.VisualBasic.Compatibility.VB6.ADODC.OrientationEnum.adHorizontal
        Me.Data1.Size = New System.Drawing.Size(130, 26)
        Me.Data1.TabIndex = 2
        Me.Data1.Text = "Adodc1"
        Me.Data1.Visible = False
        '
        'frmDBAware
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(480, 477)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Data1, Me.cmbSource, Me.vp})
        Me.Name = "frmDBAware"
        Me.Text = "DBAware"
        Me.ResumeLayout(False)

    End Sub

End Class
