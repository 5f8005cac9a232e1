Option Explicit On

''' <summary>
''' The window that shows how far a fetch has gone, with a Cancel that stops it.
''' </summary>
Public Class frmProgress
    Inherits Form

    Friend pgbProgress As New ProgressBar With {.Dock = DockStyle.Top}
    Friend WithEvents btnCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}
    Friend Cancelled As Boolean                     ' Set by Cancel

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(320, 60)
        Controls.Add(pgbProgress)
        Controls.Add(btnCancel)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Cancelled = True
    End Sub

End Class
