Partial Class frmViews
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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
    Private components As System.ComponentModel.Container

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optNormal As System.Windows.Forms.RadioButton
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents optInverted As System.Windows.Forms.RadioButton
    Friend WithEvents optCard As System.Windows.Forms.RadioButton
    Friend WithEvents optMultiline As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents C1TrueDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
#End Region

End Class
