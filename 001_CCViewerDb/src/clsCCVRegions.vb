' Holds a list of numeric disc regions and writes them as a Regions element whose labels depend on
' the export format and media types. Add checks for an existing value but Insert does not, so
' duplicates can only enter through Insert.
Imports System.Xml

Public Class clsCCVRegions
  Inherits System.Collections.CollectionBase

  Public Sub Add(ByVal value As Integer)
    If Not List.Contains(value) Then
      List.Add(value)
    End If
  End Sub

  Public Function Contains(ByVal value As Integer) As Boolean
    Return List.Contains(value)
  End Function

  Public Function IndexOf(ByVal value As Integer) As Integer
    Return List.IndexOf(value)
  End Function

  Public Sub Insert(ByVal index As Integer, ByVal value As Integer)
    List.Insert(index, value)
  End Sub

  Default Public ReadOnly Property Item(ByVal index As Integer) As Integer
    Get
      Return CInt(List.Item(index))
    End Get
  End Property

  Public Sub Remove(ByVal value As Integer)
    List.Remove(value)
  End Sub

  Public Function ToList() As List(Of Integer)
    Dim lstRegionStrings As New List(Of Integer)
    Dim strRegion As String

    ' Each stored Integer passes through the String loop variable and back through CInt, so the
    ' result holds the same numbers in the same order.
    For Each strRegion In List
      lstRegionStrings.Add(CInt(strRegion))
    Next

    Return lstRegionStrings
  End Function

  Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, _
    ByVal MediaTypes As List(Of String))

    XMLWriter.WriteStartElement("Regions")

    Dim intRegion As Integer
    Dim strRegion As String

    For Each intRegion In List
      strRegion = intRegion.ToString
      If ExportType = clsCCVDB.CCVExportType.Profiler3 Or _
        ExportType = clsCCVDB.CCVExportType.Viewer Or _
        ExportType = clsCCVDB.CCVExportType.Android Then

        ' Blu-ray regions are lettered: with regions {1, 3} and "Blu-ray Disc" among MediaTypes, a
        ' Viewer export writes "A" and "C"; any other number, such as 0, stays numeric.
        If MediaTypes.Contains("Blu-ray Disc") Then
          Select Case intRegion
            Case 1
              strRegion = "A"
            Case 2
              strRegion = "B"
            Case 3
              strRegion = "C"
          End Select
        End If
      ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
        ' Profiler2 spells region 0 as "All" and never looks at MediaTypes; every other export
        ' type writes the plain number.
        If intRegion = 0 Then
          strRegion = "All"  ' Region-Free
        End If
      End If

      XMLWriter.WriteElementString("Region", strRegion)
    Next

    XMLWriter.WriteEndElement()

  End Sub

End Class
