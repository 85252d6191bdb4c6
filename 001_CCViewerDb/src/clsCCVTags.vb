' Collects tags in insertion order without duplicate checks and looks them up by full name. It
' writes them inside a Tags element, with each tag producing its own XML.
Imports System.Xml

Public Class clsCCVTags
  Inherits System.Collections.CollectionBase

  Public Overloads Sub Add(ByVal value As clsCCVTag)
    List.Add(value)
  End Sub

  ''' <summary>
  ''' Matching ignores case, so "Genre/Drama" matches a stored "genre/drama"; RemoveByName compares
  ''' with plain = instead.
  ''' </summary>
  Public Function Contains(ByVal key As String) As Boolean
    For Each objTag As clsCCVTag In List
      If objTag.FullName.ToLower = key.ToLower Then
        Return True
      End If
    Next
    Return False
  End Function

  Public Function IndexOf(ByVal value As clsCCVTag) As Integer
    Return List.IndexOf(value)
  End Function

  Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVTag)
    List.Insert(index, value)
  End Sub

  Public Overloads Sub Remove(ByVal value As clsCCVTag)
    List.Remove(value)
  End Sub

  Public Sub RemoveByName(ByVal TagFullName As String)
    Dim objTag As clsCCVTag

    For Each objTag In List
      If objTag.FullName = TagFullName Then
        List.Remove(objTag)
        ' Returning at once removes only the first match and also stops the For Each from
        ' continuing over a list it has just changed.
        Return
      End If
    Next
  End Sub

  Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVTag
    Get
      Return CType(List.Item(index), clsCCVTag)
    End Get
  End Property

  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
    XMLWriter.WriteStartElement("Tags")
    Dim objTag As clsCCVTag

    For Each objTag In List
      objTag.WriteXML(XMLWriter, ExportType)
    Next
    XMLWriter.WriteEndElement()
  End Sub

End Class
