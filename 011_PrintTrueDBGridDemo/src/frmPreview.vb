''' <summary>
''' Shows a printed document in a preview control that fills the form.
''' </summary>
Public Class frmPreview
    Inherits System.Windows.Forms.Form

    Friend WithEvents C1PrintPreview1 As C1.Win.C1PrintPreview.C1PrintPreview

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.C1PrintPreview1 = New C1.Win.C1PrintPreview.C1PrintPreview()
        Me.SuspendLayout()
        '
        'C1PrintPreview1
        '
        Me.C1PrintPreview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1PrintPreview1.Name = "C1PrintPreview1"
        '
        'frmPreview
        '
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.C1PrintPreview1)
        Me.Name = "frmPreview"
        Me.Text = "Print preview"
        Me.ResumeLayout(False)
    End Sub

End Class
