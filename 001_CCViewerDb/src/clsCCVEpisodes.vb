''' <summary>
''' Holds the episodes of one series in an untyped list and offers lookup, season-aware sorting and
''' XML export. A SeriesID set by the owning code is stamped onto each episode passed through Add or
''' AddEpisode, but Insert leaves the episode's SeriesID untouched. SortEpisodes reorders the inner
''' list with the nested comparer. WriteXML then either writes all episodes flat or groups them into
''' Season elements, depending on the export type. The grouped form needs sorting to have been done
''' first so that equal seasons sit next to each other.
''' </summary>
Public Class clsCCVEpisodes
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Empty means no series is assigned, and the Add methods then leave each episode's own
    ''' SeriesID as it is.
    ''' </summary>
    Private mSeriesID As String = ""

    Friend WriteOnly Property SeriesID() As String
        Set(ByVal value As String)
            mSeriesID = value
        End Set
    End Property

    ''' <summary>
    ''' Creates and stamps the episode, then returns it through the default Item at the index
    ''' List.Add reports, so the caller gets the stored instance to fill in.
    ''' </summary>
    Public Function Add() As clsCCVEpisode
        Dim episode As New clsCCVEpisode
        If mSeriesID <> "" Then
            episode.SeriesID = mSeriesID
        End If
        Return Me(List.Add(episode))
    End Function

    Public Sub AddEpisode(ByVal value As clsCCVEpisode)
        If mSeriesID <> "" Then
            value.SeriesID = mSeriesID
        End If
        List.Add(value)
    End Sub

    Public Function Contains(ByVal value As clsCCVEpisode) As Boolean
        Return List.Contains(value)
    End Function
    Public Function IndexOf(ByVal value As clsCCVEpisode) As Integer
        Return List.IndexOf(value)
    End Function
    Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVEpisode)
        List.Insert(index, value)
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVEpisode
        Get
            Return CType(List.Item(index), clsCCVEpisode)
        End Get
    End Property
    Public Sub Remove(ByVal value As clsCCVEpisode)
        List.Remove(value)
    End Sub
    ''' <summary>
    ''' Matching lowercases both sides, so it ignores case; the first hit in list order wins and
    ''' Nothing is returned when no episode matches.
    ''' </summary>
    Public ReadOnly Property ItemByID(ByVal EpisodeID As String) As clsCCVEpisode
        Get
            EpisodeID = EpisodeID.ToLower
            For Each episode As clsCCVEpisode In List
                If episode.EpisodeID.ToLower = EpisodeID Then
                    Return episode
                End If
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Both conditions must hold: season text compared case-insensitively and an exact episode
    ''' number. For example, ("Season 2", 5) finds an episode whose season is "season 2" and whose
    ''' number is 5; it returns Nothing when none matches.
    ''' </summary>
    Public ReadOnly Property ItemByEpisodeNumber(ByVal Season As String, ByVal EpisodeNumber As Integer) As clsCCVEpisode
        Get
            Season = Season.ToLower
            For Each episode As clsCCVEpisode In List
                If episode.Season.ToLower = Season And episode.EpisodeNumber = EpisodeNumber Then
                    Return episode
                End If
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Orders episodes by normalized season text, then by episode number.
    ''' </summary>
    Private Class EpisodeSort
        Implements System.Collections.IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim EpisodeX, EpisodeY As clsCCVEpisode
            Dim Season1, Season2 As String
            Dim EpisodeNumber1, EpisodeNumber2 As Integer

            EpisodeX = CType(x, clsCCVEpisode)
            EpisodeY = CType(y, clsCCVEpisode)

            Season1 = EpisodeX.Season
            Season2 = EpisodeY.Season

            ' Pads single-digit season numbers to two digits so string order follows number order.
            ' "Season 05" becomes "5" and then "05", "Season 3" becomes "03", and "Season 12"
            ' stays "12". Each then gets "Season " back, so "Season 03" sorts before "Season 12".
            Season1 = Season1.Replace("Season 0", "")
            Season2 = Season2.Replace("Season 0", "")
            Season1 = Season1.Replace("Season ", "")
            Season2 = Season2.Replace("Season ", "")
            If Season1.Length = 1 Then
                Season1 = "0" & Season1
            End If
            If Season2.Length = 1 Then
                Season2 = "0" & Season2
            End If
            Season1 = "Season " & Season1
            Season2 = "Season " & Season2

            ' Seasons equal after normalizing fall through to the numeric episode comparison. A
            ' season without the "Season " prefix, such as "Specials", is only prefixed and
            ' compared as text.
            If Season1 > Season2 Then
                Compare = 1
            ElseIf Season1 < Season2 Then
                Compare = -1
            Else
                EpisodeNumber1 = EpisodeX.EpisodeNumber
                EpisodeNumber2 = EpisodeY.EpisodeNumber
                If EpisodeNumber1 > EpisodeNumber2 Then
                    Compare = 1
                ElseIf EpisodeNumber1 < EpisodeNumber2 Then
                    Compare = -1
                Else
                    Compare = 0
                End If
            End If
        End Function
    End Class
    ''' <summary>
    ''' Sorts InnerList directly, which skips the CollectionBase change hooks; call this before a
    ''' grouped WriteXML.
    ''' </summary>
    Public Sub SortEpisodes()
        Dim Comparer As New EpisodeSort
        Me.InnerList.Sort(Comparer)
    End Sub
    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal IncludePersonalInfo As Boolean)
        ' Profiler3, Profiler2 and Viewer get one flat Episodes element, TV and Android get
        ' Seasons grouping, and any other export type writes nothing.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Profiler2 Or ExportType = clsCCVDB.CCVExportType.Viewer Then
            XMLWriter.WriteStartElement("Episodes")
            For Each episode As clsCCVEpisode In List
                episode.WriteXML(XMLWriter, ExportType, IncludePersonalInfo)
            Next
            XMLWriter.WriteEndElement()
        ElseIf ExportType = clsCCVDB.CCVExportType.TV Or ExportType = clsCCVDB.CCVExportType.Android Then
            XMLWriter.WriteStartElement("Seasons")
            Dim CurrentSeason As String
            CurrentSeason = ""
            Dim GroupOpen As Boolean = False
            ' A new Season element starts with the first episode and whenever the Season string
            ' differs from the previous episode's, an empty one too. Call SortEpisodes first, or
            ' one season can be split into several groups.
            For Each episode As clsCCVEpisode In List
                If episode.Season <> CurrentSeason Or Not GroupOpen Then
                    ' An open group is closed first: its Episodes element, then its Season.
                    If GroupOpen Then
                        XMLWriter.WriteEndElement()
                        XMLWriter.WriteEndElement()
                    End If
                    CurrentSeason = episode.Season
                    If ExportType = clsCCVDB.CCVExportType.TV Then
                        ' Only TV export passes each new group's season text to the database
                        ' object, once per group.
                        mDB.RaiseEventSubInfo(CurrentSeason)
                    End If
                    XMLWriter.WriteStartElement("Season")
                    If ExportType = clsCCVDB.CCVExportType.Android Then
                        ' The attribute has to be written before the child Episodes element
                        ' starts. Number is the first run of digits, so "Season 12" gives 12, and
                        ' a season without digits gives 0.
                        If System.Text.RegularExpressions.Regex.IsMatch(CurrentSeason, "\d+") Then
                            XMLWriter.WriteAttributeString("Number", System.Text.RegularExpressions.Regex.Match(CurrentSeason, "\d+").Value)
                        Else
                            XMLWriter.WriteAttributeString("Number", "0")
                        End If

                    Else
                        XMLWriter.WriteElementString("SeasonName", CurrentSeason)
                    End If
                    XMLWriter.WriteStartElement("Episodes")
                    GroupOpen = True
                End If
                episode.WriteXML(XMLWriter, ExportType, IncludePersonalInfo)
            Next
            ' Closes the last group; with no episodes no group was opened, and only an empty
            ' Seasons element results.
            If GroupOpen Then
                XMLWriter.WriteEndElement()
                XMLWriter.WriteEndElement()
            End If
            XMLWriter.WriteEndElement()
        End If
    End Sub
End Class
