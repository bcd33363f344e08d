''' <summary>
''' Edits one numeric configuration value through a NumericUpDown and a TrackBar that are kept in
''' step, with labels for the name, unit, current value text and range. The TrackBar holds an
''' integer position, and the NumericUpDown shows that position divided by CNTScale. A change on
''' either side updates the other and rebuilds Label3. TrackBar changes are stored in _trackValue
''' and raise CValueChange, and CValue sets the value from code. The IfInit flag keeps both
''' ValueChanged handlers idle until the constructor has copied the default fields into the child
''' controls.
''' </summary>
Public Class EditConfig_
    Inherits System.Windows.Forms.UserControl

#Region "Public"
    ''' <summary>
    ''' 配置项目名称
    ''' </summary>
    <System.ComponentModel.Description("配置项目名称")> Public Property CName() As String
        Get
            Return _cName
        End Get
        Set(ByVal Value As String)
            _cName = Value
            Label1.Text = _cName
        End Set
    End Property

    ''' <summary>
    ''' 单位
    ''' </summary>
    <System.ComponentModel.Description("单位")> Public Property CUnit() As String
        Get
            Return _cUnit
        End Get
        Set(ByVal Value As String)
            _cUnit = Value
            Label2.Text = _cUnit
            ' Label3 is rebuilt so the new unit shows at once. In time style the unit is not
            ' appended and the value is read as whole seconds, since Convert.ToUInt32 rounds a
            ' fractional decimal to an integer.
            If _cViewStyle = CVType.正常显示 Then
                Label3.Text = Format(NumericUpDown1.Value, _strFormat) & _cUnit
            Else
                Label3.Text = DisTime(Convert.ToUInt32(NumericUpDown1.Value))
            End If
        End Set
    End Property


    ''' <summary>
    '''  当前显示值
    ''' </summary>
    <System.ComponentModel.Description("当前显示值")> Public Property CView() As String
        Get
            Return _cView
        End Get
        Set(ByVal Value As String)
            _cView = Value
            ' Label3 is written directly, but the next value change or CUnit assignment rebuilds
            ' it from NumericUpDown1 and replaces this text.
            Label3.Text = _cView
        End Set
    End Property

    ''' <summary>
    ''' 显示值是数值还是转换后的时间.
    ''' </summary>
    <System.ComponentModel.Description("显示值是数值还是转换后的时间")> Public Property CViewStyle() As CVType
        Get
            Return _cViewStyle
        End Get
        Set(ByVal value As CVType)
            ' Any other value falls back to number display.
            If value <> CVType.正常显示 And value <> CVType.显示时间 Then
                _cViewStyle = CVType.正常显示
            Else
                ' The style is only stored here; it is read the next time Label3 is rebuilt.
                _cViewStyle = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' 配置范围
    ''' </summary>
    <System.ComponentModel.Description("配置范围")> Public Property CRange() As String
        Get
            Return _cRange
        End Get
        Set(ByVal Value As String)
            ' The range text is shown as given and is not derived from the min or max properties.
            _cRange = Value
            Label4.Text = _cRange
        End Set
    End Property

    ''' <summary>
    ''' NumericUpDown1控件的最大值
    ''' </summary>
    <System.ComponentModel.Description("NumericUpDown1控件最大值")> Public Property CNumMax() As Double
        Get
            Return _numMax
        End Get
        Set(ByVal Value As Double)
            ' A maximum of 0 is stored as 1, the same rule used by CTrackMax and CNTScale.
            If Value = 0 Then
                _numMax = 1
            Else
                _numMax = Value
            End If
            NumericUpDown1.Maximum = CDec(_numMax)
        End Set
    End Property

    ''' <summary>
    ''' NumericUpDown1控件的最小值
    ''' </summary>
    <System.ComponentModel.Description("NumericUpDown1控件最小值")> Public Property CNumMin() As Double
        Get
            Return _numMin
        End Get
        Set(ByVal Value As Double)
            _numMin = Value
            ' The value is raised before Minimum changes. For example, a value of 5 with a new
            ' minimum of 10 becomes 10.
            If NumericUpDown1.Value < _numMin Then
                NumericUpDown1.Value = CDec(_numMin)
            End If
            NumericUpDown1.Minimum = CDec(_numMin)
        End Set
    End Property

    ''' <summary>
    ''' NumericUpDown1控件每次增加或减少的数量
    ''' </summary>
    <System.ComponentModel.Description("NumericUpDown1控件每次增加或减少数量")> Public Property CNumIncrement() As Double
        Get
            Return _numIncrement
        End Get
        Set(ByVal Value As Double)
            _numIncrement = Value
            NumericUpDown1.Increment = CDec(_numIncrement)
        End Set
    End Property

    ''' <summary>
    ''' NumericUpDown1控件小数点位数
    ''' </summary>
    <System.ComponentModel.Description("NumericUpDown1控件小数点位数")> Public Property CNumPoint() As Double
        Get
            Return _numPoint
        End Get
        Set(ByVal Value As Double)
            ' CByte rounds the Double to a whole count of places, and that count drives both
            ' DecimalPlaces and the Format pattern used for Label3.
            _numPoint = CByte(Value)
            NumericUpDown1.DecimalPlaces = _numPoint
            If _numPoint > 0 Then
                Dim i As Byte
                _strFormat = ""
                ' Adds one "0" per decimal place, so 2 places gives "0.00" and Format(12.5,
                ' "0.00") shows "12.50". Zero places gives "0", with no decimal point.
                For i = 1 To _numPoint
                    _strFormat = Trim(_strFormat + "0")
                Next
                _strFormat = "0." + _strFormat
            Else
                _strFormat = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' TrackBar1控件的最大值
    ''' </summary>
    <System.ComponentModel.Description("TrackBar1控件最大值")> Public Property CTrackMax() As Double
        Get
            Return _trackMax
        End Get
        Set(ByVal Value As Double)
            If Value = 0 Then
                _trackMax = 1
            Else
                _trackMax = Value
            End If
            TrackBar1.Maximum = CInt(_trackMax)
            ' Keeps the NumericUpDown limit equal to the TrackBar limit divided by the scale. For
            ' example, a TrackMax of 1000 with a scale of 10 gives a NumericUpDown maximum of 100.
            Me.CNumMax = _trackMax / _ntScale
        End Set
    End Property

    ''' <summary>
    ''' TrackBar1控件的最小值
    ''' </summary>
    <System.ComponentModel.Description("TrackBar1控件最小值")> Public Property CTrackMin() As Double
        Get
            Return _trackMin
        End Get
        Set(ByVal Value As Double)
            _trackMin = Value
            ' Uses the same order as CNumMin: the position is raised first, then the scaled
            ' minimum is pushed to the NumericUpDown.
            If TrackBar1.Value < _trackMin Then
                TrackBar1.Value = CInt(_trackMin)
            End If
            TrackBar1.Minimum = CInt(_trackMin)
            Me.CNumMin = _trackMin / _ntScale
        End Set
    End Property

    ''' <summary>
    ''' numf1.value * N = tb1.value 比例N
    ''' </summary>
    <System.ComponentModel.Description("NumericUpDown1控件值和TrackBar1值的比例(倍数）")> Public Property CNTScale() As Long
        Get
            Return _ntScale
        End Get
        Set(ByVal Value As Long)
            ' Zero becomes 1, so the divisions by _ntScale elsewhere in the class cannot divide by
            ' zero.
            If Value = 0 Then
                _ntScale = 1
            Else
                _ntScale = Value
            End If
            ' Only the maximum is rescaled here. The NumericUpDown minimum keeps the value
            ' computed with the previous scale until CTrackMin is set again.
            CNumMax = _trackMax / _ntScale
        End Set
    End Property

    ''' <summary>
    ''' 此控件的返回值也是TrackBar1的值，由于int32的范围问题，所以采用long类型.
    ''' </summary>
    <System.ComponentModel.Description("TrackBar1的值")> Public Property CValue() As Long
        Get
            Return _trackValue
        End Get
        Set(ByVal Value As Long)
            ' The value is clamped to the TrackBar range. For example, 1500 with a maximum of 1000
            ' stores 1000, and a value below the minimum stores the minimum.
            _trackValue = Value
            If _trackValue > TrackBar1.Maximum Then
                _trackValue = TrackBar1.Maximum
                Value = TrackBar1.Maximum
            End If
            If _trackValue < TrackBar1.Minimum Then
                _trackValue = TrackBar1.Minimum
                Value = TrackBar1.Minimum
            End If
            NumericUpDown1.Value = (TrackBar1.Value / _ntScale)
            If _cViewStyle = CVType.正常显示 Then
                Label3.Text = Format(NumericUpDown1.Value, _strFormat) & _cUnit
            Else
                Label3.Text = DisTime(Convert.ToUInt32(NumericUpDown1.Value))
            End If
            ' If the TrackBar already sits at the target, assigning it raises no ValueChanged, so
            ' CValueChange is raised here with Nothing as its EventArgs. Otherwise the assignment
            ' runs TrackBar1_ValueChanged, which raises the event, so each set raises it once.
            If TrackBar1.Value = _trackValue Then
                OnMyTrack_ValueChange(Nothing)
            Else
                TrackBar1.Value = _trackValue
            End If
        End Set
    End Property

    Private _cNumRightMove As Long = 0
    ''' <summary>
    ''' NumericUpDown1控件向右移动距离
    ''' </summary>
    <System.ComponentModel.Description("NumericUpDown1控件向右移动距离")> Public Property CNumRightMove() As Long
        Get
            Return _cNumRightMove
        End Get
        Set(ByVal Value As Long)
            _cNumRightMove = Value
            ' Panel2 moves right from its base left of 124 and shrinks by the same amount, so its
            ' right edge stays at Panel1.Width - 1. For example, a move of 20 gives a left of 144
            ' and a width of Panel1.Width - 145.
            Panel2.Left = CInt(panel2Left + _cNumRightMove)
            Panel2.Width = CInt(Panel1.Width - 125 - _cNumRightMove)
        End Set
    End Property

    Private _cRangeRightMove As Long = 0
    ''' <summary>
    ''' cRang范围控件向右移动距离
    ''' </summary>
    <System.ComponentModel.Description("cRang范围控件向右移动距离")> Public Property CRangeRightMove() As Long
        Get
            Return _cRangeRightMove
        End Get
        Set(ByVal Value As Long)
            _cRangeRightMove = Value
            ' Label4 sits 90 pixels right of Label3's left edge, plus the extra move.
            Label4.Left = CInt(Label3.Left + 90 + _cRangeRightMove)
        End Set
    End Property


    ''' <summary>
    ''' CValue值发生变化时发生
    ''' </summary>
    <System.ComponentModel.Description("CValue值发生变化时发生")> Public Event CValueChange As EventHandler
    ''' <summary>
    ''' e is Nothing when this is called from the CValue setter, so handlers of CValueChange should
    ''' not rely on it.
    ''' </summary>
    Protected Overridable Sub OnMyTrack_ValueChange(ByRef e As System.EventArgs)
        RaiseEvent CValueChange(Me, e)
    End Sub
#End Region

#Region "内部变量定义"
    Private _cName As String = "CName"
    Private _cUnit As String = "CUnit"
    Private _cView As String = "CView"
    Private _cRange As String = "(CRange)"
    Private _numMax As Double = 1000
    Private _numMin As Double = 0
    Private _numIncrement As Double = 1
    Private _numPoint As Byte = 0
    Private _strFormat As String = "0"
    Private _trackMax As Double = 1000
    Private _trackMin As Double = 0
    ''' <summary>
    ''' Holds the TrackBar position returned by CValue. It is written by the CValue setter and by
    ''' TrackBar1_ValueChanged.
    ''' </summary>
    Private _trackValue As Long = 0
    ''' <summary>
    ''' The divisor between the TrackBar position and the NumericUpDown value. Its setter never
    ''' stores zero.
    ''' </summary>
    Private _ntScale As Long = 1
    Private _cViewStyle As CVType = CVType.正常显示
    ''' <summary>
    ''' The base left of Panel2, which CNumRightMove offsets from.
    ''' </summary>
    Private panel2Left As Long = 124
    Private cRangeLeft As Long = 468
    ''' <summary>
    ''' Stays False until the constructor finishes, so ValueChanged events raised while defaults are
    ''' pushed into the child controls are ignored.
    ''' </summary>
    Private IfInit As Boolean = False
