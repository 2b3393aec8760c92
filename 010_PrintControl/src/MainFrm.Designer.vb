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
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSample1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSample2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGrid3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGrid2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGrid1 As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuSample1 = New System.Windows.Forms.MenuItem
        Me.mnuSample2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuGrid1 = New System.Windows.Forms.MenuItem
        Me.mnuGrid2 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuGrid3 = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem4, Me.MenuItem2})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSample1, Me.mnuSample2})
        Me.MenuItem1.Text = "Form printing"
        '
        'mnuSample1
        '
        Me.mnuSample1.Index = 0
        Me.mnuSample1.Text = "Form sample 1"
        '
        'mnuSample2
        '
        Me.mnuSample2.Index = 1
        Me.mnuSample2.Text = "Form sample 2"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuGrid1, Me.mnuGrid2, Me.mnuGrid3})
        Me.MenuItem4.Text = "DataGrid printing"
        '
        'mnuGrid1
        '
        Me.mnuGrid1.Index = 0
        Me.mnuGrid1.Text = "Grid sample 1"
        '
        'mnuGrid2
        '
        Me.mnuGrid2.Index = 1
        Me.mnuGrid2.Text = "Grid sample 2"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.MdiList = True
        Me.MenuItem2.Text = "&Windows"
        '
        'mnuGrid3
        '
        Me.mnuGrid3.Index = 2
        Me.mnuGrid3.Text = "Grid sample 3"
        '
        'MainFrm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(562, 277)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "MainFrm"
        Me.Text = "Printing Windows controls"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
