' The formula editor, opened by the Formula row's "..." button.
Friend Class frmEditFormula
    Inherits Form

    ''' <summary>
    ''' Multiline with AcceptsReturn and AcceptsTab sends Enter and Tab into the formula instead of
    ''' to the buttons or focus.
    ''' </summary>
    Private ReadOnly txtFormula As New TextBox With {.Multiline = True, .AcceptsReturn = True, .AcceptsTab = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
    Private ReadOnly btnOK As New Button With {.Text = g_Text("btnOK"), .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = g_Text("btnCancel"), .DialogResult = DialogResult.Cancel}

    Friend Sub New()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        ' In a RightToLeft flow the first control added sits rightmost, so Cancel ends up at the
        ' right with OK to its left.
        buttons.Controls.AddRange({btnCancel, btnOK})
        Controls.AddRange({txtFormula, buttons})
        ' Escape cancels. No AcceptButton is set, so Enter stays in the text.
        CancelButton = btnCancel
        Size = New Size(500, 300)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    ' OK returns the new text through value; Cancel leaves it.
    Friend Shared Function DialogFormula(ByVal impwiz As Form, ByVal field As iwiBase_Field, ByRef value As Object) As Boolean
        Using frm As New frmEditFormula
            frm.Text = g_Text("frmEditFormula", field.ScriptFieldName)
            frm.txtFormula.Text = CStr(value)
            ' Closing by the title bar also yields a result other than OK, so value keeps its old
            ' text.
            If frm.ShowDialog(impwiz) <> DialogResult.OK Then Return False
            value = frm.txtFormula.Text
            Return True
        End Using
    End Function

End Class
