Imports System.Xml

''' <summary>
''' The child profiles of a box set (table BoxSet).
''' </summary>
Public Class clsCCVBoxset
  Inherits System.Collections.CollectionBase

  Public Sub Add(ByVal value As clsCCVProfile)
    List.Add(value)
  End Sub

  Public Sub Remove(ByVal value As clsCCVProfile)
    List.Remove(value)
  End Sub

  ''' <summary>
  ''' Writes the parent and the children as the collection import reads them: IDs without "Key_".
  ''' </summary>
  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal ParentID As String)
    XMLWriter.WriteStartElement("BoxSet")
    XMLWriter.WriteElementString("Parent", Replace(ParentID, "Key_", ""))
    XMLWriter.WriteStartElement("Contents")
    For Each objProfile As clsCCVProfile In List
      XMLWriter.WriteElementString("Content", Replace(objProfile.ProfileID, "Key_", ""))
    Next
    XMLWriter.WriteEndElement()
    XMLWriter.WriteEndElement()
  End Sub

End Class
