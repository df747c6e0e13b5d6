''' <summary>
''' Starts the program and holds small shared helpers. Main loads the language texts and sets the
''' client type before SW_Init. It then runs the main window until it closes, and saves preferences
''' only afterwards. IW_MsgBx falls back to the program name for an empty title. Url_Open swallows
''' any failure to start the address.
''' </summary>
Module basMain
    'FILE: basMain.bas

    Friend g_SoftwareName As String = "Import Wizard 2025"
    Friend g_InhibitVercheckAndUsage As Boolean = False

    Friend Sub Main()
        Application.EnableVisualStyles()
        SW_LangLoad()
        SW_ClientType = SW_ClientTypeEnum.EXE
        SW_Init()
        Application.Run(New frmMain)
        SW_PrefsSave()
    End Sub

    ' The program's message box. The third and fifth arguments (0 and -1 at every call) are not
    ' used here.
    Friend Function IW_MsgBx(ByVal prompt As String, ByVal buttons As MsgBoxStyle, ByVal reserved As Integer, ByVal title As String, ByVal reserved2 As Integer) As MsgBoxResult
        If title = "" Then title = g_SoftwareName
        Return MsgBox(prompt, buttons, title)
    End Function

    Friend Sub Url_Open(ByVal url As String)
        Try
            Process.Start(url)
        Catch ex As Exception
        End Try
    End Sub

    Friend Function FileExists(ByVal path As String) As Boolean
        Return IO.File.Exists(path)
    End Function

End Module
