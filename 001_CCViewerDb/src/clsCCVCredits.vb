' Keeps an ordered list of clsCCVCredit items for either cast or crew and writes them under one
' XML parent element, handing each item to clsCCVCredit.WriteXML. IsCast chooses the parent
' element name and tells each item which element to write. For Profiler3 cast lists, a running
' team name decides which roles are blanked in the output.
Imports System.Xml

Public Class clsCCVCredits
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Defaults to cast when the parameterless constructor is used.
    ''' </summary>
    Private mIsCast As Boolean = True

    Public Property IsCast As Boolean
        Get
            Return mIsCast
        End Get
        Set(value As Boolean)
            mIsCast = value
        End Set
    End Property

    Public Function AddCredit(ByVal value As clsCCVCredit) As clsCCVCredit
        List.Add(value)
        Return value
    End Function

    Public Function Add() As clsCCVCredit
        ' List.Add returns the new index, which Item uses to hand back the credit just added.
        Return Me.Item(List.Add(New clsCCVCredit))
    End Function

    Public Function Contains(ByVal value As clsCCVCredit) As Boolean
        ' If value is not of type clsCCVCredit, this will return false.
        Return List.Contains(value)
    End Function

    Public Function ContainsName(ByVal FullName As String) As Boolean
        Dim oTest As clsCCVCredit

        ' Returns True at the first credit whose FullName equals the given name, and False for an
        ' empty list.
        For Each oTest In List
            If oTest.FullName = FullName Then Return True
        Next
        Return False
    End Function

    Public Function IndexOf(ByVal value As clsCCVCredit) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVCredit)
        List.Insert(index, value)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVCredit
        Get
            Return List.Item(index)
        End Get
    End Property

    Public Sub Remove(ByVal value As clsCCVCredit)
        List.Remove(value)
    End Sub

    Public Sub New()

    End Sub

    Public Sub New(ByVal bIsCast As Boolean)
        Me.New()
        mIsCast = bIsCast
    End Sub

    Public Overloads Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal OnlyAsCredited As Boolean)
        Dim oCredit As clsCCVCredit

        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            If IsCast Then
                ' strLastTeam holds the caption of the latest "[DivGroup]" row. "[DivEnd]",
                ' "[Divider]" and "[DivEpisode]" clear it, and all other rows leave it unchanged.
                ' For example, after a group row captioned "Band", a member whose Role is "Band"
                ' is written with an empty Role.
                Dim strLastTeam As String = ""
                Dim strCurrentTeam As String

                XMLWriter.WriteStartElement("Actors")
                For Each oCredit In List
                    strCurrentTeam = oCredit.Role
                    Select Case strCurrentTeam
                        Case "[DivGroup]"
                            strLastTeam = oCredit.FullName
                        Case "[DivEnd]", "[Divider]", "[DivEpisode]"
                            'Do not write role before or after team
                            strLastTeam = ""
                    End Select

                    ' The role is cleared for the output only and put back afterwards.
                    If Not strLastTeam = "" And strCurrentTeam = strLastTeam Then
                        oCredit.Role = ""
                    End If

                    oCredit.WriteXML(XMLWriter, ExportType, True, OnlyAsCredited)
                    ' Putting the role back goes through the Role setter, so its marker parsing
                    ' runs again on the saved text.
                    oCredit.Role = strCurrentTeam
                Next
                XMLWriter.WriteEndElement()
            Else
                XMLWriter.WriteStartElement("Credits")
                For Each oCredit In List
                    oCredit.WriteXML(XMLWriter, ExportType, False, OnlyAsCredited)
                Next
                XMLWriter.WriteEndElement()
            End If
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            'Write Actors and Credits separate for Profiler
            If IsCast Then
                XMLWriter.WriteStartElement("Actors")
            Else
                XMLWriter.WriteStartElement("Credits")
            End If

            For Each oCredit In List
                If oCredit.Role.StartsWith("[Div") Then
                    'Do not write dividers to Profiler
                Else
                    ' For Profiler2 crew, rows whose role is missing from GetDPCrewTypes are
                    ' skipped, because clsCCVCredit.WriteXML looks that role up without a check.
                    If Not IsCast AndAlso Not mDB.GetDPCrewTypes.ContainsKey(oCredit.Role) Then
                        'Only DP defined roles are allowed in Profiler Credits
                        'Actors can have any role
                        Continue For
                    End If

                    oCredit.WriteXML(XMLWriter, ExportType, IsCast, OnlyAsCredited)
                End If
            Next
            XMLWriter.WriteEndElement()

        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.TV _
            Or ExportType = clsCCVDB.CCVExportType.Android Then
            If IsCast Then
                XMLWriter.WriteStartElement("Cast")
            Else
                XMLWriter.WriteStartElement("Crew")
            End If

            For Each oCredit In List
                ' OnlyAsCredited is passed as True here; the Viewer, TV and Android branches of
                ' clsCCVCredit.WriteXML do not read it.
                oCredit.WriteXML(XMLWriter, ExportType, IsCast, True)
            Next
            XMLWriter.WriteEndElement()
        End If
    End Sub
End Class
