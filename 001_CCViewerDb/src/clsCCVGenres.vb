''' <summary>
''' Keeps a list of distinct genre names, copies it to a generic list and writes it as Genre
''' elements. Add ignores empty text, cuts names to 255 characters and skips duplicates, while
''' Insert adds values without these checks.
''' </summary>
Public Class clsCCVGenres
    Inherits System.Collections.CollectionBase

    Public Sub Add(ByVal value As String)
        If value = "" Then
            Exit Sub
        End If
        value = Left(value, 255)
        ' The duplicate check runs after truncation, so two names that differ only after character
        ' 255 count as one.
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
            Return CType(List.Item(index), String)
        End Get
    End Property


    Public Sub Remove(ByVal value As String)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Builds a new list each call, so changing the result does not change this collection.
    ''' </summary>
    Public Function ToList() As List(Of String)
        Dim Result As New List(Of String)
        Dim CurGenre As String
        For Each CurGenre In List
            Result.Add(CurGenre)
        Next
        Return Result
    End Function

    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter)
        XMLWriter.WriteStartElement("Genres")
        Dim Genre As String
        For Each Genre In List
            XMLWriter.WriteElementString("Genre", Genre)
        Next
        XMLWriter.WriteEndElement()
    End Sub

End Class
