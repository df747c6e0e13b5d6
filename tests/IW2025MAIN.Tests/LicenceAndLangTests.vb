' The start, the licence layer, the preferences and the language texts.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LicenceAndLangTests
    ''' <summary>
    ''' Key under HKEY_CURRENT_USER where SW_PrefsSave writes each preference, as read back in the
    ''' preferences test.
    ''' </summary>
    Private Const PrefsKey As String = "SOFTWARE\vendor.example\Import Wizard 2025"

    <Fact>
    Public Sub Start_LangFileOverridesTextIdById_AndSetsVendorAddresses()
        ' SW_LangLoad reads lang.txt from the application's base directory. The Finally block
        ' deletes it, so later loads fall back to the built-in texts.
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "lang.txt")
        ' The "#btnOK" line is ignored, since btnOK ends up "Ja". An empty value after "a=" yields
        ' the missing-id marker. Only the first "=" splits the line, and %n% takes the n-th
        ' argument, so (3, 4) gives "Feld=4-3".
        IO.File.WriteAllLines(path, {"lang_code = de", "btnOK = Ja", "#btnOK = Nein", "a=", "frmMain_NewField=Feld=%2%-%1%"})
        Try
            SW_LangLoad()
        Finally
            IO.File.Delete(path)
        End Try
        Assert.Equal("Ja", g_Text("btnOK"))
        Assert.Equal("Feld=4-3", g_Text("frmMain_NewField", 3, 4))
        Assert.Equal("## a: Missing Text ID ##", g_Text("a"))
        ' An id the file does not mention keeps its built-in English text.
        Assert.Equal("Remove Registration", g_Text("frmMain_mnuRemoveReg"))
        ' Setting lang_code to de switches the web site, the order URL and the support address to
        ' the German variants.
        Assert.Equal("vendor.example/de", SW_WebSite)
        Assert.Equal("http://vendor.example/link/de/order", SW_OrderURL)
        Assert.Equal("de-support@vendor.example", SW_SupportEmail)

        ' With the file gone, a second load restores the default texts and addresses.
        SW_LangLoad()
        Assert.Equal("OK", g_Text("btnOK"))
        Assert.Equal("vendor.example", SW_WebSite)
        Assert.Equal("impwiz@vendor.example", SW_SupportEmail)
        Assert.Equal("Import Wizard 2025 v15.0.1 - *** UNREGISTERED ***", New frmMain().Text)
    End Sub

    <Fact>
    Public Sub Register_RefusedCode_LeavesProgramUnregistered()
        ' Registration state is preset so the test can show that a refused code clears both
        ' fields.
        LIC_Reg = LIC_RegEnum.Pro
        LIC_RegStr = "earlier code"
        Assert.False(SW_InitSDK("I15:Someone"))
        Assert.Equal(LIC_RegEnum.NotReg, LIC_Reg)
        Assert.Equal("", LIC_RegStr)
        Assert.False(LIC_IsTimeRegString("I15:Someone"))
        Assert.Equal("*** UNREGISTERED ***", SW_GetRegInfo())
    End Sub

    <Fact>
    Public Sub RemoveRegistration_WhileUnregistered_HasNothingToRemove()
        LIC_Reg = LIC_RegEnum.NotReg
        Assert.True(LIC_DeleteFromRegistry())
    End Sub

    <Fact>
    Public Sub Prefs_AreAllWrittenOnExit_AndReadBackAtTheNextStart()
        ' FontName is never set here, yet it is checked after saving, which shows that saving
        ' writes every preference and not only changed ones.
        SW_PrefsLoad()
        SW_PrefBoolSet("AutoUpdate", False)
        SW_PrefsSave()
        Assert.Equal("No", REG_GetString(HKey.CURRENT_USER, PrefsKey, "AutoUpdate", ""))
        Assert.NotEqual("", REG_GetString(HKey.CURRENT_USER, PrefsKey, "FontName", ""))

        ' Clearing the table first proves the value is read from the registry. The final reset to
        ' True leaves the stored preference as later runs expect.
        SW_Prefs = New Hashtable
        SW_PrefsLoad()
        Assert.False(SW_PrefBool("AutoUpdate"))
        SW_PrefBoolSet("AutoUpdate", True)
        SW_PrefsSave()
    End Sub

    <Fact>
    Public Sub PrefBool_OnlyNoIsFalse()
        ' Only "no" in any letter case reads as False. An empty value or a missing key counts as
        ' True.
        SW_Prefs = New Hashtable From {{"a", "no"}, {"b", "Yes"}, {"c", ""}}
        Assert.False(SW_PrefBool("a"))
        Assert.True(SW_PrefBool("b"))
        Assert.True(SW_PrefBool("c"))
        Assert.True(SW_PrefBool("missing"))
    End Sub

    <Fact>
    Public Sub Text_ReplacesArguments_AndMarksMissingIds()
        SW_LangLoad()
        Assert.Equal("Field Properties: Net Sum", g_Text("iwiBase_Field_FieldProp", "Net Sum"))
        ' Without arguments the %1% placeholder is left in the text unchanged.
        Assert.Equal("Field Properties: %1%", g_Text("iwiBase_Field_FieldProp"))
        Assert.Equal("## nothing: Missing Text ID ##", g_Text("nothing"))
    End Sub

End Class
