' Each test builds the control as a host does (New, then properties) and reads its parts by name.
Public Class EditConfigTests

    ''' <summary>
    ''' Find searches nested controls too. Indexing (0) throws if no part has that name.
    ''' </summary>
    Private Shared Function Part(Of T As Control)(ByVal Ctl As EditConfig_, ByVal Name As String) As T
        Return CType(Ctl.Controls.Find(Name, True)(0), T)
    End Function

    <Fact>
    Public Sub ShowsANamedSetting()
        Dim Ctl As New EditConfig_ With {.CName = "Voltage", .CUnit = "V", .CRange = "(0-100)"}
        Assert.Equal("Voltage", Part(Of Label)(Ctl, "Label1").Text)
        Assert.Equal("V", Part(Of Label)(Ctl, "Label2").Text)
        Assert.Equal("(0-100)", Part(Of Label)(Ctl, "Label4").Text)
        ' CView writes the display label directly.
        Ctl.CView = "42"
        Assert.Equal("42", Part(Of Label)(Ctl, "Label3").Text)

        ' SetBackColor also colors the inner numeric box and track bar, not just the control.
        Ctl.SetBackColor(Drawing.Color.Beige)
        Assert.Equal(Drawing.Color.Beige, Ctl.BackColor)
        Assert.Equal(Drawing.Color.Beige, Part(Of NumericUpDown)(Ctl, "NumericUpDown1").BackColor)
        Assert.Equal(Drawing.Color.Beige, Part(Of TrackBar)(Ctl, "TrackBar1").BackColor)

        Ctl.CNumRightMove = 20
        Assert.Equal(144, Part(Of Panel)(Ctl, "Panel2").Left)
        Assert.Equal(530, Part(Of Panel)(Ctl, "Panel2").Width)
        Ctl.CRangeRightMove = 10
        Assert.Equal(Part(Of Label)(Ctl, "Label3").Left + 100, Part(Of Label)(Ctl, "Label4").Left)
    End Sub

    <Fact>
    Public Sub CValueIsClampedShownAndRaised()
        ' CValue is in track units, and the numeric box shows CValue / CNTScale with CNumPoint
        ' decimals, so 255 appears as 25.5 and "25.5V".
        Dim Ctl As New EditConfig_ With {.CUnit = "V", .CNTScale = 10, .CTrackMax = 1000, .CNumPoint = 1}
        Dim Raised As Integer = 0
        AddHandler Ctl.CValueChange, Sub(s, e) Raised += 1

        Ctl.CValue = 255
        Assert.Equal(255, Part(Of TrackBar)(Ctl, "TrackBar1").Value)
        Assert.Equal(25.5D, Part(Of NumericUpDown)(Ctl, "NumericUpDown1").Value)
        Assert.Equal("25.5V", Part(Of Label)(Ctl, "Label3").Text)
        Assert.Equal(1, Raised)

        ' 5000 is above CTrackMax, so it is clamped to 1000 and shown as "100.0V". The event is
        ' still raised.
        Ctl.CValue = 5000
        Assert.Equal(1000L, Ctl.CValue)
        Assert.Equal(1000, Part(Of TrackBar)(Ctl, "TrackBar1").Value)
        Assert.Equal("100.0V", Part(Of Label)(Ctl, "Label3").Text)
        Assert.Equal(2, Raised)

        ' Setting the same value again still raises the event.
        Ctl.CValue = 1000
        Assert.Equal(3, Raised)
    End Sub

    <Fact>
    Public Sub LimitsFollowTheScale()
        ' The track bar takes the limits as given, while the numeric box divides them by the
        ' scale: 500 / 10 = 50 and 100 / 10 = 10.
        Dim Ctl As New EditConfig_ With {.CNTScale = 10, .CTrackMax = 500, .CTrackMin = 100}
        Assert.Equal(500, Part(Of TrackBar)(Ctl, "TrackBar1").Maximum)
        Assert.Equal(100, Part(Of TrackBar)(Ctl, "TrackBar1").Minimum)
        Assert.Equal(50D, Part(Of NumericUpDown)(Ctl, "NumericUpDown1").Maximum)
        Assert.Equal(10D, Part(Of NumericUpDown)(Ctl, "NumericUpDown1").Minimum)

        ' A zero scale and a zero maximum are both raised to 1.
        Dim Zero As New EditConfig_ With {.CNTScale = 0, .CTrackMax = 0}
        Assert.Equal(1L, Zero.CNTScale)
        Assert.Equal(1.0, Zero.CTrackMax)
        Assert.Equal(1, Part(Of TrackBar)(Zero, "TrackBar1").Maximum)
    End Sub

    <Fact>
    Public Sub UserEditsMoveTheOtherPart()
        Dim Ctl As New EditConfig_ With {.CUnit = "V", .CNTScale = 10, .CTrackMax = 1000, .CNumPoint = 2}
        Dim Raised As Integer = 0
        AddHandler Ctl.CValueChange, Sub(s, e) Raised += 1

        ' In track units this is 2.55 × 10 = 25.5, which rounds to 26 on the track and in CValue.
        Part(Of NumericUpDown)(Ctl, "NumericUpDown1").Value = 2.55D
        Assert.Equal(26, Part(Of TrackBar)(Ctl, "TrackBar1").Value)
        Assert.Equal(26L, Ctl.CValue)
        Assert.True(Raised > 0)

        ' The numeric box shows 300 / 10 = 30, and the label uses CNumPoint 2 decimals: "30.00V".
        Part(Of TrackBar)(Ctl, "TrackBar1").Value = 300
        Assert.Equal(30D, Part(Of NumericUpDown)(Ctl, "NumericUpDown1").Value)
        Assert.Equal("30.00V", Part(Of Label)(Ctl, "Label3").Text)
        Assert.Equal(300L, Ctl.CValue)
    End Sub

    <Theory>
    <InlineData(45, "45s")>
    <InlineData(3725, "1h 2min 5s")>
    <InlineData(3600, "1h ")>
    <InlineData(90000, "1d 1h 0min 0s")>
    Public Sub TimeDisplay(ByVal Seconds As Long, ByVal Shown As String)
        ' The time style shows seconds only below a minute. An exact hour gives just "1h ", while
        ' a day count brings every unit, zeros included: 90000 is "1d 1h 0min 0s".
        Dim Ctl As New EditConfig_ With {.CViewStyle = EditConfig_.CVType.显示时间, .CTrackMax = 100000}
        Ctl.CValue = Seconds
        Assert.Equal(Shown, Part(Of Label)(Ctl, "Label3").Text)
    End Sub
End Class
