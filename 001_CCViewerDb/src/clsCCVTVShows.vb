''' <summary>
''' Keeps the loaded TV series in a typed CollectionBase list and offers lookups, title sorting,
''' bulk loading of episodes and credits, and XML export. InitAllTVShows and InitAllCredits each
''' read one table with a single ordered query and group consecutive rows by key. They attach fresh
''' collections to shows and episodes already in the list, so shows must be added first and episodes
''' loaded before credits. GetEpisodeByID walks each show's Episodes property, which loads that
''' show's episodes if they were not loaded yet. WriteXML streams the shows in list order after
''' reporting their count.
''' </summary>
Public Class clsCCVTVShows
    Inherits System.Collections.CollectionBase

#Region " Class: SortTitleSort "
    ''' <summary>
    ''' Comparer used by SortByTitle: it reduces each show to one key string and compares the keys
    ''' with VB string operators; UseOriginalTitle starts as True.
    ''' </summary>
    Private Class SortTitleSort
        Implements System.Collections.IComparer
        Private m_bUseOriginalTitle As Boolean
        Public Sub New()
            m_bUseOriginalTitle = True
        End Sub
        Public Property UseOriginalTitle() As Boolean
            Get
                Return m_bUseOriginalTitle
            End Get
            Set(ByVal value As Boolean)
                m_bUseOriginalTitle = value
            End Set
        End Property
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim CCVTVShowX As clsCCVTVShow = DirectCast(x, clsCCVTVShow)
            Dim CCVTVShowY As clsCCVTVShow = DirectCast(y, clsCCVTVShow)
            Dim strTitleX As String = GetSortTitle(CCVTVShowX)
            Dim strTitleY As String = GetSortTitle(CCVTVShowY)
            If strTitleX > strTitleY Then
                Return 1
            ElseIf strTitleX < strTitleY Then
                Return -1
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' With original titles the order is OriginalSortTitle, OriginalTitle, SortTitle, then
        ''' GetTitle; without them it is SortTitle, then GetTitle. For example, UseOriginalTitle
        ''' True with an empty OriginalSortTitle and an OriginalTitle of "Heroes" gives the key
        ''' "Heroes".
        ''' </summary>
        Private Function GetSortTitle(ByRef CCVTVShow As clsCCVTVShow) As String
            Dim strTitle As String = ""
            If m_bUseOriginalTitle Then
                strTitle = CCVTVShow.OriginalSortTitle
                If strTitle <> "" Then Return strTitle
                strTitle = CCVTVShow.OriginalTitle
                If strTitle <> "" Then Return strTitle
            End If
            strTitle = CCVTVShow.SortTitle
            If strTitle <> "" Then Return strTitle
            Return GetTitle(CCVTVShow)
        End Function
        Private Function GetTitle(ByRef CCVTVShow As clsCCVTVShow) As String
            Dim strTitle As String = ""
            If m_bUseOriginalTitle Then
                strTitle = CCVTVShow.OriginalTitle
                If strTitle <> "" Then Return strTitle
            End If
            strTitle = CCVTVShow.Title
            ' Falls back to OriginalTitle even when original titles are not preferred, so a show
            ' that has only an original title still sorts by it.
            If strTitle = "" Then Return CCVTVShow.OriginalTitle Else Return strTitle
        End Function
    End Class
#End Region


    Public Overloads Function AddTVShow(ByVal value As clsCCVTVShow) As clsCCVTVShow
        List.Add(value)
        Return value
    End Function

    Private Overloads Function Add() As clsCCVTVShow
        Return Me(List.Add(New clsCCVTVShow()))
    End Function

    ''' <summary>
    ''' List.Add returns the new index, which the default Item property turns back into the added
    ''' show.
    ''' </summary>
    Public Overloads Function Add(ByVal SeriesID As String) As Object
        Dim Show As New clsCCVTVShow
        Show.SeriesID = SeriesID
        Return Me(List.Add(Show))
    End Function

    Public Function Contains(ByVal value As clsCCVTVShow) As Boolean
        Return List.Contains(value)
    End Function

    Public Function IndexOf(ByVal value As clsCCVTVShow) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVTVShow)
        List.Insert(index, value)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVTVShow
        Get
            Return DirectCast(List(index), clsCCVTVShow)
        End Get
    End Property

    Public Sub Remove(ByVal value As clsCCVTVShow)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Matching ignores case and returns the first show found, or Nothing; the argument must not be
    ''' Nothing, since ToLower is called on it.
    ''' </summary>
    Public ReadOnly Property ItemByID(ByVal SeriesID As String) As clsCCVTVShow
        Get
            SeriesID = SeriesID.ToLower
            For Each TVShow As clsCCVTVShow In List
                If TVShow.SeriesID.ToLower = SeriesID Then Return TVShow
            Next
            Return Nothing
        End Get
    End Property

    Public Sub SortByTitle(ByVal UseOriginalTitle As Boolean)
        Dim srt As SortTitleSort = New SortTitleSort()
        srt.UseOriginalTitle = UseOriginalTitle
        InnerList.Sort(srt)
    End Sub

    Public Function GetEpisodeByID(ByVal EpisodeID As String) As clsCCVEpisode
        EpisodeID = EpisodeID.ToLower
        For Each Show As clsCCVTVShow In List
            ' Reading Show.Episodes loads and sorts any show not loaded yet, so one lookup may
            ' query the database once per such show.
            For Each Episode As clsCCVEpisode In Show.Episodes
                If Episode.EpisodeID.ToLower = EpisodeID Then Return Episode
            Next
        Next
        Return Nothing
    End Function

    Friend Sub InitAllTVShows()
        ' Ordering by SeriesID puts each series' rows in one run; a new run starts whenever the ID
        ' changes, compared without regard to case.
        Dim rsEpisodes As DataTable = mDB.OpenRecordSet("SELECT * FROM Episodes ORDER BY SeriesID")
        Dim SeriesID As String = ""
        Dim Episodes As clsCCVEpisodes = Nothing 'Episodes for current Series ID
        For Each Episode As DataRow In rsEpisodes.Rows
            If Episode("SeriesID").ToString.ToLower <> SeriesID.ToLower Then
                ' For a series with no show in the list the loop skips the row before SeriesID is
                ' updated, so each of its rows repeats this lookup and is skipped.
                Dim TVShow As clsCCVTVShow = Me.ItemByID(Episode("SeriesID").ToString)
                If TVShow Is Nothing Then Continue For
                SeriesID = Episode("SeriesID").ToString
                ' The new collection replaces anything loaded earlier; reading it back sorts it
                ' while still empty, and the episodes added below are sorted on the next read of
                ' Episodes.
                TVShow.Episodes = New clsCCVEpisodes()
                Episodes = TVShow.Episodes
                Episodes.SeriesID = SeriesID
            End If
            If Episodes Is Nothing Then Continue For
            Dim Ep As clsCCVEpisode = New clsCCVEpisode(Episode)
            Episodes.AddEpisode(Ep)
        Next
    End Sub

    Public Sub InitAllCredits()
        'First Dims needed for this statement 
        Dim rsCredits As DataTable
        Dim CastCredits As clsCCVCredits = Nothing
        Dim CrewCredits As clsCCVCredits = Nothing
        'Init the recordset
        rsCredits = mDB.OpenRecordSet("SELECT * FROM TVCastCrew ORDER BY EpisodeID, IsCast, [Position]")
        Dim EpisodeID As String = ""
        ' Ordering by EpisodeID, IsCast and Position keeps each episode's rows together and in
        ' Position order, so AddCredit appends them already sorted.
        For Each rowCredit As DataRow In rsCredits.Rows
            Dim ccvCredit As clsCCVCredit
            ' Unlike the episode loader, this ID comparison is case-sensitive. For an unknown
            ' episode both targets are cleared but the ID still advances, so its remaining rows
            ' are skipped below without another lookup.
            If rowCredit("EpisodeID").ToString <> EpisodeID Then
                EpisodeID = rowCredit("EpisodeID").ToString
                Dim Episode As clsCCVEpisode = mDB.GetTVShows().GetEpisodeByID(EpisodeID)
                If Episode Is Nothing Then
                    CastCredits = Nothing
                    CrewCredits = Nothing
                    Continue For
                End If
                ' Fresh collections replace any credits the episode already held.
                Episode.Cast = New clsCCVCredits(True)
                Episode.Crew = New clsCCVCredits(False)
                CastCredits = Episode.Cast
                CrewCredits = Episode.Crew
            End If
            If CastCredits Is Nothing Then Continue For
            If CBool(rowCredit("IsCast")) Then
                ccvCredit = CastCredits.AddCredit(New clsCCVCredit())
            Else
                ccvCredit = CrewCredits.AddCredit(New clsCCVCredit())
            End If
            ' DBNull in the text columns becomes an empty string through ToString; the optional
            ' number and flag columns below are assigned only when present, leaving the credit's
            ' defaults otherwise.
            ccvCredit.FullName = rowCredit("Name").ToString
            ccvCredit.Role = rowCredit("Role").ToString
            ccvCredit.DubbingArtist = rowCredit("DubbingArtist").ToString
            'Check if these are DBNull
            If Not IsDBNull(rowCredit("BirthYear")) Then ccvCredit.BirthYear = CInt(rowCredit("BirthYear"))
            If Not IsDBNull(rowCredit("IsCreditOnly")) Then ccvCredit.IsCreditOnly = CBool(rowCredit("IsCreditOnly"))
            If Not IsDBNull(rowCredit("IsUncredited")) Then ccvCredit.IsUncredited = CBool(rowCredit("IsUncredited"))
            If Not IsDBNull(rowCredit("IsVoice")) Then ccvCredit.IsVoice = CBool(rowCredit("IsVoice"))
            If Not IsDBNull(rowCredit("IsRegular")) Then ccvCredit.IsRegular = CBool(rowCredit("IsRegular"))
        Next
    End Sub

    Public Sub WriteXML(ByVal XMLWriter As Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal IncludePersonalInfo As Boolean)
        ' The count is reported first so progress can be measured against the one ItemProcessed
        ' event each show raises.
        mDB.RaiseEventMaxValueSet(List.Count)
        'Write starting element
        XMLWriter.WriteStartElement(If(ExportType = clsCCVDB.CCVExportType.Android, "CCVTVAndroid", "CCVTVCollection"))
        'Loop through TV shows in list
        For Each CCVTVShow As clsCCVTVShow In List
            CCVTVShow.WriteXML(XMLWriter, ExportType, IncludePersonalInfo)
        Next
    End Sub
End Class
