''' <summary>
''' The main window, holding the command that checks for updates by hand.
''' </summary>
Public Class FrmMain
    Inherits Form

    Friend WithEvents Button1 As New Button With {.Text = "Check for Updates", .AutoSize = True, .Location = New Drawing.Point(12, 12)}

    Public Sub New()
        Me.Text = "ALC"
        Me.Controls.Add(Button1)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Click_OnLineUpdate = True
        Using Frm As New Frm_UpDate
            Frm.ShowDialog()
        End Using
    End Sub
End Class
