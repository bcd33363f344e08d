Module PublicVar
    ''' <summary>
    ''' False for the start-up check, True when the user asks for the check from the main window.
    ''' </summary>
    Public Click_OnLineUpdate As Boolean = False
End Module
