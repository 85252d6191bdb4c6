' Holds one catalogued disc profile. The ID and DataRow constructors fill the plain fields from a
' Profiles table row, while each related collection (credits, genres, discs, tags, purchase data
' and so on) is queried through mDB only the first time its property is read, then cached in its
' Friend field. Some setters normalise input as it arrives, such as UPC dashes and a slip-cover
' marker inside the case type. WriteXML walks the plain fields and the child collections in a
' fixed order, picking element names, formats and optional sections per export type, so it loads
' every collection it writes. Save passes the whole object to mDB.SaveToDB.
Imports System.Data
Imports System.Data.SQLite
Imports System.Linq
Imports System.Xml
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports SevenZip

Partial Public Class clsCCVProfile

#Region "Properties"
    ''' <summary>
    ''' Set to True only by the constructors that actually read a Profiles row; a profile built from
    ''' an ID that was not found stays False.
    ''' </summary>
    Friend mIsInDb As Boolean

    Private mProfileID As String
    Private mMediaType As String
    Private mTitle As String
    Private mOriginalTitle As String
    Private mCustomTitle As String
    Private mSortTitle As String
    Private mOriginalSortTitle As String
    Private mCustomSortTitle As String
    Private mEdition As String
    Private mCollectionNumber As String
    Private mCollectionType As String
    Private mUPC As String
    ''' <summary>
    ''' Left at DateTime's default when the database column is null, because InitProfile skips null
    ''' values.
    ''' </summary>
    Private mProfileTimestamp As DateTime
    ''' <summary>
    ''' Created in every constructor, so the Locality setter and InitProfile can write into it
    ''' without a null check.
    ''' </summary>
    Private mRating As clsCCVRating
    Private mProductionYear As Integer
    Private mReleaseDate As Date
    Private mRunningTime As Integer
    Private mSlipCover As Boolean
    Private mCaseType As String
    Private mOverview As String
    Private mNotes As String
    Private mEastereggs As String
    Private mLastEdited As Date
    Private mWishlistPriority As Integer
    Private mDataSource As String

    ''' <summary>
    ''' Kept in step with Rating.Locality by the Locality setter; InitProfile goes through that
    ''' setter, so a loaded profile has both set.
    ''' </summary>
    Private mLocality As String

    ''' <summary>
    ''' Stores one or more country names joined by "/"; CountriesOfOrigin splits it, and the
    ''' Profiler 3 export writes at most three of the parts.
    ''' </summary>
    Private mCountryOfOrigin As String
    'New 20170216
    Private mMD5 As String

    'New 20161228
    Private mCountAs As Integer

    'locked fields
    Friend mLocks As clsCCVLocks

    'Cast and crew
    Friend mCast As clsCCVCredits
    ''' <summary>
    ''' Like mLocks and mCast above and the collection fields below, this stays Nothing until its
    ''' property getter first runs; Friend access lets other code in the assembly assign or inspect
    ''' it without starting that load.
    ''' </summary>
    Friend mCrew As clsCCVCredits

    'Drop-down values
    Friend mFeatures As clsCCVFeatures
    Friend mGenres As clsCCVGenres
    Friend mSubtitles As clsCCVSubtitles

    'Infos
    Friend mAdditionalInfos As clsCCVInfos
    Friend mMetaInfos As clsCCVInfos
    Friend mAudioTracks As clsCCVAudioTracks

    'Child profiles
    Friend mBoxsetChilds As clsCCVBoxset

    'TV Show Episodes on the disc
    Friend mEpisodes As clsCCVEpisodes

    'Regions
    Friend mRegions As clsCCVRegions

    'Discs
    Friend mDiscs As clsCCVDiscs

    Friend mEvents As clsCCVEvents

    Friend mVideoFormat As clsCCVVideoFormat

    'Studios
    Friend mStudios As clsCCVStudios

    'Tags
    Friend mTags As clsCCVTags

    Friend mReview As clsCCVReview

    Friend mPurchaseInfo As clsCCVPurchaseInfo

    Friend mSRPInfo As clsCCVSRPInfo

    Friend mLoanInfo As clsCCVLoanInfo

    ''' <summary>
    ''' Nothing means the box set parent has not been looked up yet, and an empty string means it
    ''' was looked up and none was found.
    ''' </summary>
    Private mParent As String

    ''' <summary>
    ''' True only when a constructor loaded this profile from a database row.
    ''' </summary>
    Public ReadOnly Property IsInDatabase As Boolean
        Get
            Return mIsInDb
        End Get
    End Property

    ''' <summary>
    ''' The key profile ID.
    ''' </summary>
    Public Property ProfileID As String
        Get
            Return mProfileID
        End Get
        Set(ByVal value As String)
            mProfileID = value
        End Set
    End Property

    Public Property MediaType As String
        Get
            Return mMediaType
        End Get
        Set(value As String)

            'Parameter check
            If value Is Nothing Then value = ""

            'Assign value
            mMediaType = value
        End Set
    End Property

    ''' <summary>
    ''' Splits the stored media string on ", " and drops empty parts, so "DVD, Blu-ray" gives two
    ''' entries and an empty string gives an empty list; a new list is built on every read.
    ''' </summary>
    Public ReadOnly Property MediaTypes As List(Of String)
        Get

            Dim vMediaTypes As New List(Of String)

            Dim vRawMediaTypes() As String = Split(mMediaType, ", ")
            For Each vRawMediaType As String In vRawMediaTypes
                If vRawMediaType <> "" Then vMediaTypes.Add(vRawMediaType)
            Next

            Return vMediaTypes

        End Get
    End Property

    Public Property Title As String
        Get
            Return mTitle
        End Get
        Set(value As String)
            mTitle = value
        End Set
    End Property

    Public Property OriginalTitle As String
        Get
            Return mOriginalTitle
        End Get
        Set(value As String)
            mOriginalTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Custom title (Profiler 3)
    ''' </summary>
    Public Property CustomTitle As String
        Get
            Return mCustomTitle
        End Get
        Set(value As String)
            mCustomTitle = value
        End Set
    End Property

    Public Property SortTitle As String
        Get
            Return mSortTitle
        End Get
        Set(value As String)
            mSortTitle = value
        End Set
    End Property

    Public Property OriginalSortTitle As String
        Get
            Return mOriginalSortTitle
        End Get
        Set(value As String)
            mOriginalSortTitle = value
        End Set
    End Property

    Public Property CustomSortTitle As String
        Get
            Return mCustomSortTitle
        End Get
        Set(value As String)
            mCustomSortTitle = value
        End Set
    End Property

    Public Property Edition As String
        Get
            Return mEdition
        End Get
        Set(value As String)
            mEdition = value
        End Set
    End Property

    Public Property CollectionNumber As String
        Get
            Return mCollectionNumber
        End Get
        Set(value As String)
            mCollectionNumber = value
        End Set
    End Property

    Public Property CollectionType As String
        Get
            Return mCollectionType
        End Get
        Set(value As String)
            mCollectionType = value
        End Set
    End Property

    ''' <summary>
    ''' The getter formats again on read, so a value stored raw by InitProfile is still returned in
    ''' dashed form; formatting an already dashed value gives the same result.
    ''' </summary>
    Public Property UPC As String
        Get
            Return FormatUPC(mUPC)
        End Get
        Set(value As String)
            mUPC = FormatUPC(value)
        End Set
    End Property

    ''' <summary>
    ''' Strips dashes and, when what is left is numeric, inserts dashes by digit count. Twelve
    ''' digits "123456789012" become "12345678901-2", then "123456-78901-2", then "1-23456-78901-2".
    ''' Thirteen digits "1234567890123" become "1234567-890123", then "1-234567-890123".
    ''' </summary>
    Private Function FormatUPC(ByVal UPC As String) As String

        Dim mFormattedUPC As String

        mFormattedUPC = UPC

        'New 20101101
        If IsNumeric(Replace(UPC, "-", "")) Then
            mFormattedUPC = Replace(UPC, "-", "")
            ' Both Right calls take the whole tail, including dashes added by the step before, so
            ' each step keeps the earlier ones intact.
            Select Case Len(mFormattedUPC)
                Case 12
                    mFormattedUPC = Left(mFormattedUPC, 11) & "-" & Right(mFormattedUPC, 1)
                    mFormattedUPC = Left(mFormattedUPC, 6) & "-" & Right(mFormattedUPC, 7)
                    mFormattedUPC = Left(mFormattedUPC, 1) & "-" & Right(mFormattedUPC, 13)
                Case 13
                    mFormattedUPC = Left(mFormattedUPC, 7) & "-" & Right(mFormattedUPC, 6)
                    mFormattedUPC = Left(mFormattedUPC, 1) & "-" & Right(mFormattedUPC, 13)

                ' Numeric input of any other length is returned exactly as given, dashes and all.
                Case Else
                    mFormattedUPC = UPC
            End Select
        Else
            'Do nothing
        End If

        Return mFormattedUPC

    End Function

    ''' <summary>
    ''' Checks the trailing check digit with the alternating 3-and-1 weights used by UPC-A and
    ''' EAN-13. Counting from the right, digits in even positions from the check digit are weighted
    ''' 3. For "123456789012": 3×(1+9+7+5+3+1)=78, plus 0+8+6+4+2=20, gives 98. Then 10−8=2, which
    ''' matches the last digit, so the code is valid.
    ''' </summary>
    Public Function CheckUPC(ByVal UPC As String) As Boolean

        '-----------------------------------------------------

        'Strip any dashes
        UPC = Replace(UPC, "-", "")

        'Strip any whitespace
        UPC = Replace(UPC, " ", "")

        Dim vProductCode As String
        vProductCode = UPC
        Dim vIsValid As Boolean = True

        '-----------------------------------------------------

        'Verify that the string represents a number
        Dim vNumber As Int64 = 0
        ' Empty input, or input with letters, fails to parse and is reported invalid; so is a
        ' digit string too long to fit in Int64.
        If Not Int64.TryParse(vProductCode, vNumber) Then

            'Failed to parse a number
            vIsValid = False

        Else

            'Success

            '-----------------------------------------------------

            Dim vSum As Integer = 0
            Dim vCheck As Integer

            'EAN-13/ISBN-13

            For i = UPC.Length - 1 To 1 Step -2
                ' The first loop starts one position left of the check digit and steps by two, so
                ' it collects the digits that take weight 3 for both 12-digit and 13-digit codes.
                vSum += CInt(Mid(UPC, i, 1))
            Next i
            ' Only the first loop's total is tripled; the second loop's digits are added at weight
            ' 1.
            vSum = vSum * 3
            ' Covers the remaining positions, stopping before the check digit, which is never part
            ' of the sum.
            For i = Len(UPC) - 2 To 1 Step -2
                vSum += CInt(Mid(UPC, i, 1))
            Next i

            ' Mod binds tighter than subtraction, so this is 10 minus the last digit of the sum; a
            ' sum ending in 0 gives 10, which the next line maps to 0.
            vSum = 10 - vSum Mod 10
            If vSum = 10 Then vSum = 0
            ' The last character is converted implicitly from String to Integer for the
            ' comparison.
            vCheck = Right(UPC, 1)

            'Product code does NOT have a valid check digit
            If vSum <> vCheck Then vIsValid = False

            '-----------------------------------------------------

        End If

        Return vIsValid

    End Function

    Public Property ProfileTimestamp As DateTime
        Get
            Return mProfileTimestamp
        End Get
        Set(value As DateTime)
            mProfileTimestamp = value
        End Set
    End Property

    Public Property Rating As clsCCVRating
        Get
            Return mRating
        End Get
        Set(value As clsCCVRating)
            mRating = value
        End Set
    End Property

    Public Property ProductionYear As Integer
        Get
            Return mProductionYear
        End Get
        Set(value As Integer)
            mProductionYear = value
        End Set
    End Property

    Public Property ReleaseDate As Date
        Get
            Return mReleaseDate
        End Get
        Set(value As Date)
            mReleaseDate = value
        End Set
    End Property

    Public Property RunningTime As Integer
        Get
            Return mRunningTime
        End Get
        Set(value As Integer)
            mRunningTime = value
        End Set
    End Property

    Public Property SlipCover As Boolean
        Get
            Return mSlipCover
        End Get
        Set(ByVal value As Boolean)
            mSlipCover = value
        End Set
    End Property

    Public Property CaseType As String
        Get
            Return mCaseType
        End Get
        Set(value As String)

            ' A case type such as "Keep Case, Slip Cover" is stored as "Keep Case" and sets
            ' SlipCover. The comma form is removed first so no trailing separator is left behind.
            ' A value without the marker never clears an existing SlipCover flag.
            If value.Contains("Slip Cover") Then

                'Remove slip cover from case type
                value = value.Replace(", Slip Cover", "")
                value = value.Replace("Slip Cover", "")

                'Set slip cover to true
                Me.SlipCover = True

            End If

            mCaseType = value

        End Set
    End Property

    Public Property Overview As String
        Get
            Return mOverview
        End Get
        Set(value As String)

            'Parameter check
            If value Is Nothing Then value = ""

            'Assign value
            mOverview = value
        End Set
    End Property

    Public Property Notes As String
        Get
            Return mNotes
        End Get
        Set(value As String)

            'Parameter check
            If value Is Nothing Then value = ""

            'Assign value
            mNotes = value
        End Set
    End Property

    Public Property Eastereggs As String
        Get
            Return mEastereggs
        End Get
        Set(value As String)
            mEastereggs = value
        End Set
    End Property

    Public Property LastEdited As Date
        Get
            Return mLastEdited
        End Get
        Set(value As Date)
            mLastEdited = value
        End Set
    End Property

    Public Property WishlistPriority As Integer
        Get
            Return mWishlistPriority
        End Get
        Set(value As Integer)
            mWishlistPriority = value
        End Set
    End Property

    'Only used by Viewer; not part of Profiler 3 profile specification
    Public Property DataSource As String
        Get
            Return mDataSource
        End Get
        Set(ByVal value As String)
            mDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Locality of the media
    ''' </summary>
    Public Property Locality As String
        Get
            Return mLocality
        End Get
        Set(value As String)
            ' Also writes Rating.Locality, so it depends on the rating object the constructor
            ' creates.
            mLocality = value

            'Also set locality for the rating
            Rating.Locality = value

        End Set
    End Property

    Public Property CountryOfOrigin As String
        Get
            Return mCountryOfOrigin
        End Get
        Set(value As String)
            'New 20170724
            mCountryOfOrigin = value
        End Set
    End Property

    'We keep the internal field mCountryOfOrigin as a string for easier serialization
    'and use the CountriesOfOrigin from now on.
    Public ReadOnly Property CountriesOfOrigin As List(Of String)
        Get
            ' An empty country string gives a list with one empty entry, not an empty list, which
            ' the Profiler 3 export sends down its single-country branch.
            Return mCountryOfOrigin.Split("/"c).ToList
        End Get
    End Property

    Public Property MD5 As String
        Get
            Return mMD5

        End Get
        Set(ByVal value As String)
            mMD5 = value
        End Set
    End Property

    Public Property CountAs As Integer
        Get
            Return mCountAs
        End Get
        Set(value As Integer)
            mCountAs = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Every text field starts as an empty string rather than Nothing, so the string methods used
    ''' in WriteXML and the property getters do not meet a null reference.
    ''' </summary>
    Public Sub New()
        mRating = New clsCCVRating
        ' Text fields start empty, as a profile read from the database has them.
        mMediaType = "" : mTitle = "" : mOriginalTitle = "" : mCustomTitle = "" : mSortTitle = ""
        mOriginalSortTitle = "" : mCustomSortTitle = "" : mEdition = "" : mCollectionNumber = ""
        mCollectionType = "" : mUPC = "" : mCaseType = "" : mOverview = "" : mNotes = "" : mEastereggs = ""
        mDataSource = "" : mLocality = "" : mCountryOfOrigin = "" : mMD5 = ""
    End Sub

    ''' <summary>
    ''' Loads the profile when the open database holds it; otherwise only ProfileID is set.
    ''' </summary>
    Public Sub New(ByVal ProfileID As String)
        ' Chained first so the rating object and empty strings exist before any field is assigned.
        Me.New()
        mProfileID = ProfileID
        ' With no open database, the object keeps only its ID and reports IsInDatabase as False.
        If Not mDB.IsDBOpen Then Exit Sub
        ' The ID is passed as a query parameter, not joined into the SQL text.
        Dim rsProfile As DataTable = mDB.OpenRecordSet("SELECT * FROM Profiles WHERE ProfileID = @p0", ProfileID)
        ' An unknown ID leaves the object unloaded rather than raising an error.
        If rsProfile.Rows.Count = 0 Then Exit Sub
        InitProfile(rsProfile.Rows(0))
        mIsInDb = True
    End Sub

    ''' <summary>
    ''' Expects a row carrying every Profiles column that InitProfile reads; mIsInDb is set without
    ''' checking where the row came from.
    ''' </summary>
    Public Sub New(ByRef Profile As DataRow)
        Me.New()
        InitProfile(Profile)
        mIsInDb = True
    End Sub

    ''' <summary>
    ''' Copies the row into the fields. Several column names differ from the property names:
    ''' Description feeds Edition, Medium feeds MediaType, ColNo and ColType feed the collection
    ''' fields. Text columns use ToString, so a null becomes an empty string.
    ''' </summary>
    Private Sub InitProfile(ByRef Profile As DataRow)

        '-----------------------------------------------------

        mProfileID = Profile("ProfileID").ToString
        ' Goes through the property setter on purpose, so a stored "Slip Cover" marker sets
        ' SlipCover and is removed from the case type.
        CaseType = Profile("CaseType").ToString
        mCollectionNumber = Profile("ColNo").ToString
        mCollectionType = Profile("ColType").ToString
        ' Numeric and date columns are assigned only when not null; otherwise the field keeps its
        ' type default, such as 0 or the minimum date.
        If Not IsDBNull(Profile("CountAs")) Then mCountAs = Profile("CountAs")
        mCountryOfOrigin = Profile("CountryOfOrigin").ToString
        mCustomSortTitle = Profile("CustomSortTitle").ToString
        mCustomTitle = Profile("CustomTitle").ToString
        mDataSource = Profile("DataSource").ToString
        mEastereggs = Profile("Eastereggs").ToString
        mEdition = Profile("Description").ToString
        If Not IsDBNull(Profile("LastEdited")) Then mLastEdited = Profile("LastEdited")
        ' Uses the setter so the rating receives the same locality as the profile.
        Locality = Profile("Locality").ToString
        mMD5 = Profile("MD5").ToString
        mMediaType = Profile("Medium").ToString
        mNotes = Profile("Notes").ToString
        mOverview = Profile("Overview").ToString
        mOriginalSortTitle = Profile("OriginalSortTitle").ToString
        mOriginalTitle = Profile("OriginalTitle").ToString
        If Not IsDBNull(Profile("ProdYear")) Then mProductionYear = Profile("ProdYear")
        If Not IsDBNull(Profile("ProfileTimestamp")) Then mProfileTimestamp = Profile("ProfileTimestamp")
        ' The three rating parts are written straight into the existing rating object, not into a
        ' new one.
        mRating.Rating = Profile("Rating").ToString
        mRating.RatingDetails = Profile("RatingDetails").ToString
        mRating.RatingSystem = Profile("RatingSystem").ToString
        If Not IsDBNull(Profile("Released")) Then mReleaseDate = Profile("Released")
        If Not IsDBNull(Profile("Runtime")) Then mRunningTime = Profile("Runtime")
        mSortTitle = Profile("SortTitle").ToString
        mTitle = Profile("Title").ToString
        mUPC = Profile("UPC").ToString

        If Not IsDBNull(Profile("WishListPriority")) Then mWishlistPriority = Profile("WishListPriority")

    End Sub