#End Region

#Region "对外的属性"
    ''' <summary>
    ''' Style 0 shows the NumericUpDown value formatted with _strFormat followed by the unit. Style
    ''' 1 treats the value as seconds and shows it through DisTime.
    ''' </summary>
    Public Enum CVType As Byte
        正常显示 = 0
        显示时间 = 1
    End Enum
#End Region

#Region "构造函数"
    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Me.SuspendLayout()
        Me.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)


        ' Pushes each default field into its child control, because the property setters do not
        ' run at construction. _strFormat "0" matches the default of zero decimal places.
        Label1.Text = _cName
        Label2.Text = _cUnit
        Label3.Text = _cView
        Label4.Text = _cRange
        NumericUpDown1.Maximum = CDec(_numMax)
        NumericUpDown1.Minimum = CDec(_numMin)
        NumericUpDown1.Increment = CDec(_numIncrement)
        NumericUpDown1.DecimalPlaces = _numPoint
        TrackBar1.Maximum = CInt(_trackMax)
        TrackBar1.Minimum = CInt(_trackMin)
        Panel2.Left = CInt(panel2Left + _cNumRightMove)
        Label4.Left = CInt(Label3.Left + 90 + _cRangeRightMove)

        IfInit = True
        Me.Refresh()
        Me.ResumeLayout()
    End Sub
