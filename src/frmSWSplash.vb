' The shareware splash, shown at start while unregistered.
Friend Class frmSWSplash
    Inherits Form

    Friend Sub New()
        Text = g_Text("frmSWSplash")
        ' Built from the program name, the registration info, and language texts filled with the
        ' web site and support address.
        Dim lblInfo As New Label With {.AutoSize = True, .Text = g_SoftwareName & vbCrLf & SW_GetRegInfo() & vbCrLf & vbCrLf & g_Text("frmSWSplash_WebSite", SW_WebSite) & vbCrLf & g_Text("frmSWSplash_Support", SW_SupportEmail) & vbCrLf & vbCrLf & g_Text("frmSWSplash_Order")}
        Dim lnkOrder As New LinkLabel With {.AutoSize = True, .Text = SW_OrderURL}
        ' Url_Open drops failures, so a link that cannot open does nothing.
        AddHandler lnkOrder.LinkClicked, Sub() Url_Open(SW_OrderURL)
        Dim btnOK As New Button With {.Text = g_Text("btnOK"), .DialogResult = DialogResult.OK}
        Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(12)}
        panel.Controls.AddRange({lblInfo, lnkOrder, btnOK})
        Controls.Add(panel)
        ' Enter presses OK, and OK's DialogResult ends the modal dialog.
        AcceptButton = btnOK
        Size = New Size(400, 260)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Friend Shared Sub Dialog()
        Using frm As New frmSWSplash
            ' The dialog has no owner. Using disposes the form once it closes.
            frm.ShowDialog()
        End Using
    End Sub

End Class