#Region "Child Properties"
    ''' <summary>
    ''' On first read this loads the lock names from the Locks table; without mDB it caches an empty
    ''' set, and that empty set is kept even if mDB is assigned later.
    ''' </summary>
    Public Property Locks As clsCCVLocks
        Get
            'Check if required Locks collection is not yet
            'available and populate it if possible
            If IsNothing(mLocks) Then
                'LoadLockedProperties
                mLocks = New clsCCVLocks
                If Not IsNothing(mDB) Then
                    Dim vLocks As DataTable = mDB.OpenRecordSet("SELECT LockName FROM Locks WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    For Each vLockedRow As DataRow In vLocks.Rows
                        mLocks.Add(vLockedRow("LockName").ToString)
                    Next
                End If
            End If
            Return mLocks
        End Get
        Set(value As clsCCVLocks)
            mLocks = value
        End Set
    End Property
    ''' <summary>
    ''' The two credit getters differ only in the second argument to GetCredits, True here and False
    ''' for Crew; the result is cached after the first call.
    ''' </summary>
    Public Property Cast As clsCCVCredits
        Get
            'Check if required Cast collection is not yet
            'available and populate it if possible
            If IsNothing(mCast) Then
                'Cast only is available in Profiler 3 profiles
                'GetCredits produces no results in Profiler 2 profiles
                If IsNothing(mDB) Then
                    mCast = New clsCCVCredits
                Else
                    mCast = mDB.GetCredits(mProfileID, True, False)
                End If
            End If
            Return mCast
        End Get
        Set(value As clsCCVCredits)
            mCast = value
        End Set
    End Property
    Public Property Crew As clsCCVCredits
        Get
            'Check if required Crew collection is not yet
            'available and populate it if possible
            If IsNothing(mCrew) Then
                'Crew only is available in Profiler 3 profiles
                'GetCredits produces no results in Profiler 2 profiles
                If IsNothing(mDB) Then
                    mCrew = New clsCCVCredits
                Else
                    mCrew = mDB.GetCredits(mProfileID, False, False)
                End If
            End If
            Return mCrew
        End Get
        Set(value As clsCCVCredits)
            mCrew = value
        End Set
    End Property


    ''' <summary>
    ''' Features, Genres and Subtitles all follow one pattern: create an empty collection, fill it
    ''' with one string per matching row, and keep it for later reads. Assigning Nothing through the
    ''' setter makes the next read query again.
    ''' </summary>
    Public Property Features As clsCCVFeatures
        Get
            'Check if required Features collection is not yet
            'available and populate it if possible
            If IsNothing(mFeatures) Then
                mFeatures = New clsCCVFeatures
                If Not IsNothing(mDB) Then
                    Dim vFeatures As DataTable = mDB.OpenRecordSet("SELECT Feature FROM Features WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    For Each vFeatureRow As DataRow In vFeatures.Rows
                        mFeatures.Add(vFeatureRow("Feature").ToString)
                    Next
                End If
            End If
            Return mFeatures
        End Get
        Set(value As clsCCVFeatures)
            mFeatures = value
        End Set
    End Property
    Public Property Genres As clsCCVGenres
        Get
            'Check if required Genres collection is not yet
            'available and populate it if possible
            If IsNothing(mGenres) Then
                mGenres = New clsCCVGenres
                If Not IsNothing(mDB) Then
                    Dim vGenres As DataTable = mDB.OpenRecordSet("SELECT Genre FROM Genres WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    For Each vGenreRow As DataRow In vGenres.Rows
                        mGenres.Add(vGenreRow("Genre").ToString)
                    Next
                End If
            End If
            Return mGenres
        End Get
        Set(value As clsCCVGenres)
            mGenres = value
        End Set
    End Property
    Public Property Subtitles As clsCCVSubtitles
        Get
            'Check if required Subtitles collection is not yet
            'available and populate it if possible
            If IsNothing(mSubtitles) Then
                mSubtitles = New clsCCVSubtitles
                If Not IsNothing(mDB) Then
                    Dim vSubtitles As DataTable = mDB.OpenRecordSet("SELECT Subtitle FROM Subtitles WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    For Each vSubtitleRow As DataRow In vSubtitles.Rows
                        mSubtitles.Add(vSubtitleRow("Subtitle").ToString)
                    Next
                End If
            End If
            Return mSubtitles
        End Get
        Set(value As clsCCVSubtitles)
            mSubtitles = value
        End Set
    End Property
    ''' <summary>
    ''' Not cached, so each read repeats the lookup. It searches awards by original title and
    ''' production year, uses Title when the original title is empty, and tries the custom title
    ''' only when the first search finds nothing.
    ''' </summary>
    Public ReadOnly Property Awards As clsCCVAwards
        Get

            'Parameter check
            If mDB Is Nothing Then Return New clsCCVAwards

            'Get movie awards
            Dim vTitle As String = ""
            vTitle = mOriginalTitle
            If vTitle = "" Then vTitle = mTitle
            Dim vAwards As clsCCVAwards = mDB.GetMovieAwards(vTitle, mProductionYear)
            ' Both sides of "And" are evaluated, but this has no effect beyond the boolean result.
            If vAwards.Count = 0 And Not mCustomTitle = "" Then
                vAwards = mDB.GetMovieAwards(mCustomTitle, mProductionYear)
            End If
            Return vAwards

        End Get
    End Property
    Public Property AdditionalInfos As clsCCVInfos
        Get
            'Check if required AdditionalInfos collection is not yet
            'available and populate it if possible
            If IsNothing(mAdditionalInfos) Then
                mAdditionalInfos = New clsCCVInfos
                If Not IsNothing(mDB) Then
                    ' Rows come sorted by InfoName, and each carries a type and a category.
                    ' WriteXML's MyLinks section picks out the entries whose type is "Link".
                    Dim vAdditionalInfos As DataTable = mDB.OpenRecordSet("SELECT * FROM AdditionalInfo WHERE ProfileID = '" & ReplaceApos(mProfileID) & "' ORDER BY InfoName")
                    For Each vAdditionalInfoRow As DataRow In vAdditionalInfos.Rows
                        Dim vAdditionalInfo As New clsCCVInfo
                        vAdditionalInfo.Name = vAdditionalInfoRow("InfoName").ToString
                        vAdditionalInfo.Value = vAdditionalInfoRow("InfoValue").ToString
                        vAdditionalInfo.Type = vAdditionalInfoRow("InfoType").ToString
                        vAdditionalInfo.Category = vAdditionalInfoRow("InfoCategory").ToString
                        mAdditionalInfos.AddInfo(vAdditionalInfo)
                    Next
                End If
            End If
            Return mAdditionalInfos
        End Get
        Set(value As clsCCVInfos)
            mAdditionalInfos = value
        End Set
    End Property
    Public Property MetaInfos As clsCCVInfos
        Get
            'Check if required MetaInfos collection is not yet
            'available and populate it if possible
            If IsNothing(mMetaInfos) Then
                mMetaInfos = New clsCCVInfos
                If Not IsNothing(mDB) Then
                    ' Meta infos keep only name and value; WriteXML reads the media banner and
                    ' exclusion settings from them by name.
                    Dim vMetaInfos As DataTable = mDB.OpenRecordSet("SELECT * FROM MetaInfo WHERE ProfileID = '" & ReplaceApos(mProfileID) & "' ORDER BY InfoName")
                    For Each vMetaInfoRow As DataRow In vMetaInfos.Rows
                        Dim vMetaInfo As New clsCCVInfo
                        vMetaInfo.Name = vMetaInfoRow("InfoName").ToString
                        vMetaInfo.Value = vMetaInfoRow("InfoValue").ToString
                        mMetaInfos.AddInfo(vMetaInfo)
                    Next
                End If
            End If
            Return mMetaInfos
        End Get
        Set(value As clsCCVInfos)
            mMetaInfos = value
        End Set
    End Property
    Public Property AudioTracks As clsCCVAudioTracks
        Get
            'Check if required AudioTracks collection is not yet
            'available and populate it if possible
            If IsNothing(mAudioTracks) Then
                mAudioTracks = New clsCCVAudioTracks
                If Not IsNothing(mDB) Then
                    ' Sorting by OrderPos keeps the audio tracks in their stored order.
                    Dim vAudioTracks As DataTable = mDB.OpenRecordSet("SELECT * FROM AudioFormats WHERE ProfileID = '" & ReplaceApos(mProfileID) & "' ORDER BY OrderPos")
                    For Each vAudioTrackRow As DataRow In vAudioTracks.Rows
                        Dim vAudioTrack As New clsCCVAudioTrack
                        vAudioTrack.Language = vAudioTrackRow("Language").ToString
                        vAudioTrack.Channels = vAudioTrackRow("Channels").ToString
                        vAudioTrack.Compression = vAudioTrackRow("Compression").ToString
                        mAudioTracks.AddTrack(vAudioTrack)
                    Next
                End If
            End If
            Return mAudioTracks
        End Get
        Set(value As clsCCVAudioTracks)
            mAudioTracks = value
        End Set
    End Property
    ''' <summary>
    ''' Child profiles are listed by box set ID, and each one is built with the ID constructor,
    ''' which runs its own Profiles query.
    ''' </summary>
    Public Property BoxsetChilds As clsCCVBoxset
        Get
            'Check if required BoxsetChilds collection is not yet
            'available and populate it if possible
            If IsNothing(mBoxsetChilds) Then
                mBoxsetChilds = New clsCCVBoxset
                If Not IsNothing(mDB) Then
                    Dim vChildProfiles As DataTable = mDB.OpenRecordSet("SELECT ChildID FROM BoxSet WHERE BoxsetID = '" & ReplaceApos(mProfileID) & "'")
                    For Each vChildProfileRow As DataRow In vChildProfiles.Rows
                        ' Rows with an empty ChildID are skipped, so no empty profile is added.
                        If Not vChildProfileRow("ChildID").ToString = "" Then
                            mBoxsetChilds.Add(New clsCCVProfile(vChildProfileRow("ChildID").ToString))
                        End If
                    Next
                End If
            End If
            Return mBoxsetChilds
        End Get
        Set(value As clsCCVBoxset)
            mBoxsetChilds = value
        End Set
    End Property

    Public Property Episodes As clsCCVEpisodes
        Get
            'Check if required Episodes collection is not yet
            'available and populate it if possible
            If IsNothing(mEpisodes) Then
                mEpisodes = New clsCCVEpisodes
                If Not IsNothing(mDB) Then
                    ' Joins the link table so only episodes attached to this profile are returned.
                    Dim vEpisodes As DataTable = mDB.OpenRecordSet("SELECT * FROM Episodes e INNER JOIN Profile2Episodes p ON p.EpisodeID = e.EpisodeID WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    For Each vEpisodeRow As DataRow In vEpisodes.Rows
                        ' The first column of the joined row is used as the episode ID. An episode
                        ' already held by the TV show list is reused, and a new one is built from
                        ' the row only when that lookup gives Nothing.
                        Dim vEpisode As clsCCVEpisode = mDB.GetTVShows.GetEpisodeByID(vEpisodeRow(0).ToString)
                        If vEpisode Is Nothing Then
                            vEpisode = New clsCCVEpisode(vEpisodeRow)
                        End If
                        mEpisodes.AddEpisode(vEpisode)
                    Next
                End If
            End If
            ' Runs on every read, not only after loading, so episodes added through the collection
            ' are sorted again before they are returned.
            mEpisodes.SortEpisodes()
            Return mEpisodes
        End Get
        Set(value As clsCCVEpisodes)
            mEpisodes = value
        End Set
    End Property

    Public Property Regions As clsCCVRegions
        Get
            'Check if required Regions collection is not yet
            'available and populate it if possible
            If IsNothing(mRegions) Then
                mRegions = New clsCCVRegions
                If Not IsNothing(mDB) Then
                    Dim vRegions As DataTable = mDB.OpenRecordSet("SELECT Region FROM Regions WHERE ProfileID = '" & ReplaceApos(mProfileID) & "' ORDER BY Region")
                    For Each vRegionRow As DataRow In vRegions.Rows
                        ' The raw column value is passed without ToString, unlike the other
                        ' collections here.
                        mRegions.Add(vRegionRow("Region"))
                    Next
                End If
            End If
            Return mRegions
        End Get
        Set(value As clsCCVRegions)
            mRegions = value
        End Set
    End Property
    ''' <summary>
    ''' Discs are read in DiscNo order. Nullable flags are set only when present, so each missing
    ''' flag keeps the disc object's default.
    ''' </summary>
    Public Property Discs As clsCCVDiscs
        Get
            'Check if required Discs collection is not yet
            'available and populate it if possible
            If IsNothing(mDiscs) Then
                mDiscs = New clsCCVDiscs
                If Not IsNothing(mDB) Then
                    Dim vDiscs As DataTable = mDB.OpenRecordSet("SELECT * FROM Discs WHERE ProfileID = '" & ReplaceApos(mProfileID) & "' ORDER BY DiscNo")
                    For Each vDiscRow As DataRow In vDiscs.Rows
                        Dim vDisc As New clsCCVDisc
                        vDisc.DescriptionA = vDiscRow("Description").ToString
                        vDisc.DescriptionB = vDiscRow("DescriptionSideB").ToString
                        vDisc.DiscIDA = vDiscRow("DiscIDSideA").ToString
                        vDisc.DiscIDB = vDiscRow("DiscIDSideB").ToString
                        If Not IsDBNull(vDiscRow("DualLayered")) Then vDisc.DualLayeredA = CBool(vDiscRow("DualLayered"))
                        If Not IsDBNull(vDiscRow("DualLayeredSideB")) Then vDisc.DualLayeredB = CBool(vDiscRow("DualLayeredSideB"))
                        ' DualSided is assigned directly, while the other flags go through CBool.
                        If Not IsDBNull(vDiscRow("DualSided")) Then vDisc.DualSided = vDiscRow("DualSided")
                        If Not IsDBNull(vDiscRow("Flipper")) Then vDisc.Flipper = CBool(vDiscRow("Flipper"))
                        vDisc.LabelA = vDiscRow("LabelSideA").ToString
                        vDisc.LabelB = vDiscRow("LabelSideB").ToString
                        vDisc.Location = vDiscRow("Location").ToString
                        vDisc.Slot = vDiscRow("Slot").ToString
                        mDiscs.AddDisc(vDisc)
                    Next
                End If
            End If
            Return mDiscs
        End Get
        Set(value As clsCCVDiscs)
            mDiscs = value
        End Set
    End Property
    Public Property Events As clsCCVEvents
        Get
            'Check if required Events collection is not yet
            'available and populate it if possible
            If IsNothing(mEvents) Then
                mEvents = New clsCCVEvents
                If Not IsNothing(mDB) Then
                    ' Events are sorted by timestamp, then user, and each user ID is resolved
                    ' through mDB.Users.
                    Dim vEvents As DataTable = mDB.OpenRecordSet("SELECT * FROM Events WHERE ProfileID = '" & ReplaceApos(mProfileID) & "' ORDER BY EventTimeStamp, UserID")
                    For Each vEventRow As DataRow In vEvents.Rows
                        Dim vEvent As New clsCCVEvent
                        vEvent.EventID = vEventRow("EventID")
                        vEvent.EventType = vEventRow("EventType").ToString
                        vEvent.User = mDB.Users(vEventRow("UserID").ToString)
                        vEvent.Timestamp = vEventRow("EventTimeStamp")
                        vEvent.Comment = vEventRow("Comment").ToString
                        mEvents.AddEvent(vEvent)
                    Next
                End If
            End If
            Return mEvents
        End Get
        Set(value As clsCCVEvents)
            mEvents = value
        End Set
    End Property
    Public Property VideoFormat As clsCCVVideoFormat
        Get
            'Optional, hence no need to check to populate the VideoFormat property if unavailable
            If IsNothing(mVideoFormat) Then
                mVideoFormat = New clsCCVVideoFormat
                If Not IsNothing(mDB) Then
                    Dim vVideoFormats As DataTable = mDB.OpenRecordSet("SELECT * FROM VideoFormat WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    ' Only the first VideoFormat row is used; with no row the format keeps its
                    ' defaults.
                    If vVideoFormats.Rows.Count > 0 Then
                        Dim vVideoFormatRow As DataRow = vVideoFormats.Rows(0)
                        ' Column names do not match the property names: F16X9 feeds Anamorphic and
                        ' LetterBox feeds Widescreen.
                        If Not IsDBNull(vVideoFormatRow("F16X9")) Then mVideoFormat.Anamorphic = CBool(vVideoFormatRow("F16X9"))
                        mVideoFormat.VideoStandard = vVideoFormatRow("VideoStandard").ToString
                        mVideoFormat.AspectRatio = vVideoFormatRow("AspectRatio").ToString
                        If Not IsDBNull(vVideoFormatRow("LetterBox")) Then mVideoFormat.Widescreen = CBool(vVideoFormatRow("LetterBox"))
                        If Not IsDBNull(vVideoFormatRow("PanAndScan")) Then mVideoFormat.PanAndScan = CBool(vVideoFormatRow("PanAndScan"))
                        If Not IsDBNull(vVideoFormatRow("FullFrame")) Then mVideoFormat.FullFrame = CBool(vVideoFormatRow("FullFrame"))
                        mVideoFormat.Color = vVideoFormatRow("Color").ToString
                        If Not IsDBNull(vVideoFormatRow("Dim2D")) Then mVideoFormat.Is2D = CBool(vVideoFormatRow("Dim2D"))
                        If Not IsDBNull(vVideoFormatRow("Dim3DAnaglyph")) Then mVideoFormat.Is3DAnaglyph = CBool(vVideoFormatRow("Dim3DAnaglyph"))
                        If Not IsDBNull(vVideoFormatRow("Dim3DBluRay")) Then mVideoFormat.Is3DBluRay = CBool(vVideoFormatRow("Dim3DBluRay"))
                    End If
                End If
            End If
            Return mVideoFormat
        End Get
        Set(value As clsCCVVideoFormat)
            mVideoFormat = value
        End Set
    End Property
    ''' <summary>
    ''' Each studio row carries a name and a type, which Studios.WriteXML uses when writing the
    ''' export.
    ''' </summary>
    Public Property Studios As clsCCVStudios
        Get
            'Check if required Studios collection is not yet
            'available and populate it if possible
            If IsNothing(mStudios) Then
                mStudios = New clsCCVStudios
                If Not IsNothing(mDB) Then
                    Dim vStudios As DataTable = mDB.OpenRecordSet("SELECT * FROM Studios WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    For Each vStudioRow As DataRow In vStudios.Rows
                        Dim vStudio As New clsCCVStudio
                        vStudio.Name = vStudioRow("Studio").ToString
                        vStudio.Type = vStudioRow("Type").ToString
                        mStudios.AddStudio(vStudio)
                    Next
                End If
            End If
            Return mStudios
        End Get
        Set(value As clsCCVStudios)
            mStudios = value
        End Set
    End Property
    Public Property Tags As clsCCVTags
        Get
            'Check if required Tags collection is not yet
            'available and populate it if possible
            If IsNothing(mTags) Then
                mTags = New clsCCVTags
                If Not IsNothing(mDB) Then
                    ' Tags come ordered by their fully qualified name, and each keeps both the
                    ' short and the full name.
                    Dim vTags As DataTable = mDB.OpenRecordSet("SELECT * FROM Tags WHERE ProfileID = '" & ReplaceApos(mProfileID) & "' ORDER BY FullyQualifiedName")
                    For Each vTagRow As DataRow In vTags.Rows
                        Dim vTag As New clsCCVTag
                        vTag.Name = vTagRow("TagName").ToString
                        vTag.FullName = vTagRow("FullyQualifiedName").ToString
                        mTags.Add(vTag)
                    Next
                End If
            End If
            Return mTags
        End Get
        Set(value As clsCCVTags)
            mTags = value
        End Set
    End Property
    ''' <summary>
    ''' Review, PurchaseInfo, SRPInfo and LoanInfo each read at most the first matching row; with no
    ''' row they keep a default object rather than Nothing.
    ''' </summary>
    Public Property Review As clsCCVReview
        Get
            'Optional, hence no need to check to populate the Review property
            If IsNothing(mReview) Then
                mReview = New clsCCVReview
                If Not IsNothing(mDB) Then
                    Dim vReviews As DataTable = mDB.OpenRecordSet("SELECT * FROM Reviews WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    If vReviews.Rows.Count = 0 Then
                        'No review has yet been entered
                    Else
                        Dim vReview As DataRow = vReviews.Rows(0)
                        If Not IsDBNull(vReview("Film")) Then mReview.Film = vReview("Film")
                        If Not IsDBNull(vReview("Video")) Then mReview.Video = vReview("Video")
                        If Not IsDBNull(vReview("Audio")) Then mReview.Audio = vReview("Audio")
                        If Not IsDBNull(vReview("Extras")) Then mReview.Extras = vReview("Extras")
                    End If
                End If
            End If
            Return mReview
        End Get
        Set(value As clsCCVReview)
            mReview = value
        End Set
    End Property

    Public Property PurchaseInfo As clsCCVPurchaseInfo
        Get
            'Optional, hence no need to check to populate the PurchaseInfo property
            If IsNothing(mPurchaseInfo) Then
                mPurchaseInfo = New clsCCVPurchaseInfo
                If Not IsNothing(mDB) Then
                    Dim vPurchaseInfos As DataTable = mDB.OpenRecordSet("SELECT * FROM PurchaseInfo WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    If vPurchaseInfos.Rows.Count = 0 Then
                        'No purchase info has yet been entered
                    Else
                        Dim vPurchaseInfo As DataRow = vPurchaseInfos.Rows(0)
                        ' The currency and the retailer are both resolved through mDB's lookup
                        ' tables from their stored IDs.
                        mPurchaseInfo.Currency = mDB.Currencies(vPurchaseInfo("CurrencyID").ToString)
                        If Not IsDBNull(vPurchaseInfo("Price")) Then mPurchaseInfo.Price = vPurchaseInfo("Price")
                        mPurchaseInfo.PurchasePlace = mDB.Retailers(vPurchaseInfo("PurchasePlace").ToString)
                        If Not IsDBNull(vPurchaseInfo("PurchaseDate")) Then mPurchaseInfo.PurchaseDate = vPurchaseInfo("PurchaseDate")
                        ' The giver is looked up only when the gift flag is True; otherwise IsGift
                        ' and ReceivedFrom keep their defaults.
                        If Not IsDBNull(vPurchaseInfo("IsGift")) Then
                            If vPurchaseInfo("IsGift") = True Then
                                mPurchaseInfo.IsGift = True
                                mPurchaseInfo.ReceivedFrom = mDB.Users(vPurchaseInfo("ReceivedFrom").ToString)
                            End If
                        End If
                    End If
                End If
            End If
            Return mPurchaseInfo
        End Get
        Set(value As clsCCVPurchaseInfo)
            mPurchaseInfo = value
        End Set
    End Property

    Public Property SRPInfo As clsCCVSRPInfo
        Get
            'Optional, hence no need to check to populate the SRPInfo property
            If IsNothing(mSRPInfo) Then
                mSRPInfo = New clsCCVSRPInfo
                If Not IsNothing(mDB) Then
                    Dim vSRPInfos As DataTable = mDB.OpenRecordSet("SELECT * FROM SRPInfo WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    If vSRPInfos.Rows.Count = 0 Then
                        'No SRP info has yet been entered
                    Else
                        Dim vSRPInfo As DataRow = vSRPInfos.Rows(0)
                        ' The SRP currency is resolved the same way as the purchase currency, and
                        ' the value is set only when not null.
                        mSRPInfo.Currency = mDB.Currencies(vSRPInfo("CurrencyID").ToString)
                        If Not IsDBNull(vSRPInfo("SRPValue")) Then mSRPInfo.SRPValue = vSRPInfo("SRPValue")
                    End If
                End If
            End If
            Return mSRPInfo
        End Get
        Set(value As clsCCVSRPInfo)
            mSRPInfo = value
        End Set
    End Property

    Public Property LoanInfo As clsCCVLoanInfo
        Get
            'Optional, hence no need to check to populate the LoanInfo property
            If IsNothing(mLoanInfo) Then
                mLoanInfo = New clsCCVLoanInfo
                If Not IsNothing(mDB) Then
                    Dim vLoanInfos As DataTable = mDB.OpenRecordSet("SELECT * FROM LoanInfo WHERE ProfileID = '" & ReplaceApos(mProfileID) & "'")
                    If vLoanInfos.Rows.Count = 0 Then
                        'No loan info has yet been entered
                    Else
                        Dim vLoanInfo As DataRow = vLoanInfos.Rows(0)
                        ' The borrower is resolved through mDB.Users, and the due date is set only
                        ' when the column is not null.
                        mLoanInfo.User = mDB.Users(vLoanInfo("UserID").ToString)
                        If Not IsDBNull(vLoanInfo("LoanedDue")) Then mLoanInfo.LoanDue = vLoanInfo("LoanedDue")
                    End If
                End If
            End If
            Return mLoanInfo
        End Get
        Set(value As clsCCVLoanInfo)
            mLoanInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other child getters, this one does not check mDB before querying. The inner join
    ''' with Profiles returns a box set ID only if that box set also exists as a profile, and with
    ''' several parents the first row wins.
    ''' </summary>
    Public Property Parent As String
        Get
            If mParent Is Nothing Then
                Dim vParents As DataTable = mDB.OpenRecordSet("SELECT BoxSetID FROM Boxset b INNER JOIN Profiles p ON p.ProfileID = b.BoxSetID WHERE b.ChildID = '" & ReplaceApos(mProfileID) & "'")
                If vParents.Rows.Count = 0 Then
                    ' Caching the empty string means a profile without a parent is not queried
                    ' again.
                    mParent = ""
                Else
                    mParent = vParents.Rows(0)("BoxSetID").ToString
                End If
            End If
            Return mParent
        End Get
        Set(value As String)
            mParent = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Strips the "Key_" prefix and appends "f.jpg" to mDB.CoverPath by plain string joining, so
    ''' "Key_123" gives CoverPath &amp; "123f.jpg"; CoverPath must supply its own trailing
    ''' separator.
    ''' </summary>
    Public Function GetFrontCoverPath() As String
        Dim vCoverPath As String
        vCoverPath = mDB.CoverPath & ProfileID.Replace("Key_", "")
        vCoverPath = vCoverPath & "f.jpg"

        Return vCoverPath
    End Function

    ''' <summary>
    ''' Same naming rule as the front cover, with "b.jpg" as the suffix.
    ''' </summary>
    Public Function GetBackCoverPath() As String
        Dim vCoverPath As String
        vCoverPath = mDB.CoverPath & ProfileID.Replace("Key_", "")
        vCoverPath = vCoverPath & "b.jpg"

        Return vCoverPath
    End Function

    Public Function GetGalleryFolder() As String

        Dim vGalleryFolder As String

        ' Unlike the cover paths, this uses Path.Combine, so the separator between gallery path
        ' and profile folder is added when needed.
        vGalleryFolder = IO.Path.Combine(mDB.GalleryPath, ProfileID.Replace("Key_", ""))

        Return vGalleryFolder

    End Function

    ''' <summary>
    ''' Returns bare file names of the .jpg files in the profile's gallery folder, or an empty
    ''' Collection when the folder does not exist; callers join them to GetGalleryFolder themselves.
    ''' </summary>
    Public Function GetGalleryImages() As Collection

        'We return a Collection instead of List because the
        'file names are already sorted.

        If Not Directory.Exists(GetGalleryFolder) Then Return New Collection

        Dim vGalleryFolder As New DirectoryInfo(GetGalleryFolder)

        Dim vImageNames As New Collection

        For Each vFileInfo As FileInfo In vGalleryFolder.GetFiles("*.jpg")
            vImageNames.Add(vFileInfo.Name)
        Next

        Return vImageNames

    End Function


    ''' <summary>
    ''' Delegates all persistence to mDB.SaveToDB, passing the whole object.
    ''' </summary>
    Public Sub Save()

        mDB.SaveToDB(Me)

    End Sub

    '20161226 Extend to optionally add cover images
    Public Sub WriteXML(XMLWriter As System.Xml.XmlWriter, ExportType As clsCCVDB.CCVExportType, bAwardsInProfilerExport As Boolean, bIncludeAdditionalInfos As Boolean, bIncludeCovers As Boolean, bIncludeEpisodes As Boolean)

        ' Profiler exports use a DVD root element without an ID attribute, while Viewer and
        ' Android use a Profile root that carries the full ID; the closing WriteEndElement at the
        ' end of the method closes either root.
        If ExportType = clsCCVDB.CCVExportType.Profiler2 Or ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            xmlWriter.WriteStartElement("DVD")
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            xmlWriter.WriteStartElement("Profile")
            xmlWriter.WriteAttributeString("ID", ProfileID)
        End If

        If ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            modExport.WriteXMLElement(xmlWriter, "MD5", MD5, True)
        End If

        ' The Profiler 3 timestamp is the sortable "s" pattern with a literal ".000Z" appended;
        ' Profiler 2 drops the seconds and uses a space in place of the T; Viewer and Android take
        ' the plain "s" form.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            xmlWriter.WriteElementString("ProfileTimestamp", Me.ProfileTimestamp.ToString("s") & ".000Z")
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            xmlWriter.WriteElementString("ProfileTimestamp", Me.ProfileTimestamp.ToString("yyyy-MM-dd HH:mm"))
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            modExport.WriteXMLElement(xmlWriter, "ProfileTimestamp", Me.ProfileTimestamp.ToString("s"), True)
        End If

        If ExportType = clsCCVDB.CCVExportType.Profiler2 Or ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            ' Profiler formats get the ID without its "Key_" prefix, matching the cover file
            ' naming.
            xmlWriter.WriteElementString("ID", ProfileID.Replace("Key_", ""))
        End If

        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then

            xmlWriter.WriteElementString("ID_LocalityDesc", Locality)

            xmlWriter.WriteStartElement("MediaTypes")

            ' Profiler 3 needs a fixed flag for each known medium. "Blu-ray Disc" and "Blu-ray"
            ' both set BluRay, and any other entry, for example "VHS" in "DVD, VHS", is written as
            ' a CustomMediaType after the flags.
            If MediaTypes.Contains("DVD") Then
                xmlWriter.WriteElementString("DVD", "true")
            Else
                xmlWriter.WriteElementString("DVD", "false")
            End If

            If MediaTypes.Contains("HD DVD") Then
                xmlWriter.WriteElementString("HDDVD", "true")
            Else
                xmlWriter.WriteElementString("HDDVD", "false")
            End If

            If MediaTypes.Contains("Blu-ray Disc") Or MediaTypes.Contains("Blu-ray") Then
                xmlWriter.WriteElementString("BluRay", "true")
            Else
                xmlWriter.WriteElementString("BluRay", "false")
            End If

            If MediaTypes.Contains("Ultra HD") Then
                xmlWriter.WriteElementString("UltraHD", "true")
            Else
                xmlWriter.WriteElementString("UltraHD", "false")
            End If

            For Each vMediaType As String In MediaTypes
                If Not vMediaType = "DVD" And Not vMediaType = "HD DVD" And Not vMediaType = "Blu-ray Disc" And Not vMediaType = "Blu-ray" And Not vMediaType = "Ultra HD" Then
                    xmlWriter.WriteElementString("CustomMediaType", vMediaType)
                End If
            Next
            xmlWriter.WriteEndElement()

        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            ' Viewer and Android keep every media type as its own element, with no mapping.
            xmlWriter.WriteStartElement("MediaTypes")
            For Each vMediaType As String In MediaTypes
                xmlWriter.WriteElementString("MediaType", vMediaType)
            Next
            xmlWriter.WriteEndElement()
        End If

        xmlWriter.WriteElementString("UPC", UPC)

        xmlWriter.WriteElementString("CollectionNumber", CollectionNumber)

        ' Collection type "WishList" is exported with a space. The ownership attribute is true
        ' when the type is "Owned" or is listed in mDB.GetIncludeInOwnedList, and Profiler 2 gets
        ' no attribute.
        Dim vCollectionType As String = CollectionType
        If vCollectionType = "WishList" Then vCollectionType = "Wish List"
        xmlWriter.WriteStartElement("CollectionType")
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            If mDB.GetIncludeInOwnedList.Contains(vCollectionType) Or vCollectionType = "Owned" Then
                xmlWriter.WriteAttributeString("IsPartOfOwnedCollection", "true")
            Else
                xmlWriter.WriteAttributeString("IsPartOfOwnedCollection", "false")
            End If
        End If
        xmlWriter.WriteValue(vCollectionType)
        xmlWriter.WriteEndElement()

        xmlWriter.WriteElementString("Title", Title)

        ' One edition value is written under a different element name for each format.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            xmlWriter.WriteElementString("DistTrait", Edition)
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            xmlWriter.WriteElementString("Description", Edition)
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            xmlWriter.WriteElementString("Edition", Edition)
        End If

        xmlWriter.WriteElementString("OriginalTitle", OriginalTitle)

        If ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            modExport.WriteXMLElement(xmlWriter, "OriginalSortTitle", OriginalSortTitle, True)
            modExport.WriteXMLElement(xmlWriter, "CustomTitle", CustomTitle, True)
            modExport.WriteXMLElement(xmlWriter, "CustomSortTitle", CustomSortTitle, True)
        End If

        ' Profiler 3 always writes three country elements. "US/UK" gives US, UK and an empty
        ' third, and any fourth or later country is dropped. With zero or one entry the stored
        ' string is written as it is.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            'Profiler 3 export can only hold up to 3 countries of origin
            If Me.CountriesOfOrigin.Count <= 1 Then
                xmlWriter.WriteElementString("CountryOfOrigin", CountryOfOrigin)
                xmlWriter.WriteElementString("CountryOfOrigin2", "")
                xmlWriter.WriteElementString("CountryOfOrigin3", "")
            ElseIf Me.CountriesOfOrigin.Count = 2 Then
                xmlWriter.WriteElementString("CountryOfOrigin", CountriesOfOrigin(0))
                xmlWriter.WriteElementString("CountryOfOrigin2", CountriesOfOrigin(1))
                xmlWriter.WriteElementString("CountryOfOrigin3", "")
            Else
                xmlWriter.WriteElementString("CountryOfOrigin", CountriesOfOrigin(0))
                xmlWriter.WriteElementString("CountryOfOrigin2", CountriesOfOrigin(1))
                xmlWriter.WriteElementString("CountryOfOrigin3", CountriesOfOrigin(2))
            End If
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            ' Viewer and Android write every country from the split list.
            xmlWriter.WriteStartElement("CountriesOfOrigin")
            For Each vIdentifier As String In CountriesOfOrigin
                xmlWriter.WriteElementString("Country", vIdentifier)
            Next
            xmlWriter.WriteEndElement()
        End If

        xmlWriter.WriteElementString("ProductionYear", ProductionYear.ToString)

        xmlWriter.WriteElementString("Released", ReleaseDate.ToString("yyyy-MM-dd"))

        xmlWriter.WriteElementString("RunningTime", RunningTime.ToString)

        ' Profiler 2 gets only the rating itself; Profiler 3 also gets age and variant, and every
        ' format but Profiler 2 gets system and details.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            xmlWriter.WriteElementString("RatingSystem", Rating.RatingSystem)
        End If
        xmlWriter.WriteElementString("Rating", Rating.Rating)
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            xmlWriter.WriteElementString("RatingAge", Rating.RatingAge)
            xmlWriter.WriteElementString("RatingVariant", Rating.RatingVariant)
        End If
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            modExport.WriteXMLElement(xmlWriter, "RatingDetails", Rating.RatingDetails, True)
        End If

        ' Profiler 2 has no slip-cover output at all; Viewer and Android carry it as an attribute
        ' on CaseType; Profiler 3 uses the separate element written just below.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            xmlWriter.WriteElementString("CaseType", CaseType)
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            xmlWriter.WriteStartElement("CaseType")
            xmlWriter.WriteAttributeString("SlipCover", Globals.ConvertBooleanToString(SlipCover))
            xmlWriter.WriteValue(CaseType)
            xmlWriter.WriteEndElement()
        End If

        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            If SlipCover Then
                xmlWriter.WriteElementString("CaseSlipCover", "true")
            End If
        End If

        ' From here the child collections write themselves. Each getter loads its data from the
        ' database on first use, so an export of a fresh profile runs those queries here. Regions
        ' receives the media types and VideoFormat receives the discs.
        Genres.WriteXML(xmlWriter)

        Regions.WriteXML(xmlWriter, ExportType, MediaTypes)

        VideoFormat.WriteXML(xmlWriter, ExportType, Discs)

        Features.WriteXML(xmlWriter, ExportType)

        Studios.WriteXML(xmlWriter, ExportType)

        AudioTracks.WriteXML(xmlWriter, ExportType)

        Subtitles.WriteXML(xmlWriter)

        SRPInfo.WriteXML(xmlWriter, ExportType)

        'Cast and crew
        Cast.WriteXML(xmlWriter, ExportType, False)
        Crew.WriteXML(xmlWriter, ExportType, False)

        'Overview, easter eggs
        xmlWriter.WriteElementString("Overview", Overview.Replace(Chr(13) & Chr(10), Chr(10)))
        xmlWriter.WriteElementString("EasterEggs", Eastereggs.Replace(Chr(13) & Chr(10), Chr(10)))

        'Discs
        Discs.WriteXML(xmlWriter, ExportType)

        xmlWriter.WriteElementString("SortTitle", SortTitle)

        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            xmlWriter.WriteElementString("LastEdited", LastEdited.ToString("s") & ".000Z")
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            xmlWriter.WriteElementString("LastEdited", LastEdited.ToString("yyyy-MM-dd HH:mm"))
        ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            modExport.WriteXMLElement(xmlWriter, "LastEdited", LastEdited.ToString("s"), True)
        End If

        ' Written for every export type, unlike CountAs below, which Profiler 2 does not get.
        xmlWriter.WriteElementString("WishPriority", WishlistPriority.ToString)

        If ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            modExport.WriteXMLElement(xmlWriter, "DataSource", DataSource, True)
            modExport.WriteXMLElement(xmlWriter, "Locality", Locality, True)
        End If

        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            xmlWriter.WriteElementString("CountAs", CountAs.ToString)
        End If

        PurchaseInfo.WriteXML(xmlWriter, ExportType)

        Review.WriteXML(xmlWriter, ExportType)

        ' Banner settings are kept only as meta infos; when they are absent the export uses
        ' "Automatic" for the front and "Off" for the back.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            xmlWriter.WriteStartElement("MediaBanners")
            xmlWriter.WriteAttributeString("Front", Me.MetaInfos.InfoValueByName("MediaBannerFront", "Automatic"))
            xmlWriter.WriteAttributeString("Back", Me.MetaInfos.InfoValueByName("MediaBannerBack", "Off"))
            xmlWriter.WriteEndElement()
        End If

        ' Exclusions are kept as one comma-separated meta value, and each non-empty entry becomes
        ' an element named after the entry with the value "true".
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            Dim vExclusions As String = Me.MetaInfos.InfoValueByName("Exclusions", "")
            If Not vExclusions = "" Then
                Dim vRawExclusions() As String = Split(vExclusions, ", ")
                xmlWriter.WriteStartElement("Exclusions")
                For Each vExclusion As String In vRawExclusions
                    If Not vExclusion = "" Then xmlWriter.WriteElementString(vExclusion, "true")
                Next
                xmlWriter.WriteEndElement()

            End If
        End If

        Events.WriteXML(xmlWriter, ExportType)

        ' Reading Parent here may run the box set query when it has not been cached yet.
        BoxsetChilds.WriteXML(xmlWriter, ExportType, Me.Parent)

        LoanInfo.WriteXML(xmlWriter, ExportType, Me.ProfileID)

        ' MyLinks is always written for Profiler 3. Its CustomLinks child is opened at the first
        ' Link-type additional info and closed only when it was opened, so no empty CustomLinks
        ' element appears.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            'Add custom viewer links to export file
            xmlWriter.WriteStartElement("MyLinks")
            Dim vHasCustomLinks As Boolean = False
            For Each vAdditionalInfo As clsCCVInfo In Me.AdditionalInfos
                If vAdditionalInfo.Type <> "Link" Then Continue For
                If Not vHasCustomLinks Then
                    xmlWriter.WriteStartElement("CustomLinks")
                End If
                vHasCustomLinks = True
                xmlWriter.WriteStartElement("UserLink")
                xmlWriter.WriteAttributeString("URL", vAdditionalInfo.Value)
                xmlWriter.WriteAttributeString("Description", vAdditionalInfo.Name)
                xmlWriter.WriteAttributeString("Category", vAdditionalInfo.Category)
                xmlWriter.WriteEndElement()
            Next
            If vHasCustomLinks Then
                xmlWriter.WriteEndElement()
            End If
            xmlWriter.WriteEndElement()
        End If


        'Notes and miscellaneous infos
        xmlWriter.WriteElementString("Notes", Notes.Replace(Chr(13) & Chr(10), Chr(10)))

        ' Additional infos are optional and are skipped when empty, while meta infos go only to
        ' Viewer and Android.
        If bIncludeAdditionalInfos AndAlso AdditionalInfos.Count > 0 Then
            AdditionalInfos.WriteXML(xmlWriter, ExportType, False)
        End If

        If ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.Android Then
            If MetaInfos.Count > 0 Then
                MetaInfos.WriteXML(xmlWriter, ExportType, True)
            End If
        End If

        'Awards found
        If bAwardsInProfilerExport AndAlso Awards.Count > 0 Then
            Awards.WriteXML(xmlWriter)
        End If

        Tags.WriteXML(xmlWriter, ExportType)

        Locks.WriteXML(xmlWriter, ExportType)

        ' Covers are embedded as Base64 text with line breaks. A missing image file is skipped,
        ' but the Covers element is still written, possibly empty.
        If bIncludeCovers Then

            'Covers

            xmlWriter.WriteStartElement("Covers")

            If File.Exists(GetFrontCoverPath) Then
                XMLWriter.WriteElementString("Front", Convert.ToBase64String(File.ReadAllBytes(GetFrontCoverPath), Base64FormattingOptions.InsertLineBreaks))
            End If
            If File.Exists(GetBackCoverPath) Then
                XMLWriter.WriteElementString("Back", Convert.ToBase64String(File.ReadAllBytes(GetBackCoverPath), Base64FormattingOptions.InsertLineBreaks))
            End If

            xmlWriter.WriteEndElement()

        End If


        '20180525 make episodes optional
        If bIncludeEpisodes AndAlso Me.Episodes.Count > 0 Then
            ' Android receives only episode ID references, while the other formats get the full
            ' episode data through the collection's own writer.
            If ExportType <> clsCCVDB.CCVExportType.Android Then
                Me.Episodes.WriteXML(xmlWriter, ExportType, True)
            Else
                xmlWriter.WriteStartElement("Episodes")
                For Each vEpisode As clsCCVEpisode In Me.Episodes
                    xmlWriter.WriteStartElement("Episode")
                    xmlWriter.WriteAttributeString("ID", vEpisode.EpisodeID)
                    xmlWriter.WriteEndElement() 'Episode
                Next
                xmlWriter.WriteEndElement() 'Episodes
            End If
        End If

        ' Closes the DVD or Profile root opened at the start of the method.
        xmlWriter.WriteEndElement()

    End Sub

End Class
