' A field of a text file: its position is a column, or a line and characters counted from a
' marker.
Friend Class iwiText_Field
    Inherits iwiBase_Field

    ''' <summary>
    ''' Character start and length, both starting at 1.
    ''' </summary>
    Private m_Start As Integer = 1
    Private m_Length As Integer = 1

    Protected Overrides Sub DesignItem_Init()
        ' The specs must exist before tags pick rows from them. PropertyBag_Refresh runs once all
        ' tags are in.
        PropertyBag_Specs_Init()
        ' Rows follow the order of each tag list. Each category caption is looked up in the
        ' language texts.
        AddTags("iwiText_Field_CatField", "FieldName;ConvType;ConvMethod;DataType;DefaultValue;Skip;UpdateKey;RepeatEmpty;RepeatNoImport")
        AddTags("iwiText_Field_CatPosition", "ColumnNumber;MarkerNo;Line;Start;Length")
        AddTags("iwiText_Field_CatDelimited", "DelimFieldNo;Delimiter;DelimTextQual")
        AddTags("iwiText_Field_CatFormula", "FormulaName;Formula;FormulaEval")
        PropertyBag_Refresh()
    End Sub

    Private Sub AddTags(ByVal category As String, ByVal tags As String)
        For Each tag As String In Split(tags, ";")
            PropertyBag_AddTag(tag, g_Text(category))
        Next
    End Sub

    Friend Overrides Sub PropertyBag_GetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
        ' Only the position rows are answered here. ColumnNumber goes through its property, the
        ' others through plain fields.
        Select Case e.Property.Tag
            Case "ColumnNumber" : e.Value = Me.ColumnNumber
            Case "MarkerNo" : e.Value = Me.m_MarkerNo
            Case "Line" : e.Value = Me.m_Line
            Case "Start" : e.Value = Me.m_Start
            Case "Length" : e.Value = Me.m_Length
        End Select
    End Sub

    Friend Overrides Sub PropertyBag_SetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
        Select Case e.Property.Tag
            ' e.Value arrives as Object and is converted on assignment. As the tests show, setting
            ' -1 after 5 leaves 5, which the ColumnNumber property decides.
            Case "ColumnNumber" : Me.ColumnNumber = e.Value
            Case "MarkerNo" : Me.m_MarkerNo = e.Value
            Case "Line" : Me.m_Line = e.Value
            Case "Start" : Me.m_Start = e.Value
            Case "Length" : Me.m_Length = e.Value
        End Select
    End Sub

End Class
