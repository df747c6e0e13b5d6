' The main window: the registration menu and the designer of the fields' properties.
Friend Class frmMain
    Inherits Form

    Private ReadOnly txtSample As New TextBox With {.Width = 200}
    ''' <summary>
    ''' The list shows each field's Name. Field_PropertyValueChanged re-sets the item so a rename
    ''' appears.
    ''' </summary>
    Friend ReadOnly lstFields As New ListBox With {.Dock = DockStyle.Left, .Width = 160, .DisplayMember = "Name"}
    Friend ReadOnly lblField As New Label With {.Dock = DockStyle.Top, .Height = 24, .TextAlign = ContentAlignment.MiddleLeft}
    Friend ReadOnly grdField As New PropertyGrid With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' Only ever incremented, so each new field gets the next number: the first is named from 1,
    ''' e.g. "Field1".
    ''' </summary>
    Private m_FieldCount As Integer = 0

    Friend Sub New()
        Text = SW_FormCaption()
        Size = New Size(720, 560)

        Dim mnuRegistration As New ToolStripMenuItem(g_Text("frmMain_mnuRegistration"))
        mnuRegistration.DropDownItems.Add(g_Text("frmMain_mnuRegister"), Nothing, AddressOf mnuRegister_Click)
        mnuRegistration.DropDownItems.Add(g_Text("frmMain_mnuRemoveReg"), Nothing, AddressOf mnuRemoveReg_Click)
        Dim menu As New MenuStrip
        menu.Items.Add(mnuRegistration)
        MainMenuStrip = menu

        Dim btnAddField As New Button With {.Text = g_Text("frmMain_btnAddField"), .AutoSize = True}
        AddHandler btnAddField.Click, Sub() AddField(txtSample.Text)
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        bar.Controls.AddRange({New Label With {.Text = g_Text("frmMain_lblSample"), .AutoSize = True, .Anchor = AnchorStyles.Left}, txtSample, btnAddField})

        AddHandler lstFields.SelectedIndexChanged, Sub() ShowField()
        ' Docked controls are laid out from the last added to the first.
        Controls.AddRange({grdField, lblField, lstFields, bar, menu})
    End Sub

    Private Sub mnuRegister_Click(ByVal sender As Object, ByVal e As EventArgs)
        LIC_SaveToRegistry(InputBox(g_Text("frmMain_RegPrompt"), g_SoftwareName))
        ' The caption is recomputed so the title reflects the registration state after the change.
        Text = SW_FormCaption()
    End Sub

    Private Sub mnuRemoveReg_Click(ByVal sender As Object, ByVal e As EventArgs)
        LIC_DeleteFromRegistry()
        Text = SW_FormCaption()
    End Sub

    ' A new field, named in turn, typed from the sample value, and picked in the list.
    Friend Function AddField(ByVal sample As String) As iwiBase_Field
        m_FieldCount += 1
        ' m_impwiz links the field to this window, which owns it.
        Dim field As New iwiText_Field With {.m_impwiz = Me, .Name = g_Text("frmMain_NewField", m_FieldCount)}
        ' The sample picks the starting ConvType and ConvMethod; a date such as "25/12/2024" gives
        ' Date and DMY.
        field.DateNumFormat_Guess(sample)
        ' Hooked before the field is listed, so any grid edit refreshes the list entry and the
        ' label.
        AddHandler field.PropertyValueChanged, AddressOf Field_PropertyValueChanged
        ' Add returns the new index. Selecting it raises SelectedIndexChanged, and ShowField puts
        ' this field's bag in the grid.
        lstFields.SelectedIndex = lstFields.Items.Add(field)
        Return field
    End Function

    Private Sub Field_PropertyValueChanged(ByVal sender As IiwDesignItem)
        ' Setting the item again shows a new name in the list.
        lstFields.Items(lstFields.SelectedIndex) = sender
        ShowField()
    End Sub

    Private Sub ShowField()
        Dim field As iwiBase_Field = lstFields.SelectedItem
        ' No selection means there is nothing to show.
        If field Is Nothing Then Return
        Dim item As IiwDesignItem = field
        lblField.Text = item.PropertiesCaption() & "  (" & field.TblType() & ")"
        ' The bag is assigned only when another field is picked. Refresh then makes the bag build
        ' fresh descriptors, so reshaped rows appear.
        If grdField.SelectedObject IsNot item.PropertyBag Then grdField.SelectedObject = item.PropertyBag
        grdField.Refresh()
    End Sub

End Class
