''' <summary>
''' Posts provisioning requests to the handler served by ./serve on 127.0.0.1:8090.
''' </summary>
Public Class HandlerTests
    Const Handler As String = "http://127.0.0.1:8090/mia_autoprov.ashx"

    ''' <summary>
    ''' Sends the URL-encoded JSON as the request body and parses the reply as XML, so a reply that
    ''' is not well-formed fails inside LoadXml.
    ''' </summary>
    Private Function Post(ByVal client As WebClient, ByVal url As String, ByVal json As String) As XmlDocument
        Dim doc As New XmlDocument()
        doc.LoadXml(client.UploadString(url, HttpUtility.UrlEncode(json)))
        Return doc
    End Function

    <Fact>
    Sub AnswersTheConfigurationWithQueryAndTrialValuesInPlaceOfTheBodys()
        Dim client As New WebClient()
        Dim doc = Post(client, Handler & "?schemeguid=guid-1&lang=de&xxx_partnerID=partner-2&brandid=brand-3",
            "{""License"":{""SchemeGUID"":""body-guid"",""LicenseKey"":""body-key"",""IsLicenseKeyActive"":""1""}," &
            """Licensing"":{""LicURLs"":[{""SetValue"":false,""URL"":""http://body.example/lic""}]}}")

        Assert.StartsWith("text/xml", client.ResponseHeaders("Content-Type"))
        ' SelectSingleNode yields Nothing for a missing element, so each lookup below also
        ' requires that element to be present.
        Dim value = Function(name As String) doc.SelectSingleNode("/HandlerRequest/License/" & name).InnerText
        Assert.Equal("guid-1", value("SchemeGUID"))
        Assert.Equal("de", value("LanguageID"))
        Assert.Equal("partner-2", value("PartnerID"))
        Assert.Equal("brand-3", value("BrandID"))
        ' The body sets IsLicenseKeyActive to 1, yet the reply must show trial mode 1 and an
        ' inactive key 0.
        Assert.Equal("1", value("IsCurrentlyInTrialMode"))
        Assert.Equal("0", value("IsLicenseKeyActive"))
        Assert.Equal(3, doc.SelectNodes("//WebLicURLs/URL").Count)
        Dim licURLs = doc.SelectNodes("//LicURLs/URL/URL")
        Assert.Equal(2, licURLs.Count)
        ' InnerText returns unescaped text, so the < and & in this address are compared as plain
        ' characters.
        Assert.Equal("https://www.vendor-b.example/NinjaAutoprov/license.aspx?test=1&test=2&datenbankvalue=<dbssss[tblname[xy]]", licURLs(0).InnerText)
        Assert.DoesNotContain("body", doc.OuterXml)
    End Sub

    <Fact>
    Sub AnswersWithoutQueryParameters()
        Dim doc = Post(New WebClient(), Handler, "{}")
        ' Without query parameters the SchemeGUID element may be absent, so a missing node counts
        ' as empty.
        Assert.Equal("", If(doc.SelectSingleNode("//SchemeGUID")?.InnerText, ""))
    End Sub
End Class
