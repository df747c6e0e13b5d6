' The rest of iwiBase_Field: its enums, the fields the other part reads, and what a concrete
' field must supply.
Partial Public MustInherit Class iwiBase_Field

    Friend Enum ConvTypeEnum
        Text
        Numeric
        [Date]
        MultiLine
        Variable
        Formula
    End Enum

    Friend Enum FormulaEvalEnum
        OnAppendLast
        OnAppendFirst
        OnLoadLast
        OnLoadFirst
    End Enum

    ' In the order of m_VariableNames.
    Friend Enum ConvVariableEnum
        FileName
        FilePath
        FileFull
        FileDateTime
        RecordNo
        RecordID
        TotalRecordNo
        TotalRecordID
        LineNo
        FileContents
    End Enum

    Friend m_ConvVariable As ConvVariableEnum = ConvVariableEnum.FileName
    Private m_FormulaEval_EHash As Hashtable
    Private m_FormulaEval_SHash As Hashtable

    ''' <summary>
    ''' The window of the wizard that owns the field.
    ''' </summary>
    Friend m_impwiz As Form

    ''' <summary>
    ''' Builds the property bag: PropertyBag_Specs_Init, then PropertyBag_AddTag for each row shown.
    ''' </summary>
    Protected MustOverride Sub DesignItem_Init()

    ' Run after the base handlers, for the rows that those leave alone.
    Friend MustOverride Sub PropertyBag_GetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
    Friend MustOverride Sub PropertyBag_SetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)

End Class
