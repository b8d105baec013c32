' Reads the HTTP request body, URL-decodes it and parses it as JSON into a HandlerRequest. It then
' fills the request's license section from query-string parameters plus fixed values, and its
' licensing section with two lists of URLs. The completed request goes to BuildConfigurationXML,
' and the resulting XML document is written back as an uncached UTF-8 text/xml response. The body
' must be deserialized before License and Licensing are assigned, because those assignments
' replace whatever the JSON held for them.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.HttpContext
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Imports Sandbox.MiaProvisioing

Public Class handler_mia_autoprov
    Implements System.Web.IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        Dim body As String

        Dim sr As New StreamReader(context.Request.InputStream)
        body = sr.ReadToEnd()
        ' Decode the request body
        body = System.Web.HttpUtility.UrlDecode(body, System.Text.Encoding.UTF8)
        ' Deserialize the JSON request body
        Dim JSerial As New JavaScriptSerializer()
        Dim JSONRequest As HandlerRequest = JSerial.Deserialize(Of HandlerRequest)(body)

        'load types and values in the querystring params
        Dim qs As New QueryString()

        'load license params into JSONRequest
        With JSONRequest
            ' A new c_License replaces any License sent in the body. Only SchemeGUID, LanguageID,
            ' PartnerID, BrandID and the SDK functionality vary per request. The SDK functionality
            ' is derived from the same scheme GUID, and every other field is a fixed string.
            .License = New HandlerRequest.c_License() With {
                .SchemeGUID = qs.Params.schemeguid,
                .LanguageID = qs.Params.lang,
                .SymmetricEncryptionCapabilities = "4103",
                .AsymmetricEncryptionCapabilities = "65600",
                .LastSuccessfulLicCheck = "604768213",
                .LastTryToCheckLic = "604768212",
                .NumOfDaysSinceLastSuccessfulLicCheck = "0",
                .PartnerID = qs.Params.xxx_partnerID,
                .BrandID = qs.Params.brandid,
                .SDKLicensedFunctionality = AutoprovLibs.v2017.Cloud.Tools.GetSDKFunctionality(qs.Params.schemeguid, False),
                .CustomerNumber = "",
                .LicenseKey = "",
                .IsCurrentlyInTrialMode = "1",
                .IsLicenseKeyActive = "0",
                .CachedValueAvailableNumOfLicenses = "",
                .CachedValueTotalNumOfLicensesAllowed = "",
                .HasThisInstallationBeenActivated = "",
                .TrialExpiryDays = "0.00000",
                .WaitingPeriodDaysSinceLastSuccessfulLicCheck = "45"
            }
        End With

        Dim _licurl As List(Of HandlerRequest.c_Licensing.URL)
        Dim _wurl As List(Of HandlerRequest.c_Licensing.URL)

        'load url to arrays
        _wurl = New List(Of HandlerRequest.c_Licensing.URL)

        ' Three web licensing URLs are added in this order, each with SetValue set to True.
        With _wurl

            .Add(New HandlerRequest.c_Licensing.URL() With {
                 .SetValue = True,
                 .URL = "http://val.vendor-a.example/NinjaAutoprovWebService/svc.aspx"
            })

            .Add(New HandlerRequest.c_Licensing.URL() With {
                 .SetValue = True,
                 .URL = "http://val.vendor-b.example/NinjaAutoprovWebService/svc.aspx"
            })

            .Add(New HandlerRequest.c_Licensing.URL() With {
                 .SetValue = True,
                 .URL = "http://val.vendor-c.example/NinjaAutoprovWebService/svc.aspx"
            })
        End With

        _licurl = New List(Of HandlerRequest.c_Licensing.URL)

        ' Two licensing URLs follow, in the same way, with the second used as the fallback host.
        With _licurl

            .Add(New HandlerRequest.c_Licensing.URL() With {
                 .SetValue = True,
                 .URL = "https://www.vendor-b.example/NinjaAutoprov/license.aspx?test=1&test=2&datenbankvalue=<dbssss[tblname[xy]]"
            })

            .Add(New HandlerRequest.c_Licensing.URL() With {
                 .SetValue = True,
                 .URL = "https://fallback.vendor-b.example/NinjaAutoprov/license.aspx"
            })
        End With

        With JSONRequest
            ' Licensing is likewise replaced outright, carrying both URL lists built above.
            .Licensing = New HandlerRequest.c_Licensing() With {
                .WebLicURLs = _wurl,
                .LicURLs = _licurl
            }
        End With

        Dim xReply As XmlDocument = BuildConfigurationXML(JSONRequest)

        ' Clearing drops any output already buffered, so the reply holds only the XML document.
        context.Response.Clear()

        context.Response.ContentType = "text/xml"
        context.Response.ContentEncoding = System.Text.Encoding.UTF8
        ' No-cache, together with Expires = -1 below, tells clients and proxies not to reuse an
        ' earlier reply.
        context.Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)
        context.Response.Expires = -1
        context.Response.Cache.SetAllowResponseInBrowserHistory(True)

        xReply.Save(context.Response.Output)

        ' Ending the response stops the request after the XML is saved, so nothing else is
        ' appended.
        context.Response.End()

    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' Returning False makes ASP.NET create a fresh handler instance for each request.
            Return False
        End Get
    End Property

End Class
