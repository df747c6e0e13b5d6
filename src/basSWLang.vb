Option Strict Off
Option Explicit On

Imports System.IO
Module basSWLang
	'FILE: basSWLang.bas

	Friend SW_DistributorName As String 'Company Name 
	Friend SW_WebSite As String 'Company Web URL
	Friend SW_SupportURL As String 'Support URL
	Friend SW_OrderURL As String 'Order URL
	Friend SW_SupportEmail As String 'Support Email

	Private Const SW_IniLangFileDEFAULT As String = "" 'lang extension
	Private Const SW_IniLangFilePREFIX As String = "lang" 'lang filename prefix
	Private Const SW_IniLangFileEXT As String = ".txt" 'lang file extension
    Private m_Text As New Hashtable

	'*** PERFIX IDs
	'frmXXX - Form Titles
	'btnXXX - Buttons
	'lblXXX - Label text
	'fmtXXX - Format strings - for text with runtime args: {0},{1}...
	'ttXXX - Tooltips

	Friend Function g_Text(ByVal name As String, ByVal ParamArray args() As Object) As String
		On Error Resume Next
		If m_Text.Contains(name) Then
			Dim temp As String = CStr(m_Text(name))
			Dim i As Integer
			For i = 0 To args.Length
                ' Argument 0 replaces "%1%", argument 1 replaces "%2%", and so on. "File %1%" with
                ' "a" gives "File a".
                temp = temp.Replace("%" & i + 1 & "%", args(i).ToString)
			Next
			g_Text = temp
		Else
			' A missing ID returns a visible marker instead of failing.
			g_Text = "## " & name & ": Missing Text ID ##"
		End If
	End Function

	'do this before Form_load() in main()
	' if file does not exist, so defaults
	Friend Sub SW_LangLoad()
		On Error Resume Next


		' Preferences are loaded before any text is read.
		SW_PrefsLoad()

		' Built-in defaults load first. The file then overrides them ID by ID.
		SW_LangLoadDefault(m_Text)

		Dim inifile As String
		Dim igenlog As String = "en"

		'load default ini file
		inifile = System.AppDomain.CurrentDomain.BaseDirectory() & "\" & SW_IniLangFilePREFIX & SW_IniLangFileEXT
        If FileExists(inifile) Then
            Dim str As StreamReader = New StreamReader(inifile)
            Do
                Dim line As String = str.ReadLine
                If line Is Nothing Then Exit Do
                line.Trim()
                ' Lines shorter than 3 characters and lines starting with "#" are skipped.
                If line.Length < 3 Then Continue Do
                If line(0) = "#" Then Continue Do
                'find the = sign
                Dim i As Integer

                ' Splits at the first "=", so a value may itself contain "=".
                i = InStr(line, "=")
                If i > 0 Then
                    Dim id As String
                    Dim value As String
                    id = line.Substring(0, i - 1).Trim()
                    value = line.Substring(i).Trim()
                    ' A later line with the same ID replaces the earlier one.
                    If m_Text.Contains(id) Then m_Text.Remove(id)
                    m_Text.Add(id, value)
                End If
            Loop

            str.Close()
            ' Without a language file the code stays "en".
            igenlog = g_Text("lang_code").ToLower
        End If


        SW_DistributorName = "Example Vendor"

        Dim sw_iniLangFile As String
        ' "en" adds no path segment, and any other code adds "/" plus the code.
        sw_iniLangFile = CStr(IIf(igenlog = "en", "", ("/" & igenlog)))
        SW_WebSite = "vendor.example" & sw_iniLangFile
        SW_SupportURL = String.Format("http://vendor.example/link{0}/support", sw_iniLangFile)
        SW_OrderURL = String.Format("http://vendor.example/link{0}/order", sw_iniLangFile)
        SW_SupportEmail = CStr(IIf(igenlog = "en", "impwiz@vendor.example", String.Format("{0}-support@vendor.example", igenlog)))


    End Sub


End Module
