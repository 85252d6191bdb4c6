' Keeps the SQLite-backed catalogue in step with in-memory retailers, aliases, profiles, episodes,
' TV shows and their child collections. Most writes delete the rows keyed by the owning ID and
' then insert fresh ones, so saving twice replaces rows instead of duplicating them. The profile
' and episode SaveToDB overloads fan out to the collection overloads, calling each only when its
' backing field is already set; a collection whose field is Nothing is skipped and its existing
' rows stay as they are. The removal methods delete child rows before the parent row and then
' update the cached lists reached through mDB. The caches Retailers, mCrosslinks and the Episodes
' properties are changed alongside the SQL so later reads agree with the database.
Imports System.Data
Imports System.Data.SQLite

Partial Public Class clsCCVDB


    ''' <summary>
    ''' Returns False with no SQL when the name is already a key in Retailers. Otherwise it inserts
    ''' the row as active and adds the same object to the cache, so a second AddRetailer("X", ...)
    ''' returns False without a database round trip.
    ''' </summary>
    Public Function AddRetailer(ByVal Name As String, ByVal Type As String, ByVal Website As String) As Boolean
        If Retailers.ContainsKey(Name) Then
            Return False
        Else
            ExecuteSQL("INSERT INTO Retailers (Name, Type, Website, IsActive) VALUES ('" & ReplaceApos(Name) & "', '" & ReplaceApos(Type) & "', '" & ReplaceApos(Website) & "', True)")
            Dim Retailer As New clsCCVRetailer
            Retailer.Name = Name
            Retailer.Type = Type
            Retailer.Website = Website
            Retailers.Add(Name, Retailer)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only drops the cached field; no query runs here.
    ''' </summary>
    Public Sub RereadRetailers()
        mRetailers = Nothing
    End Sub

    ''' <summary>
    ''' Stores an alias row for one birth year. Rows and mCrosslinks keys are scoped by year, and
    ''' the cache key is the lower-cased alias, a pipe and the year, for example "bob smith|1950".
    ''' Every insert goes to both the table and the cache, and RaiseEventSubInfo reports it as
    ''' "alias -&gt; common".
    ''' </summary>
    Public Sub AddAlias(ByVal CommonName As String, ByVal AliasName As String, ByVal BirthYear As Integer, Optional ByVal Comment As String = "")
        Dim DT As DataTable
        ' Empty names and an alias that equals the common name ignoring case are silently ignored.
        If CommonName = "" Or AliasName = "" Or AliasName.ToLower = CommonName.ToLower Then Exit Sub
        ' The crosslink cache must be loaded before the ContainsKey checks below can be used.
        If mCrosslinks Is Nothing Then mCrosslinks = CrossLinks
        ' Checks whether the given common name is itself stored as an alias for that year.
        DT = mDB.OpenRecordSet("SELECT AliasName, CommonName FROM Alias WHERE AliasName = '" & ReplaceApos(CommonName) & "' AND BirthYear = " & BirthYear)
        If DT.Rows.Count <> 0 Then
            ' Resolves one level of chaining: with B -> A already stored, AddAlias("B", "C", 1950)
            ' records C -> A rather than C -> B.
            CommonName = DT.Rows(0).Item("CommonName").ToString
            ' The new alias is skipped if it appears in either column for that year.
            DT = mDB.OpenRecordSet("SELECT AliasName, CommonName FROM Alias WHERE (AliasName = '" & ReplaceApos(AliasName) & "' OR CommonName = '" & ReplaceApos(AliasName) & "') AND BirthYear = " & BirthYear)
            ' Both the database and the cache must lack the key before inserting.
            If DT.Rows.Count = 0 And Not mCrosslinks.ContainsKey(LCase(AliasName) & "|" & BirthYear) Then
                mDB.ExecuteSQL("INSERT INTO Alias (AliasName, CommonName, BirthYear, Comment) VALUES ('" & ReplaceApos(AliasName) & "', '" & ReplaceApos(CommonName) & "', " & BirthYear & ", '" & ReplaceApos(Comment) & "')")
                mDB.RaiseEventSubInfo(AliasName & " -> " & CommonName)
                mCrosslinks.Add(LCase(AliasName) & "|" & BirthYear, CommonName)
            End If
        Else
            ' From here the common name is not an alias; if the new alias already has a row,
            ' nothing is added.
            DT = mDB.OpenRecordSet("SELECT AliasName, CommonName FROM Alias WHERE AliasName = '" & ReplaceApos(AliasName) & "' AND BirthYear = " & BirthYear)
            If DT.Rows.Count <> 0 Then Exit Sub
            ' Looks for rows where the new alias is already used as the common name.
            DT = mDB.OpenRecordSet("SELECT AliasName, CommonName FROM Alias WHERE CommonName = '" & ReplaceApos(AliasName) & "' AND BirthYear = " & BirthYear)
            If DT.Rows.Count <> 0 Then
                ' the alias is already there as common name for someone else - do we already have the other person as well then??????
                DT = mDB.OpenRecordSet("SELECT AliasName, CommonName FROM Alias WHERE AliasName = '" & ReplaceApos(CommonName) & "' AND BirthYear = " & BirthYear)
                ' The direction is reversed so the existing group keeps its root. With X -> B
                ' stored, AddAlias("A", "B", 1950) inserts A -> B, making A the alias and B the
                ' common name.
                If DT.Rows.Count = 0 Then
                    ' No, so add it as AliasName only
                    If mCrosslinks.ContainsKey(LCase(CommonName) & "|" & BirthYear) Then Exit Sub
                    mDB.ExecuteSQL("INSERT INTO Alias (AliasName, CommonName, BirthYear, Comment) VALUES ('" & ReplaceApos(CommonName) & "', '" & ReplaceApos(AliasName) & "', " & BirthYear & ", '" & ReplaceApos(Comment) & "')")
                    mDB.RaiseEventSubInfo(CommonName & " -> " & AliasName)
                    mCrosslinks.Add(LCase(CommonName) & "|" & BirthYear, AliasName)
                End If
            Else
                ' Neither name is known in either role, so the row goes in as given unless the
                ' cache already has it.
                If mCrosslinks.ContainsKey(LCase(AliasName) & "|" & BirthYear) Then Exit Sub
                mDB.ExecuteSQL("INSERT INTO Alias (AliasName, CommonName, BirthYear, Comment) VALUES ('" & ReplaceApos(AliasName) & "', '" & ReplaceApos(CommonName) & "', " & BirthYear & ", '" & ReplaceApos(Comment) & "')")
                mDB.RaiseEventSubInfo(AliasName & " -> " & CommonName)
                mCrosslinks.Add(LCase(AliasName) & "|" & BirthYear, CommonName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delegates to OpenDatabaseIntern with the second argument False and returns its result.
    ''' </summary>
    Public Function Open(ByVal FilePath As String) As Boolean
        Return OpenDatabaseIntern(FilePath, False)
    End Function

    ''' <summary>
    ''' Detaches the profile from its parent's in-memory BoxsetChilds before deleting rows and
    ''' dropping it from the profile cache.
    ''' </summary>
    Public Sub RemoveProfile(ByVal ProfileID As String)
        Dim P As clsCCVProfile
        Dim PID As String
        P = mDB.GetProfiles.ItemByID(ProfileID)
        If Not P Is Nothing Then
            PID = P.Parent
            ' An empty Parent means the profile is not a boxset child.
            If PID <> "" Then
                Dim PP As clsCCVProfile
                PP = mDB.GetProfiles.ItemByID(PID)
                If Not PP Is Nothing Then
                    PP.BoxsetChilds.Remove(P)
                End If
            End If
        End If
        ' Runs even when the profile was not found in the cache, so rows for an uncached ID are
        ' still deleted.
        RemoveProfileFromDatabase(ProfileID)
        mDB.GetProfiles.RemoveByID(ProfileID)
    End Sub

    ''' <summary>
    ''' Deletes the profile's rows from each child table, then the Profiles row last. In BoxSet only
    ''' rows naming this profile as ChildID are removed here.
    ''' </summary>
    Public Sub RemoveProfileFromDatabase(ByVal ProfileID As String)
        Dim PID As String = ReplaceApos(ProfileID)
        mDB.ExecuteSQL("DELETE FROM Tags WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM VideoFormat WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Studios WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM SRPInfo WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Reviews WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM PurchaseInfo WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Locks WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM LoanInfo WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM AdditionalInfo WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Genres WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Features WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Subtitles WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Events WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Discs WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM CastCrew WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM AudioFormats WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Profile2Episodes WHERE ProfileID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM BoxSet WHERE ChildID = '" & PID & "'")
        mDB.ExecuteSQL("DELETE FROM Profiles WHERE ProfileID = '" & PID & "'")
    End Sub

    ''' <summary>
    ''' Episode rows share the profile child tables, with the episode ID stored in their ProfileID
    ''' column. TVCastCrew and Profile2Episodes are keyed by EpisodeID, and the Episodes row is
    ''' deleted last.
    ''' </summary>
    Public Sub RemoveEpisode(ByVal EpisodeID As String)
        Dim EID As String = ReplaceApos(EpisodeID)
        mDB.ExecuteSQL("DELETE FROM Tags WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM VideoFormat WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Studios WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Reviews WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Locks WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM AdditionalInfo WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Genres WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Features WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Subtitles WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Events WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM TVCastCrew WHERE EpisodeID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM AudioFormats WHERE ProfileID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Profile2Episodes WHERE EpisodeID = '" & EID & "'")
        mDB.ExecuteSQL("DELETE FROM Episodes WHERE EpisodeID = '" & EID & "'")
        ' The episode may belong to any profile or show, so the cached Episodes on every profile
        ' and TV show are cleared. These loops use this instance's GetProfiles and GetTVShows,
        ' whereas the deletes above go through mDB.
        For Each P As clsCCVProfile In GetProfiles()
            P.Episodes = Nothing
        Next
        For Each T As clsCCVTVShow In GetTVShows()
            T.Episodes = Nothing
        Next
    End Sub

    ''' <summary>
    ''' The series must be present in mDB.GetTVShows, because TV.Episodes is read with no Nothing
    ''' check. Each episode goes through RemoveEpisode, then the TVSeries row is deleted and the
    ''' show leaves the cache.
    ''' </summary>
    Public Sub RemoveTVShow(ByVal SeriesID As String)
        Dim TV As clsCCVTVShow
        Dim E As clsCCVEpisodes
        TV = mDB.GetTVShows.ItemByID(SeriesID)
        ' Captured once before the loop; each RemoveEpisode call clears the Episodes property of
        ' every cached show.
        E = TV.Episodes
        For Each Episode As clsCCVEpisode In E
            mDB.RemoveEpisode(Episode.EpisodeID)
        Next
        mDB.ExecuteSQL("DELETE FROM TVSeries WHERE SeriesID = '" & ReplaceApos(SeriesID) & "'")
        mDB.GetTVShows.Remove(TV)
    End Sub

    ''' <summary>
    ''' Replaces the Profiles row, then rewrites only the child collections whose fields are set.
    ''' Child rows for unset collections are not deleted here, and the profile is marked as stored
    ''' at the end.
    ''' </summary>
    Public Sub SaveToDB(ByVal CCVProfile As clsCCVProfile)
        Dim [CType] As String
        mDB.ExecuteSQL("DELETE FROM Profiles WHERE ProfileID = '" & ReplaceApos(CCVProfile.ProfileID) & "'")

        ' Folds the slip cover flag into the stored case type: an empty CaseType becomes "Slip
        ' Cover", and "Keep Case" becomes "Keep Case, Slip Cover".
        [CType] = CCVProfile.CaseType
        If CCVProfile.SlipCover Then
            If [CType] = "" Then
                [CType] = "Slip Cover"
            Else
                [CType] &= ", Slip Cover"
            End If
        End If
        ' Edition is written to the Description column. Timestamps use "yyyy-MM-dd HH:mm:ss" and
        ' ReleaseDate uses "yyyy-MM-dd". ProductionYear, RunningTime, WishlistPriority and CountAs
        ' are inserted unquoted, and each text value passes through ReplaceApos.
        mDB.ExecuteSQL("INSERT INTO Profiles (ProfileID, Medium, Title, OriginalTitle, SortTitle, OriginalSortTitle, [Description], ColNo, ColType, UPC, ProfileTimestamp, Rating, ProdYear, Released, Runtime, CaseType, Overview, Notes, Eastereggs, LastEdited, WishListPriority, DataSource, Locality, CountryOfOrigin, MD5, RatingSystem, RatingDetails, CountAs, CustomTitle, CustomSortTitle) VALUES ('" & ReplaceApos(CCVProfile.ProfileID) & "', '" & ReplaceApos(CCVProfile.MediaType) & "', '" & ReplaceApos(CCVProfile.Title) & "', '" & ReplaceApos(CCVProfile.OriginalTitle) & "', '" & ReplaceApos(CCVProfile.SortTitle) & "', '" & ReplaceApos(CCVProfile.OriginalSortTitle) & "', '" & ReplaceApos(CCVProfile.Edition) & "', '" & ReplaceApos(CCVProfile.CollectionNumber) & "', '" & ReplaceApos(CCVProfile.CollectionType) & "', '" & ReplaceApos(CCVProfile.UPC) & "', '" & CCVProfile.ProfileTimestamp.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & ReplaceApos(CCVProfile.Rating.Rating) & "', " & CCVProfile.ProductionYear & ", '" & CCVProfile.ReleaseDate.ToString("yyyy-MM-dd") & "', " & CCVProfile.RunningTime & ", '" & ReplaceApos([CType]) & "', '" & ReplaceApos(CCVProfile.Overview) & "', '" & ReplaceApos(CCVProfile.Notes) & "', '" & ReplaceApos(CCVProfile.Eastereggs) & "', '" & CCVProfile.LastEdited.ToString("yyyy-MM-dd HH:mm:ss") & "', " & CCVProfile.WishlistPriority & ", '" & ReplaceApos(CCVProfile.DataSource) & "', '" & ReplaceApos(CCVProfile.Locality) & "', '" & ReplaceApos(CCVProfile.CountryOfOrigin) & "', '" & ReplaceApos(CCVProfile.MD5) & "', '" & ReplaceApos(CCVProfile.Rating.RatingSystem) & "', '" & ReplaceApos(CCVProfile.Rating.RatingDetails) & "', " & CCVProfile.CountAs & ", '" & ReplaceApos(CCVProfile.CustomTitle) & "', '" & ReplaceApos(CCVProfile.CustomSortTitle) & "')")
        If Not CCVProfile.mAudioTracks Is Nothing Then
            SaveToDB(CCVProfile.AudioTracks, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mBoxsetChilds Is Nothing Then
            SaveToDB(CCVProfile.BoxsetChilds, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mCast Is Nothing Then
            ' Profile cast and crew pass False as the third argument; the episode overload passes
            ' True for the same collections.
            SaveToDB(CCVProfile.Cast, CCVProfile.ProfileID, False)
        End If
        If Not CCVProfile.mCrew Is Nothing Then
            SaveToDB(CCVProfile.Crew, CCVProfile.ProfileID, False)
        End If
        If Not CCVProfile.mDiscs Is Nothing Then
            SaveToDB(CCVProfile.Discs, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mEvents Is Nothing Then
            SaveToDB(CCVProfile.Events, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mFeatures Is Nothing Then
            SaveToDB(CCVProfile.Features, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mGenres Is Nothing Then
            SaveToDB(CCVProfile.Genres, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mAdditionalInfos Is Nothing Then
            SaveToDB(CCVProfile.AdditionalInfos, CCVProfile.ProfileID, False)
        End If
        If Not CCVProfile.mMetaInfos Is Nothing Then
            ' MetaInfos use the same overload as AdditionalInfos, differing only in the True flag.
            SaveToDB(CCVProfile.MetaInfos, CCVProfile.ProfileID, True)
        End If
        If Not CCVProfile.mLoanInfo Is Nothing Then
            SaveToDB(CCVProfile.LoanInfo, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mLocks Is Nothing Then
            SaveToDB(CCVProfile.Locks, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mPurchaseInfo Is Nothing Then
            SaveToDB(CCVProfile.PurchaseInfo, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mRegions Is Nothing Then
            SaveToDB(CCVProfile.Regions, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mReview Is Nothing Then
            SaveToDB(CCVProfile.Review, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mSRPInfo Is Nothing Then
            SaveToDB(CCVProfile.SRPInfo, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mStudios Is Nothing Then
            SaveToDB(CCVProfile.Studios, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mSubtitles Is Nothing Then
            SaveToDB(CCVProfile.Subtitles, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mTags Is Nothing Then
            SaveToDB(CCVProfile.Tags, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mVideoFormat Is Nothing Then
            SaveToDB(CCVProfile.VideoFormat, CCVProfile.ProfileID)
        End If
        If Not CCVProfile.mEpisodes Is Nothing Then
            ' Episodes use the overload that takes the owning profile first.
            SaveToDB(CCVProfile, CCVProfile.Episodes)
        End If
        CCVProfile.mIsInDb = True
    End Sub

    ''' <summary>
    ''' Gives the episode an ID if it has none, replaces its Episodes row, rewrites its set child
    ''' collections, and then re-saves each parent profile.
    ''' </summary>
    Public Sub SaveToDB(ByVal CCVEpisode As clsCCVEpisode)
        If CCVEpisode.EpisodeID = "" Then
            ' The ID is SeriesID, Season and the episode number padded to two digits: SeriesID
            ' "S1", Season "2" and EpisodeNumber 5 give "S1205", while number 12 stays "12".
            CCVEpisode.EpisodeID = CCVEpisode.SeriesID & CCVEpisode.Season & CCVEpisode.EpisodeNumber.ToString.PadLeft(2, "0"c)
            Dim DT As DataTable
            DT = mDB.OpenRecordSet("SELECT EpisodeID FROM Episodes WHERE EpisodeID = '" & ReplaceApos(CCVEpisode.EpisodeID) & "'")
            ' If that ID is taken, it falls back to "CCV" plus a random non-negative integer,
            ' drawing again until no Episodes row has the ID.
            If DT.Rows.Count > 0 Then
                Dim R As New Random
                CCVEpisode.EpisodeID = "CCV" & R.Next
                If IsNothing(mDB) = False Then
                    DT = mDB.OpenRecordSet("SELECT * FROM Episodes WHERE EpisodeID = '" & ReplaceApos(CCVEpisode.EpisodeID) & "'")
                    Do While DT.Rows.Count > 0
                        CCVEpisode.EpisodeID = "CCV" & R.Next
                        DT = mDB.OpenRecordSet("SELECT * FROM Episodes WHERE EpisodeID = '" & ReplaceApos(CCVEpisode.EpisodeID) & "'")
                    Loop
                End If
            End If
        End If
        ' Deleting first makes the insert a replace, both for a reused ID and for a fresh one.
        mDB.ExecuteSQL("DELETE FROM Episodes WHERE EpisodeID = '" & ReplaceApos(CCVEpisode.EpisodeID) & "'")
        ' EpisodeNo is stored as the padded text, for example "05", not as a number.
        mDB.ExecuteSQL("INSERT INTO Episodes (EpisodeID, EpisodeTitle, EpisodeOriginalTitle, EpisodeNo, Season, Rating, Airdate, Runtime, SeriesID, Overview, Notes, RatingSystem, RatingDetails) VALUES ('" & ReplaceApos(CCVEpisode.EpisodeID) & "', '" & ReplaceApos(CCVEpisode.Title) & "', '" & ReplaceApos(CCVEpisode.OriginalTitle) & "', '" & ReplaceApos(CCVEpisode.EpisodeNumber.ToString.PadLeft(2, "0"c)) & "', '" & ReplaceApos(CCVEpisode.Season) & "', '" & ReplaceApos(CCVEpisode.Rating.Rating) & "', '" & CCVEpisode.AirDate.ToString("yyyy-MM-dd") & "', " & CCVEpisode.RunningTime & ", '" & ReplaceApos(CCVEpisode.SeriesID) & "', '" & ReplaceApos(CCVEpisode.Overview) & "', '" & ReplaceApos(CCVEpisode.Notes) & "', '" & ReplaceApos(CCVEpisode.Rating.RatingSystem) & "', '" & ReplaceApos(CCVEpisode.Rating.RatingDetails) & "')")
        If Not CCVEpisode.mAudioTracks Is Nothing Then
            SaveToDB(CCVEpisode.AudioTracks, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mCast Is Nothing Then
            SaveToDB(CCVEpisode.Cast, CCVEpisode.EpisodeID, True)
        End If
        If Not CCVEpisode.mCrew Is Nothing Then
            SaveToDB(CCVEpisode.Crew, CCVEpisode.EpisodeID, True)
        End If
        If Not CCVEpisode.mEvents Is Nothing Then
            SaveToDB(CCVEpisode.Events, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mFeatures Is Nothing Then
            SaveToDB(CCVEpisode.Features, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mGenres Is Nothing Then
            SaveToDB(CCVEpisode.Genres, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mAdditionalInfos Is Nothing Then
            SaveToDB(CCVEpisode.AdditionalInfos, CCVEpisode.EpisodeID, False)
        End If
        If Not CCVEpisode.mLocks Is Nothing Then
            SaveToDB(CCVEpisode.Locks, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mReview Is Nothing Then
            SaveToDB(CCVEpisode.Review, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mStudios Is Nothing Then
            SaveToDB(CCVEpisode.Studios, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mSubtitles Is Nothing Then
            SaveToDB(CCVEpisode.Subtitles, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mTags Is Nothing Then
            SaveToDB(CCVEpisode.Tags, CCVEpisode.EpisodeID)
        End If
        If Not CCVEpisode.mVideoFormat Is Nothing Then
            SaveToDB(CCVEpisode.VideoFormat, CCVEpisode.EpisodeID)
        End If
        ' Each ID in Parents must resolve to a cached profile. Each parent gets LastEdited set to
        ' Now and is saved again through its own Save method.
        CCVEpisode.mIsInDB = True
        Dim P As clsCCVProfile
        For Each s As String In CCVEpisode.Parents
            P = mDB.GetProfiles.ItemByID(s)
            P.LastEdited = Now()
            P.Save()
        Next
    End Sub

    ''' <summary>
    ''' Replaces all audio rows for the owner. OrderPos follows collection order starting at 1, so
    ''' three tracks are stored as 1, 2 and 3.
    ''' </summary>
    Public Sub SaveToDB(ByVal CCVAudioTracks As clsCCVAudioTracks, ByVal ProfileID As String)
        mDB.ExecuteSQL("DELETE FROM AudioFormats WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")
        Dim X As Integer = 1
        For Each AT As clsCCVAudioTrack In CCVAudioTracks
            mDB.ExecuteSQL("INSERT INTO AudioFormats(ProfileID, OrderPos, [Language], [Compression], Channels) VALUES ('" & ReplaceApos(ProfileID) & "', " & X & ", '" & ReplaceApos(AT.Language) & "', '" & ReplaceApos(AT.Compression) & "', '" & ReplaceApos(AT.Channels) & "')")
            X = X + 1
        Next
    End Sub

    ''' <summary>
    ''' The delete matches only the given award name and year, but each row is inserted with the
    ''' award object's own AwardName and AwardYear. Won is written through ConvertBooleanToString,
    ''' unquoted.
    ''' </summary>
    Public Sub SaveToDB(ByVal CCVAwards As clsCCVAwards, ByVal AwardName As String, ByVal AwardYear As Integer)
        mDB.ExecuteSQL("DELETE FROM Awards WHERE Award = '" & ReplaceApos(AwardName) & "' AND Year = " & AwardYear)
        For Each A As clsCCVAward In CCVAwards
            mDB.ExecuteSQL("INSERT INTO Awards(Award, [Year], Category, MovieTitle, MovieYear, Nominee, Won) VALUES ('" & ReplaceApos(A.AwardName) & "', " & A.AwardYear & ", '" & ReplaceApos(A.Category) & "', '" & ReplaceApos(A.MovieTitle) & "', " & A.MovieYear & ", '" & ReplaceApos(A.GetNomineeString) & "', " & ConvertBooleanToString(A.HasWon) & ")")
        Next
    End Sub

    ''' <summary>
    ''' Clears every year of the named award, then each award writes its own row through AddToDB.
    ''' </summary>
    Public Sub SaveToDB(ByVal CCVAwards As clsCCVAwards, ByVal AwardName As String)
        mDB.ExecuteSQL("DELETE FROM Awards WHERE Award = '" & ReplaceApos(AwardName) & "'")
        For Each A As clsCCVAward In CCVAwards
            A.AddToDB()
        Next
    End Sub

    ''' <summary>
    ''' Replaces the boxset's membership with one row per child, keyed by the boxset's ProfileID and
    ''' the child's ProfileID.
    ''' </summary>
    Public Sub SaveToDB(ByVal CCVBoxset As clsCCVBoxset, ByVal ProfileID As String)
        mDB.ExecuteSQL("DELETE FROM BoxSet WHERE BoxSetID = '" & ReplaceApos(ProfileID) & "'")
        For Each P As clsCCVProfile In CCVBoxset
            mDB.ExecuteSQL("INSERT INTO BoxSet(BoxSetID, ChildID) VALUES ('" & ReplaceApos(ProfileID) & "', '" & ReplaceApos(P.ProfileID) & "')")
        Next
    End Sub

End Class
