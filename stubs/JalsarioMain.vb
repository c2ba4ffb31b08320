' Stand-in for JalsarioMain, the licence verifier: it always refuses, not the real library.

Namespace JalsarioMain

    ''' <summary>
    ''' Licence verifier that accepts no licence. It does not read the file.
    ''' </summary>
    Public Class JalsarioLic

        Public Property SilentMode As Boolean

        ''' <summary>
        ''' Always refuses: returns 0 and sets lResult to 0, whatever the file, key or setting.
        ''' </summary>
        Public Function verifyGARDENIALicense(ByVal strLicFile As String, ByVal strKey As String, ByRef lResult As Long) As Long
            lResult = 0
            Return 0
        End Function

    End Class

End Namespace
