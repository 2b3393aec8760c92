Partial Public Class MainFrm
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
    Friend WithEvents mnuXML As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSubtotals As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCellMerge As System.Windows.Forms.MenuItem
    Friend WithEvents doc As C1.C1PrintDocument.C1PrintDocument
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuCellMerge = New System.Windows.Forms.MenuItem
        Me.mnuSubtotals = New System.Windows.Forms.MenuItem
        Me.mnuXML = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.doc = New C1.C1PrintDocument.C1PrintDocument
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem3})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCellMerge, Me.mnuSubtotals, Me.mnuXML})
        Me.MenuItem1.Text = "FlexGrid samples"
        '
        'mnuCellMerge
        '
        Me.mnuCellMerge.Index = 0
        Me.mnuCellMerge.Text = "Cell merge"
        '
        'mnuSubtotals
        '
        Me.mnuSubtotals.Index = 1
        Me.mnuSubtotals.Text = "SubTotals"
        '
        'mnuXML
        '
        Me.mnuXML.Index = 2
        Me.mnuXML.Text = "XMLView"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MdiList = True
        Me.MenuItem3.Text = "&Windows"
        '
        'doc
        '
        Me.doc.C1DPageSettings = "color:False;landscape:False;margins:100,100,100,100;papersize:850,1100,TABlAHQA" & _
        "dABlAHIA"
        Me.doc.ColumnSpacingStr = "0.5in"
        Me.doc.ColumnSpacingUnit.DefaultType = True
        Me.doc.ColumnSpacingUnit.UnitValue = "0.5in"
        Me.doc.DefaultUnit = C1.C1PrintDocument.UnitTypeEnum.Inch
        Me.doc.DocumentName = ""
        '
        'MainFrm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(499, 279)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "MainFrm"
        Me.Text = "C1FlexGrid printing demo"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
