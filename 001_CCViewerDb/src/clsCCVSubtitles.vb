' Holds subtitle language strings, rejecting repeats that come through Add, copies them to a
' List(Of String), and writes them as Subtitle children.
Imports System.Xml

Public Class clsCCVSubtitles
  Inherits System.Collections.CollectionBase

  Public Sub Add(ByVal value As String)
    ' Contains compares strings by value, so adding "English" twice keeps one entry; Insert
    ' bypasses this check.
    If Not List.Contains(value) Then
      List.Add(value)
    End If
  End Sub

  Public Function Contains(ByVal value As String) As Boolean
    Return List.Contains(value)
  End Function

  Public Function IndexOf(ByVal value As String) As Integer
    Return List.IndexOf(value)
  End Function

  Public Sub Insert(ByVal index As Integer, ByVal value As String)
    List.Insert(index, value)
  End Sub

  Default Public ReadOnly Property Item(ByVal index As Integer) As String
    Get
      Return CStr(List.Item(index))
    End Get
  End Property

  Public Sub Remove(ByVal value As String)
    List.Remove(value)
  End Sub

  Public Function ToList() As List(Of String)
    Dim lstLanguages As New List(Of String)
    Dim strLanguage As String

    For Each strLanguage In List
      lstLanguages.Add(strLanguage)
    Next

    Return lstLanguages
  End Function

  Public Sub WriteXML(ByVal XMLWriter As XmlWriter)
    ' The Subtitles element is written even when the list is empty. The layout is the same for
    ' every export format, since none is passed in.
    XMLWriter.WriteStartElement("Subtitles")
    For Each strLanguage As String In List
      XMLWriter.WriteElementString("Subtitle", strLanguage)
    Next
    XMLWriter.WriteEndElement()
  End Sub

End Class
