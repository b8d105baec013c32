Namespace Sandbox.MiaProvisioing
    ''' <summary>
    ''' The provisioning parameters of the current request's query string; a missing one is Nothing.
    ''' </summary>
    Public Class QueryString
        Public Property Params As c_Params

        Public Class c_Params
            Public Property schemeguid As String
            Public Property lang As String
            Public Property xxx_partnerID As String
            Public Property brandid As String
        End Class

        Sub New()
            Dim query = HttpContext.Current.Request.QueryString
            Params = New c_Params() With {
                .schemeguid = query("schemeguid"),
                .lang = query("lang"),
                .xxx_partnerID = query("xxx_partnerID"),
                .brandid = query("brandid")
            }
        End Sub
    End Class
End Namespace
