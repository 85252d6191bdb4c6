' Holds a tag's short name and full name and writes them into one Tag element.
Imports System.Xml

Public Class clsCCVTag
  Private mName As String = ""
  Private mFullName As String = ""

  Property Name() As String
    Get
      Return mName
    End Get
    Set(ByVal value As String)
      mName = value
    End Set
  End Property

  Property FullName() As String
    Get
      Return mFullName
    End Get
    Set(ByVal value As String)
      mFullName = value
    End Set
  End Property

  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
    XMLWriter.WriteStartElement("Tag")
    ' Profiler3, Viewer and Android take both names as attributes, while Profiler2 and TV take
    ' them as TagName and FullyQualifiedName children. Any other type yields an empty Tag element.
    If ExportType = clsCCVDB.CCVExportType.Profiler3 _
      Or ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then

      XMLWriter.WriteAttributeString("Name", Name)
      XMLWriter.WriteAttributeString("FullName", FullName)

    ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Or ExportType = clsCCVDB.CCVExportType.TV Then

      XMLWriter.WriteElementString("TagName", Name)
      XMLWriter.WriteElementString("FullyQualifiedName", FullName)

    End If
    XMLWriter.WriteEndElement()
  End Sub

End Class
