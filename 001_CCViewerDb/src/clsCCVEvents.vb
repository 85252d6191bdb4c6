''' <summary>
''' Represents logged events, each tied to a user with a type, timestamp and comment, plus a
''' collection that serializes them. SetNewID draws random IDs through the shared database object
''' until it finds one that is absent from the Events table, and it does nothing when no database
''' object is set. clsCCVEvents.WriteXML wraps each event's own WriteXML in an Events element. The
''' export type decides which fields appear, in what order, with which timestamp format, and whether
''' they are child elements or attributes.
''' </summary>
Public Class clsCCVEvent
    Private mEventID As Integer

    Public Property EventID() As Integer
        Get
            Return mEventID
        End Get
        Set(ByVal value As Integer)
            mEventID = value
        End Set
    End Property

    Public Property User() As clsCCVUser
    Public Property Timestamp() As DateTime
    Public Property EventType() As String
    Public Property Comment() As String

    ''' <summary>
    ''' Requires User to be set, since it is read without a check.
    ''' </summary>
    Public ReadOnly Property UserName() As String
        Get
            Return User.Name
        End Get
    End Property

    Public Sub SetNewID()
        If Not IsNothing(mDB) Then
            Dim Rnd As New Random
            Dim RS As DataTable
            RS = mDB.OpenRecordSet("SELECT EventID FROM Events WHERE EventID = " & mEventID)
            ' Keeps the current ID if no row has it. Otherwise it draws a non-negative random
            ' integer and queries again, until a query returns no rows.
            Do While RS.Rows.Count <> 0
                mEventID = Rnd.Next()
                RS = mDB.OpenRecordSet("SELECT EventID FROM Events WHERE EventID = " & mEventID)
            Loop
        End If
    End Sub

    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
        XMLWriter.WriteStartElement("Event")
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            XMLWriter.WriteElementString("EventType", Me.EventType)
            ' The sortable format gets ".000Z" appended as literal text, with no change to the
            ' time value itself.
            XMLWriter.WriteElementString("Timestamp", Me.Timestamp.ToString("s") & ".000Z")
            XMLWriter.WriteElementString("Note", Me.Comment)
            Me.User.WriteXML(XMLWriter, ExportType, True)
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            ' Profiler2 writes the user first and uses a timestamp precise only to the minute.
            Me.User.WriteXML(XMLWriter, ExportType, True)
            XMLWriter.WriteElementString("EventType", Me.EventType)
            XMLWriter.WriteElementString("Timestamp", Me.Timestamp.ToString("yyyy-MM-dd HH:mm"))
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.TV Then
            XMLWriter.WriteElementString("User", Me.User.Name)
            XMLWriter.WriteElementString("EventType", Me.EventType)
            XMLWriter.WriteElementString("TimeStamp", Me.Timestamp.ToString("s"))
            WriteXMLElement(XMLWriter, "Comment", Me.Comment, True)
        ElseIf ExportType = clsCCVDB.CCVExportType.Android Then
            ' Android puts every field into attributes of Event, so nothing may be written into
            ' the element before them.
            XMLWriter.WriteAttributeString("User", Me.User.Name)
            XMLWriter.WriteAttributeString("Type", Me.EventType)
            XMLWriter.WriteAttributeString("TimeStamp", Me.Timestamp.ToString("s"))
            XMLWriter.WriteAttributeString("Comment", Me.Comment)
        End If
        XMLWriter.WriteEndElement()
    End Sub
End Class
Public Class clsCCVEvents
    Inherits System.Collections.CollectionBase

    Public Sub AddEvent(ByVal value As clsCCVEvent)
        List.Add(value)
    End Sub

    ''' <summary>
    ''' Returns the new event through the default Item at the index List.Add reports, so the caller
    ''' fills in the stored instance.
    ''' </summary>
    Public Function Add() As clsCCVEvent
        Return Me(List.Add(New clsCCVEvent))
    End Function
    Public Function Contains(ByVal value As clsCCVEvent) As Boolean
        Return List.Contains(value)
    End Function
    Public Function IndexOf(ByVal value As clsCCVEvent) As Integer
        Return List.IndexOf(value)
    End Function
    Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVEvent)
        List.Insert(index, value)
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVEvent
        Get
            Return CType(List.Item(index), clsCCVEvent)
        End Get
    End Property
    Public Sub Remove(ByVal value As clsCCVEvent)
        List.Remove(value)
    End Sub

    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
        XMLWriter.WriteStartElement("Events")
        For Each CurEvent As clsCCVEvent In List
            CurEvent.WriteXML(XMLWriter, ExportType)
        Next
        XMLWriter.WriteEndElement()
    End Sub
End Class
