' Example host of the EditConfig_ control: two settings, and the new CValue shown when CValueChange fires.
Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Setting CNTScale to 10 with CNumPoint 1 shows CValue 230 as "23.0V". The track's 0 to 1000
    ''' becomes 0 to 100.0 in the numeric box, which matches the CRange text, though that text is
    ''' only displayed.
    ''' </summary>
    Private WithEvents Voltage As New Global.UserControl.EditConfig_ With {.CName = "Voltage", .CUnit = "V", .CRange = "(0-100.0)",
        .CNTScale = 10, .CTrackMax = 1000, .CTrackMin = 0, .CNumPoint = 1, .CValue = 230}
    ''' <summary>
    ''' The 显示时间 style shows CValue as time, so 3725 appears as "1h 2min 5s".
    ''' </summary>
    Private WithEvents Delay As New Global.UserControl.EditConfig_ With {.CName = "Delay", .CUnit = "s", .CRange = "(0-86400)",
        .CViewStyle = Global.UserControl.EditConfig_.CVType.显示时间, .CTrackMax = 86400, .CValue = 3725, .Top = 40}
    Private Shown As New Label With {.Top = 80, .AutoSize = True, .Text = "CValue:"}

    Public Sub New()
        Text = "EditConfig_ example"
        ClientSize = New Drawing.Size(680, 110)
        Controls.AddRange(New Control() {Voltage, Delay, Shown})
    End Sub

    ''' <summary>
    ''' Both controls share this handler, and sender tells which one changed.
    ''' </summary>
    Private Sub Setting_CValueChange(ByVal sender As Object, ByVal e As EventArgs) Handles Voltage.CValueChange, Delay.CValueChange
        Shown.Text = CType(sender, Global.UserControl.EditConfig_).CName & " CValue: " & CType(sender, Global.UserControl.EditConfig_).CValue
    End Sub

    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub
End Class
