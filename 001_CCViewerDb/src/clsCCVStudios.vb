' Keeps a title's studios as name and type pairs and writes them in a layout chosen by export
' type. AddStudio skips pairs already present, while Add and Insert put items in unchecked. In
' Profiler3 output, the type "Media Company" splits entries into separate Studios and
' MediaCompanies lists; the other layouts keep a single list.
Imports System.Xml

Public Class clsCCVStudios
  Inherits System.Collections.CollectionBase

  Public Sub AddStudio(ByVal value As clsCCVStudio)
    Dim objStudio As clsCCVStudio

    For Each objStudio In List
      ' Duplicates are judged case-insensitively on both fields: with ("Acme", "") stored,
      ' ("ACME", "") is dropped but ("Acme", "Media Company") is added. Name and Type must not be
      ' Nothing, since both are lowered.
      If objStudio.Name.ToLower = value.Name.ToLower And objStudio.Type.ToLower = value.Type.ToLower Then
        Exit Sub
      End If
    Next

    List.Add(value)

  End Sub

  Public Function Add() As clsCCVStudio
    Return Me(List.Add(New clsCCVStudio))
  End Function

  Public Function Contains(ByVal value As clsCCVStudio) As Boolean
    Return List.Contains(value)
  End Function

  Public Function IndexOf(ByVal value As clsCCVStudio) As Integer
    Return List.IndexOf(value)
  End Function

  Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVStudio)
    List.Insert(index, value)
  End Sub

  Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVStudio
    Get
      Return CType(List.Item(index), clsCCVStudio)
    End Get
  End Property

  Public Sub Remove(ByVal value As clsCCVStudio)
    List.Remove(value)
  End Sub

  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
    If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
      XMLWriter.WriteStartElement("Studios")
      For Each objStudio As clsCCVStudio In List
        ' Only a Type of exactly "Media Company" moves a studio to MediaCompanies. Both wrapper
        ' elements are written even when empty.
        If objStudio.Type <> "Media Company" Then
          XMLWriter.WriteElementString("Studio", objStudio.Name)
        End If
      Next
      XMLWriter.WriteEndElement()
      XMLWriter.WriteStartElement("MediaCompanies")
      For Each objStudio As clsCCVStudio In List
        If objStudio.Type = "Media Company" Then
          XMLWriter.WriteElementString("MediaCompany", objStudio.Name)
        End If
      Next
      XMLWriter.WriteEndElement()
    ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
      XMLWriter.WriteStartElement("Studios")
      For Each objStudio As clsCCVStudio In List
        ' Profiler2 writes every name regardless of Type.
        XMLWriter.WriteElementString("Studio", objStudio.Name)
      Next
      XMLWriter.WriteEndElement()
    ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.TV Then
      ' Viewer and TV, like Android, omit Studios entirely when the collection is empty.
      If List.Count > 0 Then
        XMLWriter.WriteStartElement("Studios")
        For Each objStudio As clsCCVStudio In List
          XMLWriter.WriteStartElement("Studio")
          XMLWriter.WriteElementString("Name", objStudio.Name)
          WriteXMLElement(XMLWriter, "Type", objStudio.Type, True)
          XMLWriter.WriteEndElement()
        Next
        XMLWriter.WriteEndElement()
      End If
    ElseIf ExportType = clsCCVDB.CCVExportType.Android Then
      If List.Count > 0 Then
        XMLWriter.WriteStartElement("Studios")
        For Each objStudio As clsCCVStudio In List
          XMLWriter.WriteStartElement("Studio")
          XMLWriter.WriteAttributeString("Name", objStudio.Name)
          ' An empty Type is left out rather than written as an empty attribute.
          If objStudio.Type <> "" Then
            XMLWriter.WriteAttributeString("Type", objStudio.Type)
          End If
          XMLWriter.WriteEndElement()
        Next
        XMLWriter.WriteEndElement()
      End If
    End If
  End Sub

End Class
