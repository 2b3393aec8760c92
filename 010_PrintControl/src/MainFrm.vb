' Acts as the parent frame of the application: Main runs the message loop on it, and each menu
' click builds a new child form and shows it inside this window, so repeated clicks open extra
' instances.
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Run blocks until this form closes, which ends the program.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New MainFrm())
    End Sub

    Private Sub mnuSample1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSample1.Click
        Dim frm As New frmSample1
        ' Assigning MdiParent before Show keeps the child inside this frame.
        frm.MdiParent = Me
        frm.Show()
    End Sub

    Private Sub mnuSample2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSample2.Click
        Dim frm As New frmSample2
        frm.MdiParent = Me
        frm.Show()
    End Sub

    Private Sub mnuGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGrid1.Click
        Dim frm As New frmGrid1
        frm.MdiParent = Me
        frm.Show()
    End Sub

    Private Sub mnuGrid2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGrid2.Click
        Dim frm As New frmGrid2
        frm.MdiParent = Me
        frm.Show()
    End Sub

    Private Sub mnuGrid3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGrid3.Click
        Dim frm As New frmGrid3
        frm.MdiParent = Me
        frm.Show()
    End Sub
End Class
