' Stand-in for the maker's licensing library AutoprovLibs, which can't be had: it grants no licensed SDK functionality.
Namespace AutoprovLibs.v2017.Cloud
    Public Class Tools
        Public Shared Function GetSDKFunctionality(SchemeGUID As String, IsLicensed As Boolean) As String
            Return "0"
        End Function
    End Class
End Namespace
