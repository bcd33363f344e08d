Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml
Imports SmartGen

''' <summary>
''' Checks a web server for a newer release of the running application and shows the result in a
''' small form, either automatically at startup or when Click_OnLineUpdate is True. On load,
''' CheckForUpdate calls ReadInformation. ReadInformation pings a host, downloads an XML file over
''' HTTP, fills TreeView1 from the language-specific section through LoadTreeview and RecTreeNode,
''' and reads the remote version through GetPara into NetVersion. ChkVersionType then compares
''' Application.ProductVersion with NetVersion, and its return code picks the label text and whether
''' Button1 is enabled. xmlDoc, currentNode, NetVersion and Net_Info are shared between these steps,
''' so ReadInformation must run before the version comparison or the download button. On the startup
''' path the form hands control to FrmMain and closes, unless a newer version was found.
''' </summary>
Public Class Frm_UpDate

    ''' <summary>
    ''' The three addresses are read from settings once, when the form is constructed: the XML
    ''' description URL, the base URL the archive name is appended to, and the host that is pinged
    ''' before any request.
    ''' </summary>
    Dim httpURL_XML As String = Common.Setting("httpURL_XML")
    Dim httpURL_Exe As String = Common.Setting("httpURL_Exe")
    Dim httpIP_Ping As String = Common.Setting("httpIP_Ping")

    Dim xmlDoc As New XmlDocument()
    Dim currentNode As XmlNode

    ''' <summary>
    ''' Net_Info holds the last ReadInformation result. NetVersion stays Nothing until a download
    ''' succeeds, and then holds the VersionNumber text with all spaces removed.
    ''' </summary>
    Dim Net_Info As ReturnInfo
    Dim NetVersion As String
    Dim ExitErr As Boolean = False

    ''' <summary>
    ''' OK must stay 0, because ReadInformation never assigns it on success and relies on the
    ''' function's default return value. The other members take the values 1 to 4 in order.
    ''' </summary>
    Public Enum ReturnInfo
        OK = 0
        网络连接失败
        软件还未上传
        文件格式错误
        网络连接超时
    End Enum


    ''' <summary>
    ''' The entries line up with ChkVersionType's return codes 0 to 3.
    ''' </summary>
    Public ChkType_Result() As String = New String() {"有最新版本是否更新?", _
         "您的测试软件已经是最新版本!", _
         "您的版本号有误，请通知厂商！", _
         "版本号有误，请通知厂商！"}


    ''' <summary>
    ''' Sets the captions for the chosen language. Button2 reads as a cancel when the user started
    ''' the check, and as a postpone otherwise.
    ''' </summary>
    Private Sub Linguister()
        If SmartGen.Common.Language = SmartGen.Common._Language.Chinese Then
            Me.Button1.Text = "升级"
            If Click_OnLineUpdate Then
                Me.Button2.Text = "取消"
            Else
                Me.Button2.Text = "暂不升级"
            End If
            Me.CheckBox1.Text = "以后不再提醒"
            Me.Text = "检测更新"

        ElseIf SmartGen.Common.Language = SmartGen.Common._Language.Taiwanese Then
            Me.Button1.Text = "升級"

            If Click_OnLineUpdate Then
                Me.Button2.Text = "取消"
            Else
                Me.Button2.Text = "暫不升級"
            End If

            Me.CheckBox1.Text = "以後不再提醒"
            Me.Text = "檢測更新"
        Else
            Me.Button1.Text = "Upgrade"
            If Click_OnLineUpdate Then
                Me.Button2.Text = "Cancel"
            Else
                Me.Button2.Text = "Later"
            End If

            Me.CheckBox1.Text = "Don't remind anymore."
            Me.Text = "Check for Updates"
        End If


    End Sub
    Private Sub UpDate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Making LinkLabel1 a child of PictureBox1 places it over the picture, with its location
        ' taken relative to the picture box.
        Me.PictureBox1.Controls.Add(Me.LinkLabel1)
        ' Settings are reloaded only on the automatic startup path, ahead of Linguister and
        ' CheckForUpdate, which read Common.Language and Common.StartUpdate.
        If Click_OnLineUpdate = False Then
            Call Common.ReadInitValue()
        End If

        Call Linguister()

        CheckForUpdate()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Click_OnLineUpdate = False Then
            System.Diagnostics.Process.Start(httpURL_Exe + NetVersion + ".rar")
        Else
            System.Diagnostics.Process.Start(httpURL_Exe + NetVersion + ".rar")
        End If
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' At startup this form comes before the main window, so FrmMain is shown before this form
        ' closes.
        If Click_OnLineUpdate = False Then
            FrmMain.Show()
            Me.Close()
        Else
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' A ticked box turns the automatic check off. The inverted flag is saved at once, so the
    ''' choice persists.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            SmartGen.Common.StartUpdate = False
        Else
            SmartGen.Common.StartUpdate = True
        End If
        Common.SaveSetting("StartUpdate", SmartGen.Common.StartUpdate)

    End Sub

    Private Sub CheckForUpdate()
        Dim Ver As String = Application.ProductVersion


        ' On the automatic path the form stays open only when checking is enabled, the download
        ' worked and ChkVersionType returns 0. Every other outcome shows FrmMain and closes this
        ' form without a message.
        If Click_OnLineUpdate = False Then
            If SmartGen.Common.StartUpdate = False Then
                FrmMain.Show()
                Me.Close()
            Else
                Net_Info = ReadInformation()
                If Net_Info <> ReturnInfo.OK Then
                    FrmMain.Show()
                    Me.Close()
                Else
                    Select Case ChkVersionType(Ver, NetVersion)
                        Case 0
                            If SmartGen.Common.Language = SmartGen.Common._Language.Chinese Then
                                Label1.Text = "当前版本:V" + Ver + vbCrLf + "最新版本:" + NetVersion
                            ElseIf SmartGen.Common.Language = SmartGen.Common._Language.Taiwanese Then
                                Label1.Text = "當前版本:V" + Ver + vbCrLf + "最新版本:" + NetVersion
                            Else
                                Label1.Text = "Current Version:V" + Ver + vbCrLf + "Latest  Version:" + NetVersion
                            End If
                        Case Else
                            FrmMain.Show()
                            Me.Close()
                    End Select
                End If
            End If
        Else
            ' On the manual path the box mirrors the stored StartUpdate flag. If this changes the
            ' box's state, CheckBox1_CheckedChanged runs and saves the same value back.
            If SmartGen.Common.StartUpdate = False Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If

            Net_Info = ReadInformation()
            ' Every outcome is reported here. Each failure code disables Button1, since there is
            ' no valid NetVersion to download.
            Select Case Net_Info
                Case ReturnInfo.网络连接失败
                    Me.Label1.Text = Common.Info(ParaSet.info_Text.网络检测失败)
                    Me.Button1.Enabled = False
                Case ReturnInfo.软件还未上传
                    Me.Label1.Text = Common.Info(ParaSet.info_Text.该型号控制器的测试软件尚未上传)
                    Me.Button1.Enabled = False
                Case ReturnInfo.文件格式错误
                    Me.Label1.Text = Common.Info(ParaSet.info_Text.文件错误请与厂家联系)
                    Me.Button1.Enabled = False
                Case ReturnInfo.网络连接超时
                    Me.Label1.Text = Common.Info(ParaSet.info_Text.网络连接超时)
                    Me.Button1.Enabled = False
                Case Else
                    Select Case ChkVersionType(Ver, NetVersion)
                        Case 0
                            Me.Button1.Enabled = True
                            If SmartGen.Common.Language = SmartGen.Common._Language.Chinese Then
                                Me.Label1.Text = "当前版本:V" + Ver + vbCrLf + "最新版本:" + NetVersion
                            ElseIf SmartGen.Common.Language = SmartGen.Common._Language.Taiwanese Then
                                Me.Label1.Text = "當前版本:V" + Ver + vbCrLf + "最新版本:" + NetVersion
                            Else
                                Me.Label1.Text = "Current Version:V" + Ver + vbCrLf + "Latest  Version:" + NetVersion
                            End If
                        ' Cases 1 to 3 also clear the tree, so nothing read from the XML file
                        ' stays next to a message saying no upgrade applies.
                        Case 1 '无需更新
                            Me.TreeView1.Nodes.Clear()
                            Me.Button1.Enabled = False
                            If SmartGen.Common.Language = SmartGen.Common._Language.Chinese Then
                                Me.Label1.Text = "当前版本:V" + Ver + vbCrLf + "您的测试软件已经是最新版本!"
                            ElseIf SmartGen.Common.Language = SmartGen.Common._Language.Taiwanese Then
                                Me.Label1.Text = "當前版本:V" + Ver + vbCrLf + "您的測試軟件已經是最新版本!"
                            Else
                                Me.Label1.Text = "Current Version:V" + Ver + vbCrLf + "Your test software is the latest version!"
                            End If
                        Case 2 '用户本地版本号不符合条件，请通知厂商
                            Me.TreeView1.Nodes.Clear()
                            Me.Button1.Enabled = False
                            If SmartGen.Common.Language = SmartGen.Common._Language.Chinese Then
                                Me.Label1.Text = "您的版本号有误，请通知厂商！"
                            ElseIf SmartGen.Common.Language = SmartGen.Common._Language.Taiwanese Then
                                Me.Label1.Text = "您的版本號有誤，請通知廠商！"
                            Else
                                Me.Label1.Text = "The version is wrong,inform the manufacturer  please!"
                            End If
                        Case 3 '版本号不符合条件
                            Me.TreeView1.Nodes.Clear()
                            Me.Button1.Enabled = False
                            If SmartGen.Common.Language = SmartGen.Common._Language.Chinese Then
                                Me.Label1.Text = "版本号有误，请通知厂商！"
                            ElseIf SmartGen.Common.Language = SmartGen.Common._Language.Taiwanese Then
                                Me.Label1.Text = "版本號有誤，請通知廠商！"
                            Else
                                Me.Label1.Text = "The version is wrong,inform the manufacturer  please!"
                            End If
                    End Select
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Returns one ReturnInfo code. Every exception is caught here and mapped to a code, so callers
    ''' never see one.
    ''' </summary>
    Public Function ReadInformation() As ReturnInfo
        Me.TreeView1.Nodes.Clear()
        Try
            ' With no network available, or no ping reply within 1000 ms, no request is made and
            ' 网络连接失败 is returned. An exception from Ping falls to the last Catch.
            If My.Computer.Network.IsAvailable Then
                If My.Computer.Network.Ping(httpIP_Ping, 1000) = False Then
                    ReadInformation = ReturnInfo.网络连接失败
                    Exit Function
                End If

                ' The manual check allows 5000 ms instead of 3000 ms. A non-HTTP address fails the
                ' implicit cast to HttpWebRequest and lands in the last Catch.
                Dim request As HttpWebRequest = WebRequest.Create(httpURL_XML)
                request.Method = "GET"
                If Click_OnLineUpdate = False Then
                    request.Timeout = 3000
                Else
                    request.Timeout = 5000
                End If
                request.KeepAlive = False
                ' GetResponse throws a WebException for error status codes and time-outs, and
                ' these are sorted in the Catch below.
                Dim wr As HttpWebResponse = request.GetResponse
                Try
                    ' Clearing XmlResolver stops the loader from fetching external DTDs or
                    ' entities named in the file.
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.Load(wr.GetResponseStream())
                Catch ex As Exception
                    ReadInformation = ReturnInfo.文件格式错误
                    Exit Function
                Finally
                    ' The response is closed on every path, including the Exit Function after a
                    ' parse failure.
                    wr.Close()
                End Try

                ' A missing Controller root or VersionNumber element makes GetPara throw. That is
                ' reported as 文件格式错误 rather than as a network error.
                Try
                    If SmartGen.Common.Language = SmartGen.Common._Language.Chinese Then
                        LoadTreeview("Chinese")
                    ElseIf SmartGen.Common.Language = SmartGen.Common._Language.Taiwanese Then
                        LoadTreeview("Traditional")
                    Else
                        LoadTreeview("English")
                    End If
                    NetVersion = GetPara("VersionNumber")
                    NetVersion = NetVersion.Replace(" ", "")
                Catch ex As Exception
                    ReadInformation = ReturnInfo.文件格式错误
                    Exit Function
                End Try

            Else
                ReadInformation = ReturnInfo.网络连接失败
                Exit Function
            End If
        Catch ex As WebException
            Select Case ex.Status
                ' ProtocolError means the server answered with an error status, such as for a
                ' missing file. Its response is closed and 软件还未上传 is returned.
                Case WebExceptionStatus.ProtocolError
                    ex.Response.Close()
                    ReadInformation = ReturnInfo.软件还未上传
                    Exit Function
                Case WebExceptionStatus.Timeout
                    ReadInformation = ReturnInfo.网络连接超时
                    Exit Function
                Case Else
                    ReadInformation = ReturnInfo.网络连接失败
                    Exit Function
            End Select
        Catch ex As Exception
            ReadInformation = ReturnInfo.网络连接失败
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' The "Controller" query only finds a root element of that name. The "//" query then searches
    ''' the whole document, so the first matching element anywhere wins. The result also overwrites
    ''' the shared currentNode.
    ''' </summary>
    Public Function GetPara(ByVal NodeName As String) As String
        If xmlDoc Is Nothing Then
            Return Nothing
        End If

        Dim xmlNodeControl As XmlNode = xmlDoc.SelectSingleNode("Controller")
        currentNode = xmlNodeControl.SelectSingleNode("//" + NodeName)
        GetPara = currentNode.InnerText

    End Function

    ''' <summary>
    ''' Finds the first element named NodeName anywhere in the document. Each of its element
    ''' children is added as a top-level node, labelled with the element name, two spaces and its
    ''' time attribute, or nothing if that attribute is absent.
    ''' </summary>
    Public Sub LoadTreeview(ByVal NodeName As String)
        Dim CtlNode As XmlNode
        Me.TreeView1.Nodes.Clear() '首先清空TreeView组件
        currentNode = xmlDoc.SelectSingleNode("//" + NodeName)
        If Not currentNode Is Nothing Then
            Dim xmlNodeL As XmlNodeList = currentNode.ChildNodes
            Dim tmpNode As TreeNode '定义一个TreeNode控件
            Dim j As Integer = 0
            Dim timeStr As String = ""

            ' j counts every child node, including text and comments, so only the first ten
            ' children are examined.
            For Each CtlNode In xmlNodeL
                If CtlNode.NodeType = XmlNodeType.Element Then
                    If CtlNode.Attributes("time") IsNot Nothing Then
                        timeStr = CtlNode.Attributes("time").Value
                    Else
                        timeStr = ""
                    End If
                    tmpNode = New TreeNode(CtlNode.Name + "  " + timeStr)
                    Me.TreeView1.Nodes.Add(tmpNode) '添加第一层节点
                    RecTreeNode(tmpNode, CtlNode)   '利用递归调用添加子节点
                End If
                j += 1
                If j = 10 Then
                    Exit For
                End If
            Next
        End If
        ' Only the first top-level node is expanded; the rest stay collapsed.
        If TreeView1.Nodes.Count > 0 Then TreeView1.Nodes.Item(0).ExpandAll()
    End Sub

    ''' <summary>
    ''' Each element child becomes a node labelled with its InnerText, which joins the text of all
    ''' its descendants. So a nested element's label repeats the text its own children show below
    ''' it.
    ''' </summary>
    Private Sub RecTreeNode(ByVal TNode As TreeNode, ByVal XN As XmlNode)
        '如果XML节点包含子节点
        If XN.HasChildNodes Then
            Dim xmlNodeL As XmlNodeList = XN.ChildNodes()   '获得子节点列表
            Dim tmpNode As TreeNode
            Dim childXN As XmlNode
            For Each childXN In xmlNodeL
                If childXN.NodeType = XmlNodeType.Element Then   '测试子节点的类型
                    tmpNode = New TreeNode(childXN.InnerText)   '建立一个新的子节点
                    TNode.Nodes.Add(tmpNode)    '添加子节点
                    RecTreeNode(tmpNode, childXN)   '递归调用函数以处理其他子节点
                End If
            Next
        End If
    End Sub

    Public Function ChkVersionType(ByVal Ver1 As String, ByVal Ver2 As String) As Byte

        Dim matchVersion As String = "^(\d\.){3}\d$"
        Dim regVersion As Regex = New Regex(matchVersion)

        Ver1 = Trim(Ver1.Replace("V", ""))
        Ver1 = Trim(Ver1.Replace("v", ""))
        Ver2 = Trim(Ver2.Replace("V", ""))
        Ver2 = Trim(Ver2.Replace("v", ""))
        If regVersion.Match(Ver1).Success = False Then
            Return 2 '用户本地版本号不符合条件，请通知厂商
        End If

        If regVersion.Match(Ver2).Success = False Then
            Return 3 '版本号不符合条件
        End If

        Dim VerA As String() = Ver1.Split("."c)
        Dim VerB As String() = Ver2.Split("."c)
        Dim i As Byte
        ' Parts are compared left to right. The first smaller part in Ver1 leaves the loop early
        ' with i still below 4, while a larger part returns 1 at once.
        For i = 0 To VerA.Length - 1
            If Val(VerA(i)) < Val(VerB(i)) Then '测试本地的版本号比较小
                Exit For
            ElseIf Val(VerA(i)) > Val(VerB(i)) Then '测试本地的版本号比较大
                Return 1
            End If
        Next
        If i <= VerA.Length - 1 Then
            Return 0  '有新版本
        End If
        Return 1

    End Function

    ''' <summary>
    ''' Opens a fixed web address in the system's default browser.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.vendor.example")
    End Sub

End Class
