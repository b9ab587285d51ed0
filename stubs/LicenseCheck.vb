'*** STAND-IN FOR THE PRODUCT'S LICENCE CHECK, WHICH CAN'T BE HAD. IT ALWAYS REFUSES: NO KEY, SETTING, DATE
'*** OR START RAISES THE LEVEL.
Public Module LicenseCheck

    Public Function LicenseLevel(ByRef bSuccess As Boolean) As Integer
        bSuccess = False
        Return 0
    End Function

End Module
