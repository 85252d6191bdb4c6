' Writes a catalogue profile's parts into database tables through the shared mDB object. Each
' SaveToDB overload takes one kind of data (episode links, credits, discs, events, tags, video
' format, saved queries, TV series and so on), builds SQL text by concatenation and runs it with
' mDB.ExecuteSQL. Most overloads replace data: they first delete every row for the key and then
' insert one row per item, so saving again does not duplicate rows. Text values go through
' ReplaceApos and booleans through ConvertBooleanToString before being placed in the statement.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices


Partial Public Class clsCCVDB

  ''' <summary>
  ''' Rewrites the profile-to-episode link table for one profile, one row per episode in the
  ''' collection.
  ''' </summary>
  Public Sub SaveToDB(CCVProfile As clsCCVProfile, CCVEpisodes As clsCCVEpisodes)
    ' Deleting all links first means episodes dropped from the collection also lose their link
    ' row; an empty collection leaves the profile with no links.
    mDB.ExecuteSQL("DELETE FROM Profile2Episodes WHERE ProfileID = '" & ReplaceApos(CCVProfile.ProfileID) & "'")

    For Each lEpisode As clsCCVEpisode In CCVEpisodes
      mDB.ExecuteSQL("INSERT INTO Profile2Episodes(ProfileID, EpisodeID) VALUES ('" & ReplaceApos(CCVProfile.ProfileID) & "', '" & ReplaceApos(lEpisode.EpisodeID) & "')")
    Next
  End Sub

  ''' <summary>
  ''' Saves either the cast list or the crew list, chosen by CCVCredits.IsCast, into TVCastCrew when
  ''' IsEpisode is set (ProfileID then holds the episode key) or CastCrew otherwise.
  ''' </summary>
  Public Sub SaveToDB(CCVCredits As clsCCVCredits, ProfileID As String, IsEpisode As Boolean)
    If IsEpisode Then
      ' The delete also filters on IsCast, so saving the cast leaves the stored crew rows
      ' untouched and the other way round.
      mDB.ExecuteSQL("DELETE FROM TVCastCrew WHERE EpisodeID = '" & ReplaceApos(ProfileID) & "' AND IsCast = " & ConvertBooleanToString(CCVCredits.IsCast))
    Else
      mDB.ExecuteSQL("DELETE FROM CastCrew WHERE ProfileID = '" & ReplaceApos(ProfileID) & "' AND IsCast = " & ConvertBooleanToString(CCVCredits.IsCast))
    End If

    ' Position starts at 1 and counts every credit in enumeration order, divider rows included.
    Dim iPosition As Integer = 1
    ' Name of the current divider group; blank roles inside a group inherit it.
    Dim sDivGroup As String = ""

    For Each lCredit As clsCCVCredit In CCVCredits
      ' Any role starting with "[Div" ends the current group, so a group lasts only until the next
      ' divider of any kind.
      If lCredit.Role.StartsWith("[Div") Then sDivGroup = ""
      If (lCredit.Role = "[DivGroup]") Then sDivGroup = lCredit.FullName
      ' Example: a credit with Role "[DivGroup]" and FullName "Stunts" followed by a credit with
      ' Role "" gives the second credit Role "Stunts". The credit object itself is changed, so the
      ' caller's collection sees the new role.
      If (sDivGroup <> "" And lCredit.Role = "") Then lCredit.Role = sDivGroup


      ' The episode table has an extra IsRegular column; otherwise the two inserts write the same
      ' values.
      If (IsEpisode) Then
        mDB.ExecuteSQL("INSERT INTO TVCastCrew ([Name], Role, [Position], EpisodeID, BirthYear, IsUncredited, IsVoice, IsRegular, IsCreditOnly, IsCast, DubbingArtist) VALUES ('" & _
                                 ReplaceApos(lCredit.FullName) & "', '" & _
                                 ReplaceApos(lCredit.Role) & "', " & _
                                 iPosition & ", '" & _
                                 ReplaceApos(ProfileID) & "', " & _
                                 lCredit.BirthYear & ", " & _
                                 ConvertBooleanToString(lCredit.IsUncredited) & ", " & _
                                 ConvertBooleanToString(lCredit.IsVoice) & ", " & _
                                 ConvertBooleanToString(lCredit.IsRegular) & ", " & _
                                 ConvertBooleanToString(lCredit.IsCreditOnly) & ", " & _
                                 ConvertBooleanToString(CCVCredits.IsCast) & ", '" & _
                                 ReplaceApos(lCredit.DubbingArtist) & "')")
      Else
        mDB.ExecuteSQL("INSERT INTO CastCrew ([Name], Role, [Position], ProfileID, BirthYear, IsUncredited, IsVoice, IsCreditOnly, IsCast, DubbingArtist) VALUES ('" & _
                                 ReplaceApos(lCredit.FullName) & "', '" & _
                                 ReplaceApos(lCredit.Role) & "', " & _
                                 iPosition & ", '" & _
                                 ReplaceApos(ProfileID) & "', " & _
                                 lCredit.BirthYear & ", " & _
                                 ConvertBooleanToString(lCredit.IsUncredited) & ", " & _
                                 ConvertBooleanToString(lCredit.IsVoice) & ", " & _
                                 ConvertBooleanToString(lCredit.IsCreditOnly) & ", " & _
                                 ConvertBooleanToString(CCVCredits.IsCast) & ", '" & _
                                 ReplaceApos(lCredit.DubbingArtist) & "')")
      End If
      ' Divider rows are inserted too, so they also use up a position number.
      iPosition += 1
    Next
  End Sub

  ''' <summary>
  ''' Disc numbers are not read from the discs: they come from the collection order, starting at 1.
  ''' </summary>
  Public Sub SaveToDB(CCVDiscs As clsCCVDiscs, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Discs WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")
    Dim iDisc As Integer = 1

    For Each lDisc As clsCCVDisc In CCVDiscs
      ' Side A values go into the unsuffixed columns (Description, DualLayered) and side B values
      ' into the SideB columns.
      mDB.ExecuteSQL("INSERT INTO Discs (ProfileID, DiscNo, Description, DiscIDSideA, LabelSideA, DescriptionSideB, DiscIDSideB, LabelSideB, DualSided, DualLayered, DualLayeredSideB, Flipper, Location, Slot) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', " & _
                               iDisc.ToString & ", '" & _
                               ReplaceApos(lDisc.DescriptionA) & "', '" & _
                               ReplaceApos(lDisc.DiscIDA) & "', '" & _
                               ReplaceApos(lDisc.LabelA) & "', '" & _
                               ReplaceApos(lDisc.DescriptionB) & "', '" & _
                               ReplaceApos(lDisc.DiscIDB) & "', '" & _
                               ReplaceApos(lDisc.LabelB) & "', " & _
                               ConvertBooleanToString(lDisc.DualSided) & ", " & _
                               ConvertBooleanToString(lDisc.DualLayeredA) & ", " & _
                               ConvertBooleanToString(lDisc.DualLayeredB) & ", " & _
                               ConvertBooleanToString(lDisc.Flipper) & ", '" & _
                               ReplaceApos(lDisc.Location) & "', '" & _
                               ReplaceApos(lDisc.Slot) & "')")

      iDisc += 1
    Next
  End Sub

  ''' <summary>
  ''' Rewrites the event history of a profile, keeping each event's own EventID.
  ''' </summary>
  Public Sub SaveToDB(CCVEvents As clsCCVEvents, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Events WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lEvent As clsCCVEvent In CCVEvents
      ' An EventID of 0 marks an event that has none yet; SetNewID gives it one on the object
      ' before the row is written, so later saves reuse that ID.
      If lEvent.EventID = 0 Then
        lEvent.SetNewID()
      End If
      ' The timestamp goes in as text with a 24-hour clock, for example "2020-01-31 14:05:09".
      mDB.ExecuteSQL("INSERT INTO Events (EventID, ProfileID, UserID, EventType, EventTimeStamp, Comment) VALUES (" & _
                               lEvent.EventID & ", '" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(lEvent.User.Name) & "', '" & _
                               ReplaceApos(lEvent.EventType) & "', '" & _
                               lEvent.Timestamp.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & _
                               ReplaceApos(lEvent.Comment) & "')")
    Next
  End Sub

  ''' <summary>
  ''' Features, genres, locks and subtitles are plain string lists, each stored as one row per
  ''' string under the profile.
  ''' </summary>
  Public Sub SaveToDB(CCVFeatures As clsCCVFeatures, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Features WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lFeature As String In CCVFeatures
      mDB.ExecuteSQL("INSERT INTO Features (ProfileID, Feature) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(lFeature) & "')")
    Next
  End Sub

  Public Sub SaveToDB(CCVGenres As clsCCVGenres, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Genres WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lGenre As String In CCVGenres
      mDB.ExecuteSQL("INSERT INTO Genres (ProfileID, Genre) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(lGenre) & "')")
    Next
  End Sub

  ''' <summary>
  ''' IsMetaInfo picks the target table: MetaInfo keeps only name and value, while AdditionalInfo
  ''' also stores the type and category of each entry.
  ''' </summary>
  Public Sub SaveToDB(CCVInfos As clsCCVInfos, ProfileID As String, IsMetaInfo As Boolean)
    If IsMetaInfo Then
      mDB.ExecuteSQL("DELETE FROM MetaInfo WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")
    Else
      mDB.ExecuteSQL("DELETE FROM AdditionalInfo WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")
    End If


    For Each lInfo As clsCCVInfo In CCVInfos
      If IsMetaInfo Then
        mDB.ExecuteSQL("INSERT INTO MetaInfo (ProfileID, InfoName, InfoValue) VALUES ('" & _
                                 ReplaceApos(ProfileID) & "', '" & _
                                 ReplaceApos(lInfo.Name) & "', '" & _
                                 ReplaceApos(lInfo.Value) & "')")
      Else
        ' Type and Category are written only on this branch and are dropped for meta entries.
        mDB.ExecuteSQL("INSERT INTO AdditionalInfo (ProfileID, InfoName, InfoValue, InfoType, InfoCategory) VALUES ('" & _
                                 ReplaceApos(ProfileID) & "', '" & _
                                 ReplaceApos(lInfo.Name) & "', '" & _
                                 ReplaceApos(lInfo.Value) & "', '" & _
                                 ReplaceApos(lInfo.Type) & "', '" & _
                                 ReplaceApos(lInfo.Category) & "')")
      End If
    Next
  End Sub

  ''' <summary>
  ''' Stores at most one loan row; the borrower is written by user name into the UserID column.
  ''' </summary>
  Public Sub SaveToDB(CCVLoanInfo As clsCCVLoanInfo, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM LoanInfo WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    ' A LoanDue equal to the sentinel date compared here counts as "not loaned": the old row is
    ' still deleted but no new row is inserted.
    If CCVLoanInfo.LoanDue <> #12/30/1899# Then
      mDB.ExecuteSQL("INSERT INTO LoanInfo (ProfileID, UserID, LoanedDue) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(CCVLoanInfo.User.Name) & "', '" & _
                               CCVLoanInfo.LoanDue.ToString("yyyy-MM-dd") & "')")
    End If
  End Sub

  Public Sub SaveToDB(CCVLocks As clsCCVLocks, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Locks WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lLock As String In CCVLocks
      mDB.ExecuteSQL("INSERT INTO Locks (ProfileID, LockName) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(lLock) & "')")
    Next
  End Sub

  ''' <summary>
  ''' Stores at most one purchase row, and none when PurchaseDate equals the sentinel date; the
  ''' delete runs either way.
  ''' </summary>
  Public Sub SaveToDB(CCVPurchaseInfo As clsCCVPurchaseInfo, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM PurchaseInfo WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    If CCVPurchaseInfo.PurchaseDate <> #12/30/1899# Then
      ' A gift row also stores who it came from; the IsGift literal is written directly instead of
      ' through ConvertBooleanToString.
      If CCVPurchaseInfo.IsGift = False Then
        mDB.ExecuteSQL("INSERT INTO PurchaseInfo (ProfileID, Price, CurrencyID, PurchaseDate, PurchasePlace, IsGift) VALUES ('" & _
                                 ReplaceApos(ProfileID) & "', '" & _
                                 CCVPurchaseInfo.Price & "', '" & _
                                 ReplaceApos(CCVPurchaseInfo.Currency.ID) & "', '" & _
                                 CCVPurchaseInfo.PurchaseDate.ToString("yyyy-MM-dd") & "', '" & _
                                 ReplaceApos(CCVPurchaseInfo.PurchasePlace.Name) & "', false)")
      Else
        mDB.ExecuteSQL("INSERT INTO PurchaseInfo (ProfileID, Price, CurrencyID, PurchaseDate, PurchasePlace, IsGift, ReceivedFrom) VALUES ('" & _
                                 ReplaceApos(ProfileID) & "', '" & _
                                 CCVPurchaseInfo.Price & "', '" & _
                                 ReplaceApos(CCVPurchaseInfo.Currency.ID) & "', '" & _
                                 CCVPurchaseInfo.PurchaseDate.ToString("yyyy-MM-dd") & "', '" & _
                                 ReplaceApos(CCVPurchaseInfo.PurchasePlace.Name) & "', true, '" & _
                                 ReplaceApos(CCVPurchaseInfo.ReceivedFrom.Name) & "')")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Regions are integers, so they go into the statement unquoted.
  ''' </summary>
  Public Sub SaveToDB(CCVRegions As clsCCVRegions, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Regions WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lRegion As Integer In CCVRegions
      mDB.ExecuteSQL("INSERT INTO Regions (ProfileID, Region) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', " & _
                               lRegion & ")")
    Next
  End Sub

  ''' <summary>
  ''' Always writes exactly one review row, even when every score is zero.
  ''' </summary>
  Public Sub SaveToDB(CCVReview As clsCCVReview, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Reviews WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")
    mDB.ExecuteSQL("INSERT INTO Reviews (ProfileID, Film, Video, Audio, Extras) VALUES ('" & _
                             ReplaceApos(ProfileID) & "', " & _
                             CCVReview.Film & ", " & _
                             CCVReview.Video & ", " & _
                             CCVReview.Audio & ", " & _
                             CCVReview.Extras & ")")
  End Sub

  ''' <summary>
  ''' Without a currency the existing row is still removed, so the profile ends up with no SRP row.
  ''' </summary>
  Public Sub SaveToDB(CCVSRPInfo As clsCCVSRPInfo, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM SRPInfo WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    If IsNothing(CCVSRPInfo.Currency) Then
      Exit Sub
    End If

    mDB.ExecuteSQL("INSERT INTO SRPInfo (ProfileID, CurrencyID, SRPValue) VALUES ('" & _
                             ReplaceApos(ProfileID) & "', '" & _
                             ReplaceApos(CCVSRPInfo.Currency.ID) & "', '" & _
                             CCVSRPInfo.SRPValue & "')")
  End Sub

  ''' <summary>
  ''' Each studio row keeps its type text next to the name, in the bracketed Type column.
  ''' </summary>
  Public Sub SaveToDB(CCVStudios As clsCCVStudios, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Studios WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lStudio As clsCCVStudio In CCVStudios
      mDB.ExecuteSQL("INSERT INTO Studios (ProfileID, Studio, [Type]) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(lStudio.Name) & "', '" & _
                               ReplaceApos(lStudio.Type) & "')")
    Next
  End Sub

  Public Sub SaveToDB(CCVSubtitles As clsCCVSubtitles, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Subtitles WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lSubtitle As String In CCVSubtitles
      mDB.ExecuteSQL("INSERT INTO Subtitles (ProfileID, Subtitle) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(lSubtitle) & "')")
    Next
  End Sub

  ''' <summary>
  ''' Saves each query without clearing the table first.
  ''' </summary>
  Public Sub SaveToDB(CCVSQLQueries As clsCCVSQLQueries)
    SaveToDB(CCVSQLQueries, False)
  End Sub

  ''' <summary>
  ''' With DeleteAllOld the whole SQLQueries table is emptied first, so queries missing from the
  ''' collection are removed; without it, those queries stay.
  ''' </summary>
  Public Sub SaveToDB(CCVSQLQueries As clsCCVSQLQueries, DeleteAllOld As Boolean)
    If (DeleteAllOld) Then
      mDB.ExecuteSQL("DELETE * FROM SQLQueries")
    End If

    For Each lSQLQuery As clsCCVSQLQuery In CCVSQLQueries
      SaveToDB(lSQLQuery)
    Next
  End Sub

  ''' <summary>
  ''' Queries are keyed by Name: a query with an existing name replaces the stored one.
  ''' </summary>
  Public Sub SaveToDB(CCVSQLQuery As clsCCVSQLQuery)
    mDB.ExecuteSQL("DELETE FROM SQLQueries WHERE Name = '" & ReplaceApos(CCVSQLQuery.Name) & "'")
    mDB.ExecuteSQL("INSERT INTO SQLQueries (Name, SQLStatement, IsFilter) VALUES ('" & _
                             ReplaceApos(CCVSQLQuery.Name) & "', '" & _
                             ReplaceApos(CCVSQLQuery.Statement) & "', " & _
                             ConvertBooleanToString(CCVSQLQuery.IsFilter) & ")")
  End Sub

  ''' <summary>
  ''' Both the short tag name and its full name are stored.
  ''' </summary>
  Public Sub SaveToDB(CCVTags As clsCCVTags, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM Tags WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")

    For Each lTag As clsCCVTag In CCVTags
      mDB.ExecuteSQL("INSERT INTO Tags (ProfileID, TagName, FullyQualifiedName) VALUES ('" & _
                               ReplaceApos(ProfileID) & "', '" & _
                               ReplaceApos(lTag.Name) & "', '" & _
                               ReplaceApos(lTag.FullName) & "')")
    Next
  End Sub

  ''' <summary>
  ''' Always writes exactly one video format row per profile.
  ''' </summary>
  Public Sub SaveToDB(CCVVideoFormat As clsCCVVideoFormat, ProfileID As String)
    mDB.ExecuteSQL("DELETE FROM VideoFormat WHERE ProfileID = '" & ReplaceApos(ProfileID) & "'")
    ' Some values go into columns with other names: Widescreen into LetterBox and Anamorphic into
    ' F16X9.
    mDB.ExecuteSQL("INSERT INTO VideoFormat (ProfileID, AspectRatio, LetterBox, PanAndScan, FullFrame, F16X9, VideoStandard, Color, Dim2D, Dim3DAnaglyph, Dim3DBluRay) VALUES ('" & _
                             ReplaceApos(ProfileID) & "', '" & _
                             ReplaceApos(CCVVideoFormat.AspectRatio) & "', " & _
                             ConvertBooleanToString(CCVVideoFormat.Widescreen) & ", " & _
                             ConvertBooleanToString(CCVVideoFormat.PanAndScan) & ", " & _
                             ConvertBooleanToString(CCVVideoFormat.FullFrame) & ", " & _
                             ConvertBooleanToString(CCVVideoFormat.Anamorphic) & ", '" & _
                             ReplaceApos(CCVVideoFormat.VideoStandard) & "', '" & _
                             ReplaceApos(CCVVideoFormat.Color) & "', " & _
                             ConvertBooleanToString(CCVVideoFormat.Is2D) & ", " & _
                             ConvertBooleanToString(CCVVideoFormat.Is3DAnaglyph) & ", " & _
                             ConvertBooleanToString(CCVVideoFormat.Is3DBluRay) & ")")
  End Sub

  ''' <summary>
  ''' Saves one TV series row, first creating a SeriesID when the show has none.
  ''' </summary>
  Public Sub SaveToDB(CCVTVShow As clsCCVTVShow)
    ' A new key is built from the original title, or from the title when there is no original
    ' title.
    If (CCVTVShow.SeriesID = "") Then
      If (CCVTVShow.OriginalTitle <> "") Then
        CCVTVShow.SeriesID = "Key_" & CCVTVShow.OriginalTitle
      Else
        CCVTVShow.SeriesID = "Key_" & CCVTVShow.Title
      End If
      ' Spaces are removed: Title "My Show" with no original title gives "Key_MyShow".
      CCVTVShow.SeriesID = CCVTVShow.SeriesID.Replace(" ", "")

      ' The lookup makes sure the generated key is not already taken by another series.
      Dim DBRS As DataTable = mDB.OpenRecordSet("SELECT SeriesID FROM TVSeries WHERE SeriesID = '" & ReplaceApos(CCVTVShow.SeriesID) & "'")
      If (DBRS.Rows.Count > 0) Then
        ' Clashes are settled by adding digits: "Key_MyShow" taken gives "Key_MyShow1", and if
        ' that is taken too the loop appends "2" until no row matches ("Key_MyShow12",
        ' "Key_MyShow122", ...).
        CCVTVShow.SeriesID += "1"
        If Not IsNothing(mDB) Then
          DBRS = mDB.OpenRecordSet("SELECT SeriesID FROM TVSeries WHERE SeriesID = '" & ReplaceApos(CCVTVShow.SeriesID) & "'")
          While (DBRS.Rows.Count > 0)
            CCVTVShow.SeriesID += "2"
            DBRS = mDB.OpenRecordSet("SELECT SeriesID FROM TVSeries WHERE SeriesID = '" & ReplaceApos(CCVTVShow.SeriesID) & "'")
          End While
        End If
      End If
    End If

    ' When the key was given, this replaces the stored series; when it was just generated, no row
    ' matches and nothing is deleted.
    mDB.ExecuteSQL("DELETE FROM TVSeries WHERE SeriesID = '" & ReplaceApos(CCVTVShow.SeriesID) & "'")

    ' The generated SeriesID is also kept on the CCVTVShow object, so a later save of the same
    ' show reuses it instead of creating a new key.
    Dim SQLInsert As String = "INSERT INTO TVSeries (SeriesID, OriginalTitle, Title, SortTitle, OriginalSortTitle, IsConcluded) " & _
                              "Values ('" & ReplaceApos(CCVTVShow.SeriesID) & "', '" & _
                                     ReplaceApos(CCVTVShow.OriginalTitle) & "', '" & _
                                     ReplaceApos(CCVTVShow.Title) & "', '" & _
                                     ReplaceApos(CCVTVShow.SortTitle) & "', '" & _
                                     ReplaceApos(CCVTVShow.OriginalSortTitle) & "', " & _
                                     ConvertBooleanToString(CCVTVShow.IsConcluded) & ")"
    mDB.ExecuteSQL(SQLInsert)
  End Sub

End Class
