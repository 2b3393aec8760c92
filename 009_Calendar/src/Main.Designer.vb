Partial Public Class Main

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button9 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(24, 24)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Calendar"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(24, 60)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(88, 23)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "All fonts"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(24, 96)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(88, 23)
        Me.Button3.TabIndex = 2
        Me.Button3.Text = "Improved tables"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(136, 24)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(128, 23)
        Me.Button4.TabIndex = 3
        Me.Button4.Text = "Multi-row table header"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(24, 168)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(88, 23)
        Me.Button5.TabIndex = 4
        Me.Button5.Text = "TOC"
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(24, 132)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(88, 23)
        Me.Button6.TabIndex = 5
        Me.Button6.Text = "Outline"
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(136, 61)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(128, 23)
        Me.Button7.TabIndex = 6
        Me.Button7.Text = "Four samples in one"
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(136, 96)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(128, 23)
        Me.Button8.TabIndex = 7
        Me.Button8.Text = "DBAware"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(136, 132)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(128, 23)
        Me.Button9.TabIndex = 8
        Me.Button9.Text = "Find text"
        '
        'Main
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 245)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button9, Me.Button8, Me.Button7, Me.Button6, Me.Button5, Me.Button4, Me.Button3, Me.Button2, Me.Button1})
        Me.Name = "Main"
        Me.Text = "FenreVia-samples"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button

End Class
