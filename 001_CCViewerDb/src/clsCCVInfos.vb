''' <summary>
''' Models named info entries that carry a value and an optional type and category, plus a
''' collection that finds them by name and writes them as XML. Name lookups return the first match
''' in list order. AddOrUpdateInfo treats an empty value as a delete, so it never leaves an entry
''' with an empty value. WriteXML wraps the entries in MetaInfos or AdditionalInfos, and each
''' entry's layout depends on whether the export type is TV.
''' </summary>
Public Class clsCCVInfo
    Public Property Name() As String = ""
    Public Property Value() As String = ""
    Public Property Type() As String = ""
    Public Property Category() As String = ""

    Public Sub New()
    End Sub
    Public Sub New(ByVal InfoName As String, ByVal InfoValue As String)
        Name = InfoName
        Value = InfoValue
    End Sub
    Public Sub New(ByVal InfoName As String, ByVal InfoValue As String, ByVal InfoType As String)
        Me.New(InfoName, InfoValue)
        Type = InfoType
    End Sub
    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
        XMLWriter.WriteStartElement("Info")
        If ExportType = clsCCVDB.CCVExportType.TV Then
            XMLWriter.WriteElementString("InfoName", Name)
            ' Windows line breaks become single line feeds; TV writes every field as a child
            ' element.
            XMLWriter.WriteElementString("InfoValue", Value.Replace(vbNewLine, vbLf))
            WriteXMLElement(XMLWriter, "InfoType", Type, True)
            WriteXMLElement(XMLWriter, "InfoCategory", Category, True)
        Else
            ' Other exports put Name in an attribute, and Type or Category only when they are
            ' non-empty, all ahead of the text value, which gets the same line-feed change.
            XMLWriter.WriteAttributeString("Name", Name)
            If Type <> "" Then
                XMLWriter.WriteAttributeString("Type", Type)
            End If
            If Category <> "" Then
                XMLWriter.WriteAttributeString("Category", Category)
            End If
            XMLWriter.WriteValue(Value.Replace(vbNewLine, vbLf))
        End If
        XMLWriter.WriteEndElement()
    End Sub
End Class
Public Class clsCCVInfos
    Inherits System.Collections.CollectionBase

    Public Sub AddInfo(ByVal value As clsCCVInfo)
        List.Add(value)
    End Sub

    Public Function Add() As clsCCVInfo
        Return Me(List.Add(New clsCCVInfo))
    End Function
    ''' <summary>
    ''' Matches by Name, while IndexOf and Remove work on the entry object itself.
    ''' </summary>
    Public Function Contains(ByVal value As String) As Boolean
        Dim Info As clsCCVInfo
        For Each Info In List
            If Info.Name = value Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns a new blank entry rather than Nothing when the name is absent. That entry is not
    ''' added, so setting its Value stores nothing.
    ''' </summary>
    Public Function InfoByName(ByVal value As String) As clsCCVInfo
        Dim Info As clsCCVInfo
        For Each Info In List
            If Info.Name = value Then
                Return Info
            End If
        Next
        Return New clsCCVInfo
    End Function

    ''' <summary>
    ''' Checks Contains first so that a missing name yields DefaultValue instead of the blank
    ''' entry's empty Value.
    ''' </summary>
    Public Function InfoValueByName(ByVal name As String, Optional ByVal DefaultValue As String = "") As String
        If Contains(name) Then
            Return InfoByName(name).Value
        Else
            Return DefaultValue
        End If
    End Function

    ''' <summary>
    ''' For an existing name, an empty value removes the entry and any other value replaces the old
    ''' one. A new name is added only with a non-empty value, so ("Rating", "") on a missing name
    ''' does nothing.
    ''' </summary>
    Public Sub AddOrUpdateInfo(ByVal name As String, ByVal value As String)
        If Contains(name) Then
            Dim CurInfo As clsCCVInfo = InfoByName(name)
            If value = "" Then
                Remove(CurInfo)
            Else
                CurInfo.Value = value
            End If
        ElseIf value <> "" Then
            AddInfo(New clsCCVInfo(name, value))
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the two-argument form, but an update also overwrites Type, even with an empty
    ''' type.
    ''' </summary>
    Public Sub AddOrUpdateInfo(ByVal name As String, ByVal value As String, ByVal type As String)
        If Contains(name) Then
            Dim CurInfo As clsCCVInfo = InfoByName(name)
            If value = "" Then
                Remove(CurInfo)
            Else
                CurInfo.Value = value
                CurInfo.Type = type
            End If
        ElseIf value <> "" Then
            AddInfo(New clsCCVInfo(name, value, type))
        End If
    End Sub

    Public Function IndexOf(ByVal value As clsCCVInfo) As Integer
        Return List.IndexOf(value)
    End Function
    Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVInfo)
        List.Insert(index, value)
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVInfo
        Get
            Return CType(List.Item(index), clsCCVInfo)
        End Get
    End Property
    Public Sub Remove(ByVal value As clsCCVInfo)
        List.Remove(value)
    End Sub

    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal IsMetaInfo As Boolean)
        If IsMetaInfo Then
            XMLWriter.WriteStartElement("MetaInfos")
        Else
            XMLWriter.WriteStartElement("AdditionalInfos")
        End If
        For Each Info As clsCCVInfo In List
            Info.WriteXML(XMLWriter, ExportType)
        Next
        XMLWriter.WriteEndElement()
    End Sub
End Class
