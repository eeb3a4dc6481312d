' Stand-in for the Talbenor.Licencing library, which cannot be had here.
' It holds no licence store: every check refuses with NotLicensedNotInstalled.
Namespace Talbenor.Licencing
    Public Enum LicCheckResultEnum
        IsLicensed
        NotLicensedNotInstalled
        NotLicensedLicenceHasExpired
        NotLicensedSignatureInvalid
        NotLicensedOther
    End Enum

    Public Class FeatureLicence
        Public Property ErrorString As String = ""

        Public Sub New(feature As String, version As String)
        End Sub
    End Class

    Public NotInheritable Class TalbenorLicChecker
        Public Shared Function IsLicensed(licence As FeatureLicence, showMessages As Boolean) As LicCheckResultEnum
            Return LicCheckResultEnum.NotLicensedNotInstalled
        End Function
    End Class
End Namespace
