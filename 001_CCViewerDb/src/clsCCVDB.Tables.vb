' Builds the Jet database schema, compacts the database file, forwards progress and error events
' to listeners, and serves cached lists of profiles, TV shows and the owned-list setting.
' CreateDatabaseTables issues every CREATE TABLE and CREATE INDEX statement in a fixed order, then
' calls ReloadDatabase. GetProfiles and GetTVShows fill their caches on first use. ReloadDatabase
' and the two private Reload subs set those caches to Nothing, so the next call queries the tables
' again. GetProfilesBySQL resolves each ID against the cached profile list, and GetCredits reads
' cast or crew rows for a movie profile or a TV episode.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class clsCCVDB

    ''' <summary>
    ''' Backing field for the UseTranslation property; it starts False, so nothing is translated
    ''' until a caller turns it on.
    ''' </summary>
    Private bUseTranslation As Boolean = False

    'V1.1
    Public Const DbSchema As Integer = 98 'LocationInStore

    Private DBType As String = ""
    Private mDatabasePath As String = ""
    Private mIsOpen As Boolean = False
    ''' <summary>
    ''' Fields are initialized in declaration order, so DocFolder must stay above the two paths
    ''' built from it. Otherwise they would be built from Nothing and become relative paths such as
    ''' "Headshots\".
    ''' </summary>
    Private DocFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\CCViewer3\"
    Private mHeadshotFolderPath As String = DocFolder & "Headshots\"
    Private mCoverPath As String = DocFolder & "Covers\"
    Private mChartTable As clsCCVChartTable = New clsCCVChartTable
    Private mFilteredProfileIDs As Collection = New Collection
    Private stack As Queue = New Queue

    ''' <summary>
    ''' Creates each table and index in a fixed order. Tables named in a REFERENCES clause (Users,
    ''' Currencies, Retailers) are created before the tables that point at them, because those
    ''' statements need the target table to exist already.
    ''' </summary>
    Private Sub CreateDatabaseTables()
        'Create the tables in the database
        Dim SQL As String

        ' The key is AliasName plus BirthYear, so one alias can appear once per birth year and map
        ' to a different CommonName each time.
        SQL = "CREATE TABLE Alias (AliasName varchar  WITH COMPRESSION NOT NULL, CommonName varchar  WITH COMPRESSION NOT NULL, BirthYear integer, " _
            & "Comment varchar WITH COMPRESSION, PRIMARY KEY (AliasName, BirthYear))"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Awards (Award varchar WITH COMPRESSION NOT NULL," _
            & "[Year] integer NOT NULL, " _
            & "Category varchar WITH COMPRESSION, " _
            & "MovieTitle varchar WITH COMPRESSION NOT NULL, " _
            & "Won yesno, " _
            & "Nominee varchar WITH COMPRESSION, " _
            & "MovieYear integer)"
        Me.CreateCommand(SQL)

        ' Stores named SQL statements by Name. IsFilter marks which of them act as filters.
        SQL = "CREATE TABLE SQLQueries (Name varchar WITH COMPRESSION NOT NULL UNIQUE PRIMARY KEY," _
            & "SQLStatement memo WITH COMPRESSION NOT NULL," _
            & "IsFilter yesno)"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Currencies (CurrencyID varchar WITH COMPRESSION NOT NULL UNIQUE PRIMARY KEY," _
        & "CurrencyName varchar WITH COMPRESSION, " _
        & "CurrencySymbol varchar WITH COMPRESSION)"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Users (UserID varchar WITH COMPRESSION NOT NULL UNIQUE PRIMARY KEY, " _
            & "PhoneNumber varchar WITH COMPRESSION, " _
            & "EmailAddress varchar WITH COMPRESSION, " _
            & "IsActive yesno)"
        Me.CreateCommand(SQL)

        ' Link table between profiles and episodes. The composite key allows each pair only once,
        ' while one profile can link many episodes and the reverse.
        SQL = "CREATE TABLE Profile2Episodes (ProfileID varchar WITH COMPRESSION NOT NULL, EpisodeID varchar WITH COMPRESSION NOT NULL, " _
            & "PRIMARY KEY (ProfileID, EpisodeID))"
        Me.CreateCommand(SQL)

        ' OriginalString is the key, so each source string has exactly one user translation.
        SQL = "CREATE TABLE [Translation] (OriginalString varchar WITH COMPRESSION UNIQUE PRIMARY KEY, " _
            & "UserString varchar WITH COMPRESSION NOT NULL)"
        Me.CreateCommand(SQL)

        ' DbInfo is a name/value store. Right after creating it, a 'Schema' row is written that
        ' holds DbSchema as text; GetIncludeInOwnedList and UpdateIncludeInOwnedList also keep
        ' their setting here under 'IncludeInOwned'.
        SQL = "CREATE TABLE DbInfo (InfoName varchar WITH COMPRESSION PRIMARY KEY, InfoValue memo WITH COMPRESSION, Comment varchar WITH COMPRESSION)"
        Me.CreateCommand(SQL)
        'V1.1

        Me.CreateCommand("INSERT INTO DbInfo (InfoName, InfoValue) VALUES ('Schema', '" & DbSchema & "')")

        ' The key is ProfileID plus InfoName, so each profile holds at most one value per info
        ' name.
        Me.CreateCommand("CREATE TABLE AdditionalInfo (ProfileID varchar WITH COMPRESSION NOT NULL, InfoName varchar WITH COMPRESSION, InfoValue memo WITH COMPRESSION, InfoType varchar WITH COMPRESSION, InfoCategory varchar WITH COMPRESSION, " _
                & "PRIMARY KEY (ProfileID, InfoName))")

        Me.CreateCommand("CREATE TABLE MetaInfo (ProfileID varchar WITH COMPRESSION NOT NULL, InfoName varchar WITH COMPRESSION, InfoValue memo, PRIMARY KEY (ProfileID, InfoName))")

        ' UserID must match an existing Users row, which is why Users is created earlier in this
        ' sub.
        SQL = "CREATE TABLE Events (EventID long PRIMARY KEY NOT NULL, ProfileID varchar WITH COMPRESSION NOT NULL, UserID varchar WITH COMPRESSION NOT NULL REFERENCES Users(UserID), EventType varchar WITH COMPRESSION, EventTimeStamp date, Comment varchar WITH COMPRESSION)"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Retailers (Name varchar WITH COMPRESSION PRIMARY KEY, Type varchar WITH COMPRESSION, Website varchar WITH COMPRESSION, IsActive yesno)"
        Me.CreateCommand(SQL)

        ' Main profile table, with one row per ProfileID. GetProfiles loads all of it, and the
        ' per-profile tables below are keyed or indexed on the same ProfileID.
        SQL = "CREATE TABLE Profiles (ProfileID varchar WITH COMPRESSION NOT NULL UNIQUE PRIMARY KEY, Medium varchar WITH COMPRESSION" &
            ", Title varchar WITH COMPRESSION NOT NULL, OriginalTitle varchar WITH COMPRESSION, SortTitle varchar WITH COMPRESSION" &
            ", OriginalSortTitle varchar WITH COMPRESSION, CustomTitle varchar WITH COMPRESSION, CustomSortTitle varchar WITH COMPRESSION" &
            ", Description varchar WITH COMPRESSION, ColNo varchar WITH COMPRESSION, ColType varchar WITH COMPRESSION" &
            ", UPC varchar WITH COMPRESSION, ProfileTimestamp date, Rating varchar WITH COMPRESSION" &
            ", RatingSystem varchar WITH COMPRESSION, RatingDetails varchar WITH COMPRESSION" &
            ", ProdYear integer, Released date, Runtime integer, CaseType varchar WITH COMPRESSION" &
            ", Overview memo WITH COMPRESSION, Notes memo WITH COMPRESSION, Eastereggs memo WITH COMPRESSION" &
            ", LastEdited date, WishListPriority integer, DataSource varchar WITH COMPRESSION" &
            ", Locality varchar WITH COMPRESSION, CountryOfOrigin varchar WITH COMPRESSION, CountAs integer" &
            ", MD5 varchar WITH COMPRESSION)"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE TVSeries (SeriesID varchar WITH COMPRESSION NOT NULL UNIQUE PRIMARY KEY" &
            ", OriginalTitle varchar WITH COMPRESSION NOT NULL, Title varchar WITH COMPRESSION NOT NULL" &
            ", SortTitle varchar WITH COMPRESSION, OriginalSortTitle varchar WITH COMPRESSION" &
            ", IsConcluded yesno)"
        Me.CreateCommand(SQL)

        ' Position and IsCast are part of the key, so one person can be credited several times in
        ' one profile at different positions, and as both cast and crew. GetCredits reads these
        ' rows in Position order.
        SQL = "CREATE TABLE CastCrew ([Name] varchar WITH COMPRESSION NOT NULL, Role varchar WITH COMPRESSION" &
            ", ProfileID varchar WITH COMPRESSION NOT NULL, DubbingArtist varchar WITH COMPRESSION" &
            ", [Position] integer NOT NULL, BirthYear integer, IsUncredited yesno, IsVoice yesno, IsCast yesno" &
            ", IsCreditOnly yesno" &
            ", PRIMARY KEY (ProfileID, [Name], [Position], IsCast))"
        Me.CreateCommand(SQL)

        ' Each episode refers to its series through SeriesID. The SeriesID/Season index created
        ' below supports lookups by series and season.
        SQL = "CREATE TABLE Episodes (EpisodeID varchar WITH COMPRESSION NOT NULL UNIQUE PRIMARY KEY, EpisodeNo varchar WITH COMPRESSION" &
            ", EpisodeTitle varchar WITH COMPRESSION" &
            ", EpisodeOriginalTitle varchar WITH COMPRESSION" &
            ", Season varchar WITH COMPRESSION" &
            ", Overview memo WITH COMPRESSION" &
            ", Runtime integer" &
            ", Rating varchar WITH COMPRESSION" &
            ", RatingSystem varchar WITH COMPRESSION" &
            ", RatingDetails varchar WITH COMPRESSION" &
            ", Airdate date" &
            ", Notes memo" &
            ", SeriesID varchar WITH COMPRESSION NOT NULL)"
        Me.CreateCommand(SQL)

        ' Same layout as CastCrew but keyed on EpisodeID, plus an IsRegular flag. GetCredits reads
        ' IsRegular only when it queries this table.
        SQL = "CREATE TABLE TVCastCrew ([Name] varchar WITH COMPRESSION NOT NULL," &
            "Role varchar WITH COMPRESSION, [Position] integer NOT NULL, EpisodeID varchar WITH COMPRESSION NOT NULL" &
            ", DubbingArtist varchar WITH COMPRESSION" &
            ", BirthYear integer" &
            ", IsUncredited yesno" &
            ", IsVoice yesno" &
            ", IsCast yesno" &
            ", IsRegular yesno" &
            ", IsCreditOnly yesno" &
            ", PRIMARY KEY (EpisodeID, [Name], [Position], IsCast))"
        Me.CreateCommand(SQL)

        ' ChildID is the primary key, so a profile can be the child of at most one box set, while
        ' one BoxSetID can have many children.
        SQL = "CREATE TABLE BoxSet (ChildID varchar WITH COMPRESSION UNIQUE NOT NULL PRIMARY KEY" &
            ", BoxSetID varchar WITH COMPRESSION NOT NULL)"
        Me.CreateCommand(SQL)

        ' Discs are keyed by ProfileID plus DiscNo, so disc numbers must be unique within a
        ' profile.
        SQL = "CREATE TABLE Discs (ProfileID varchar WITH COMPRESSION NOT NULL" &
            ", DiscNo integer NOT NULL" &
            ", Description varchar WITH COMPRESSION" &
            ", DiscIDSideA varchar WITH COMPRESSION" &
            ", LabelSideA varchar WITH COMPRESSION" &
            ", DescriptionSideB varchar WITH COMPRESSION" &
            ", DiscIDSideB varchar WITH COMPRESSION" &
            ", LabelSideB varchar WITH COMPRESSION" &
            ", DualSided yesno" &
            ", DualLayered yesno" &
            ", DualLayeredSideB yesno" &
            ", Flipper yesno" &
            ", Location varchar WITH COMPRESSION" &
            ", Slot varchar" &
            ", PRIMARY KEY (ProfileID, DiscNo))"
        'V1.1 Location, Slot added

        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Regions (ProfileID varchar WITH COMPRESSION NOT NULL, Region integer NOT NULL, PRIMARY KEY (ProfileID, Region))"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Locks (ProfileID varchar WITH COMPRESSION NOT NULL, LockName varchar WITH COMPRESSION, PRIMARY KEY (ProfileID, LockName))"
        Me.CreateCommand(SQL)

        ' ProfileID alone is the key, so each profile has at most one video-format row.
        SQL = "CREATE TABLE VideoFormat (ProfileID varchar WITH COMPRESSION NOT NULL PRIMARY KEY, AspectRatio varchar(4) WITH COMPRESSION" &
            ", VideoStandard varchar WITH COMPRESSION" &
            ", LetterBox yesno, PanAndScan yesno, FullFrame yesno, F16X9 yesno" &
            ", Color varchar WITH COMPRESSION, Dim2D yesno, Dim3DAnaglyph yesno, Dim3DBluRay yesno)"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Features (ProfileID varchar WITH COMPRESSION NOT NULL, Feature varchar WITH COMPRESSION" &
            ", PRIMARY KEY (ProfileID, Feature))"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Studios (ProfileID varchar WITH COMPRESSION NOT NULL, Studio varchar WITH COMPRESSION NOT NULL" &
            ", [Type] varchar WITH COMPRESSION NOT NULL, PRIMARY KEY (ProfileID, Studio, [Type]))"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Genres (ProfileID varchar WITH COMPRESSION NOT NULL, Genre varchar WITH COMPRESSION" &
                  ", PRIMARY KEY (ProfileID, Genre))"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Subtitles (ProfileID varchar WITH COMPRESSION NOT NULL, Subtitle varchar WITH COMPRESSION" &
                  ", PRIMARY KEY (ProfileID, Subtitle))"
        Me.CreateCommand(SQL)

        ' OrderPos keeps the audio tracks of one profile in order and must be unique per profile.
        SQL = "CREATE TABLE AudioFormats (ProfileID varchar WITH COMPRESSION NOT NULL, OrderPos integer NOT NULL" &
              ", [Language] varchar WITH COMPRESSION, [Compression] varchar WITH COMPRESSION" &
              ", Channels varchar WITH COMPRESSION, PRIMARY KEY (ProfileID, OrderPos))"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE Reviews (ProfileID varchar WITH COMPRESSION PRIMARY KEY, Film integer, Video integer" &
                  ", Audio integer, Extras integer)"
        Me.CreateCommand(SQL)

        ' CurrencyID must match a Currencies row, so currencies have to be present before SRP
        ' values that use them.
        SQL = "CREATE TABLE SRPInfo (ProfileID varchar WITH COMPRESSION PRIMARY KEY, SRPValue NUMERIC" _
            & ", CurrencyID varchar(5) WITH COMPRESSION REFERENCES Currencies(CurrencyID))"
        Me.CreateCommand(SQL)

        ' Three foreign keys apply here: CurrencyID, PurchasePlace and ReceivedFrom must match
        ' rows in Currencies, Retailers and Users, or be left empty.
        SQL = "CREATE TABLE PurchaseInfo (ProfileID varchar WITH COMPRESSION PRIMARY KEY" &
              ", Price NUMERIC" &
              ", CurrencyID varchar(5) WITH COMPRESSION REFERENCES Currencies(CurrencyID)" &
              ", PurchaseDate date" &
              ", PurchasePlace varchar WITH COMPRESSION REFERENCES Retailers([Name])" &
              ", IsGift yesno" &
              ", ReceivedFrom varchar WITH COMPRESSION REFERENCES Users(UserID))"
        Me.CreateCommand(SQL)

        SQL = "CREATE TABLE LoanInfo (ProfileID varchar WITH COMPRESSION PRIMARY KEY, UserID varchar WITH COMPRESSION NOT NULL REFERENCES Users(UserID)" &
              ", LoanedDue date)"
        Me.CreateCommand(SQL)

        ' A tag is stored once per profile by TagName. FullyQualifiedName is an extra column
        ' outside the key.
        SQL = "CREATE TABLE Tags (ProfileID varchar WITH COMPRESSION, TagName varchar WITH COMPRESSION NOT NULL" &
              ", FullyQualifiedName varchar WITH COMPRESSION" &
              ", PRIMARY KEY (ProfileID, TagName))"
        Me.CreateCommand(SQL)

        ' The key is date, from-currency and to-currency, so each currency pair can have one rate
        ' per exchange date.
        SQL = "CREATE TABLE CurrencyRates (ExchangeDate date" &
              ", CurrencyID_from varchar(5) WITH COMPRESSION" &
              ", CurrencyID_to varchar(5) WITH COMPRESSION" &
              ", ConversionValue DOUBLE" &
              ", PRIMARY KEY (ExchangeDate, CurrencyID_from, CurrencyID_to))"
        Me.CreateCommand(SQL)

        'Create the indices

        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_AdditionalInfo_ProfileIDInfoName ON AdditionalInfo (ProfileID, InfoName)")
        ' The indices follow the tables because each one names a table and columns that must
        ' already exist.
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_MetaInfo_ProfileIDInfoName ON MetaInfo (ProfileID, InfoName)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_Episodes_EpisodeID ON Episodes (EpisodeID)")
        'Added in V1.288
        Me.ExecuteSQL("CREATE INDEX idx_Episodes_SeriesIDSeason ON Episodes (SeriesID, Season)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_Alias_AliasName ON Alias (AliasName, BirthYear)")
        Me.ExecuteSQL("CREATE INDEX idx_Alias_CommonName ON Alias (CommonName)")
        Me.ExecuteSQL("CREATE INDEX idx_AudioFormats_ProfileID ON AudioFormats (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_BoxSet_BoxsetID ON BoxSet (BoxSetID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_BoxSet_ChildID ON BoxSet (ChildID)")
        Me.ExecuteSQL("CREATE INDEX idx_CastCrew_ProfileID ON CastCrew (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_CastCrew_Name ON CastCrew ([Name])")
        Me.ExecuteSQL("CREATE INDEX idx_Discs_ProfileID ON Discs (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Events_ProfileID ON Events (ProfileID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_Events_EventID ON Events (EventID)")
        Me.ExecuteSQL("CREATE INDEX idx_Features_ProfileID ON Features (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Genres_ProfileID ON Genres (ProfileID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_LoanInfo_ProfileID ON LoanInfo (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Locks_ProfileID ON Locks (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Profile2Episodes_ProfileID ON Profile2Episodes (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Profile2Episodes_EpisodeID ON Profile2Episodes (EpisodeID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_Profiles_ProfileID ON Profiles (ProfileID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_PurchaseInfo_ProfileID ON PurchaseInfo (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Regions_ProfileID ON Regions (ProfileID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_Reviews_ProfileID ON Reviews (ProfileID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_SRPInfo_ProfileID ON SRPInfo (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Studios_ProfileID ON Studios (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Subtitles_ProfileID ON Subtitles (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Tags_ProfileID ON Tags (ProfileID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_Translation_OriginalString ON [Translation] (OriginalString)")
        Me.ExecuteSQL("CREATE INDEX idx_Translation_UserString ON [Translation] (UserString)")
        Me.ExecuteSQL("CREATE INDEX idx_TVCastCrew_EpisodeID ON TVCastCrew (EpisodeID)")
        Me.ExecuteSQL("CREATE INDEX idx_TVCastCrew_Name ON TVCastCrew ([Name])")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_TVSeries_SeriesID ON TVSeries (SeriesID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_Users_UserID ON Users (UserID)")
        Me.ExecuteSQL("CREATE UNIQUE INDEX idx_VideoFormat_ProfileID ON VideoFormat (ProfileID)")
        Me.ExecuteSQL("CREATE INDEX idx_Awards_MovieTitle_Year ON Awards (MovieTitle, [Year])")
        Me.ExecuteSQL("CREATE INDEX idx_Awards_Nominee ON Awards (Nominee)")

        ' After the schema is built, this clears the cached profile and TV-show lists and raises
        ' EVT_RELOAD_DATABASE, so listeners reload from the new, empty tables.
        mDB.ReloadDatabase()

    End Sub

    ''' <summary>
    ''' Compacts the Jet file at FilePath into a sibling file, copies it back over the original,
    ''' then deletes the sibling. Any exception is reported through RaiseEventError instead of being
    ''' thrown to the caller.
    ''' </summary>
    Public Sub CompactDatabase(ByVal FilePath As String)
        Dim DataFile, DataFileCompact As String
        Dim Engine As JRO.JetEngine

        Dim FI As New FileInfo(FilePath)
        DataFile = FI.Name

        ' The file name within the path is replaced by name plus "_compacted" plus extension. For
        ' example, C:\Data\ccv.mdb becomes C:\Data\ccv.mdb_compacted.mdb.
        DataFileCompact = FilePath.Replace(DataFile, DataFile & "_compacted" & FI.Extension)

        Engine = New JRO.JetEngine
        Try
            ' Jet compacts into a separate file and never in place, nor over an existing one, such
            ' as a copy left by an earlier failure. Engine Type=5 writes the copy in Jet 4.0 format.
            System.IO.File.Delete(DataFileCompact)
            Engine.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FilePath, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DataFileCompact & ";Jet OLEDB:Engine Type=5")
            ' The original is overwritten only after CompactDatabase returns without an exception,
            ' so a failed compaction leaves FilePath as it was.
            System.IO.File.Copy(DataFileCompact, FilePath, True)
            System.IO.File.Delete(DataFileCompact)
        Catch ex As Exception
            ' Failures reach listeners of EVT_ERROR with an empty message. The caller gets no
            ' exception and no return value to check.
            mDB.RaiseEventError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Points mDB at this instance, so the calls made through mDB in this class (ReloadDatabase,
    ''' RemoveProfileFromDatabase, ReadDbInfo, WriteDbInfo, RaiseEventError) reach the most recently
    ''' constructed instance. Then it loads the localities XML from the embedded resource and runs
    ''' the two Fill calls.
    ''' </summary>
    Public Sub New()
        mDB = Me

        'Load localities file
        mLocalitiesXML.LoadXml(My.Resources.localities)

        Call FillLocalities()
        Call FillCrewType()

    End Sub

    ''' <summary>
    ''' In Visual Basic an event can be raised only from inside its own class. These public wrappers
    ''' let other code report progress, info and errors through the events of this class, each
    ''' wrapping its arguments in a ProgressEventArgs.
    ''' </summary>
    Public Sub RaiseEventItemProcessed(ByVal ItemName As String)
        RaiseEvent EVT_ITEM_PROCESSED(Me, New ProgressEventArgs(ItemName))
    End Sub

    Public Sub RaiseEventMaxValueSet(ByVal MaxValue As Integer)
        RaiseEvent EVT_MAX_VALUE_SET(Me, New ProgressEventArgs(MaxValue))
    End Sub


    Public Sub RaiseEventInfo(ByVal Info As String)
        RaiseEvent EVT_INFO(Me, New ProgressEventArgs(Info))
    End Sub

    ''' <summary>
    ''' Overload that passes format arguments along with the info text, for listeners that build the
    ''' final message.
    ''' </summary>
    Public Sub RaiseEventInfo(ByVal Info As String, ByVal ParamArray Args() As Object)
        RaiseEvent EVT_INFO(Me, New ProgressEventArgs(Info, Args))
    End Sub

    Public Sub RaiseEventSubInfo(ByVal Info As String)
        RaiseEvent EVT_SUBINFO(Me, New ProgressEventArgs(Info))
    End Sub

    ''' <summary>
    ''' Carries the exception itself along with an optional message and arguments.
    ''' RaiseEventErrorMessage below is the variant without an exception.
    ''' </summary>
    Public Sub RaiseEventError(ByVal ex As Exception, ByVal ErrorMessage As String, ByVal ParamArray Args() As Object)
        RaiseEvent EVT_ERROR(Me, New ProgressEventArgs(ex, ErrorMessage, Args))
    End Sub

    Public Sub RaiseEventErrorMessage(ByVal ErrorMessage As String, ByVal ParamArray Args() As Object)
        RaiseEvent EVT_ERROR_MSG(Me, New ProgressEventArgs(ErrorMessage, Args))
    End Sub


    Public Sub RaiseEventSetProgress(ByVal Percentage As Integer)
        RaiseEvent EVT_SET_PROGRESS(Me, New ProgressEventArgs(Percentage))
    End Sub


    ''' <summary>
    ''' Returns the cached profile list and builds it on the first call, or after ReloadDatabase or
    ''' ReloadProfiles has cleared it.
    ''' </summary>
    Public Function GetProfiles() As clsCCVProfiles
        'Return a clsCCVProfiles that contains all profiles in database
        Dim DS As DataTable
        Dim r As DataRow
        Dim Profile As clsCCVProfile
        Dim OldDummies As List(Of String)

        If IsNothing(mProfiles) Then

            'We need to fill the cProfiles collection
            Dim Result As clsCCVProfiles
            DS = Me.OpenRecordSet("SELECT * FROM Profiles")
            Result = New clsCCVProfiles
            OldDummies = New List(Of String)

            For Each r In DS.Rows

                ' Rows with an empty ProfileID are skipped entirely: they are neither added nor
                ' removed.
                If r.Item("ProfileID").ToString <> "" Then
                    'Dummy-Profiles von früherer Version löschen
                    Profile = New clsCCVProfile(r)
                    ' Profiles whose DataSource is "Dummy" are not added. Their IDs are collected
                    ' and removed from the database after the loop has finished reading the rows.
                    If Profile.DataSource = "Dummy" Then
                        OldDummies.Add(r.Item("ProfileID").ToString)
                    Else
                        Result.AddProfile(Profile)
                    End If
                End If

            Next

            ' These removals run while mProfiles is still Nothing, because the cache is assigned
            ' only after this loop.
            For Each Dummy As String In OldDummies
                mDB.RemoveProfileFromDatabase(Dummy)
            Next

            ' The cache is assigned before InitAllBoxsets runs, so the box-set setup works on the
            ' list that later calls return.
            mProfiles = Result
            Call Result.InitAllBoxsets()

        End If

        Return mProfiles

    End Function

    Public Property UseTranslation As Boolean
        Get
            Return bUseTranslation
        End Get
        Set(ByVal Value As Boolean)
            bUseTranslation = Value
        End Set
    End Property


    ''' <summary>
    ''' Clears both caches so the next GetProfiles or GetTVShows call rebuilds them from the tables,
    ''' refreshes media and collection types, and then notifies listeners through
    ''' EVT_RELOAD_DATABASE.
    ''' </summary>
    Public Sub ReloadDatabase()
        'This is to signify a reloading of the database, 
        'e.g. after setting a new translation file
        mProfiles = Nothing
        mTVShows = Nothing

        Call ReloadMediaTypes()
        Call ReloadCollectionTypes()

        RaiseEvent EVT_RELOAD_DATABASE(Me, New EventArgs)

    End Sub

    Private Sub ReloadTVShows()
        mTVShows = Nothing
    End Sub

    Private Sub ReloadProfiles()
        mProfiles = Nothing
    End Sub

    ''' <summary>
    ''' The SQL result must contain a ProfileID column. Each row becomes one entry in a new
    ''' clsCCVProfiles, independent of the cached full list.
    ''' </summary>
    Public Function GetProfilesBySQL(ByVal SQL As String) As clsCCVProfiles
        'Return a clsCCVProfiles that contains the IDs of all profiles
        'that are in table resulting from SQL statement
        Dim DS As DataTable
        Dim r As DataRow
        Dim Profile As clsCCVProfile
        Dim Result As clsCCVProfiles

        DS = Me.OpenRecordSet(SQL)
        Result = New clsCCVProfiles

        For Each r In DS.Rows
            ' GetProfiles loads the cache only on its first call, so this lookup reuses the same
            ' cached list for every later row.
            Profile = Me.GetProfiles.ItemByID(r.Item("ProfileID").ToString)
            'Dummy profiles do not exist in cProfiles -> need to create them
            If Profile Is Nothing Then
                ' An ID that is not in the cache, for example a dummy, gets a new profile built
                ' from the ID alone.
                Profile = New clsCCVProfile(r.Item("ProfileID").ToString)
            End If
            Result.AddProfile(Profile)
        Next

        'The filtered profiles are not set, as they are a new subset!
        Return Result

    End Function

    ''' <summary>
    ''' Returns the cached TV-show list and builds it from TVSeries on first use. Unlike
    ''' GetProfiles, no row is skipped or removed.
    ''' </summary>
    Public Function GetTVShows() As clsCCVTVShows
        'Return a clsCCVTVShows that contains all TV shows in database
        Dim DS As DataTable
        Dim r As DataRow
        Dim TVShow As clsCCVTVShow
        Dim Result As clsCCVTVShows

        If IsNothing(mTVShows) Then

            'We need to fill the cTVShows collection
            DS = Me.OpenRecordSet("SELECT * FROM TVSeries")
            Result = New clsCCVTVShows

            For Each r In DS.Rows

                TVShow = New clsCCVTVShow(r)
                Result.AddTVShow(TVShow)
            Next

            mTVShows = Result
            ' InitAllTVShows runs after the cache is assigned, on the same list instance that
            ' later calls return.
            mTVShows.InitAllTVShows()

        End If

        Return mTVShows

    End Function

    ''' <summary>
    ''' Reads the 'IncludeInOwned' DbInfo value as a pipe-separated list and drops empty segments,
    ''' so "A||B|" gives A and B, and a missing value gives an empty list. The list is cached, and
    ''' callers receive the cached instance itself.
    ''' </summary>
    Public Function GetIncludeInOwnedList() As List(Of String)
        If mIncludeInOwned Is Nothing Then
            Dim StrList() As String
            Dim S As String
            Dim Result As List(Of String)
            Dim V As String

            V = mDB.ReadDbInfo("IncludeInOwned", "")
            StrList = V.Split("|"c)
            Result = New List(Of String)
            For Each S In StrList
                If S <> "" Then Result.Add(S)
            Next
            mIncludeInOwned = Result
        End If

        Return mIncludeInOwned
    End Function

    ''' <summary>
    ''' Caches the caller's list object itself, so later changes to that list show up in
    ''' GetIncludeInOwnedList. It then writes the entries joined by "|". An entry that contains "|"
    ''' is read back as several entries, and empty entries are lost on reading.
    ''' </summary>
    Public Sub UpdateIncludeInOwnedList(ByVal NewList As List(Of String))
        Dim V As String
        mIncludeInOwned = NewList

        V = Join(mIncludeInOwned.ToArray(), "|")
        mDB.WriteDbInfo("IncludeInOwned", V, "")

    End Sub

    ''' <summary>
    ''' Reads cast (IsCast True) or crew rows for one movie profile or, when IsEpisode is set, one
    ''' episode, ordered by Position. ProfileID holds an EpisodeID in the episode case.
    ''' </summary>
    Friend Function GetCredits(ByVal ProfileID As String, ByVal IsCast As Boolean, ByVal IsEpisode As Boolean) As clsCCVCredits
        Dim Result As New clsCCVCredits(IsCast)
        Dim RS As DataTable
        Dim Credit As clsCCVCredit
        Dim r As DataRow

        Dim B As String
        Dim T As String
        Dim K As String

        ' B becomes the literal True or False written into the Jet SQL text, not a parameter.
        B = "False"
        If IsCast Then B = "True"

        T = "CastCrew"
        If IsEpisode Then
            T = "TVCastCrew"
        End If
        K = "ProfileID"
        If IsEpisode Then
            K = "EpisodeID"
        End If

        ' Single quotes in the ID are doubled so the value stays inside its SQL string literal.
        ' For example, O'Brien is written as 'O''Brien'.
        RS = Me.OpenRecordSet("SELECT * FROM " & T & " WHERE " & K & " = '" & ProfileID.Replace("'", "''") & "' AND IsCast = " & B & " ORDER BY [Position]")

        'V2.115
        For Each r In RS.Rows
            Credit = Result.AddCredit(New clsCCVCredit)
            Credit.FullName = r.Item("Name").ToString
            Credit.Role = r.Item("Role").ToString
            Credit.DubbingArtist = r.Item("DubbingArtist").ToString

            ' Nullable columns are copied only when set, so a NULL BirthYear or flag leaves the
            ' clsCCVCredit default in place.
            If Not IsDBNull(r.Item("BirthYear")) Then Credit.BirthYear = CInt(r.Item("BirthYear"))
            If Not IsDBNull(r.Item("IsCreditOnly")) Then Credit.IsCreditOnly = CBool(r.Item("IsCreditOnly"))

            If Not IsDBNull(r.Item("IsUncredited")) Then Credit.IsUncredited = CBool(r.Item("IsUncredited"))
            If Not IsDBNull(r.Item("IsVoice")) Then Credit.IsVoice = CBool(r.Item("IsVoice"))
            ' Only TVCastCrew has an IsRegular column, so reading it from a CastCrew row would
            ' fail. The IsEpisode check prevents that.
            If IsEpisode AndAlso Not IsDBNull(r.Item("IsRegular")) Then Credit.IsRegular = CBool(r.Item("IsRegular"))
        Next


        Return Result
    End Function

    ''' <summary>
    ''' Passes the year as text with False for the movie case. For example, ("Alien", 1979) becomes
    ''' GetMovieAwards("Alien", "1979", False).
    ''' </summary>
    Public Function GetMovieAwards(ByVal MovieTitle As String, ByVal ProductionYear As Integer) As clsCCVAwards
        Return GetMovieAwards(MovieTitle, ProductionYear.ToString, False)

    End Function

    ''' <summary>
    ''' Uses the same three-argument GetMovieAwards, with the episode title in the second slot and
    ''' True selecting the episode case.
    ''' </summary>
    Public Function GetEpisodeAwards(ByVal SeriesTitle As String, ByVal EpisodeTitle As String) As clsCCVAwards
        Return GetMovieAwards(SeriesTitle, EpisodeTitle, True)

    End Function


End Class
