' Stores four review scores, each clamped to 0 through 9 on assignment, and writes them into a
' Review element in one of two layouts chosen by export type.
Imports System.Xml

Public Class clsCCVReview
  Private mFilm As Integer = 0
  Private mVideo As Integer = 0
  Private mAudio As Integer = 0
  Private mExtras As Integer = 0

  Public Property Film() As Integer
    Get
      Return mFilm
    End Get
    Set(ByVal value As Integer)
      ' Out-of-range values are pinned rather than rejected: 12 is stored as 9 and -3 as 0; the
      ' same clamp guards all four scores.
      If value < 0 Then value = 0
      If value > 9 Then value = 9
      mFilm = value
    End Set
  End Property

  Public Property Video() As Integer
    Get
      Return mVideo
    End Get
    Set(ByVal value As Integer)
      If value < 0 Then value = 0
      If value > 9 Then value = 9
      mVideo = value
    End Set
  End Property

  Public Property Audio() As Integer
    Get
      Return mAudio
    End Get
    Set(ByVal value As Integer)
      If value < 0 Then value = 0
      If value > 9 Then value = 9
      mAudio = value
    End Set
  End Property

  Public Property Extras() As Integer
    Get
      Return mExtras
    End Get
    Set(ByVal value As Integer)
      If value < 0 Then value = 0
      If value > 9 Then value = 9
      mExtras = value
    End Set
  End Property

  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
    XMLWriter.WriteStartElement("Review")
    ' Profiler2 expects one child element per score. Every other export type, including TV, gets
    ' the scores as attributes of Review, written before any content as XmlWriter requires.
    If ExportType = clsCCVDB.CCVExportType.Profiler2 Then
      XMLWriter.WriteElementString("ReviewFilm", Film.ToString)
      XMLWriter.WriteElementString("ReviewVideo", Video.ToString)
      XMLWriter.WriteElementString("ReviewAudio", Audio.ToString)
      XMLWriter.WriteElementString("ReviewExtras", Extras.ToString)
    Else
      XMLWriter.WriteAttributeString("Film", Film.ToString)
      XMLWriter.WriteAttributeString("Video", Video.ToString)
      XMLWriter.WriteAttributeString("Audio", Audio.ToString)
      XMLWriter.WriteAttributeString("Extras", Extras.ToString)
    End If
    XMLWriter.WriteEndElement()
  End Sub

End Class
