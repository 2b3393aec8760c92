Partial Class frmSplits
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
    Private components As System.ComponentModel.IContainer

    Friend WithEvents C1TrueDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents groupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSplitHeader As System.Windows.Forms.CheckBox
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents label9 As System.Windows.Forms.Label
	Friend WithEvents chkColHeader As System.Windows.Forms.CheckBox
	Friend WithEvents chkColFooter As System.Windows.Forms.CheckBox
	Friend WithEvents label6 As System.Windows.Forms.Label
	Friend WithEvents cmbBreak As System.Windows.Forms.ComboBox
	Friend WithEvents cmbLast As System.Windows.Forms.ComboBox
	Friend WithEvents label7 As System.Windows.Forms.Label
	Friend WithEvents label8 As System.Windows.Forms.Label
	Friend WithEvents cmbWrap As System.Windows.Forms.ComboBox
	Friend WithEvents label5 As System.Windows.Forms.Label
	Friend WithEvents cmbVarRow As System.Windows.Forms.ComboBox
	Friend WithEvents udMaxHeight As System.Windows.Forms.NumericUpDown
	Friend WithEvents chkGridHeader As System.Windows.Forms.CheckBox
#End Region

End Class
