' Holds the license state and user preferences and runs the start-up checks. SW_PrefsLoad fills
' SW_Prefs from the current-user registry key, SW_PrefsDefault fills any gaps, and SW_PrefsSave
' writes every entry back. LIC_Init validates a registration string through LIC_IsValid and sets
' the shared LIC_Reg, LIC_RegStr and LIC_TypeString, which the caption, the feature block and the
' enterprise test read. SW_Init reloads the license, shows the unregistered splash once, and
' starts background HTTP requests gated by client type, a global inhibit flag and preferences.
' Saving or removing a license calls SW_Init again, so the state follows the registry.
Option Strict Off
Option Explicit On
Imports System.Web

Module basSW
    'FILE: basSW.bas

    Friend Enum SW_ClientTypeEnum
        Unknown = 0
        EXE = 1
        Excel = 2
        Access = 3
    End Enum

    ''' <summary>
    ''' LIC_IsValid accepts a code whose parsed prefix equals this value, with one narrow exception.
    ''' </summary>
    Friend Const SW_PREFIX As String = "I15"
    ''' <summary>
    ''' While this is Unknown, SW_Init skips the registry license load, the splash and every network
    ''' request; only basRegCode3.Init still runs.
    ''' </summary>
    Friend SW_ClientType As SW_ClientTypeEnum = SW_ClientTypeEnum.Unknown

    ''' <summary>
    ''' Cleared at the start of LIC_Init and filled on success; SW_GetRegInfo shows it and
    ''' LIC_IsEnterpriseLicense searches it for the word enterprise.
    ''' </summary>
    Dim LIC_TypeString As String

    Friend Enum LIC_RegEnum
        NotReg
        Pro
        Std
        SDK
        Time
    End Enum

    ''' <summary>
    ''' Reset to NotReg at the start of each LIC_Init call, so a failed validation leaves the
    ''' program unregistered.
    ''' </summary>
    Friend LIC_Reg As LIC_RegEnum = LIC_RegEnum.NotReg
    ''' <summary>
    ''' Holds the raw code only after a successful LIC_Init; SW_GetRegInfo shows the text after its
    ''' first colon.
    ''' </summary>
    Friend LIC_RegStr As String = ""
    ''' <summary>
    ''' String values keyed by preference name, with booleans stored as Yes or No text. SW_PrefsLoad
    ''' replaces this whole table with one read from the registry.
    ''' </summary>
    Friend SW_Prefs As New Hashtable

    Friend Function SW_InitSDK(ByVal regcode As String) As Boolean
        ' Passes the code to LIC_Init with P as the only allowed module and returns its result.
        Return LIC_Init(regcode, New String() {"P"})
    End Function

    ''' <summary>
    ''' Keeps the splash to once per process, even though saving or removing a license runs SW_Init
    ''' again.
    ''' </summary>
    Dim m_SharewareSplashShown As Boolean = False

    Friend Sub SW_Init()
        ' Each step sits in its own Try with an empty Catch, so a failing registry read, dialog or
        ' request never stops the next step or reaches the caller.
        Try
            If SW_ClientType <> SW_ClientTypeEnum.Unknown Then
                ' Reloaded first so the splash test below sees the current registration.
                LIC_InitFromRegistry()
            End If

            If SW_ClientType <> SW_ClientTypeEnum.Unknown And Not m_SharewareSplashShown And LIC_Reg = LIC_RegEnum.NotReg Then
                frmSWSplash.Dialog()
                m_SharewareSplashShown = True
            End If
        Catch ex As Exception
        End Try

        'Init the registration
        Try
            basRegCode3.Init()
        Catch ex As Exception
        End Try

        Try
            If SW_ClientType <> SW_ClientTypeEnum.Unknown And Not g_InhibitVercheckAndUsage Then
                ' RegCode2 is a one-time flag: the request goes out only when it reads 0 (or is
                ' missing), can be set to 1 and reads back as 1. A registry that refuses the write
                ' never sends it, and later runs find 1 and skip.
                If "0" = LIC_RegGet("RegCode2", "0") Then
                    LIC_RegSet("RegCode2", "1")
                    If "1" = LIC_RegGet("RegCode2", "0") Then
                        Dim id As String = basRegCode3.GetIdHttp()
                        Dim url As String = "http://vendor.example/com/?a=vercheck1&b=I15&p=IW15.0.1&r=" & id
                        ' The reply goes to NewInstallCallBack; 120 is passed as the request's
                        ' timeout argument.
                        HttpReadAsync.Read(url, New HttpReadAsync.CallBackDelegate(AddressOf NewInstallCallBack), Nothing, 120)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        'If it's time to check for a new version, do that now.
        Try
            If SW_ClientType <> SW_ClientTypeEnum.Unknown And Not g_InhibitVercheckAndUsage Then
                If SW_PrefBool("AutoUpdate") Then
                    Dim days As Double = GetDays("AutoUpdateDate")
                    ' GetDays returns its day count rounded by the Integer conversion, so 7.4 days
                    ' gives 7 and no check, while 7.6 gives 8 and a check. Only AutoUpdateCallback
                    ' advances the stored date, so until a reply arrives every start repeats the
                    ' request.
                    If days > 7 Then
                        Dim id As String = basRegCode3.GetIdHttp()
                        Dim url As String = "http://vendor.example/com/?a=vercheck&b=I15&p=IW15.0.1&r=" & id
                        HttpReadAsync.Read(url, New HttpReadAsync.CallBackDelegate(AddressOf AutoUpdateCallback), Nothing, 120)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        'If it's time to send an auto usage, do it now:
        Try
            If SW_ClientType <> SW_ClientTypeEnum.Unknown And Not g_InhibitVercheckAndUsage Then
                If SW_PrefBool("AutoUsage") Then
                    Dim days As Double = GetDays("AutoUsageDate")
                    If days > 7 Then
                        ' Builds info as name:value: pairs from every value under the Stat subkey;
                        ' a value A holding 3 adds A:3:.
                        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\vendor.example\Import Wizard 2025\Stat", False)
                        Dim valuename As String
                        Dim info As String = ""
                        For Each valuename In key.GetValueNames
                            info &= valuename & ":" & key.GetValue(valuename) & ":"
                        Next valuename
                        Dim url As String = "http://vendor.example/com/?a=usage&p=IW15.0.1&b=" & info & "&r=" & basRegCode3.GetIdHttp()
                        ' On an OK reply AutoUsageCallback deletes the Stat subkey, so the next
                        ' upload starts from fresh counts.
                        HttpReadAsync.Read(url, New HttpReadAsync.CallBackDelegate(AddressOf AutoUsageCallback), Nothing, 120)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reads a yyyy-MM-dd date stored under regname and returns the days since then. A missing,
    ''' unparsable or future date is replaced by today, and the function returns 0.
    ''' </summary>
    Private Function GetDays(ByVal regname As String) As Double
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Try
            'Get the key
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\vendor.example\Import Wizard 2025", True)
            If key Is Nothing Then
                key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\vendor.example\Import Wizard 2025")
            End If

            'Get the date
            Dim val As String = key.GetValue(regname)
            ' A missing value reads as Nothing, which VB treats as equal to an empty string, so a
            ' first run goes straight to stamping today.
            If val = "" Then GoTo NewDate

            ' Parses by position, matching the format written at NewDate: characters 1-4 are the
            ' year, 6-7 the month and 9 onward the day. Any other shape throws, and the Catch
            ' falls through to NewDate.
            Dim lastdate As New Date(CInt(Strings.Left(val, 4)), CInt(Strings.Mid(val, 6, 2)), CInt(Strings.Mid(val, 9)))
            Dim days As Integer = Now.Subtract(lastdate).TotalDays
            If days < 0 Then GoTo NewDate

            Return days
        Catch ex As Exception
        End Try

        'If something went sour, set the new date
NewDate:
        Try
            ' Stamping today makes callers wait a whole further period before acting.
            key.SetValue(regname, Format(Now, "yyyy-MM-dd"))
            ' SW_PrefsSave writes back every value of this key on exit, so its copy follows.
            SW_Prefs.Item(regname) = key.GetValue(regname)
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Receives the reply to the one-time request; the reply is not used.
    ''' </summary>
    Private Sub NewInstallCallBack(ByVal version As String)
    End Sub

    Private Sub AutoUpdateCallback(ByVal version As String)
        Try
            version = Trim(version)
            'If version contains a #.#.# then assume it's the newest version number
            If version <> "" AndAlso version <> "15.0.1" Then
                If MsgBoxResult.Yes = MsgBox("Import Wizard version " & version & " is available, do you want to download this version?", MsgBoxStyle.YesNo, "New Version Available") Then
                    Url_Open("http://vendor.example/download.html")
                End If
            End If

            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\vendor.example\Import Wizard 2025", True)
            key.SetValue("AutoUpdateDate", Format(Now, "yyyy-MM-dd"))
            ' Without this, a later SW_PrefsSave would write back the older date loaded at start.
            SW_Prefs.Item("AutoUpdateDate") = key.GetValue("AutoUpdateDate")
        Catch ex As Exception
        End Try
    End Sub
    Private Sub AutoUsageCallback(ByVal msg As String)
        Try
            ' The reply is trimmed and compared case-insensitively; any other reply keeps the
            ' counters for the next upload.
            If UCase(Trim(msg)) = "OK" Then
                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\vendor.example\Import Wizard 2025", True)
                key.DeleteSubKeyTree("Stat")
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Fills only missing entries, so loaded values win. The three automatic network options
    ''' default to on unless the license is enterprise, and that test may itself load the license
    ''' from the registry.
    ''' </summary>
    Private Sub SW_PrefsDefault()
        Dim autodefault As Boolean = Not LIC_IsEnterpriseLicense()
        If Not SW_Prefs.Contains("DesignFontName") Then SW_Prefs.Item("DesignFontName") = "FixedSys"
        If Not SW_Prefs.Contains("Editor") Then SW_Prefs.Item("Editor") = "notepad.exe ""%1"""
        If Not SW_Prefs.Contains("frmImport_OnCompleteClose") Then SW_PrefBoolSet("frmImport_OnCompleteClose", True)
        If Not SW_Prefs.Contains("frmImport_OnCompleteViewTable") Then SW_PrefBoolSet("frmImport_OnCompleteViewTable", True)
        If Not SW_Prefs.Contains("AutoUpdate") Then SW_PrefBoolSet("AutoUpdate", autodefault)
        If Not SW_Prefs.Contains("AutoError") Then SW_PrefBoolSet("AutoError", autodefault)
        If Not SW_Prefs.Contains("AutoUsage") Then SW_PrefBoolSet("AutoUsage", autodefault)
        If Not SW_Prefs.Contains("FontName") Then SW_Prefs.Item("FontName") = "Courier New"
        If Not SW_Prefs.Contains("FontSize") Then SW_Prefs.Item("FontSize") = "11"
    End Sub

    Friend Function SW_PrefBool(ByVal key As String) As Boolean
        ' Any value not starting with N or n counts as true. A missing key yields Nothing, so Left
        ' gives an empty string and the result is also true.
        Return UCase(Left(SW_Prefs.Item(key), 1)) <> "N"
    End Function

    ''' <summary>
    ''' Stores Yes or No text, which SW_PrefBool reads back by its first letter.
    ''' </summary>
    Friend Sub SW_PrefBoolSet(ByVal key As String, ByVal value As Boolean)
        If Not SW_Prefs.Contains(key) Then SW_Prefs.Add(key, "No")
        If value Then
            SW_Prefs.Item(key) = "Yes"
        Else
            SW_Prefs.Item(key) = "No"
        End If
    End Sub

    Friend Sub SW_PrefsSave()
        Dim key As String

        ' Defaults are applied first so every known preference is written, along with any other
        ' entry SW_PrefsLoad brought in.
        SW_PrefsDefault()
        For Each key In SW_Prefs.Keys
            REG_SetString(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025", key, SW_Prefs.Item(key))
        Next

    End Sub

    ''' <summary>
    ''' Before this runs SW_Prefs is empty and SW_PrefBool reports true for every key.
    ''' </summary>
    Friend Sub SW_PrefsLoad()
        SW_Prefs = REG_GetHashTable(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025")
        SW_PrefsDefault()
    End Sub

    ''' <summary>
    ''' Returns True after telling the user, and only for a Standard license; unregistered, time and
    ''' SDK states pass.
    ''' </summary>
    Friend Function LIC_BlockStandardLicense(ByVal FuncName As String) As Boolean
        If LIC_Reg = LIC_RegEnum.Std Then
            IW_MsgBx("Function '" & FuncName & "' is not available with the Standard License, a Pro License is required." & vbCrLf & vbCrLf & "Visit www.vendor.example for more information.", MsgBoxStyle.OkOnly, 0, "", -1)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' When no license is set, this loads one from the registry, so calling it can change LIC_Reg.
    ''' LIC_Init gives a Pro code with a user count of 999 the type string this test matches.
    ''' </summary>
    Friend Function LIC_IsEnterpriseLicense() As Boolean
        If LIC_Reg = LIC_RegEnum.NotReg Then LIC_InitFromRegistry()
        If LIC_Reg = LIC_RegEnum.Pro AndAlso LCase(LIC_TypeString) Like "*enterprise*" Then Return True
        Return False
    End Function


    Friend Function LIC_IsTimeRegString(ByVal regstr As String) As Boolean
        Dim liccnt As Integer
        ' Checks the code with T as the only allowed module without touching the license state;
        ' the count is discarded.
        Return LIC_IsValid(regstr, New String() {"T"}, liccnt)
    End Function
    Private Sub LIC_InitFromRegistry()
        ' Accepts modules A, B and T, so an S code stored in the registry is never loaded from
        ' here.
        LIC_Init(LIC_RegGet("RegCode"), New String() {"A", "B", "T"})
    End Sub

    Private Function LIC_GetModule(ByVal regstr As String) As String
        Dim pw As String = Nothing
        Dim code As String = Nothing
        Dim liccnt As Integer
        If Not reggen3_Check(regstr, pw, code, liccnt) Then Return Nothing
        Return code
    End Function

    ''' <summary>
    ''' True only when the code parses, its prefix matches or meets the exception below, and its
    ''' module is in allowedmodules; any exception gives False. liccnt is zeroed first so a failed
    ''' parse never leaves an old count.
    ''' </summary>
    Private Function LIC_IsValid(ByVal regstr As String, ByVal allowedmodules() As String, ByRef liccnt As Integer) As Boolean
        Try
            'parse the reg code
            Dim pw As String = Nothing
            Dim code As String = Nothing
            liccnt = 0
            If Not reggen3_Check(regstr, pw, code, liccnt) Then Return False

            'verify it was designed for this product
            If pw <> SW_PREFIX Then
                ' A code with another prefix still passes when that prefix is IW9 or its order
                ' number lies from 1744 to 2000. And evaluates both sides, so reggen3_Orderno runs
                ' even for IW9 codes.
                If pw <> "IW9" And (reggen3_Orderno(regstr) < 1744 Or reggen3_Orderno(regstr) > 2000) Then
                    Return False
                End If
            End If

            'Verify it a valid license type for this product
            If Array.IndexOf(Of String)(allowedmodules, code) < 0 Then Return False

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All three state fields are cleared before validation, so an unhandled module or an expired
    ''' time code leaves the program unregistered.
    ''' </summary>
    Private Function LIC_Init(ByVal regstr As String, ByVal allowedmodules() As String) As Boolean
        Try
            Dim lickeycnt As Integer

            Dim pw As String
            LIC_TypeString = Nothing

            LIC_Reg = LIC_RegEnum.NotReg
            LIC_RegStr = ""

            If Not LIC_IsValid(regstr, allowedmodules, lickeycnt) Then Return False

            'parse out the module
            pw = LIC_GetModule(regstr)

            'Handle a full license
            Select Case pw
                Case "A"
                    LIC_Reg = LIC_RegEnum.Pro
                    ' A count of 0 or 1 gives Single User, exactly 999 gives Enterprise, and any
                    ' other count such as 5 gives "5 User Pro License".
                    If lickeycnt <= 1 Then
                        LIC_TypeString = "Single User Pro License"
                    ElseIf lickeycnt = 999 Then
                        LIC_TypeString = "Enterprise License"
                    Else
                        LIC_TypeString = lickeycnt & " User Pro License"
                    End If
                Case "B"
                    LIC_Reg = LIC_RegEnum.Std
                    If lickeycnt <= 1 Then
                        LIC_TypeString = "Single User Std License"
                    Else
                        LIC_TypeString = lickeycnt & " User Std License"
                    End If
                Case "S"
                    LIC_TypeString = "SDK License"
                    LIC_Reg = LIC_RegEnum.SDK
                Case "T" 'time registration
                    ' The remaining seconds decide; 0 or less fails. 200000 seconds exceeds 86400,
                    ' and 200000/86400 = 2.31 rounds to 2 days left, while 7200 seconds gives 2
                    ' hours left.
                    Dim seconds As Integer = frmSWCheckTimeLicense._CheckTimeLicense(regstr)
                    If seconds > 0 Then
                        LIC_Reg = LIC_RegEnum.Time
                        If seconds > 24 * 3600 Then
                            LIC_TypeString = "Time License " & Math.Round(seconds / 3600 / 24, 0) & " days left"
                        Else
                            LIC_TypeString = "Time License " & Math.Round(seconds / 3600, 0) & " hours left"
                        End If
                    Else
                        Return False
                    End If
                Case Else
                    Return False
            End Select

            ' Set only on success, so SW_GetRegInfo never shows a rejected code.
            LIC_RegStr = regstr
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cleans the pasted code, validates it, stores it and reloads the license. regstr is ByRef, so
    ''' the caller gets the cleaned text back.
    ''' </summary>
    Friend Function LIC_SaveToRegistry(ByRef regstr As String) As Boolean
        Dim cnt As Integer
        Dim allowedlicensetypes() As String = {"A", "B", "T"}
        Dim i As Integer

        regstr = Trim(regstr)
        ' Walks backwards so removing a character does not shift positions still to be checked.
        ' Control characters are dropped and runs of spaces shrink to one, so "AB  C" loses the
        ' first space of the pair and becomes "AB C".
        For i = Len(regstr) To 1 Step -1
            If (Asc(Mid$(regstr, i, 1)) < 32) Or ((Mid$(regstr, i, 1) = " ") And (Mid$(regstr, i + 1, 1) = " ")) Then
                regstr = Left$(regstr, i - 1) & Mid$(regstr, i + 1)
            End If
        Next
        ' Strips trailing < and spaces and leading > and spaces, so ">>CODE<<" becomes "CODE".
        Do While (Right(regstr, 1) = "<") Or (Right(regstr, 1) = " ")
            regstr = Left(regstr, Len(regstr) - 1)
        Loop
        Do While (Left(regstr, 1) = ">") Or (Left(regstr, 1) = " ")
            regstr = Mid$(regstr, 2)
        Loop

        If Not LIC_IsValid(regstr, allowedlicensetypes, cnt) Then
            IW_MsgBx(g_Text("frmRegister_RegFailed"), MsgBoxStyle.OkOnly, 0, "", -1)
            Return False
        End If

        ' LIC_RegSet tries the machine key first and falls back to the user key.
        LIC_RegSet("RegCode", regstr)
        LIC_RegSet("RegCodeOk", "Y")

        ' Uses the same allowed types that passed LIC_IsValid, so LIC_Reg reflects the new code
        ' before the enterprise test.
        LIC_Init(regstr, allowedlicensetypes)

        ' Enterprise installs switch off the three automatic network options and save them, so the
        ' SW_Init call below skips the version check and the usage upload.
        If LIC_IsEnterpriseLicense() Then
            SW_PrefBoolSet("AutoUpdate", False)
            SW_PrefBoolSet("AutoError", False)
            SW_PrefBoolSet("AutoUsage", False)
            SW_PrefsSave()
        End If
        SW_Init()

        ' Time codes get no thank-you message.
        If LIC_GetModule(regstr) <> "T" Then
            IW_MsgBx(g_Text("frmRegister_RegOk"), MsgBoxStyle.OkOnly, 0, "", -1)
        End If

        Return True
    End Function

    Friend Function LIC_DeleteFromRegistry() As Boolean
        ' With nothing to remove, this returns True without asking.
        If LIC_Reg = LIC_RegEnum.NotReg Then Return True
        If IW_MsgBx(g_Text("frmRegister_ConfirmRem"), MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, 0, "", -1) = MsgBoxResult.Ok Then
            ' SW_Init then re-reads the license when the client type is known.
            LIC_RegDel("RegCode")
            SW_Init()
            IW_MsgBx(g_Text("frmRegister_Removed"), MsgBoxStyle.OkOnly, 0, "", -1)
            Return True
        End If
        Return False
    End Function

    Private Sub LIC_RegDel(ByVal name As String)


        ' Both hives are cleared because LIC_RegGet falls back from one to the other, and a copy
        ' left in either would bring the code back.
        REG_DeleteValue(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025", name)
        REG_DeleteValue(HKey.LOCAL_MACHINE, "SOFTWARE\vendor.example\Import Wizard 2025", name)
    End Sub

    ''' <summary>
    ''' Prefers the machine-wide key. If the read-back differs, for example because the write
    ''' failed, it writes the user key instead and reports an error only when that read-back also
    ''' differs.
    ''' </summary>
    Private Sub LIC_RegSet(ByVal name As String, ByVal value As String)
        REG_SetString(HKey.LOCAL_MACHINE, "SOFTWARE\vendor.example\Import Wizard 2025", name, value)
        Dim temp As String = ""
        Try
            temp = REG_GetString(HKey.LOCAL_MACHINE, "SOFTWARE\vendor.example\Import Wizard 2025", name, "")
        Catch ex As Exception
        End Try

        If temp <> value Then
            REG_SetString(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025", name, value)
            Try
                temp = REG_GetString(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025", name, "")
            Catch ex As Exception
            End Try
            If temp <> value Then
                IW_MsgBx("ERROR: Could not store registation code to registry", MsgBoxStyle.OkOnly, 0, "", -1)
            End If
        End If
    End Sub

    Private Function LIC_RegGet(ByVal name As String, Optional ByVal DefaultValue As Object = Nothing) As String
        ' An empty stored string counts as missing: the user key is tried, then the machine key,
        ' then DefaultValue. With no DefaultValue the result is Nothing.
        Dim value As String = REG_GetString(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025", name, Nothing)
        If value = "" Then value = REG_GetString(HKey.LOCAL_MACHINE, "SOFTWARE\vendor.example\Import Wizard 2025", name, Nothing)
        If value = "" Then value = DefaultValue
        Return value
    End Function


    Friend Function SW_GetRegInfo() As String
        If LIC_Reg = LIC_RegEnum.NotReg Then
            Return "*** UNREGISTERED ***"
        Else
            Dim i As Integer
            ' With no colon InStr gives 0 and Mid starts at 1, so the whole code is shown.
            i = InStr(LIC_RegStr, ":")
            Return Trim(Mid(LIC_RegStr, i + 1)) & " - " & LIC_TypeString
        End If
    End Function

    Friend Function SW_FormCaption() As String
        Return g_SoftwareName & " v15.0.1 - " & SW_GetRegInfo()
    End Function

End Module
