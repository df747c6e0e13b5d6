Imports System.Drawing.Design

' The field designer, reached as the PropertyGrid reaches it: through TypeDescriptor on the bag.
Public Class DesignerTests

    ''' <summary>
    ''' Runs before each test. It loads the language texts whose English captions the assertions
    ''' expect.
    ''' </summary>
    Public Sub New()
        SW_LangLoad()
    End Sub

    Private Shared Function Row(ByVal field As iwiBase_Field, ByVal tag As String) As PropertyDescriptor
        ' Finds the row by spec tag, case-sensitively. Returns Nothing when the bag no longer
        ' shows that row.
        Return TypeDescriptor.GetProperties(field.PropertyBag).Find(tag, False)
    End Function

    Private Shared Function Choices(ByVal field As iwiBase_Field, ByVal tag As String) As String()
        ' The converter is built from the spec at this moment, so the choices follow the latest
        ' ConvType.
        Dim values As ICollection = Row(field, tag).Converter.GetStandardValues()
        Return values.Cast(Of String).ToArray()
    End Function

    <Fact>
    Public Sub AddField_GuessesTheTypeFromTheSample_AndShowsTheField()
        Dim frm As New frmMain
        Dim field As iwiBase_Field = frm.AddField("25/12/2024")
        Assert.Same(frm, field.m_impwiz)
        Assert.Same(field.PropertyBag, frm.grdField.SelectedObject)
        ' The label joins the properties caption and TblType; a date sample gives "D".
        Assert.Equal("Field Properties: Field1  (D)", frm.lblField.Text)
        ' GetValue ignores its component, so Nothing is enough.
        Assert.Equal("DMY", Row(field, "ConvMethod").GetValue(Nothing))

        field = frm.AddField("1,234.56")
        ' A number with a thousands comma is read as Numeric with "." as the fraction mark, so
        ' TblType is ND.
        Assert.Equal({"Field2", "Numeric", ".", "ND"}, {field.Name, field.ConvType, field.m_ConvNumberFractionMark, field.TblType()})
        field = frm.AddField("hello")
        Assert.Equal({"Text", "TS255"}, {field.ConvType, field.TblType()})
        Assert.Equal("Text", frm.AddField("").ConvType)
        ' An empty sample still adds a Text field; four fields are now listed.
        Assert.Equal(4, frm.lstFields.Items.Count)
    End Sub

    <Fact>
    Public Sub Grid_RenamesTheField_AndConvTypeReshapesTheConvMethodRow()
        Dim frm As New frmMain
        Dim field As iwiBase_Field = frm.AddField("hello")
        ' A grid rename raises PropertyValueChanged, which redraws the label. FormulaName follows
        ' as the script name, with the space turned into "_".
        Row(field, "FieldName").SetValue(Nothing, "Net Sum")
        Assert.Equal("Field Properties: Net Sum  (TS255)", frm.lblField.Text)
        Assert.Equal("Net_Sum", Row(field, "FormulaName").GetValue(Nothing))
        Assert.True(Row(field, "FormulaName").IsReadOnly)

        ' ConvType reshapes ConvMethod: its caption and choices change, and the drop-down stays
        ' open to typed values.
        Row(field, "ConvType").SetValue(Nothing, "Numeric")
        Assert.Equal("Fraction Mark", Row(field, "ConvMethod").DisplayName)
        Assert.Equal({".", ",", "", "Or enter own..."}, Choices(field, "ConvMethod"))
        Assert.False(Row(field, "ConvMethod").Converter.GetStandardValuesExclusive())
        Assert.Equal("Double", Row(field, "DataType").GetValue(Nothing))

        Row(field, "ConvType").SetValue(Nothing, "Variable")
        Assert.Equal("Variable Name", Row(field, "ConvMethod").DisplayName)
        ' Ten choices, one for each ConvVariableEnum member.
        Assert.Equal(10, Choices(field, "ConvMethod").Length)
        Row(field, "ConvMethod").SetValue(Nothing, "LineNo")
        Assert.Equal("LineNo", Row(field, "ConvMethod").GetValue(Nothing))
        ' The LineNo variable sets DataType to Long.
        Assert.Equal("Long", Row(field, "DataType").GetValue(Nothing))

        Row(field, "ConvType").SetValue(Nothing, "Multi Line")
        ' Multi Line leaves no ConvMethod row at all.
        Assert.Null(Row(field, "ConvMethod"))
        Assert.Equal("Memo", Row(field, "DataType").GetValue(Nothing))
        Assert.True(Row(field, "ConvType").Converter.GetStandardValuesExclusive())
    End Sub

    <Fact>
    Public Sub Grid_DelimiterFormulaEvalAndPositionRows()
        Dim field As New iwiText_Field
        ' A field works without a window. Delimiter stays read-only until a DelimFieldNo is given.
        Assert.True(Row(field, "Delimiter").IsReadOnly)
        Row(field, "DelimFieldNo").SetValue(Nothing, 2)
        Assert.False(Row(field, "Delimiter").IsReadOnly)
        Assert.False(Row(field, "DelimTextQual").IsReadOnly)

        Dim captions As String() = Choices(field, "FormulaEval")
        ' Four distinct captions, one per FormulaEvalEnum member. The first is the default.
        Assert.Equal(4, captions.Distinct().Count())
        Assert.Equal(captions(0), Row(field, "FormulaEval").GetValue(Nothing))
        Row(field, "FormulaEval").SetValue(Nothing, captions(3))
        Assert.Equal(captions(3), Row(field, "FormulaEval").GetValue(Nothing))
        ' A caption not in the list leaves the stored choice unchanged.
        Row(field, "FormulaEval").SetValue(Nothing, "no such caption")
        Assert.Equal(captions(3), Row(field, "FormulaEval").GetValue(Nothing))

        Row(field, "ColumnNumber").SetValue(Nothing, 5)
        ' Setting -1 after 5 keeps 5, as the final check shows.
        Row(field, "ColumnNumber").SetValue(Nothing, -1)
        Row(field, "MarkerNo").SetValue(Nothing, 2)
        Row(field, "Line").SetValue(Nothing, 3)
        Row(field, "Start").SetValue(Nothing, 4)
        Row(field, "Length").SetValue(Nothing, 6)
        Assert.Equal({5, 2, 3, 4, 6}, {"ColumnNumber", "MarkerNo", "Line", "Start", "Length"}.Select(Function(tag) CInt(Row(field, tag).GetValue(Nothing))))
    End Sub

    <Fact>
    Public Sub FormulaRow_HasTheEditorButton_WhoseHandlerGivesTheValue()
        ' The Formula row gets a modal "..." editor.
        Dim editor As UITypeEditor = Row(New iwiText_Field, "Formula").GetEditor(GetType(UITypeEditor))
        Assert.Equal(UITypeEditorEditStyle.Modal, editor.GetEditStyle())

        Dim bag As New PropertyBag
        Dim ps As New PropertySpec("F", "F", GetType(String))
        ' The handler rewrites the ByRef value. EditValue must return the rewritten text.
        AddHandler ps.Editor_EditValueEvent, Sub(sender As PropertySpec, ByRef value As Object) value = value & " + 1"
        bag.Properties.Add(ps.Editor_Setup())
        editor = TypeDescriptor.GetProperties(bag)("F").GetEditor(GetType(UITypeEditor))
        Assert.Equal("x + 1", editor.EditValue(Nothing, Nothing, "x"))
    End Sub

    <Fact>
    Public Sub DateNumFormatGuess_Branches()
        ' Each case lists the sample, the expected ConvType and the expected ConvMethod. The
        ' samples include a number, a Date and Nothing as well as strings.
        Dim cases As Object()() = {
            New Object() {"2024-12-25", "Date", "YMD"},
            New Object() {"05/06/2024", "Date", ""},
            New Object() {"00/12/2024", "Text", "Trim"},
            New Object() {"-12", "Numeric", "."},
            New Object() {"12-", "Numeric", "."},
            New Object() {"-12+", "Text", "Trim"},
            New Object() {"1-2", "Text", "Trim"},
            New Object() {42, "Numeric", ""},
            New Object() {New Date(2024, 12, 25), "Date", ""},
            New Object() {Nothing, "Text", "Trim"}}
        For Each c As Object() In cases
            Dim field As New iwiText_Field
            field.DateNumFormat_Guess(c(0))
            ' The sample is included in both arrays, so a failure names the case that broke.
            Assert.Equal({c(0), c(1), c(2)}, {c(0), field.ConvType, Row(field, "ConvMethod").GetValue(Nothing)})
        Next
    End Sub

    <Fact>
    Public Sub ScriptFieldName_And_TblType()
        ' Spaces become "_". A leading digit, a word like "Class", an empty name and a leading
        ' space all end up with an "a" in front.
        Assert.Equal({"Net_Sum", "a2nd_Qty", "aClass", "a", "a_x"},
                     {"Net Sum", "2nd Qty", "Class", "", " _x"}.Select(AddressOf iwiBase_Field.GetScriptFieldName))

        Dim field As New iwiText_Field
        Dim types As New List(Of String)
        ' DataType decides TblType first: text gives TS255, Memo TL, DateTime D, Double ND and
        ' Long NL.
        For Each dataType As String In {"text", "Memo", "DateTime", "Double", "Long"}
            field.m_DataType = dataType
            types.Add(field.TblType())
        Next
        ' Currency matches none of those, so ConvType decides: Numeric gives ND, Date D, Variable
        ' TS255 and Text TL.
        field.m_DataType = "Currency"
        For Each convType As String In {"Numeric", "Date", "Variable", "Text"}
            field.ConvType = convType
            types.Add(field.TblType())
        Next
        Assert.Equal({"TS255", "TL", "D", "ND", "NL", "ND", "D", "TS255", "TL"}, types)
    End Sub

End Class
