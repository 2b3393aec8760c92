Partial Class AbortWin
#Region " Windows Form Designer generated code "
    Inherits System.Windows.Forms.Form
    'Form overrides dispose to clean up the component list.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblTextDevice As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblTextPage As System.Windows.Forms.Label
    Friend WithEvents lblDocName As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.btnCancel = New System.Windows.Forms.Button
      Me.lblTextPage = New System.Windows.Forms.Label
      Me.lblDocName = New System.Windows.Forms.Label
      Me.lblTextDevice = New System.Windows.Forms.Label
      Me.SuspendLayout()
      '
      'btnCancel
      '
      Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Abort
      Me.btnCancel.Location = New System.Drawing.Point(91, 78)
      Me.btnCancel.Name = "btnCancel"
      Me.btnCancel.TabIndex = 0
      Me.btnCancel.Text = "Cancel"
      '
      'lblTextPage
      '
      Me.lblTextPage.Dock = System.Windows.Forms.DockStyle.Top
      Me.lblTextPage.Name = "lblTextPage"
      Me.lblTextPage.Size = New System.Drawing.Size(256, 23)
      Me.lblTextPage.TabIndex = 1
      Me.lblTextPage.Text = "Now printing Page %d of"
      Me.lblTextPage.TextAlign = System.Drawing.ContentAlignment.BottomCenter
      '
      'lblDocName
      '
      Me.lblDocName.Dock = System.Windows.Forms.DockStyle.Top
      Me.lblDocName.Location = New System.Drawing.Point(0, 23)
      Me.lblDocName.Name = "lblDocName"
      Me.lblDocName.Size = New System.Drawing.Size(256, 23)
      Me.lblDocName.TabIndex = 2
      Me.lblDocName.Text = "My document"
      Me.lblDocName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'lblTextDevice
      '
      Me.lblTextDevice.Dock = System.Windows.Forms.DockStyle.Top
      Me.lblTextDevice.Location = New System.Drawing.Point(0, 46)
      Me.lblTextDevice.Name = "lblTextDevice"
      Me.lblTextDevice.Size = New System.Drawing.Size(256, 23)
      Me.lblTextDevice.TabIndex = 3
      Me.lblTextDevice.Text = "on the %s on %s :"
      Me.lblTextDevice.TextAlign = System.Drawing.ContentAlignment.TopCenter
      '
      'AbortWin
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(256, 109)
      Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTextDevice, Me.lblDocName, Me.lblTextPage, Me.btnCancel})
      Me.Name = "AbortWin"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Printing..."
      Me.ResumeLayout(False)

    End Sub
#End Region
End Class
