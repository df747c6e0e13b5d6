' STAND-IN for the vendor's time-licence check. It always refuses: no time is left.
Friend Class frmSWCheckTimeLicense

    ' The seconds left on a time licence.
    Friend Shared Function _CheckTimeLicense(ByVal regstr As String) As Integer
        Return 0
    End Function

End Class
