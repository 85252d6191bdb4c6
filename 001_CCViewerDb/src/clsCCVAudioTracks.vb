Imports System.Xml

''' <summary>
''' The audio tracks of a profile or an episode, in their order.
''' </summary>
Public Class clsCCVAudioTracks
  Inherits System.Collections.CollectionBase

  Public Sub AddTrack(ByVal value As clsCCVAudioTrack)
    List.Add(value)
  End Sub

  ''' <summary>
  ''' TV and Android write AudioFormats as the TV import reads them; the profile formats write Audio
  ''' as the collection import reads it.
  ''' </summary>
  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
    If ExportType = clsCCVDB.CCVExportType.TV Or ExportType = clsCCVDB.CCVExportType.Android Then
      XMLWriter.WriteStartElement("AudioFormats")
      For Each objTrack As clsCCVAudioTrack In List
        XMLWriter.WriteStartElement("AudioFormat")
        XMLWriter.WriteElementString("Language", objTrack.Language)
        XMLWriter.WriteElementString("Compression", objTrack.Compression)
        XMLWriter.WriteElementString("Channels", objTrack.Channels)
        XMLWriter.WriteEndElement()
      Next
    Else
      XMLWriter.WriteStartElement("Audio")
      For Each objTrack As clsCCVAudioTrack In List
        XMLWriter.WriteStartElement("AudioTrack")
        XMLWriter.WriteElementString("AudioContent", objTrack.Language)
        XMLWriter.WriteElementString("AudioFormat", objTrack.Compression)
        XMLWriter.WriteElementString("AudioChannels", objTrack.Channels)
        XMLWriter.WriteEndElement()
      Next
    End If
    XMLWriter.WriteEndElement()
  End Sub

End Class
