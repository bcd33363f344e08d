Namespace Global.SmartGen

    ''' <summary>
    ''' The program's language and start-up choice, kept in its settings file (ALC.exe.config).
    ''' </summary>
    Public Class Common

        ''' <summary>
        ''' The member order matters: Chinese, Taiwanese and English are 0, 1 and 2, which pick the
        ''' row of InfoText. ReadInitValue parses the Language setting against these names.
        ''' </summary>
        Public Enum _Language
            Chinese
            Taiwanese
            English
        End Enum

        ''' <summary>
        ''' Stays English until ReadInitValue replaces it from the settings file.
        ''' </summary>
        Public Shared Language As _Language = _Language.English
        ''' <summary>
        ''' Check for updates at start-up.
        ''' </summary>
        Public Shared StartUpdate As Boolean = True

        ''' <summary>
        ''' Rows follow _Language and columns follow ParaSet.info_Text, so a new language or message
        ''' needs an entry in the same position.
        ''' </summary>
        Private Shared ReadOnly InfoText As String(,) = {
            {"网络检测失败！", "该型号控制器的测试软件尚未上传！", "文件错误，请与厂家联系！", "网络连接超时！"},
            {"網絡檢測失敗！", "該型號控制器的測試軟件尚未上傳！", "文件錯誤，請與廠家聯繫！", "網絡連接超時！"},
            {"Network check failed!", "The test software of this controller model is not uploaded yet!",
             "File error, please contact the manufacturer!", "Network connection timed out!"}}

        ''' <summary>
        ''' Each call opens the file again, so a value written by SaveSetting is seen by the next
        ''' Setting or ReadInitValue.
        ''' </summary>
        Private Shared Function Settings() As Configuration
            Return ConfigurationManager.OpenExeConfiguration(GetType(Common).Assembly.Location)
        End Function

        ''' <summary>
        ''' Name must already exist in appSettings, or the indexer returns Nothing before .Value is
        ''' read.
        ''' </summary>
        Public Shared Function Setting(ByVal Name As String) As String
            Return Settings().AppSettings.Settings(Name).Value
        End Function

        ''' <summary>
        ''' Only changes a key that already exists, then writes the whole file at once.
        ''' </summary>
        Public Shared Sub SaveSetting(ByVal Name As String, ByVal Value As String)
            Dim Config As Configuration = Settings()
            Config.AppSettings.Settings(Name).Value = Value
            Config.Save()
        End Sub

        ''' <summary>
        ''' StartUpdate must be text that CBool accepts, such as "True" or "False".
        ''' </summary>
        Public Shared Sub ReadInitValue()
            Dim Values As KeyValueConfigurationCollection = Settings().AppSettings.Settings
            Language = [Enum].Parse(GetType(_Language), Values("Language").Value)
            StartUpdate = CBool(Values("StartUpdate").Value)
        End Sub

        ''' <summary>
        ''' For example, Language English (row 2) and 网络连接超时 (column 3) give "Network connection
        ''' timed out!".
        ''' </summary>
        Public Shared Function Info(ByVal Text As ParaSet.info_Text) As String
            Return InfoText(Language, Text)
        End Function
    End Class

    Public Class ParaSet
        ''' <summary>
        ''' The member order is the column order of InfoText.
        ''' </summary>
        Public Enum info_Text
            网络检测失败
            该型号控制器的测试软件尚未上传
            文件错误请与厂家联系
            网络连接超时
        End Enum
    End Class

End Namespace
