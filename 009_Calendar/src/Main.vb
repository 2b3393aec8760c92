' Serves as the start form and a menu of demo dialogs. The shared Main runs the Windows Forms
' message loop on this form, and each button handler creates one demo form, shows it modally and
' then disposes it. Handlers share no state, so the demos can be opened in any order and any
' number of times, each with a fresh form instance.
Imports System.ComponentModel

Public Class Main
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread for features such as the
    ''' clipboard and drag and drop. Application.Run returns only when this form closes, which ends
    ''' the program.
    ''' </summary>
    <System.STAThread()> _
    Shared Sub Main()
        Application.Run(New Main)
    End Sub

#Region " Event handlers "
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Calendar
        Dim frm As New frmCalend
        ' ShowDialog blocks until the dialog closes, and a form shown this way is not disposed
        ' when it closes. That is why Dispose is called explicitly, and every handler below
        ' follows the same pattern.
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Fonts
        Dim frm As New frmFontSmp
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Improved tables
        Dim frm As New frmImpTable
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Multi-line Headers
        Dim frm As New frmMRHeader
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' TOC
        Dim frm As New frmToc
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Outlines
        Dim frm As New frmOutline
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' More new stuff
        Dim frm As New frmNewStuff
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' DB Aware
        Dim frm As New frmDBAware
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' Find text
        Dim frm As New frmFindText
        frm.ShowDialog()
        frm.Dispose()
    End Sub
#End Region

End Class
