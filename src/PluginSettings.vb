Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The plug-in's "General" settings, which the host keeps as XML.
''' </summary>
Public Class clsPluginSettings
    Public Property SourceCurrency As String
    Public Property LocationCode As String
    Public Property ExcelSheetNameToImport As String
    ''' <summary>
    ''' Defaults to 1, and stays 1 when the stored XML has no CostAdjustmentRatio element, because
    ''' XmlSerializer runs the constructor before it fills in the elements it finds.
    ''' </summary>
    Public Property CostAdjustmentRatio As Decimal = 1D

    Private Shared ReadOnly Serializer As New XmlSerializer(GetType(clsPluginSettings))

    ''' <summary>
    ''' Malformed XML makes Deserialize throw InvalidOperationException, and a Nothing string throws
    ''' from StringReader.
    ''' </summary>
    Public Shared Function DeserializeFromXML(xml As String) As clsPluginSettings
        Using reader As New StringReader(xml)
            Return CType(Serializer.Deserialize(reader), clsPluginSettings)
        End Using
    End Function

    Public Function SerializeToXML() As String
        Using writer As New StringWriter()
            Serializer.Serialize(writer, Me)
            Return writer.ToString()
        End Using
    End Function
End Class
