' STAND-IN for the vendor's registration-code check, whose algorithm is not in this project.
' It refuses every code, so the program always runs unregistered.
Module reggen3

    Friend Function reggen3_Check(ByVal regstr As String, ByRef pw As String, ByRef code As String, ByRef liccnt As Integer) As Boolean
        Return False
    End Function

    Friend Function reggen3_Orderno(ByVal regstr As String) As Integer
        Return 0
    End Function

End Module
