''' <summary>
''' The plug-in's settings, which the host stores as the XML that SerializeToXML writes.
''' </summary>
Public Class clsPluginSettings

    ''' <summary>The ServiceObjectName of the line display to open.</summary>
    Public Property DeviceName As String
    Public Property SortOrder As Byte
    Public Property Enabled As Boolean

    Public Function SerializeToXML() As String
        Using oWriter As New IO.StringWriter
            Dim oSerializer As New Xml.Serialization.XmlSerializer(GetType(clsPluginSettings))
            oSerializer.Serialize(oWriter, Me)
            Return oWriter.ToString
        End Using
    End Function

    Public Shared Function DeserializeFromXML(ByVal xml As String) As clsPluginSettings
        Using oReader As New IO.StringReader(xml)
            Dim oSerializer As New Xml.Serialization.XmlSerializer(GetType(clsPluginSettings))
            Return oSerializer.Deserialize(oReader)
        End Using
    End Function

End Class
