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

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViews As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOutline As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWindow As System.Windows.Forms.MenuItem
    Friend WithEvents doc As C1.C1PrintDocument.C1PrintDocument

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuViews = New System.Windows.Forms.MenuItem()
        Me.mnuOutline = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuWindow = New System.Windows.Forms.MenuItem()
        Me.doc = New C1.C1PrintDocument.C1PrintDocument()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.mnuOptions, Me.mnuWindow})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuViews, Me.mnuOutline})
        Me.MenuItem1.Text = "Grid samples"
        '
        'mnuViews
        '
        Me.mnuViews.Index = 0
        Me.mnuViews.Text = "Multiple views"
        '
        'mnuOutline
        '
        Me.mnuOutline.Index = 1
        Me.mnuOutline.Text = "Outline grouping"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 1
        Me.mnuOptions.Text = "Printing options"
        '
        'mnuWindow
        '
        Me.mnuWindow.Index = 2
        Me.mnuWindow.MdiList = True
        Me.mnuWindow.Text = "&Window"
        '
        'doc
        '
        Me.doc.C1DPageSettings = "color:False;landscape:False;margins:100,100,100,100;papersize:827,1169,QQA0AA=="
        Me.doc.ColumnSpacingStr = "0.5in"
        CType(Me.doc.ColumnSpacingUnit, C1.C1PrintDocument.UnitBase).DefaultType = True
        Me.doc.ColumnSpacingUnit.UnitValue = "0.5in"
        Me.doc.DefaultUnit = CType(3, C1.C1PrintDocument.UnitTypeEnum)
        Me.doc.DocumentName = ""
        '
        'MainFrm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(700, 344)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "MainFrm"
        Me.Text = "C1TrueDBGrid printing"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
