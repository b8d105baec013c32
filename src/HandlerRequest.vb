Namespace Sandbox.MiaProvisioing
    ''' <summary>
    ''' The provisioning request read from the JSON body, and the configuration written back as XML.
    ''' </summary>
    Public Class HandlerRequest
        ''' <summary>
        ''' XmlSerializer writes this as the License element under the HandlerRequest root, which
        ''' the test reads by the path /HandlerRequest/License/name.
        ''' </summary>
        Public Property License As c_License
        Public Property Licensing As c_Licensing

        ''' <summary>
        ''' Every value is a String, so flags such as IsLicenseKeyActive carry text like "1" or "0".
        ''' A property left Nothing is left out of the serialized XML rather than written as an
        ''' empty element.
        ''' </summary>
        Public Class c_License
            Public Property SchemeGUID As String
            Public Property LanguageID As String
            Public Property SymmetricEncryptionCapabilities As String
            Public Property AsymmetricEncryptionCapabilities As String
            Public Property LastSuccessfulLicCheck As String
            Public Property LastTryToCheckLic As String
            Public Property NumOfDaysSinceLastSuccessfulLicCheck As String
            Public Property PartnerID As String
            Public Property BrandID As String
            Public Property SDKLicensedFunctionality As String
            Public Property CustomerNumber As String
            Public Property LicenseKey As String
            Public Property IsCurrentlyInTrialMode As String
            Public Property IsLicenseKeyActive As String
            Public Property CachedValueAvailableNumOfLicenses As String
            Public Property CachedValueTotalNumOfLicensesAllowed As String
            Public Property HasThisInstallationBeenActivated As String
            Public Property TrialExpiryDays As String
            Public Property WaitingPeriodDaysSinceLastSuccessfulLicCheck As String
        End Class

        ''' <summary>
        ''' Each list serializes as a wrapper element holding one URL element per entry, which is
        ''' why the test queries //LicURLs/URL/URL for the addresses.
        ''' </summary>
        Public Class c_Licensing
            Public Property WebLicURLs As List(Of URL)
            Public Property LicURLs As List(Of URL)

            Public Class URL
                ''' <summary>
                ''' Serialized as the text true or false.
                ''' </summary>
                Public Property SetValue As Boolean
                Public Property URL As String
            End Class
        End Class
    End Class
End Namespace