#End Region
    Private Sub MyControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#Region "内部控件发生的事件"
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        If Not Me.IfInit Then
            Exit Sub
        End If
        ' Exceptions are shown in a message box rather than propagated. Examples include a
        ' negative value in time style, which makes Convert.ToUInt32 throw, or a scaled position
        ' outside the TrackBar range.
        Try
            If _cViewStyle = CVType.正常显示 Then
                Label3.Text = Format(NumericUpDown1.Value, _strFormat) & _cUnit
            Else
                Label3.Text = DisTime(Convert.ToUInt32(NumericUpDown1.Value))
            End If
            ' Multiplying by the scale gives the TrackBar position, and CInt rounds it to a whole
            ' number with halves going to even. TrackBar1_ValueChanged then writes that position
            ' back divided by the scale, so with scale 1 a value of 2.5 becomes 2.
            TrackBar1.Value = CInt(NumericUpDown1.Value * _ntScale)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' _trackValue 负责将处理后的值传到control外。
    ''' tb 的MAX   MIMN  不能超过numup1 的范围
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        If Not IfInit Then
            Exit Sub
        End If
        Try
            ' The TrackBar is the source of the control's value, so its position is copied to
            ' _trackValue before anything else.
            _trackValue = TrackBar1.Value
            ' Setting the NumericUpDown re-enters NumericUpDown1_ValueChanged, which refreshes
            ' Label3 and reassigns the same TrackBar position. ValueChanged fires only on a real
            ' change, so the loop stops there.
            NumericUpDown1.Value = (TrackBar1.Value / _ntScale)
            If IfInit Then
                OnMyTrack_ValueChange(e)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

#End Region

#Region "自定义函数"

    ''' <summary>
    ''' numup以时间为计数单位时，转换秒为时分秒
    ''' </summary>
    ''' <param name="multiple">用于cnumerican 比例计算</param>
    Private Function DisTime(ByVal Sec As UInt32, Optional ByVal multiple As Decimal = 1) As String
        ' The seconds are first multiplied by multiple; the calls in this class pass only Sec, so
        ' multiple stays 1.
        Dim s As Decimal
        Dim r As String
        s = multiple * Sec
        ' Under a minute only seconds are shown, for example 45 gives "45s". Under an hour, 120
        ' gives "2min " and 125 gives "2min 5s".
        If s < 60D Then
            r = s & "s"
        ElseIf s < 3600 Then
            If s Mod 60D = 0 Then
                r = (Int(s) \ 60&).ToString & "min "
            Else
                r = (Int(s) \ 60&).ToString & "min " & CStr(s Mod 60D) + "s"
            End If
        ElseIf s < 86400 Then
            ' In the hour range, zero minutes are left out: 3600 gives "1h " and 3605 gives "1h
            ' 5s". Otherwise 3725 gives "1h 2min 5s".
            If (Int(s Mod 3600D) \ 60) = 0 Then
                If s Mod 3600D Mod 60 = 0 Then
                    r = (Int(s) \ 3600&).ToString + "h "
                Else
                    r = (Int(s) \ 3600&).ToString + "h " + CStr(s Mod 3600 Mod 60) + "s"
                End If
            Else
                If s Mod 3600D Mod 60D = 0 Then
                    r = (Int(s) \ 3600&).ToString + "h " + (Int(s Mod 3600D) \ 60&).ToString + "min "
                Else
                    r = (Int(s) \ 3600&).ToString + "h " + (Int(s Mod 3600D) \ 60&).ToString + "min " + CStr(s Mod 3600D Mod 60D) + "s"
                End If
            End If
        Else
            ' From one day up, every part is listed even when it is zero. For example, 90061 gives
            ' "1d 1h 1min 1s" and 86400 gives "1d 0h 0min 0s".
            r = (Int(s) \ 86400&).ToString + "d " + (Int(s Mod 86400D) \ 3600&).ToString + "h " + (Int(s Mod 86400D Mod 3600D) \ 60&).ToString + "min " + CStr(s Mod 86400D Mod 3600D Mod 60D) + "s"
        End If
        Return r
    End Function
#End Region


#Region "使用接口"
    ''' <summary>
    ''' 设置背景
    ''' </summary>
    ''' <param name="cr"></param>
    Public Sub SetBackColor(ByVal cr As System.Drawing.Color)
        ' Only the control itself and its two inner input controls are recoloured here.
        Me.BackColor = cr
        NumericUpDown1.BackColor = cr
        TrackBar1.BackColor = cr
    End Sub
#End Region

End Class
