Imports System.Web

Module basRegCode3
    'FILE: basRegCode3.bas
    ' The install ID that the vendor server's requests carry as r=.

    Private m_Id As String

    ' Loads the ID from the registry, or makes and stores a new one.
    Friend Sub Init()
        m_Id = REG_GetString(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025", "RegCode3", "")
        If m_Id = "" Then
            m_Id = Guid.NewGuid().ToString("N")
            REG_SetString(HKey.CURRENT_USER, "SOFTWARE\vendor.example\Import Wizard 2025", "RegCode3", m_Id)
        End If
    End Sub

    Friend Function GetIdHttp() As String
        Return HttpUtility.UrlEncode(m_Id)
    End Function

End Module
