''' <summary>
''' Cancel button returns DialogResult.Abort when this dialog is shown modally.
''' </summary>
Public Class AbortWin
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
