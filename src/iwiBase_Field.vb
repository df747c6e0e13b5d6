' Holds the settings for one imported field and exposes them to a designer grid through a property
' bag. PropertyBag_Specs_Init fills a lookup table of property specs keyed by tag and wires the
' bag's GetValue and SetValue events to the _BASE handlers. Those handlers map each tag to a field
' of this class, call PropertyBag_GetValue or PropertyBag_SetValue, and then PropertyBag_Refresh.
' PropertyBag_AddTag copies chosen specs from the table into the visible bag. The string-typed
' public properties carry XML element names and translate to and from the enum fields.
' DateNumFormat_Guess picks conversion type, format and DataType from a sample value, and TblType
' turns DataType into a column-type code.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility.VB6

<System.Runtime.InteropServices.ComVisible(False)>
Partial Public MustInherit Class iwiBase_Field
    Implements IiwDesignItem

#Region "Fields"

    ' Variables
    ' ---------
    Friend Shared m_VariableNames As String() = {"FileName", "FilePath", "FileFull", "FileDateTime", "RecordNo", "RecordID", "TotalRecordNo", "TotalRecordID", "LineNo", "FileContents"}

    ' Settings
    ' --------
    Friend m_MarkerNo As Integer = 1
    Friend m_Line As Integer = 0
    Friend m_ColumnNumber As Integer = 0
    Friend m_ConvType As ConvTypeEnum = ConvTypeEnum.Text
    ''' <summary>
    ''' Defaults to OnAppendLast, the same value the FormulaEval_FR getter and io_FormulaEval fall
    ''' back to when the stored value is not recognised.
    ''' </summary>
    Friend m_FormulaEval As FormulaEvalEnum = FormulaEvalEnum.OnAppendLast
    ''' <summary>
    ''' At most one character once it goes through the ConvNumberFractionMark setter. Choosing the
    ''' Numeric type resets it to ".", while DateNumFormat_Guess may store the culture's mark or
    ''' leave it blank.
    ''' </summary>
    Friend m_ConvNumberFractionMark As String = "."
    ''' <summary>
    ''' Left blank when the type has just switched to Date or when the guess relied on IsDate.
    ''' Otherwise it holds a pattern such as "DMY" built by DateNumFormat_Guess or chosen from the
    ''' list in PropertyBag_Refresh.
    ''' </summary>
    Friend m_ConvDateFormat As String = ""
    Friend m_Name As String = ""
    ''' <summary>
    ''' True is shown as "Trim" and False as "Raw" through ConvTextTrim.
    ''' </summary>
    Friend m_ConvTextTrim As Boolean = True
    ''' <summary>
    ''' While this is zero, PropertyBag_Refresh makes Delimiter and DelimTextQual read-only.
    ''' </summary>
    Friend m_DelimFieldNo As Integer = 0
    ''' <summary>
    ''' Stores the grid text as entered, including brace placeholders such as {TAB} from the combo
    ''' list. Nothing in this class translates them.
    ''' </summary>
    Friend m_Delimiter_FR As String = ""
    Friend m_DelimTextQual_FR As String = ""
    Friend m_Formula As String = ""
    ''' <summary>
    ''' Storage type name. TblType maps it to a column code, and a change of ConvType or of the
    ''' variable name overwrites it.
    ''' </summary>
    Friend m_DataType As String = "Text"
    Friend m_RepeatEmpty As Boolean = False
    Friend m_RepeatNoImport As Boolean = False
    Friend m_UpdateKey As Boolean = False
    Friend m_Skip As Boolean = False
    Friend m_DefaultValue As String = ""

#End Region

#Region "Properties Methods"

#Region "IiwDesignItem - Implementation"

    ' Property changes
    Friend Event PropertyValueChanged(ByVal sender As IiwDesignItem) Implements IiwDesignItem.PropertyValueChanged

    ' Properties
    Friend ReadOnly Property PropertyBag() As PropertyBag Implements IiwDesignItem.PropertyBag
        Get
            ' The first reader triggers construction: when no bag exists yet, DesignItem_Init is
            ' called before m_PropertyBag is returned.
            If m_PropertyBag Is Nothing Then DesignItem_Init()
            Return m_PropertyBag
        End Get
    End Property

    ' Properties Caption
    Friend Function DesignItem_PropertiesCaption() As String Implements IiwDesignItem.PropertiesCaption
        ' The caption text includes the current field name.
        Return g_Text("iwiBase_Field_FieldProp", m_Name)
    End Function

#End Region

#Region "Properties - Definitions"

    ' Special Types
    ' -------------
    Friend Property ColumnNumber() As Integer
        Get
            Return m_ColumnNumber
        End Get
        Set(ByVal Value As Integer)
            ' A negative value is ignored and the previous column number is kept.
            If Value >= 0 Then m_ColumnNumber = Value
        End Set
    End Property

#End Region

