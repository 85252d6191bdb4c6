' Represents one TV episode: its own fields come from a row of the Episodes table, while locks,
' credits, tags, audio tracks, events and the other related lists are read from their tables on
' first access and then kept on the instance. The ID and row constructors fill the scalar fields
' through InitEpisode and mark the object as stored only when a row was actually read. Each
' related getter uses the episode ID as the ProfileID value it matches. Database queries, cover
' and gallery paths, award lookups and saving all go through the mDB object, which must be set for
' the ID constructor, Parents, the path helpers, Save and WriteXML. WriteXML walks the whole
' object, triggering any pending loads, and emits one Episode element whose content depends on the
' export type and on whether personal information is included.
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Globalization

Public Class clsCCVEpisode

    'Datenbank-Daten
    Friend mIsInDB As Boolean

    'Daten der Profile-Tabelle
    Private mEpisodeID As String
    Private mEpisodeNumber As Integer
    Private mTitle As String
    Private mOriginalTitle As String
    ''' <summary>
    ''' Holds the value after the Season setter has rewritten it, so it can differ from the text
    ''' that was assigned.
    ''' </summary>
    Private mSeason As String
    Private mOverview As String
    Private mRunningTime As Integer
    Private mRating As clsCCVRating
    ''' <summary>
    ''' Stays at the Date default (year 1) when the row's Airdate is null, and WriteXML then writes
    ''' 0001-01-01 for it.
    ''' </summary>
    Private mAirdate As Date

    'Daten der Series-Tabelle
    Private mNotes As String

    'Daten der Relations-Tabelle
    Private mSeriesID As String

    'Daten der Related-Tabellen
    Friend mLocks As clsCCVLocks
    ''' <summary>
    ''' Like mLocks above, these fields stay Nothing until their property getter first runs; Nothing
    ''' means not loaded yet, so assigning Nothing through a setter makes the next read query the
    ''' database again.
    ''' </summary>
    Friend mAudioTracks As clsCCVAudioTracks
    Friend mFeatures As clsCCVFeatures
    Friend mEvents As clsCCVEvents
    Friend mCast As clsCCVCredits
    Friend mCrew As clsCCVCredits
    Friend mAdditionalInfos As clsCCVInfos
    Friend mTags As clsCCVTags
    Friend mSubtitles As clsCCVSubtitles
    Friend mVideoFormat As clsCCVVideoFormat
    Friend mGenres As clsCCVGenres
    Friend mStudios As clsCCVStudios
    Friend mReview As clsCCVReview
    Friend mMetaInfos As clsCCVInfos

    Public ReadOnly Property IsInDatabase As Boolean
        Get
            Return Me.mIsInDB
        End Get
    End Property

    Public Property EpisodeID As String
        Get
            Return Me.mEpisodeID
        End Get
        Set(value As String)
            Me.mEpisodeID = value
        End Set
    End Property

    Public Property EpisodeNumber As Integer
        Get
            Return Me.mEpisodeNumber
        End Get
        Set(value As Integer)
            Me.mEpisodeNumber = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return Me.mTitle
        End Get
        Set(value As String)
            ' Nothing is turned into an empty string here and in the other text setters, so the
            ' text getters never return Nothing after a set.
            If value Is Nothing Then
                value = ""
            End If
            Me.mTitle = value
        End Set
    End Property

    Public Property OriginalTitle As String
        Get
            Return Me.mOriginalTitle
        End Get
        Set(value As String)
            If value Is Nothing Then
                value = ""
            End If
            Me.mOriginalTitle = value
        End Set
    End Property

    Public Property Season As String
        Get
            Return Me.mSeason
        End Get
        Set(value As String)
            If value Is Nothing Then
                value = ""
            End If
            If Not mDB Is Nothing Then
                ' Every occurrence of the text that mDB.GetString returns for the key Season is
                ' rewritten to the literal word Season, so the label is kept in one fixed form;
                ' e.g. if that text were X, "X 2" would be stored as "Season 2". Without mDB the
                ' value is stored unchanged.
                value = value.Replace(mDB.GetString("Season"), "Season")
            End If
            Me.mSeason = value
        End Set
    End Property

    Public Property Overview As String
        Get
            Return Me.mOverview
        End Get
        Set(value As String)
            If value Is Nothing Then
                value = ""
            End If
            Me.mOverview = value
        End Set
    End Property

    Public Property RunningTime As Integer
        Get
            Return Me.mRunningTime
        End Get
        Set(value As Integer)
            Me.mRunningTime = value
        End Set
    End Property

    Public Property Rating As clsCCVRating
        Get
            Return Me.mRating
        End Get
        Set(value As clsCCVRating)
            Me.mRating = value
        End Set
    End Property

    Public Property AirDate As Date
        Get
            Return Me.mAirdate
        End Get
        Set(value As Date)
            Me.mAirdate = value
        End Set
    End Property

    Public Property Notes As String
        Get
            Return Me.mNotes
        End Get
        Set(value As String)
            If value Is Nothing Then
                value = ""
            End If
            Me.mNotes = value
        End Set
    End Property

    Public Property SeriesID As String
        Get
            Return Me.mSeriesID
        End Get
        Set(value As String)
            Me.mSeriesID = value
        End Set
    End Property

    Public Property Locks As clsCCVLocks
        Get
            ' The first read builds an empty list and, when mDB is set, fills it with the LockName
            ' of each row whose ProfileID equals the episode ID; later reads return that same
            ' cached instance, so database changes made afterwards are not seen until the field is
            ' reset through the setter. The other list getters below follow this pattern.
            If IsNothing(Me.mLocks) Then
                Me.mLocks = New clsCCVLocks
                If Not IsNothing(mDB) Then
                    Dim LocksTable As DataTable
                    LocksTable = mDB.OpenRecordSet("SELECT LockName FROM Locks WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    Dim lock As DataRow
                    For Each lock In LocksTable.Rows
                        Me.mLocks.Add(lock("LockName").ToString)
                    Next
                End If
            End If
            Return Me.mLocks
        End Get
        Set(ByVal value As clsCCVLocks)
            Me.mLocks = value
        End Set
    End Property

    Public Sub New()
        ' Rating is created up front so InitEpisode can fill its three fields and WriteXML can
        ' read them without a null check.
        Me.mRating = New clsCCVRating
        ' Text fields start empty, as an episode read from the database has them.
        Me.mTitle = "" : Me.mOriginalTitle = "" : Me.mSeason = "" : Me.mOverview = "" : Me.mNotes = "" : Me.mSeriesID = ""
    End Sub

    ''' <summary>
    ''' Loads the episode when the open database holds it; otherwise only EpisodeID is set.
    ''' </summary>
    Public Sub New(ByVal EpisodeID As String)
        ' Runs the parameterless constructor first, so Rating exists and the text fields are empty
        ' even when no matching row is found.
        Me.New()
        Me.mEpisodeID = EpisodeID
        ' With no open database the object carries only the ID and IsInDatabase stays False; mDB
        ' itself must not be Nothing here.
        If Not mDB.IsDBOpen Then Exit Sub
        Dim rsEpisode As DataTable = mDB.OpenRecordSet("SELECT * FROM Episodes WHERE EpisodeID = @p0", EpisodeID)
        ' An unknown ID leaves the empty defaults and IsInDatabase False; with several matches
        ' only the first row is used.
        If rsEpisode.Rows.Count = 0 Then Exit Sub
        InitEpisode(rsEpisode.Rows(0))
        Me.mIsInDB = True
    End Sub

    ''' <summary>
    ''' Expects a row whose columns match those InitEpisode reads, and marks the object as stored
    ''' without any further check.
    ''' </summary>
    Public Sub New(ByRef Episode As DataRow)
        Me.New()
        InitEpisode(Episode)
        Me.mIsInDB = True
    End Sub

    Private Sub InitEpisode(ByRef Episode As DataRow)
        ' The ID is taken by position, so the row's first column must be the episode ID, as it is
        ' for the SELECT * in the ID constructor.
        Me.mEpisodeID = Episode(0).ToString
        Dim sNumber As String = Episode("EpisodeNo").ToString
        ' A blank or non-numeric EpisodeNo becomes 0; e.g. "7" gives 7, while "" gives 0.
        If Not IsNumeric(sNumber) Then
            sNumber = "0"
        End If
        Me.mEpisodeNumber = Integer.Parse(sNumber)
        ' DBNull.ToString returns an empty string, so null text columns become "" rather than
        ' Nothing.
        Me.mTitle = Episode("EpisodeTitle").ToString
        Me.mOriginalTitle = Episode("EpisodeOriginalTitle").ToString
        ' Assigned through the property rather than the field, so the Season rewriting also
        ' applies to loaded rows.
        Me.Season = Episode("Season").ToString
        Me.mOverview = Episode("Overview").ToString
        ' A null Runtime leaves the field at 0.
        If Not IsDBNull(Episode("Runtime")) Then
            Me.mRunningTime = CInt(Episode("Runtime"))
        End If
        Me.mRating.Rating = Episode("Rating").ToString
        Me.mRating.RatingDetails = Episode("RatingDetails").ToString
        Me.mRating.RatingSystem = Episode("RatingSystem").ToString
        If Not IsDBNull(Episode("Airdate")) Then
            Me.mAirdate = CDate(Episode("Airdate"))
        End If
        Me.mSeriesID = Episode("SeriesID").ToString
        Me.mNotes = Episode("Notes").ToString

    End Sub

    Public Property AudioTracks As clsCCVAudioTracks
        Get
            If IsNothing(Me.mAudioTracks) Then
                Me.mAudioTracks = New clsCCVAudioTracks
                If Not IsNothing(mDB) Then
                    Dim AudioTable As DataTable
                    ' Ordering by OrderPos keeps the stored track order, which is the order
                    ' WriteXML later writes out.
                    AudioTable = mDB.OpenRecordSet("SELECT * FROM AudioFormats WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "' ORDER BY OrderPos")
                    Dim at As clsCCVAudioTrack
                    Dim aud As DataRow
                    For Each aud In AudioTable.Rows
                        at = New clsCCVAudioTrack
                        at.Language = aud("Language").ToString
                        at.Channels = aud("Channels").ToString
                        at.Compression = aud("Compression").ToString
                        Me.mAudioTracks.AddTrack(at)
                    Next
                End If
            End If
            Return Me.mAudioTracks
        End Get
        Set(ByVal value As clsCCVAudioTracks)
            Me.mAudioTracks = value
        End Set
    End Property

    Public Property Features As clsCCVFeatures
        Get
            If IsNothing(Me.mFeatures) Then
                Me.mFeatures = New clsCCVFeatures
                If Not IsNothing(mDB) Then
                    Dim FeaturesTable As DataTable
                    FeaturesTable = mDB.OpenRecordSet("SELECT Feature FROM Features WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    Dim feature As DataRow
                    For Each feature In FeaturesTable.Rows
                        Me.mFeatures.Add(feature("Feature").ToString)
                    Next
                End If
            End If
            Return Me.mFeatures
        End Get
        Set(ByVal value As clsCCVFeatures)
            Me.mFeatures = value
        End Set
    End Property

    Public Property Events As clsCCVEvents
        Get
            If IsNothing(Me.mEvents) Then
                Me.mEvents = New clsCCVEvents
                If Not IsNothing(mDB) Then
                    Dim EventsTable As DataTable
                    ' Sorting by timestamp and then UserID gives events at the same moment a fixed
                    ' order.
                    EventsTable = mDB.OpenRecordSet("SELECT * FROM Events WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "' ORDER BY EventTimeStamp, UserID")
                    Dim evt As clsCCVEvent
                    Dim eventrow As DataRow
                    For Each eventrow In EventsTable.Rows
                        evt = New clsCCVEvent
                        ' EventID and EventTimeStamp are converted without null checks, so these
                        ' columns must hold values.
                        evt.EventID = CInt(eventrow("EventID"))
                        evt.EventType = eventrow("EventType").ToString
                        ' The user object comes from looking up the UserID text in mDB.Users.
                        evt.User = mDB.Users(eventrow("UserID").ToString)
                        evt.Timestamp = CDate(eventrow("EventTimeStamp"))
                        evt.Comment = eventrow("Comment").ToString
                        Me.mEvents.AddEvent(evt)
                    Next
                End If
            End If
            Return Me.mEvents
        End Get
        Set(ByVal value As clsCCVEvents)
            Me.mEvents = value
        End Set
    End Property

    Public Property Cast As clsCCVCredits
        Get
            If IsNothing(Me.mCast) Then
                If IsNothing(mDB) Then
                    Me.mCast = New clsCCVCredits
                Else
                    ' Cast and Crew come from the same mDB.GetCredits call, differing only in the
                    ' second argument, True here and False for Crew; with no database an empty
                    ' list is cached instead.
                    Me.mCast = mDB.GetCredits(Me.mEpisodeID, True, True)
                End If
            End If
            Return Me.mCast
        End Get
        Set(ByVal value As clsCCVCredits)
            Me.mCast = value
        End Set
    End Property

    Public Property Crew As clsCCVCredits
        Get
            If IsNothing(Me.mCrew) Then
                If IsNothing(mDB) Then
                    Me.mCrew = New clsCCVCredits
                Else
                    Me.mCrew = mDB.GetCredits(Me.mEpisodeID, False, True)
                End If
            End If
            Return Me.mCrew
        End Get
        Set(ByVal value As clsCCVCredits)
            Me.mCrew = value
        End Set
    End Property

    Public Property AdditionalInfos As clsCCVInfos
        Get
            If IsNothing(Me.mAdditionalInfos) Then
                Me.mAdditionalInfos = New clsCCVInfos
                If Not IsNothing(mDB) Then
                    Dim InfoTable As DataTable
                    ' Sorted by InfoName, and each entry keeps its type and category as well as
                    ' name and value.
                    InfoTable = mDB.OpenRecordSet("SELECT * FROM AdditionalInfo WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "' ORDER BY InfoName")
                    Dim inf As clsCCVInfo
                    Dim infrow As DataRow
                    For Each infrow In InfoTable.Rows
                        inf = New clsCCVInfo
                        inf.Name = infrow("InfoName").ToString
                        inf.Value = infrow("InfoValue").ToString
                        inf.Type = infrow("InfoType").ToString
                        inf.Category = infrow("InfoCategory").ToString
                        Me.mAdditionalInfos.AddInfo(inf)
                    Next
                End If
            End If
            Return Me.mAdditionalInfos
        End Get
        Set(ByVal value As clsCCVInfos)
            Me.mAdditionalInfos = value
        End Set
    End Property

    Public Property Tags As clsCCVTags
        Get
            If IsNothing(Me.mTags) Then
                Me.mTags = New clsCCVTags
                If Not IsNothing(mDB) Then
                    Dim TagsTable As DataTable
                    ' Sorted by FullyQualifiedName; each tag keeps both its short name and its
                    ' full name.
                    TagsTable = mDB.OpenRecordSet("SELECT * FROM Tags WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "' ORDER BY FullyQualifiedName")
                    Dim Tag As clsCCVTag
                    Dim tagrow As DataRow
                    For Each tagrow In TagsTable.Rows
                        Tag = New clsCCVTag
                        Tag.Name = tagrow("TagName").ToString
                        Tag.FullName = tagrow("FullyQualifiedName").ToString
                        Me.mTags.Add(Tag)
                    Next
                End If
            End If
            Return Me.mTags
        End Get
        Set(ByVal value As clsCCVTags)
            Me.mTags = value
        End Set
    End Property

    Public Property Subtitles As clsCCVSubtitles
        Get
            If IsNothing(Me.mSubtitles) Then
                Me.mSubtitles = New clsCCVSubtitles
                If Not IsNothing(mDB) Then
                    Dim SubtitlesTable As DataTable
                    SubtitlesTable = mDB.OpenRecordSet("SELECT Subtitle FROM Subtitles WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    Dim subtitle As DataRow
                    For Each subtitle In SubtitlesTable.Rows
                        Me.mSubtitles.Add(subtitle("Subtitle").ToString)
                    Next
                End If
            End If
            Return Me.mSubtitles
        End Get
        Set(ByVal value As clsCCVSubtitles)
            Me.mSubtitles = value
        End Set
    End Property

    Public Property VideoFormat As clsCCVVideoFormat
        Get
            If IsNothing(Me.mVideoFormat) Then
                Me.mVideoFormat = New clsCCVVideoFormat
                If Not IsNothing(mDB) Then
                    Dim VideoTable As DataTable
                    Dim vform As DataRow
                    VideoTable = mDB.OpenRecordSet("SELECT * FROM VideoFormat WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    ' Only the first matching row is read; with none, the object keeps the
                    ' defaults of a new clsCCVVideoFormat.
                    If VideoTable.Rows.Count > 0 Then
                        vform = VideoTable.Rows(0)
                        ' Column F16X9 feeds Anamorphic and LetterBox feeds Widescreen; each null
                        ' flag is skipped, so the default stays instead of CBool failing on
                        ' DBNull.
                        If Not IsDBNull(vform("F16X9")) Then
                            Me.mVideoFormat.Anamorphic = CBool(vform("F16X9"))
                        End If
                        Me.mVideoFormat.VideoStandard = vform("VideoStandard").ToString
                        Me.mVideoFormat.AspectRatio = vform("AspectRatio").ToString
                        If Not IsDBNull(vform("LetterBox")) Then
                            Me.mVideoFormat.Widescreen = CBool(vform("LetterBox"))
                        End If
                        If Not IsDBNull(vform("PanAndScan")) Then
                            Me.mVideoFormat.PanAndScan = CBool(vform("PanAndScan"))
                        End If
                        If Not IsDBNull(vform("FullFrame")) Then
                            Me.mVideoFormat.FullFrame = CBool(vform("FullFrame"))
                        End If
                        Me.mVideoFormat.Color = vform("Color").ToString
                        If Not IsDBNull(vform("Dim2D")) Then
                            Me.mVideoFormat.Is2D = CBool(vform("Dim2D"))
                        End If
                        If Not IsDBNull(vform("Dim3DAnaglyph")) Then
                            Me.mVideoFormat.Is3DAnaglyph = CBool(vform("Dim3DAnaglyph"))
                        End If
                        If Not IsDBNull(vform("Dim3DBluRay")) Then
                            Me.mVideoFormat.Is3DBluRay = CBool(vform("Dim3DBluRay"))
                        End If
                    End If
                End If
            End If
            Return Me.mVideoFormat
        End Get
        Set(ByVal value As clsCCVVideoFormat)
            Me.mVideoFormat = value
        End Set
    End Property

    Public Property Genres As clsCCVGenres
        Get
            If IsNothing(Me.mGenres) Then
                Me.mGenres = New clsCCVGenres
                If Not IsNothing(mDB) Then
                    Dim GenresTable As DataTable
                    GenresTable = mDB.OpenRecordSet("SELECT Genre FROM Genres WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    Dim genre As DataRow
                    For Each genre In GenresTable.Rows
                        Me.mGenres.Add(genre("Genre").ToString)
                    Next
                End If
            End If
            Return Me.mGenres
        End Get
        Set(ByVal value As clsCCVGenres)
            Me.mGenres = value
        End Set
    End Property

    Public Property Studios As clsCCVStudios
        Get
            If IsNothing(Me.mStudios) Then
                Me.mStudios = New clsCCVStudios
                If Not IsNothing(mDB) Then
                    Dim StudiosTable As DataTable
                    StudiosTable = mDB.OpenRecordSet("SELECT * FROM Studios WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    Dim stu As clsCCVStudio
                    Dim studio As DataRow
                    For Each studio In StudiosTable.Rows
                        stu = New clsCCVStudio
                        stu.Name = studio("Studio").ToString
                        stu.Type = studio("Type").ToString
                        Me.mStudios.AddStudio(stu)
                    Next
                End If
            End If
            Return Me.mStudios
        End Get
        Set(ByVal value As clsCCVStudios)
            Me.mStudios = value
        End Set
    End Property

    Public Property Review As clsCCVReview
        Get
            If IsNothing(Me.mReview) Then
                Me.mReview = New clsCCVReview
                If Not IsNothing(mDB) Then
                    Dim ReviewTable As DataTable
                    Dim rev As DataRow
                    ReviewTable = mDB.OpenRecordSet("SELECT * FROM Reviews WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    ' As with the video format, only the first row counts and a null score leaves
                    ' that score at its default.
                    If ReviewTable.Rows.Count <> 0 Then
                        rev = ReviewTable.Rows(0)
                        If Not IsDBNull(rev("Film")) Then
                            Me.mReview.Film = CInt(rev("Film"))
                        End If
                        If Not IsDBNull(rev("Video")) Then
                            Me.mReview.Video = CInt(rev("Video"))
                        End If
                        If Not IsDBNull(rev("Audio")) Then
                            Me.mReview.Audio = CInt(rev("Audio"))
                        End If
                        If Not IsDBNull(rev("Extras")) Then
                            Me.mReview.Extras = CInt(rev("Extras"))
                        End If
                    End If
                End If
            End If
            Return Me.mReview
        End Get
        Set(ByVal value As clsCCVReview)
            Me.mReview = value
        End Set
    End Property

    Public ReadOnly Property Parents As List(Of String)
        Get
            ' Not cached: every read runs the join again, and it uses mDB without checking it, so
            ' a database must be set.
            Dim ptable As DataTable
            Dim prow As DataRow
            Dim profile As String
            Dim pr As List(Of String)
            ptable = mDB.OpenRecordSet("SELECT p.ProfileID AS [ProfileID] FROM Profile2Episodes pe INNER JOIN Profiles p ON p.ProfileID=pe.ProfileID WHERE pe.EpisodeID = '" & ReplaceApos(Me.mEpisodeID) & "'")
            pr = New List(Of String)
            For Each prow In ptable.Rows
                profile = prow("ProfileID").ToString
                ' Only IDs that mDB.GetProfiles resolves are returned, so a link row pointing to a
                ' profile absent from that collection is dropped.
                If Not mDB.GetProfiles.ItemByID(profile) Is Nothing Then
                    pr.Add(profile)
                End If
            Next
            Return pr
        End Get
    End Property

    Public Property MetaInfos As clsCCVInfos
        Get
            If IsNothing(Me.mMetaInfos) Then
                Me.mMetaInfos = New clsCCVInfos
                If Not IsNothing(mDB) Then
                    Dim InfoTable As DataTable
                    ' Only name and value are read from MetaInfo, so Type and Category stay at the
                    ' clsCCVInfo defaults, unlike AdditionalInfos.
                    InfoTable = mDB.OpenRecordSet("SELECT * FROM MetaInfo WHERE ProfileID = '" & ReplaceApos(Me.mEpisodeID) & "'")
                    Dim inf As clsCCVInfo
                    Dim infrow As DataRow
                    For Each infrow In InfoTable.Rows
                        inf = New clsCCVInfo
                        inf.Name = infrow("InfoName").ToString
                        inf.Value = infrow("InfoValue").ToString
                        Me.mMetaInfos.AddInfo(inf)
                    Next
                End If
            End If
            Return Me.mMetaInfos
        End Get
        Set(ByVal value As clsCCVInfos)
            Me.mMetaInfos = value
        End Set
    End Property

    Public Function GetFrontCoverPath() As String
        ' Every "Key_" in the ID is removed, not only a leading one; e.g. a cover path of
        ' "covers/" and ID "Key_42" give "covers/42f.jpg". The path is returned whether or not the
        ' file exists.
        Dim CoverPath As String = mDB.CoverPath & EpisodeID.Replace("Key_", "")
        CoverPath &= "f.jpg"
        Return CoverPath
    End Function

    Public Function GetBackCoverPath() As String
        ' Built the same way as the front cover path, with the suffix b.jpg instead of f.jpg.
        Dim CoverPath As String = mDB.CoverPath & EpisodeID.Replace("Key_", "")
        CoverPath &= "b.jpg"
        Return CoverPath
    End Function

    Public ReadOnly Property Awards As clsCCVAwards
        Get
            ' Computed on every read, not cached; without a database or a matching series the
            ' result is an empty award list.
            If mDB Is Nothing Then
                Return New clsCCVAwards
            End If
            Dim series As clsCCVTVShow = mDB.GetTVShows.ItemByID(SeriesID)
            If series Is Nothing Then
                Return New clsCCVAwards
            End If
            ' Both titles prefer the original title and fall back to the display title; e.g. a
            ' series with OriginalTitle "" and Title "Show" is looked up as "Show".
            Dim OTitle As String = series.OriginalTitle
            Dim ETitle As String
            If OTitle = "" Then
                OTitle = series.Title
            End If
            ETitle = OriginalTitle
            If ETitle = "" Then
                ETitle = Title
            End If
            Return mDB.GetEpisodeAwards(OTitle, ETitle)
        End Get
    End Property

    Public Function GetGalleryFolder() As String
        ' Same "Key_" stripping as the cover paths; no separator is added after the ID.
        Dim GalleryFolder As String = mDB.GalleryPath & EpisodeID.Replace("Key_", "")
        Return GalleryFolder
    End Function

    Public Function GetGalleryImages() As Microsoft.VisualBasic.Collection
        ' A missing folder yields an empty collection rather than an error.
        If Not Directory.Exists(GetGalleryFolder) Then
            Return New Microsoft.VisualBasic.Collection
        End If
        Dim GalleryDirectory As DirectoryInfo = New DirectoryInfo(GetGalleryFolder)
        Dim GalleryList As New Microsoft.VisualBasic.Collection
        Dim GalleryFile As FileInfo
        ' Only file names are collected, not full paths, so callers join them with
        ' GetGalleryFolder; only .jpg files directly in the folder are listed.
        For Each GalleryFile In GalleryDirectory.GetFiles("*.jpg")
            GalleryList.Add(GalleryFile.Name)
        Next
        Return GalleryList
    End Function

    Public Sub Save()
        ' All persistence is delegated to mDB.SaveToDB with this object.
        mDB.SaveToDB(Me)
    End Sub

    Public Sub WriteXML(ByVal XMLWriter As XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, IncludePersonalInfo As Boolean)
        ' For Profiler2, Profiler3 and Viewer exports an event is raised through mDB with the
        ' original title, or the title when that is empty, before the element is written.
        If ExportType = clsCCVDB.CCVExportType.Profiler2 Or
            ExportType = clsCCVDB.CCVExportType.Profiler3 Or
            ExportType = clsCCVDB.CCVExportType.Viewer Then
            Dim friendlytitle As String = OriginalTitle
            If friendlytitle = "" Then
                friendlytitle = Title
            End If
            mDB.RaiseEventSubInfo(friendlytitle)           'Raising an event
        End If

        Dim Series As clsCCVTVShow

        XMLWriter.WriteStartElement("Episode")
        ' The series is looked up once; only the Viewer branch uses it.
        Series = mDB.GetTVShows.ItemByID(SeriesID)

        If ExportType = clsCCVDB.CCVExportType.Android Then
            ' Android puts the ID in an attribute, which XmlWriter only accepts before any child
            ' content, so this must stay the first write after WriteStartElement.
            XMLWriter.WriteAttributeString("ID", EpisodeID)
        Else
            WriteXMLElement(XMLWriter, "EpisodeID", EpisodeID, False)
        End If

        ' Only Viewer exports carry the series ID, series titles and season inside each episode.
        If ExportType = clsCCVDB.CCVExportType.Viewer Then
            WriteXMLElement(XMLWriter, "SeriesID", SeriesID, False)
            ' An episode of an unknown series gets no series titles.
            If Series Is Nothing Then Series = New clsCCVTVShow
            WriteXMLElement(XMLWriter, "SeriesTitle", Series.Title, True)
            WriteXMLElement(XMLWriter, "SeriesSortTitle", Series.SortTitle, True)
            WriteXMLElement(XMLWriter, "SeriesOriginalTitle", Series.OriginalTitle, True)
            WriteXMLElement(XMLWriter, "SeriesOriginalSortTitle", Series.OriginalSortTitle, True)
            WriteXMLElement(XMLWriter, "Season", Season, True)
        End If
        If ExportType = clsCCVDB.CCVExportType.Android Then
            WriteXMLElement(XMLWriter, "Number", EpisodeNumber.ToString, False)
        Else
            ' Non-Android numbers are padded to two digits: 5 gives "05", 12 stays "12", 123 stays
            ' "123"; Android writes plain "5" under Number.
            WriteXMLElement(XMLWriter, "EpisodeNumber", EpisodeNumber.ToString.PadLeft(2, "0"c), False)
        End If
        If ExportType <> clsCCVDB.CCVExportType.TV Then
            WriteXMLElement(XMLWriter, "Title", Title, True)
        ElseIf ExportType = clsCCVDB.CCVExportType.TV Then
            ' TV exports write Title only when it is non-empty, tagged with the two-letter
            ' language code of the current culture, so the attribute depends on the machine
            ' running the export.
            If Title <> "" Then
                XMLWriter.WriteStartElement("Title")
                Dim Language As String
                Language = CultureInfo.CurrentCulture.TwoLetterISOLanguageName
                XMLWriter.WriteAttributeString("LanguageID", Language)
                XMLWriter.WriteValue(Title)
                XMLWriter.WriteEndElement()
            End If
        End If
        WriteXMLElement(XMLWriter, "OriginalTitle", OriginalTitle, True)
        If ExportType <> clsCCVDB.CCVExportType.Android Then
            WriteXMLElement(XMLWriter, "RunningTime", RunningTime.ToString, True)
            ' Always formatted yyyy-MM-dd; an episode without an air date writes 0001-01-01.
            WriteXMLElement(XMLWriter, "Airdate", AirDate.ToString("yyyy-MM-dd"), True)
        End If
        If IncludePersonalInfo Then
            ' Windows line breaks are reduced to LF, as for Notes below.
            Dim sOverview As String = Overview.Replace(vbCrLf, vbLf)
            If ExportType = clsCCVDB.CCVExportType.Android Then
                If sOverview <> "" Then
                    ' A blank line separates the overview from the cast list only when there is
                    ' overview text.
                    sOverview &= vbLf & vbLf
                End If
                Dim crr As clsCCVCredit
                Dim curDiv As String = ""
                For Each crr In Cast
                    ' Cast entries with the role [DivGroup] open a heading line "--- name ---" and
                    ' [DivEnd] closes it with "------"; other entries become one line each.
                    If crr.Role = "[DivGroup]" Then
                        curDiv = crr.FullName
                        sOverview &= "--- " & curDiv & " ---" & vbLf
                    ElseIf crr.Role = "[DivEnd]" Then
                        curDiv = ""
                        sOverview &= "------" & vbLf
                    Else
                        sOverview &= crr.FullName
                        ' The role is omitted when it equals the current group name; e.g. inside
                        ' group "Guests", an entry "A" with role "Guests" gives "A", while role
                        ' "Doctor" gives "A as Doctor", then " (voice)" and " (uncredited)" as
                        ' flagged.
                        If crr.Role <> "" And curDiv <> crr.Role Then
                            sOverview &= " as " & crr.Role
                        End If
                        If crr.IsVoice Then
                            sOverview &= " (voice)"
                        End If
                        If crr.IsUncredited Then
                            sOverview &= " (uncredited)"
                        End If
                        sOverview &= vbLf
                    End If
                Next
            End If
            ' For Android this holds the overview with the cast list appended; for other exports
            ' it is the overview alone.
            WriteXMLElement(XMLWriter, "Overview", sOverview, True)
            If ExportType <> clsCCVDB.CCVExportType.Android Then
                WriteXMLElement(XMLWriter, "Notes", Notes.Replace(vbCrLf, vbLf), True)
                WriteXMLElement(XMLWriter, "Rating", Rating.Rating, True)
                WriteXMLElement(XMLWriter, "RatingSystem", Rating.RatingSystem, True)
                WriteXMLElement(XMLWriter, "RatingDetails", Rating.RatingDetails, True)
                ' Locks, VideoFormat, Features and Studios are always written, while the lists
                ' after them are written only when they hold entries; reading each property here
                ' may run its database query for the first time.
                Locks.WriteXML(XMLWriter, ExportType)
                VideoFormat.WriteXML(XMLWriter, ExportType, New clsCCVDiscs)
                Features.WriteXML(XMLWriter, ExportType)
                Studios.WriteXML(XMLWriter, ExportType)
                If Genres.Count > 0 Then
                    Genres.WriteXML(XMLWriter)
                End If
                If Subtitles.Count > 0 Then
                    Subtitles.WriteXML(XMLWriter)
                End If
                If AudioTracks.Count > 0 Then
                    AudioTracks.WriteXML(XMLWriter, ExportType)
                End If
            End If
            ' Review is written for every export type, Android included, but only when personal
            ' information is requested.
            Review.WriteXML(XMLWriter, ExportType)
            If ExportType <> clsCCVDB.CCVExportType.Android Then
                If Tags.Count > 0 Then
                    Tags.WriteXML(XMLWriter, ExportType)
                End If
            End If
            If ExportType <> clsCCVDB.CCVExportType.Android Then
                If Events.Count > 0 Then
                    Events.WriteXML(XMLWriter, ExportType)
                End If
            End If
            If ExportType <> clsCCVDB.CCVExportType.Android Then
                If AdditionalInfos.Count > 0 Then
                    AdditionalInfos.WriteXML(XMLWriter, ExportType, False)
                End If
            End If
        End If
        ' Cast and Crew are written whether or not personal information is included, except for
        ' Android, where the cast only appears folded into the overview.
        If ExportType <> clsCCVDB.CCVExportType.Android Then
            If Cast.Count > 0 Then
                Cast.WriteXML(XMLWriter, ExportType, False)
            End If
            If Crew.Count > 0 Then
                Crew.WriteXML(XMLWriter, ExportType, False)
            End If
        End If
        ' Closes only the Episode element; the caller owns the surrounding document structure.
        XMLWriter.WriteEndElement()
    End Sub

End Class
