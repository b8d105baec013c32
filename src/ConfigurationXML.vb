Namespace Sandbox.MiaProvisioing
    Public Module ConfigurationXML
        ''' <summary>
        ''' The configuration document: every License and Licensing value of the request, as elements named after its properties.
        ''' </summary>
        Function BuildConfigurationXML(ByVal request As HandlerRequest) As XmlDocument
            Dim doc As New XmlDocument()
            Using writer As XmlWriter = doc.CreateNavigator().AppendChild()
                Dim serializer As New XmlSerializer(GetType(HandlerRequest))
                serializer.Serialize(writer, request)
            End Using
            Return doc
        End Function
    End Module
End Namespace