#Region "Properties - Bag"

    ' Property Bag
    ' ------------
    Friend Sub PropertyBag_AddTag(ByVal tag As String, ByVal category As String)
        ' The spec is looked up in the table filled by PropertyBag_Specs_Init, so that must run
        ' first and tag must be one of its registered tags. An empty category keeps the spec's own
        ' category.
        Dim ps As PropertySpec = m_PropertyBag_Specs(tag)
        If category <> "" Then ps.Category = category
        m_PropertyBag.Properties.Add(ps)
    End Sub

    ''' <summary>
    ''' Rebuilds both the spec table and the bag, then hooks the bag's value events. Registering a
    ''' spec here only places it in the lookup table. PropertyBag_AddTag is what adds it to the
    ''' bag's Properties.
    ''' </summary>
    Protected Sub PropertyBag_Specs_Init()
        Dim ps As PropertySpec

        ' Init
        Me.m_PropertyBag_Specs = New Hashtable
        m_PropertyBag = New PropertyBag
        AddHandler m_PropertyBag.GetValue, AddressOf PropertyBag_GetValue_BASE
        AddHandler m_PropertyBag.SetValue, AddressOf PropertyBag_SetValue_BASE

        ' Add Props
        PropertyBag_Build(New PropertySpec("FieldName", g_Text("propFieldName"), GetType(System.String), , g_Text("propFieldNameHelp")))

        ps = New PropertySpec("ConvType", g_Text("propConvType"), GetType(System.String), , g_Text("propConvTypeHelp"))
        ' The ConvType setter reads only the first letter, so these six choices map to the enum
        ' through D, N, T, M, V and F.
        PropertyBag_Build(ps.ComboList_Setup(Split("Text;Numeric;Date;Multiline;Variable;Formula", ";")))

        ps = New PropertySpec("ConvMethod", g_Text("propConvMethod"), GetType(System.String), , g_Text("propConvMethodHelp"))
        ' Starts with a single blank choice. PropertyBag_Refresh renames this row and swaps its
        ' choices to match the current conversion type.
        PropertyBag_Build(ps.Combo_Setup(New System.String() {""}))

        PropertyBag_Build(New PropertySpec("DefaultValue", g_Text("propDefaultValue"), GetType(System.String), , g_Text("propDefaultValueHelp")))
        PropertyBag_Build(New PropertySpec("Skip", g_Text("propSkip"), GetType(System.Boolean), , g_Text("propSkipHelp"), False))

        ps = New PropertySpec("DataType", g_Text("propDataType"), GetType(System.String), , g_Text("propDataTypeHelp"), "Text")
        ' These names are exactly the ones TblType recognises, compared case-insensitively.
        PropertyBag_Build(ps.ComboList_Setup(Split("Text;Memo;DateTime;Double;Long", ";")))
        PropertyBag_Build(New PropertySpec("UpdateKey", g_Text("propUpdateKey"), GetType(System.Boolean), , g_Text("propUpdateKeyHelp"), False))
        PropertyBag_Build(New PropertySpec("RepeatEmpty", g_Text("propRepeatEmpty"), GetType(System.Boolean), , g_Text("propRepeatEmptyHelp"), False))
        PropertyBag_Build(New PropertySpec("RepeatNoImport", g_Text("propRepeatNoImport"), GetType(System.Boolean), , g_Text("propRepeatNoImportHelp"), False))

        PropertyBag_Build(New PropertySpec("DelimFieldNo", g_Text("propDelimFieldNo"), GetType(System.Int32), , g_Text("propDelimFieldNoHelp"), 0))
        ps = New PropertySpec("Delimiter", g_Text("propDelimiter"), GetType(System.String), , g_Text("propDelimiterHelp"))
        ' Brace entries are placeholders and are stored as typed in m_Delimiter_FR.
        PropertyBag_Build(ps.Combo_Setup(Split("{TAB};{SPACE};,;{NEWLINE};Or enter own...", ";")))
        ps = New PropertySpec("DelimTextQual", g_Text("propDelimTextQual"), GetType(System.String), , g_Text("propDelimTextQualHelp"))
        ' The choices are a double quote, a single quote, {NONE} and a free-entry hint.
        PropertyBag_Build(ps.Combo_Setup(Split("""" & ";" & "'" & ";" & "{NONE};Or enter own...", ";")))

        ps = New PropertySpec("FormulaName", g_Text("propFormulaName"), GetType(System.String), , g_Text("propFormulaNameHelp"))
        ' Read-only because its value comes from ScriptFieldName, which is derived from the field
        ' name.
        ps.ReadOnly = True
        PropertyBag_Build(ps)
        ps = New PropertySpec("Formula", g_Text("propFormula"), GetType(System.String), , g_Text("propFormulaHelp"))
        ' Editing the Formula row opens the formula dialog through PropertyBag_EventHandlerFormula
        ' instead of plain text entry.
        AddHandler ps.Editor_EditValueEvent, AddressOf PropertyBag_EventHandlerFormula
        PropertyBag_Build(ps.Editor_Setup)
        ' The default display text is the EHash caption for OnAppendLast, so building this spec
        ' also builds the two hash tables if they do not exist yet.
        ps = New PropertySpec("FormulaEval", g_Text("propFormulaEval"), GetType(System.String), , g_Text("propFormulaEvalHelp"), FormulaEval_EHash()(FormulaEvalEnum.OnAppendLast))
        PropertyBag_Build(ps.ComboList_Setup(FormulaEval_EHash))

        ' ColumnNumber, MarkerNo, Line, Start and Length have no case in the _BASE handlers. Their
        ' values pass only through PropertyBag_GetValue and PropertyBag_SetValue.
        PropertyBag_Build(New PropertySpec("ColumnNumber", g_Text("propColumnNo"), GetType(System.Int32), , g_Text("propColumnNoHelp"), 0))
        PropertyBag_Build(New PropertySpec("MarkerNo", g_Text("propMarkerNo"), GetType(System.Int32), , g_Text("propMarkerNoHelp"), 0))
        PropertyBag_Build(New PropertySpec("Line", g_Text("propLine"), GetType(System.Int32), , g_Text("propLineHelp"), 0))
        PropertyBag_Build(New PropertySpec("Start", g_Text("propStart"), GetType(System.Int32), , g_Text("propStartHelp"), 1))
        PropertyBag_Build(New PropertySpec("Length", g_Text("propLength"), GetType(System.Int32), , g_Text("propLengthHelp"), 1))
    End Sub
    ''' <summary>
    ''' Holds every registered spec by tag and is replaced each time PropertyBag_Specs_Init runs.
    ''' </summary>
    Private m_PropertyBag_Specs As Hashtable

    Private Sub PropertyBag_EventHandlerFormula(ByVal ps As PropertySpec, ByRef value As Object)
        ' value arrives ByRef and is handed to frmEditFormula.DialogFormula together with m_impwiz
        ' and this field.
        frmEditFormula.DialogFormula(m_impwiz, Me, value)
    End Sub

    Private Sub PropertyBag_Build(ByRef ps As PropertySpec)
        ' Hashtable.Add throws on a duplicate key, so each tag can be registered only once per
        ' initialisation.
        m_PropertyBag_Specs.Add(ps.Tag, ps)
    End Sub

    ''' <summary>
    ''' Fills e.Value from the matching field for the tags this class knows. Unknown tags leave
    ''' e.Value for PropertyBag_GetValue to supply. Refreshing on every read keeps ConvMethod's
    ''' caption, choices and visibility, and the delimiter read-only flags, in step with the current
    ''' state.
    ''' </summary>
    Friend Overridable Sub PropertyBag_GetValue_BASE(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
        ' Update Properties
        Select Case e.Property.Tag
            Case "FieldName" : e.Value = Me.Name
            Case "ConvType" : e.Value = Me.ConvType
            ' ConvMethod is one grid row whose meaning depends on the conversion type: trim mode,
            ' fraction mark, date format or variable name. MultiLine and Formula supply no value.
            Case "ConvMethod"
                Select Case Me.m_ConvType
                    Case ConvTypeEnum.Text : e.Value = Me.ConvTextTrim
                    Case ConvTypeEnum.Numeric : e.Value = Me.ConvNumberFractionMark
                    Case ConvTypeEnum.Date : e.Value = Me.ConvDateFormat
                    Case ConvTypeEnum.MultiLine
                    Case ConvTypeEnum.Variable : e.Value = Me.ConvVariableName
                    Case ConvTypeEnum.Formula
                End Select
            Case "DelimFieldNo" : e.Value = Me.m_DelimFieldNo
            Case "Delimiter" : e.Value = Me.m_Delimiter_FR
            Case "DelimTextQual" : e.Value = Me.m_DelimTextQual_FR
            Case "Formula" : e.Value = Me.m_Formula
            ' Derived from the field name, so it follows every FieldName change.
            Case "FormulaName" : e.Value = Me.ScriptFieldName
            ' Returns the display caption from EHash, not the enum name used for XML.
            Case "FormulaEval" : e.Value = Me.FormulaEval_FR
            Case "Skip" : e.Value = Me.m_Skip
            Case "DataType" : e.Value = Me.m_DataType
            Case "UpdateKey" : e.Value = Me.m_UpdateKey
            Case "RepeatEmpty" : e.Value = Me.m_RepeatEmpty
            Case "RepeatNoImport" : e.Value = Me.m_RepeatNoImport
            Case "DefaultValue" : e.Value = Me.m_DefaultValue
        End Select
        ' Runs after the base values are set, so PropertyBag_GetValue sees them and can replace
        ' them.
        PropertyBag_GetValue(sender, e)
        Me.PropertyBag_Refresh()
    End Sub

    Private Sub PropertyBag_SetValue_BASE(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
        ' A failed conversion of e.Value, such as non-numeric text for DelimFieldNo, skips only
        ' that assignment. The refresh and PropertyValueChanged still run.
        On Error Resume Next

        ' Store new value
        Select Case e.Property.Tag
            Case "FieldName" : Me.Name = e.Value
            Case "ConvType"
                ' Switching type resets that type's method to its default and picks a matching
                ' DataType, so any DataType chosen earlier is replaced.
                Me.ConvType = e.Value
                Select Case Me.m_ConvType
                    Case ConvTypeEnum.Text
                        m_ConvTextTrim = True
                        m_DataType = "Text"
                    Case ConvTypeEnum.Numeric
                        m_ConvNumberFractionMark = "."
                        m_DataType = "Double"
                    Case ConvTypeEnum.Date
                        m_ConvDateFormat = ""
                        m_DataType = "DateTime"
                    Case ConvTypeEnum.MultiLine : m_DataType = "Memo"
                    Case ConvTypeEnum.Variable
                        ' Default variables
                        ConvVariableName = "FileName"
                        m_DataType = "Text"
                    Case ConvTypeEnum.Formula : m_DataType = "Text"
                    Case Else : m_DataType = "Text"
                End Select
            Case "ConvMethod"
                Select Case Me.m_ConvType
                    Case ConvTypeEnum.Text : Me.ConvTextTrim = e.Value
                    Case ConvTypeEnum.Numeric : Me.ConvNumberFractionMark = e.Value
                    Case ConvTypeEnum.Date : Me.ConvDateFormat = e.Value
                    Case ConvTypeEnum.MultiLine
                    Case ConvTypeEnum.Variable
                        ' The name is matched case-insensitively. An unknown name leaves
                        ' m_ConvVariable unchanged, and the DataType below follows whatever index
                        ' results.
                        ConvVariableName = e.Value
                        ' Change DataType based on variable type
                        Select Case m_ConvVariable
                            Case ConvVariableEnum.FileName : m_DataType = "Text"
                            Case ConvVariableEnum.FilePath : m_DataType = "Text"
                            Case ConvVariableEnum.FileFull : m_DataType = "Text"
                            Case ConvVariableEnum.FileDateTime : m_DataType = "DateTime"
                            Case ConvVariableEnum.RecordNo : m_DataType = "Long"
                            Case ConvVariableEnum.RecordID : m_DataType = "Long"
                            Case ConvVariableEnum.TotalRecordNo : m_DataType = "Long"
                            Case ConvVariableEnum.TotalRecordID : m_DataType = "Long"
                            Case ConvVariableEnum.LineNo : m_DataType = "Long"
                            Case ConvVariableEnum.FileContents : m_DataType = "Memo"
                            Case Else : m_DataType = "Text"
                        End Select
                    Case ConvTypeEnum.Formula
                End Select
            Case "DelimFieldNo" : Me.m_DelimFieldNo = e.Value
            Case "Delimiter" : Me.m_Delimiter_FR = e.Value
            Case "DelimTextQual" : Me.m_DelimTextQual_FR = e.Value
            Case "Formula" : Me.m_Formula = e.Value
            Case "FormulaEval" : Me.FormulaEval_FR = e.Value
            Case "Skip" : Me.m_Skip = e.Value
            ' A DataType picked directly lasts until the next ConvType change or Variable name
            ' change.
            Case "DataType" : Me.m_DataType = e.Value
            Case "UpdateKey" : Me.m_UpdateKey = e.Value
            Case "RepeatEmpty" : Me.m_RepeatEmpty = e.Value
            Case "RepeatNoImport" : Me.m_RepeatNoImport = e.Value
            Case "DefaultValue" : Me.m_DefaultValue = e.Value
        End Select

        ' Set Read-Only & Other attributes
        Me.PropertyBag_SetValue(sender, e)
        ' Runs after PropertyBag_SetValue, so read-only flags and the ConvMethod row reflect any
        ' changes that hook made.
        Me.PropertyBag_Refresh()

        ' Property Changes
        RaiseEvent PropertyValueChanged(Me)
    End Sub

    Friend Overridable Sub PropertyBag_Refresh()
        ' An error in one statement is skipped and the next statement still runs.
        On Error Resume Next
        ' Delimiter settings only matter when a delimited field number is set. With DelimFieldNo 0
        ' both rows are locked.
        Me.m_PropertyBag.Item("Delimiter").ReadOnly = (Me.m_DelimFieldNo = 0)
        Me.m_PropertyBag.Item("DelimTextQual").ReadOnly = (Me.m_DelimFieldNo = 0)

        Dim ps As PropertySpec = m_PropertyBag.Item("ConvMethod")
        Select Case Me.m_ConvType
            ' "Trim" and "Raw" match the ConvTextTrim setter, which turns trimming off only for
            ' "RAW" in any case.
            Case ConvTypeEnum.Text : ps.Name = "Text Format" : ps.Description = "Trim removes leading and trailing spaces, Raw leaves text unchanged." : ps.Combo_Values = New System.String() {"Trim", "Raw"} : ps.Browsable = True
            ' The blank entry is listed alongside "." and ",". Its description says the system
            ' setting is used when blank.
            Case ConvTypeEnum.Numeric : ps.Name = "Fraction Mark" : ps.Description = "Sets the fraction (decimal) mark. Uses system settings when blank." : ps.Combo_Values = New System.String() {".", ",", "", "Or enter own..."} : ps.Browsable = True
            ' The empty item between YYYYMMDDHHNNSS and the free-entry hint lets the user pick a
            ' blank format.
            Case ConvTypeEnum.Date : ps.Name = "Date Format" : ps.Description = "Determines how to read the imported dates" : ps.Combo_Values = Split("DMY;MDY;YMD;MDYHNS;DDMMYYYY;YYYYMMDDHHNNSS;;Or enter own...", ";") : ps.Browsable = True
            ' Uses the same shared array that ConvVariableName matches against, so the grid
            ' choices and the stored index stay aligned.
            Case ConvTypeEnum.Variable : ps.Name = "Variable Name" : ps.Description = "The value of this variable is loaded into this field." : ps.Combo_Values = m_VariableNames : ps.Browsable = True
            ' MultiLine, Formula and any other type hide the ConvMethod row.
            Case Else : ps.Name = "Hidden" : ps.Description = "" : ps.Combo_Values = New System.String() {""} : ps.Browsable = False
        End Select
    End Sub
#End Region

#End Region

#Region "Properties Bag - Based"

    ' Raw Properties
    ' --------------
    <Xml.Serialization.XmlElement("Name")> Public Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal Value As String)
            ' Leading and trailing spaces are removed, so ScriptFieldName and the caption never
            ' see them.
            Me.m_Name = Trim$(Value)
        End Set
    End Property

    <Xml.Serialization.XmlElement("ConvType")> Public Property ConvType() As String
        Get
            Select Case Me.m_ConvType
                Case ConvTypeEnum.Date : Return "Date"
                Case ConvTypeEnum.Numeric : Return "Numeric"
                Case ConvTypeEnum.Text : Return "Text"
                ' Returns "Multi Line" with a space. This still round-trips because the setter
                ' reads only the first letter.
                Case ConvTypeEnum.MultiLine : Return "Multi Line"
                Case ConvTypeEnum.Variable : Return "Variable"
                Case ConvTypeEnum.Formula : Return "Formula"
                Case Else : Return "Text"
            End Select
        End Get
        Set(ByVal Value As String)
            ' Only the first letter, upper-cased, decides: "date", "Date" and "D" all select Date.
            ' Empty or unrecognised text becomes Text.
            Select Case UCase$(Left$(Value, 1))
                Case "D" : Me.m_ConvType = ConvTypeEnum.Date
                Case "N" : Me.m_ConvType = ConvTypeEnum.Numeric
                Case "T" : Me.m_ConvType = ConvTypeEnum.Text
                Case "M" : Me.m_ConvType = ConvTypeEnum.MultiLine
                Case "V" : Me.m_ConvType = ConvTypeEnum.Variable
                Case "F" : Me.m_ConvType = ConvTypeEnum.Formula
                Case Else : Me.m_ConvType = ConvTypeEnum.Text
            End Select
        End Set
    End Property

    <Xml.Serialization.XmlElement("ConvNumberFractionMark")> Public Property ConvNumberFractionMark() As String
        Get
            On Error Resume Next
            ' For any type other than Numeric the getter returns Nothing, so the stored mark is
            ' not exposed.
            If Me.m_ConvType = ConvTypeEnum.Numeric Then ConvNumberFractionMark = Me.m_ConvNumberFractionMark
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Keeps only the first non-space character: " , " becomes ",". A blank value stays
            ' blank.
            Me.m_ConvNumberFractionMark = Left$(Trim$(Value), 1)
        End Set
    End Property

    <Xml.Serialization.XmlElement("ConvDateFormat")> Public Property ConvDateFormat() As String
        Get
            On Error Resume Next
            ' Like the fraction mark, the format is returned only for the Date type, and Nothing
            ' otherwise.
            If Me.m_ConvType = ConvTypeEnum.Date Then ConvDateFormat = Me.m_ConvDateFormat
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            Me.m_ConvDateFormat = Value
        End Set
    End Property

    <Xml.Serialization.XmlElement("ConvVariableName")> Public Property ConvVariableName() As String
        Get
            Try
                ' m_ConvVariable indexes m_VariableNames. An out-of-range index is caught and,
                ' like any type other than Variable, yields Nothing.
                If Me.m_ConvType = ConvTypeEnum.Variable Then Return m_VariableNames(m_ConvVariable)
            Catch ex As Exception
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' Compared upper-cased and trimmed. For example, " recordno" matches index 4,
                ' "RecordNo".
                Value = UCase$(Trim$(Value))
                For i As Integer = 0 To m_VariableNames.Length - 1
                    If UCase$(m_VariableNames(i)) = Value Then Me.m_ConvVariable = i : Exit For
                Next
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' XML uses fixed enum names, unlike FormulaEval_FR, which uses the display captions from
    ''' EHash.
    ''' </summary>
    <Xml.Serialization.XmlElement("FormulaEval")> Public Property io_FormulaEval() As String
        Get
            On Error Resume Next
            Select Case Me.m_FormulaEval
                Case FormulaEvalEnum.OnAppendFirst : Return "OnAppendFirst"
                Case FormulaEvalEnum.OnAppendLast : Return "OnAppendLast"
                Case FormulaEvalEnum.OnLoadFirst : Return "OnLoadFirst"
                Case FormulaEvalEnum.OnLoadLast : Return "OnLoadLast"
                Case Else : Return "OnAppendLast"
            End Select
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' The match is exact and case-sensitive. Anything else falls back to OnAppendLast.
            Select Case Value
                Case "OnAppendFirst" : Me.m_FormulaEval = FormulaEvalEnum.OnAppendFirst
                Case "OnAppendLast" : Me.m_FormulaEval = FormulaEvalEnum.OnAppendLast
                Case "OnLoadFirst" : Me.m_FormulaEval = FormulaEvalEnum.OnLoadFirst
                Case "OnLoadLast" : Me.m_FormulaEval = FormulaEvalEnum.OnLoadLast
                Case Else : Me.m_FormulaEval = FormulaEvalEnum.OnAppendLast
            End Select
        End Set
    End Property

    ' Raw Properties
    ' --------------
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Exposed to the grid as a string although it is stored as a Boolean.
    ''' </summary>
    Friend Property ConvTextTrim() As String
#Enable Warning IDE1006 ' Naming Styles
        Get
            On Error Resume Next
            If Me.m_ConvType = ConvTypeEnum.Text Then
                ' "Trim" or "Raw" appears only for the Text type. Every other type returns an
                ' empty string.
                ConvTextTrim = IIf(Me.m_ConvTextTrim, "Trim", "Raw")
            Else
                ConvTextTrim = ""
            End If
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Only "raw" in any case turns trimming off. Blank or any other text leaves trimming
            ' on.
            Me.m_ConvTextTrim = IIf(UCase$(Trim$(Value)) = "RAW", False, True)
        End Set
    End Property

    ' Dropdowns
    ' ---------
    Private Sub FormulaEval_HashInit()
        ' Init
        ' ----
        Dim items() As Object = {FormulaEvalEnum.OnAppendLast, g_Text("FormulaEvalEnum_OnAppendLast"),
                            FormulaEvalEnum.OnAppendFirst, g_Text("FormulaEvalEnum_OnAppendFirst"),
                            FormulaEvalEnum.OnLoadLast, g_Text("FormulaEvalEnum_OnLoadLast"),
                            FormulaEvalEnum.OnLoadFirst, g_Text("FormulaEvalEnum_OnLoadFirst")}
        Dim k As Integer

        ' Setup  EHash & SHash
        m_FormulaEval_EHash = New Hashtable
        m_FormulaEval_SHash = New Hashtable
        ' items alternates enum value and caption, so stepping by 2 pairs items(k) with
        ' items(k+1). EHash maps enum to caption and SHash maps caption back to enum.
        For k = 0 To items.Length - 1 Step 2
            m_FormulaEval_EHash.Add(items(k), items(k + 1))
            ' Two identical captions would make Add throw, because SHash keys must be unique.
            m_FormulaEval_SHash.Add(items(k + 1), items(k))
        Next
    End Sub

    Friend Function FormulaEval_EHash() As Hashtable
        ' Built lazily. Both getters share one initialisation, which fills EHash and SHash
        ' together.
        If m_FormulaEval_EHash Is Nothing Then FormulaEval_HashInit()
        Return m_FormulaEval_EHash
    End Function

    Friend Function FormulaEval_SHash() As Hashtable
        If m_FormulaEval_SHash Is Nothing Then FormulaEval_HashInit()
        Return m_FormulaEval_SHash
    End Function

#Disable Warning IDE1006 ' Naming Styles
    Friend Property FormulaEval_FR() As String
#Enable Warning IDE1006 ' Naming Styles
        Get
            ' An enum value with no caption is reset to OnAppendLast before a second lookup. An
            ' empty string is returned only if even that has no caption.
            If FormulaEval_EHash.ContainsKey(m_FormulaEval) Then Return FormulaEval_EHash.Item(m_FormulaEval)
            m_FormulaEval = FormulaEvalEnum.OnAppendLast
            If FormulaEval_EHash.ContainsKey(m_FormulaEval) Then Return FormulaEval_EHash.Item(m_FormulaEval)
            Return ""
        End Get
        Set(ByVal Value As String)
            ' Only a caption present in SHash changes the setting. Any other text is ignored.
            If FormulaEval_SHash.ContainsKey(Value) Then m_FormulaEval = FormulaEval_SHash(Value)
        End Set
    End Property

#End Region

#Region "Properties - Other"

    ' Clone
    ' -----
    Friend Function Clone() As iwiBase_Field
        ' MemberwiseClone is shallow. The copy shares m_PropertyBag, the spec table and the hash
        ' tables with this instance rather than getting its own.
        Return Me.MemberwiseClone
    End Function

    ' Format Name
    ' ------------
    Friend ReadOnly Property ScriptFieldName() As String
        Get
            Return GetScriptFieldName(Me.m_Name)
        End Get
    End Property

    ''' <summary>
    ''' Turns a field name into an identifier. The name is trimmed, every character outside a-z, A-Z
    ''' and 0-9 becomes an underscore, "a" is prefixed if the first character is not a letter, and
    ''' "a" is prefixed again for "class" in any case. Example: " 2nd Total " trims to "2nd Total",
    ''' becomes "2nd_Total", then "a2nd_Total". An empty name yields "a".
    ''' </summary>
    Friend Shared Function GetScriptFieldName(ByVal fieldName As String) As String
        ' Remove invalid characters
        Dim rv As String
        Dim ch As New FixedLengthString(1)

        rv = Trim$(fieldName)
        For i As Integer = 1 To Len(rv)
            ch.Value = Mid$(rv, i, 1)
            If (ch.Value < "a" Or ch.Value > "z") And (ch.Value < "A" Or ch.Value > "Z") And (ch.Value < "0" Or ch.Value > "9") Then
                ' One character is replaced by one underscore, so the length is unchanged and i
                ' still points at the original positions.
                rv = Left$(rv, i - 1) & "_" & Mid$(rv, i + 1)
            End If
        Next

        ' First character must be a character
        ch.Value = Left$(rv, 1)
        ' A leading digit or underscore fails both ranges, so the name gets the "a" prefix.
        If (ch.Value < "a" Or ch.Value > "z") And (ch.Value < "A" Or ch.Value > "Z") Then
            rv = "a" & rv
        End If

        ' Don't want our reserved word class!
        ' Compared in lower case, so "Class" becomes "aClass".
        If LCase$(rv) = "class" Then rv = "a" & rv

        ' Exit
        Return rv
    End Function

    ' Info
    ' -----
    Private m_PropertyBag As PropertyBag

#End Region

#Region "Common - Importer"

    ' Type
    ' ----
    Friend Function TblType() As String
        ' Backwards compatability

        ' Exit
        Select Case UCase$(Me.m_DataType)
            ' DataType wins: a recognised name, compared upper-cased, maps directly to a code.
            ' Only an unrecognised DataType falls through to the conversion type.
            Case "TEXT" : Return "TS255"
            Case "MEMO" : Return "TL"
            Case "DATETIME" : Return "D"
            Case "DOUBLE" : Return "ND"
            Case "LONG" : Return "NL"
        End Select

        ' Text, Formula and anything unlisted return "TL", the same code as MultiLine.
        Select Case Me.m_ConvType
            Case ConvTypeEnum.Numeric : Return "ND"
            Case ConvTypeEnum.Date : Return "D"
            Case ConvTypeEnum.Variable : Return "TS255"
            Case ConvTypeEnum.MultiLine : Return "TL"
            Case Else : Return "TL"
        End Select
    End Function

    ' Fraction/Date Guess
    ' -------------------
    Friend Sub DateNumFormat_Guess(ByVal obj As Object)
        ' Infers conversion type, format and DataType from one sample value. Primitive non-Char
        ' values become Numeric, DateTime values become Date, and strings are tested first as
        ' dates and then as numbers. Everything else, including Nothing, DBNull or any runtime
        ' error, ends at vbError as trimmed Text.
        Dim c As String
        Dim date_fmt As String = ""
        ' Index 0 to 2 stands for the three parts of a candidate date.
        Dim field_digits(2) As Integer
        Dim field_value(2) As Integer
        ' Counts per part kind: 0 for year, 1 for day and 2 for month.
        Dim type_count(2) As Integer
        Dim i, j As Integer
        Dim ok As Boolean
        Dim date_sep As String = ""
        Dim nfm, group_mark As String
        Dim nfm_pos, group_pos, group_count, other_count, digit_count, minus_count, plus_count, nfm_count As Integer
        Dim other_pos As Integer

        On Error GoTo vbError

        ' Nothing to examine: treat as text
        If obj Is Nothing Or obj Is DBNull.Value Then GoTo vbError

        ' Test if type is numeric
        If obj.GetType.IsPrimitive And Not (TypeOf obj Is Char) Then
            ' Every primitive except Char, Boolean included, counts as numeric with a blank
            ' fraction mark.
            Me.m_ConvType = iwiBase_Field.ConvTypeEnum.Numeric
            Me.m_ConvNumberFractionMark = ""
            Me.m_DataType = "Double"
            Exit Sub
        End If

        ' Test if type is date
        If TypeOf obj Is System.DateTime Then
            Me.m_ConvType = iwiBase_Field.ConvTypeEnum.Date
            Me.m_ConvDateFormat = ""
            Me.m_DataType = "DateTime"
            Exit Sub
        End If

        ' Test for date string
        Dim s1 As String = Trim$(obj.ToString)
        ' Only strings of 5 to 10 characters after trimming are tried as dates, for example
        ' "1/2/03" or "25/12/2023".
        If Len(s1) >= 5 And Len(s1) <= 10 Then
            ' Check if string is a date with 2 separators
            ok = True
            For i = 1 To Len(s1)
                c = Mid$(s1, i, 1)
                ' Spaces count as digits of a part. A part may hold at most four, and a fifth ends
                ' the scan early so the completeness check below fails.
                If c >= "0" And c <= "9" Or c = " " Then
                    ' Is part of date
                    field_digits(j) = field_digits(j) + 1
                    If field_digits(j) > 4 Then Exit For
                    field_value(j) = field_value(j) * 10 + Val(c)
                Else
                    ' Is seperator
                    j = j + 1
                    If j > 2 Then Exit For
                    If Len(date_sep) = 0 Then
                        date_sep = c
                    Else
                        If date_sep <> c Then Exit For
                    End If
                    If i = 1 Or i = Len(s1) Then Exit For
                End If
            Next i

            ' Determine exact format
            If i > Len(s1) And j = 2 Then
                ' String is valid date
                ' See if type is YMD, MDY, or DMY
                j = 0
                ' Reaching here needs a complete scan with exactly two separators. Each part is
                ' classified as a year above 31, a day from 13 to 31, a month from 1 to 12, and
                ' zero fails. Example "25/12/2023": 25 gives D, 12 gives M and 2023 gives Y,
                ' producing "DMY".
                Do While j <= 2
                    If field_value(j) > 31 Then
                        date_fmt = date_fmt & "Y"
                        type_count(0) = type_count(0) + 1
                        ' A second part above 31 cannot be resolved, so the loop stops and
                        ' type_count(0) of 2 blocks the exact format.
                        If type_count(0) > 1 Then Exit Do
                    ElseIf field_value(j) > 12 Then
                        date_fmt = date_fmt & "D"
                        type_count(1) = type_count(1) + 1
                    ElseIf field_value(j) > 0 Then
                        date_fmt = date_fmt & "M"
                        type_count(2) = type_count(2) + 1
                    Else
                        ok = False
                        Exit Do
                    End If
                    j = j + 1
                Loop

                ' Set DateFormat
                If ok Then
                    ' Only one each of Y, D and M pins the order. "03/04/05" gives "MMM" and is
                    ' left to IsDate.
                    If type_count(0) = 1 And type_count(1) = 1 And type_count(2) = 1 Then
                        Me.m_ConvType = iwiBase_Field.ConvTypeEnum.Date
                        Me.m_ConvDateFormat = date_fmt
                        Me.m_DataType = "DateTime"
                        Exit Sub
                    End If

                    ' IsDate judges the string using the current culture. On success the type is
                    ' Date with a blank format.
                    If Information.IsDate(s1) Then
                        Me.m_ConvType = iwiBase_Field.ConvTypeEnum.Date
                        Me.m_ConvDateFormat = ""
                        Me.m_DataType = "DateTime"
                        Exit Sub
                    End If

                End If

            End If
        End If

        ' Guess numeric format ?
        ' ----------------------

        ' Get representation of a number
        s1 = obj.ToString
        ' Uses the untrimmed text. Any string of 1 to 14 characters, including one that just
        ' failed the date test, is tried as a number.
        If Len(s1) > 0 And Len(s1) <= 14 Then
            ' Formats a known value with the current culture to learn its marks. In "1,234.56" the
            ' sixth character is the fraction mark (nfm) and the second is the group separator
            ' (group_mark). Any other length leaves both blank.
            group_mark = Support.Format(1234.56, "#,###.##")
            If Len(group_mark) = 8 Then
                nfm = Mid$(group_mark, 6, 1)
                group_mark = Mid$(group_mark, 2, 1)
            Else
                nfm = ""
                group_mark = ""
            End If

            ' Examine string
            nfm_pos = 9999
            For i = 1 To Len(s1)
                c = Mid$(s1, i, 1)
                ' A letter, "@" or "_" stops the scan early, so the completeness check later
                ' rejects the value.
                If (c >= "a" And c <= "z") Then
                    Exit For
                ElseIf (c >= "A" And c <= "Z") Then
                    Exit For
                ElseIf (c = "@") Or (c = "_") Then
                    Exit For
                ElseIf c = " " Or c = vbTab Then
                    ' do nothing
                ElseIf c >= "0" And c <= "9" Then
                    digit_count = digit_count + 1
                ElseIf c = "+" Then
                    ' A sign is accepted only in the first or last position and at most once.
                    If (i <> 1) And (i <> Len(s1)) Then Exit For
                    plus_count = plus_count + 1
                    If plus_count > 1 Then Exit For
                ElseIf c = "-" Then
                    If (i <> 1) And (i <> Len(s1)) Then Exit For
                    minus_count = minus_count + 1
                    If minus_count > 1 Then Exit For
                ElseIf c = nfm Then
                    ' A second fraction mark aborts the scan. The position of the only one is kept
                    ' for the ordering check.
                    nfm_count = nfm_count + 1
                    If nfm_count > 1 Then Exit For
                    nfm_pos = i
                ElseIf c = group_mark Then
                    ' Group marks may repeat, and only the last position is remembered.
                    group_count = group_count + 1
                    group_pos = i
                Else
                    ' Up to two other characters, such as a currency sign, are tolerated if they
                    ' are adjacent. "(12.50)" fails because its brackets are apart.
                    other_count = other_count + 1
                    If other_count > 2 Then Exit For
                    If other_pos <> 0 And Not other_pos = i - 1 Then Exit For
                    other_pos = i
                End If
            Next i

            ' Setup numeric format
            If i > Len(s1) And digit_count > 0 And ((minus_count <= 0) Or (plus_count <= 0)) Then
                ' Requires a full scan, at least one digit, not both "+" and "-", and the last
                ' group mark before the fraction mark. With "." and "," marks, "1,234.56" passes
                ' (group 2, fraction 6), while "1.234,56" fails (fraction 2, group 6) and ends as
                ' Text.
                If nfm_pos > group_pos Then
                    ' Other characters must make up less than half the string. For example, one
                    ' sign in "$5" is half of two characters, so it fails.
                    If other_count < Len(s1) / 2 Then
                        Me.m_ConvType = iwiBase_Field.ConvTypeEnum.Numeric
                        ' Stores the current culture's mark taken from the formatted sample, which
                        ' may be blank.
                        Me.m_ConvNumberFractionMark = nfm
                        Me.m_DataType = "Double"
                        Exit Sub
                    End If
                End If
            End If
        End If

' Reached by any runtime error, by the GoTo for Nothing or DBNull, or by falling through when no
' date or number test succeeded.
vbError:
        ' Unguessable: export as TEXT
        ' ---------------------------
        Me.m_ConvType = iwiBase_Field.ConvTypeEnum.Text
        ' Falls back to trimmed Text stored as Text, the same defaults the ConvType handler
        ' applies for Text.
        Me.m_ConvTextTrim = True
        Me.m_DataType = "Text"
    End Sub

#End Region

End Class
