' Loads the interface text table and the distributor addresses at start-up, and looks text up by
' ID. SW_LangLoad loads preferences, fills m_Text with built-in English through
' SW_LangLoadDefault, then overlays IDs read from a language text file beside the program. It then
' derives the web, support, order and email values from that file's lang_code. g_Text reads m_Text
' afterwards and fills %1%, %2% and so on from its arguments. An ID found in neither source comes
' back as a visible marker string.
Option Strict Off
Option Explicit On

Imports System.IO
Module basSWLang
	'FILE: basSWLang.bas

	Friend SW_DistributorName As String 'Company Name 
	''' <summary>
	''' These fields and SW_DistributorName stay Nothing until SW_LangLoad sets them.
	''' </summary>
	Friend SW_WebSite As String 'Company Web URL
	Friend SW_SupportURL As String 'Support URL
	Friend SW_OrderURL As String 'Order URL
	Friend SW_SupportEmail As String 'Support Email

	Private Const SW_IniLangFileDEFAULT As String = "" 'lang extension
	Private Const SW_IniLangFilePREFIX As String = "lang" 'lang filename prefix
	Private Const SW_IniLangFileEXT As String = ".txt" 'lang file extension
    ''' <summary>
    ''' Maps a text ID to its string; SW_LangLoad fills it and g_Text reads it.
    ''' </summary>
    Private m_Text As New Hashtable

	'*** PERFIX IDs
	'frmXXX - Form Titles
	'btnXXX - Buttons
	'lblXXX - Label text
	'fmtXXX - Format strings - for text with runtime args: {0},{1}...
	'ttXXX - Tooltips

	Friend Function g_Text(ByVal name As String, ByVal ParamArray args() As Object) As String
		' An error, such as a Nothing argument whose ToString fails, skips only that statement,
		' and the text built so far is returned.
		On Error Resume Next
		If m_Text.Contains(name) Then
			Dim temp As String = m_Text(name)
			Dim i As Integer
			For i = 0 To args.Length - 1
                ' Placeholders are 1-based: args(0) replaces %1% and args(1) replaces %2%.
                ' frmEditFormula with "X" gives "Formula: X". A placeholder with no matching
                ' argument stays as written.
                temp = temp.Replace("%" & i + 1 & "%", args(i).ToString)
			Next
			g_Text = temp
		Else
			' A missing ID gives a marker naming it rather than an error, so the gap shows on
			' screen.
			g_Text = "## " & name & ": Missing Text ID ##"
		End If
	End Function

	'do this before Form_load() in main()
	' if file does not exist, so defaults
	Friend Sub SW_LangLoad()
		' Errors skip the failing statement and carry on, so the address fields below are still
		' set after a bad file.
		On Error Resume Next


		' Preferences load here so SW_Prefs, and the license state SW_PrefsDefault may read, are
		' ready before any form.
		SW_PrefsLoad()

		' Defaults go in first, so the file only needs the IDs it overrides.
		SW_LangLoadDefault(m_Text)

		Dim inifile As String
		Dim langcode As String = "en"

		'load default ini file
		inifile = System.AppDomain.CurrentDomain.BaseDirectory() & "\" & SW_IniLangFilePREFIX & SW_IniLangFileEXT
        ' The file is lang.txt in the application base directory. Without it, the English defaults
        ' and lang code en stand.
        If FileExists(inifile) Then
            Dim reader As StreamReader = New StreamReader(inifile)
            Do
                Dim line As String = reader.ReadLine
                If line Is Nothing Then Exit Do
                line = line.Trim()
                ' The shortest usable line, a=b, has three characters. Shorter lines and lines
                ' starting with # are skipped.
                If line.Length < 3 Then Continue Do
                If line(0) = "#" Then Continue Do
                'find the = sign
                Dim i As Integer

                ' Splits at the first =, so a value may contain = signs. InStr is 1-based, hence
                ' Substring(0, i - 1) for the ID and Substring(i) for the value. "btnOK = Go" has
                ' i = 7, giving ID btnOK and value Go.
                i = InStr(line, "=")
                If i > 0 Then
                    Dim id As String
                    Dim value As String
                    id = line.Substring(0, i - 1).Trim()
                    value = line.Substring(i).Trim()
                    ' Remove then Add replaces a default or an earlier line, so the last line with
                    ' an ID wins.
                    If m_Text.Contains(id) Then m_Text.Remove(id)
                    m_Text.Add(id, value)
                End If
            Loop

            reader.Close()
            ' A file without lang_code keeps the English default, so langcode stays en.
            langcode = g_Text("lang_code").ToLower
        End If


        SW_DistributorName = "Example Vendor"

        Dim langpath As String
        ' English gets no path segment. Another code, such as de, adds /de to the site and link
        ' paths and uses a support mailbox prefixed with that code.
        langpath = IIf(langcode = "en", "", ("/" & langcode))
        SW_WebSite = "vendor.example" & langpath
        SW_SupportURL = String.Format("http://vendor.example/link{0}/support", langpath)
        SW_OrderURL = String.Format("http://vendor.example/link{0}/order", langpath)
        SW_SupportEmail = IIf(langcode = "en", "impwiz@vendor.example", String.Format("{0}-support@vendor.example", langcode))


    End Sub


    ' The built-in English text of every ID the program reads.
    Friend Sub SW_LangLoadDefault(ByVal table As Hashtable)
        ' Writes through the indexer, so an existing entry is overwritten, never duplicated. The
        ' %n% marks are filled from g_Text's arguments.
        table("lang_code") = "en"
        table("btnOK") = "OK"
        table("btnCancel") = "Cancel"

        table("frmRegister_RegFailed") = "The registration code is not valid."
        table("frmRegister_RegOk") = "Thank you for registering."
        table("frmRegister_ConfirmRem") = "Remove the registration from this computer?"
        table("frmRegister_Removed") = "The registration has been removed."

        table("frmMain_mnuRegistration") = "&Registration"
        table("frmMain_mnuRegister") = "Register..."
        table("frmMain_mnuRemoveReg") = "Remove Registration"
        table("frmMain_RegPrompt") = "Enter your registration code:"
        table("frmMain_lblSample") = "Sample value:"
        table("frmMain_btnAddField") = "Add Field"
        table("frmMain_NewField") = "Field%1%"

        table("frmSWSplash") = "Unregistered Version"
        table("frmSWSplash_WebSite") = "Web site: %1%"
        table("frmSWSplash_Order") = "Order a license:"
        table("frmSWSplash_Support") = "Support: %1%"

        table("frmEditFormula") = "Formula: %1%"

        table("iwiBase_Field_FieldProp") = "Field Properties: %1%"
        table("iwiText_Field_CatField") = "Field"
        table("iwiText_Field_CatDelimited") = "Delimited"
        ' A category captioned as one of its rows (such as "Formula") hides that category in Mono's
        ' PropertyGrid.
        table("iwiText_Field_CatFormula") = "Calculation"
        table("iwiText_Field_CatPosition") = "Position"

        table("FormulaEvalEnum_OnAppendLast") = "On Append, after the other fields"
        table("FormulaEvalEnum_OnAppendFirst") = "On Append, before the other fields"
        table("FormulaEvalEnum_OnLoadLast") = "On Load, after the other fields"
        table("FormulaEvalEnum_OnLoadFirst") = "On Load, before the other fields"

        ' Each caption is paired with an entry of the same ID plus Help that holds its description
        ' text.
        table("propFieldName") = "Field Name"
        table("propFieldNameHelp") = "The name of the field in the table."
        table("propConvType") = "Conversion Type"
        table("propConvTypeHelp") = "How the imported text is converted."
        table("propConvMethod") = "Conversion Method"
        table("propConvMethodHelp") = "The setting of the conversion type."
        table("propDefaultValue") = "Default Value"
        table("propDefaultValueHelp") = "The value used when the imported text is empty."
        table("propSkip") = "Skip"
        table("propSkipHelp") = "The field is not imported."
        table("propDataType") = "Data Type"
        table("propDataTypeHelp") = "The type of the field in the table."
        table("propUpdateKey") = "Update Key"
        table("propUpdateKeyHelp") = "The field identifies the record to update."
        table("propRepeatEmpty") = "Repeat Empty"
        table("propRepeatEmptyHelp") = "An empty value repeats the value of the record before."
        table("propRepeatNoImport") = "Repeat No Import"
        table("propRepeatNoImportHelp") = "A record whose only values are repeated is not imported."
        table("propDelimFieldNo") = "Delimited Field No"
        table("propDelimFieldNoHelp") = "The number of the delimited field to take, 0 for none."
        table("propDelimiter") = "Delimiter"
        table("propDelimiterHelp") = "The character between the delimited fields."
        table("propDelimTextQual") = "Text Qualifier"
        table("propDelimTextQualHelp") = "The character around a delimited text."
        table("propFormulaName") = "Formula Name"
        table("propFormulaNameHelp") = "The name of the field in formulas."
        table("propFormula") = "Formula"
        table("propFormulaHelp") = "The formula that gives the value of the field."
        table("propFormulaEval") = "Formula Evaluation"
        table("propFormulaEvalHelp") = "When the formula is evaluated."
        table("propColumnNo") = "Column Number"
        table("propColumnNoHelp") = "The column of the field."
        table("propMarkerNo") = "Marker Number"
        table("propMarkerNoHelp") = "The marker the position counts from."
        table("propLine") = "Line"
        table("propLineHelp") = "The line of the field, counted from the marker."
        table("propStart") = "Start"
        table("propStartHelp") = "The first character of the field."
        table("propLength") = "Length"
        table("propLengthHelp") = "The number of characters of the field."
    End Sub


End Module
