' Holds the in-memory list of profiles and fills their dependent data from database tables:
' box-set links, cast and crew credits, events, discs and episode assignments. Each loader reads
' rows ordered by profile ID and looks the profile up case-insensitively by ID. It replaces that
' profile's child collection when a new ID starts and appends the following rows to it.
' InitAllBoxsets also deletes BoxSet rows whose child or box-set profile is not loaded. A nested
' comparer orders profiles by a fallback chain of titles for SortByTitle, and WriteXML wraps each
' profile's own export in one root element while reporting progress through mDB.
Imports System.Xml

Public Class clsCCVProfiles
	Inherits CollectionBase

	''' <summary>
	''' Compares two profiles by the first non-empty title in a chain chosen by the two flags; both
	''' flags start as True.
	''' </summary>
	Private Class SortTitleSort
		Implements System.Collections.IComparer

		Private m_bUseOriginalTitle As Boolean = True
		Private m_bUseCustomTitle As Boolean = True

		Public Property UseOriginalTitle As Boolean
			Get
				Return (m_bUseOriginalTitle)
			End Get
			Set(bNewValue As Boolean)
				m_bUseOriginalTitle = bNewValue
			End Set
		End Property

		Public Property UseCustomTitle As Boolean
			Get
				Return (m_bUseCustomTitle)
			End Get
			Set(bNewValue As Boolean)
				m_bUseCustomTitle = bNewValue
			End Set
		End Property

		''' <summary>
		''' Both arguments are cast to clsCCVProfile, so sorting a list holding any other type
		''' throws; the string operators follow the project's Option Compare setting for case
		''' handling.
		''' </summary>
		Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
			Dim ProfileX As clsCCVProfile = CType(x, clsCCVProfile)
			Dim ProfileY As clsCCVProfile = CType(y, clsCCVProfile)

			Dim sX As String = GetSortTitle(ProfileX)
			Dim sY As String = GetSortTitle(ProfileY)

			If sX > sY Then
				Return 1
			ElseIf sX < sY Then
				Return -1
			Else
				Return 0
			End If
		End Function

		''' <summary>
		''' Fallback order is custom sort title, then custom title (only when UseCustomTitle), then
		''' original sort title, then original title (only when UseOriginalTitle), then sort title,
		''' then Title even if empty. Example: with UseCustomTitle False and an OriginalSortTitle of
		''' "Matrix", "Matrix" is returned even when CustomSortTitle is set.
		''' </summary>
		Private Function GetSortTitle(ByRef CCVProfile As clsCCVProfile) As String
			Dim sTitle As String = ""

			If (m_bUseCustomTitle) Then
				sTitle = CCVProfile.CustomSortTitle
				If (sTitle <> "") Then
					Return (sTitle)
				End If
				sTitle = CCVProfile.CustomTitle
				If (sTitle <> "") Then
					Return (sTitle)
				End If
			End If

			If (m_bUseOriginalTitle) Then
				sTitle = CCVProfile.OriginalSortTitle
				If (sTitle <> "") Then
					Return (sTitle)
				End If
				sTitle = CCVProfile.OriginalTitle
				If (sTitle <> "") Then
					Return (sTitle)
				End If
			End If

			sTitle = CCVProfile.SortTitle
			If (sTitle <> "") Then
				Return (sTitle)
			End If

			Return (CCVProfile.Title)

		End Function

	End Class

	''' <summary>
	''' Rebuilds parent and child box-set links from the BoxSet table; links only form to profiles
	''' already in this list, so the profiles must be loaded first.
	''' </summary>
	Public Sub InitAllBoxsets()

		Dim tabBoxsets As DataTable = mDB.OpenRecordSet("SELECT * FROM BoxSet")
		Dim BoxsetID As String
		Dim ChildID As String
		Dim lstOrphanedChilds As New List(Of String)
		Dim lstOrphanedBoxsets As New List(Of String)
		Dim BoxsetProfile As clsCCVProfile
		Dim ChildProfile As clsCCVProfile
		Dim dr As DataRow

		' Every profile is reset first so links from an earlier call do not survive; a profile
		' with no BoxSet row ends with an empty Parent and an empty child set.
		For Each CCVProfile As clsCCVProfile In Me.List
			CCVProfile.Parent = ""
			CCVProfile.BoxsetChilds = New clsCCVBoxset
		Next

		For Each dr In tabBoxsets.Rows
			BoxsetID = dr("BoxSetID").ToString
			ChildID = dr("ChildID").ToString
			ChildProfile = Me.ItemByID(ChildID)
			' The child is checked first, so a row where both IDs are missing is recorded only as
			' an orphaned child.
			If (ChildProfile Is Nothing) Then
				lstOrphanedChilds.Add(ChildID)
			Else
				BoxsetProfile = Me.ItemByID(BoxsetID)
				If (BoxsetProfile Is Nothing) Then
					lstOrphanedBoxsets.Add(BoxsetID)
				Else
					' A child listed under several box sets keeps the last box set read as Parent,
					' yet is added to each box set's children.
					ChildProfile.Parent = BoxsetID
					BoxsetProfile.BoxsetChilds.Add(ChildProfile)
				End If
			End If
		Next

		' Each delete removes every BoxSet row naming the missing ID, not only the row that was
		' read; an ID recorded twice just repeats the delete.
		For Each ChildID In lstOrphanedChilds
			mDB.ExecuteSQL("DELETE * FROM BoxSet WHERE ChildID = '" & ReplaceApos(ChildID) & "'")
		Next

		For Each BoxsetID In lstOrphanedBoxsets
			mDB.ExecuteSQL("DELETE * FROM BoxSet WHERE BoxSetID = '" & ReplaceApos(BoxsetID) & "'")
		Next

	End Sub

	Public Sub InitAllProfiles()
		InitAllCredits()
	End Sub

	''' <summary>
	''' Relies on the ORDER BY keeping each profile's rows together, because a fresh Cast and Crew
	''' pair is created whenever the ID changes. Rows of one profile split into two runs would leave
	''' only the later run's credits. Within a profile, the IsCast and Position ordering decides
	''' credit order.
	''' </summary>
	Private Sub InitAllCredits()

		Dim tabCredits As DataTable = mDB.OpenRecordSet("SELECT * FROM CastCrew ORDER BY ProfileID, IsCast, [Position]")
		Dim ProfileID As String = ""
		Dim objCast As clsCCVCredits = Nothing
		Dim objCrew As clsCCVCredits = Nothing
		Dim CCVCredit As clsCCVCredit
		Dim ProfileToFill As clsCCVProfile

		For Each dr As DataRow In tabCredits.Rows
			If dr.Item("ProfileID").ToString <> ProfileID Then
				' ProfileID is set only after the lookup succeeds, so every row of a profile not in
				' the collection repeats the lookup and is skipped.
				ProfileToFill = mDB.GetProfiles.ItemByID(dr.Item("ProfileID").ToString)
				If ProfileToFill Is Nothing Then
					Continue For
				Else
					ProfileID = dr.Item("ProfileID").ToString
					ProfileToFill.Cast = New clsCCVCredits(True)
					ProfileToFill.Crew = New clsCCVCredits(False)
					objCast = ProfileToFill.Cast
					objCrew = ProfileToFill.Crew
				End If
			End If
			' Nullable columns are copied only when present, so a NULL leaves the credit's default
			' value for that field.
			If CBool(dr.Item("IsCast")) Then
				CCVCredit = objCast.AddCredit(New clsCCVCredit)
			Else
				CCVCredit = objCrew.AddCredit(New clsCCVCredit)
			End If
			CCVCredit.FullName = dr.Item("Name").ToString
			CCVCredit.Role = dr.Item("Role").ToString
			CCVCredit.DubbingArtist = dr.Item("DubbingArtist").ToString
			If Not IsDBNull(dr.Item("BirthYear")) Then
				CCVCredit.BirthYear = CInt(dr.Item("BirthYear"))
			End If
			If Not IsDBNull(dr.Item("IsCreditOnly")) Then
				CCVCredit.IsCreditOnly = CBool(dr.Item("IsCreditOnly"))
			End If
			If Not IsDBNull(dr.Item("IsUncredited")) Then
				CCVCredit.IsUncredited = CBool(dr.Item("IsUncredited"))
			End If
			If Not IsDBNull(dr.Item("IsVoice")) Then
				CCVCredit.IsVoice = CBool(dr.Item("IsVoice"))
			End If
		Next
	End Sub

	''' <summary>
	''' Follows the same per-profile pattern as InitAllCredits, with events in timestamp then user
	''' order; EventID and EventTimeStamp are converted without a NULL check, so a NULL there
	''' throws.
	''' </summary>
	Private Sub InitAllEvents()
		Dim tabEvents As DataTable = mDB.OpenRecordSet("SELECT * FROM Events ORDER BY ProfileID, EventTimeStamp, UserID")
		Dim ProfileID As String = ""
		Dim CCVEvents As clsCCVEvents = Nothing
		Dim CCVEvent As clsCCVEvent
		Dim ProfileToFill As clsCCVProfile

		For Each dr As DataRow In tabEvents.Rows
			If dr.Item("ProfileID").ToString <> ProfileID Then
				' ProfileID is set only after the lookup succeeds, so every row of a profile not in
				' the collection repeats the lookup and is skipped.
				ProfileToFill = mDB.GetProfiles.ItemByID(dr.Item("ProfileID").ToString)
				If ProfileToFill Is Nothing Then
					Continue For
				Else
					ProfileID = dr.Item("ProfileID").ToString
					ProfileToFill.Events = New clsCCVEvents
					CCVEvents = ProfileToFill.Events
				End If
			End If
			CCVEvent = New clsCCVEvent
			CCVEvent.EventID = CInt(dr.Item("EventID"))
			CCVEvent.EventType = dr.Item("EventType").ToString
			' The user is resolved through mDB.Users with the row's UserID text.
			CCVEvent.User = mDB.Users(dr.Item("UserID").ToString)
			CCVEvent.Timestamp = CDate(dr.Item("EventTimeStamp"))
			CCVEvent.Comment = dr.Item("Comment").ToString
			CCVEvents.AddEvent(CCVEvent)
		Next
	End Sub

	''' <summary>
	''' Follows the same per-profile pattern, one disc per row in DiscNo order; the side A layer
	''' flag comes from DualLayered and the side B flag from DualLayeredSideB.
	''' </summary>
	Private Sub InitAllDiscs()

		Dim tabDiscs As DataTable = mDB.OpenRecordSet("SELECT * FROM Discs ORDER BY ProfileID, DiscNo")
		Dim ProfileID As String = ""
		Dim CCVDiscs As clsCCVDiscs = Nothing
		Dim CCVDisc As clsCCVDisc
		Dim ProfileToFill As clsCCVProfile

		For Each dr As DataRow In tabDiscs.Rows
			If dr.Item("ProfileID").ToString <> ProfileID Then
				' ProfileID is set only after the lookup succeeds, so every row of a profile not in
				' the collection repeats the lookup and is skipped.
				ProfileToFill = mDB.GetProfiles.ItemByID(dr.Item("ProfileID").ToString)
				If ProfileToFill Is Nothing Then
					Continue For
				Else
					ProfileID = dr.Item("ProfileID").ToString
					ProfileToFill.Discs = New clsCCVDiscs
					CCVDiscs = ProfileToFill.Discs
				End If
			End If
			CCVDisc = New clsCCVDisc
			CCVDisc.DescriptionA = dr.Item("Description").ToString
			CCVDisc.DescriptionB = dr.Item("DescriptionSideB").ToString
			CCVDisc.DiscIDA = dr.Item("DiscIDSideA").ToString
			CCVDisc.DiscIDB = dr.Item("DiscIDSideB").ToString
			If Not IsDBNull(dr.Item("DualLayered")) Then
				CCVDisc.DualLayeredA = CBool(dr.Item("DualLayered"))
			End If
			If Not IsDBNull(dr.Item("DualLayeredSideB")) Then
				CCVDisc.DualLayeredB = CBool(dr.Item("DualLayeredSideB"))
			End If
			If Not IsDBNull(dr.Item("DualSided")) Then
				CCVDisc.DualSided = CBool(dr.Item("DualSided"))
			End If
			If Not IsDBNull(dr.Item("Flipper")) Then
				CCVDisc.Flipper = CBool(dr.Item("Flipper"))
			End If
			CCVDisc.LabelA = dr.Item("LabelSideA").ToString
			CCVDisc.LabelB = dr.Item("LabelSideB").ToString
			CCVDisc.Location = dr.Item("Location").ToString
			CCVDisc.Slot = dr.Item("Slot").ToString
			CCVDiscs.AddDisc(CCVDisc)
		Next

	End Sub

	''' <summary>
	''' Loads the TV shows before reading assignments, because each episode is looked up by ID in
	''' that set; profiles are found in Me rather than through mDB.GetProfiles.
	''' </summary>
	Friend Sub InitAllEpisodeAssigns()
		Dim tabEpisodeAssigns As DataTable = mDB.OpenRecordSet("SELECT * FROM Profile2Episodes ORDER BY ProfileID")
		Dim ProfileID As String = ""
		Dim CCVEpisodes As clsCCVEpisodes = Nothing
		Dim CCVEpisode As clsCCVEpisode
		Dim ProfileToFill As clsCCVProfile

		mDB.GetTVShows().InitAllTVShows()

		For Each dr As DataRow In tabEpisodeAssigns.Rows
			If dr.Item("ProfileID").ToString <> ProfileID Then
				ProfileToFill = Me.ItemByID(dr.Item("ProfileID").ToString)
				If (ProfileToFill Is Nothing) Then
					' happens when a .sql file is loaded with associations to profiles that have not been defined yet
					Continue For
				End If
				ProfileID = dr.Item("ProfileID").ToString
				ProfileToFill.Episodes = New clsCCVEpisodes
				CCVEpisodes = ProfileToFill.Episodes
			End If
			CCVEpisode = mDB.GetTVShows.GetEpisodeByID(dr.Item("EpisodeID").ToString)
			If (CCVEpisode Is Nothing) Then
				' no tv show found for this episode: simply ignore the episode assigning
			Else
				CCVEpisodes.AddEpisode(CCVEpisode)
			End If
		Next

	End Sub

	''' <summary>
	''' Creates an empty profile, appends it and returns it for the caller to fill.
	''' </summary>
	Public Function Add() As clsCCVProfile

		Dim CCVProfile As New clsCCVProfile
		AddProfile(CCVProfile)

		Return CCVProfile
	End Function

	Public Sub AddProfile(ByVal value As clsCCVProfile)
		List.Add(value)
	End Sub

	Public Function Contains(ByVal value As clsCCVProfile) As Boolean
		Return List.Contains(value)
	End Function

	Public Function IndexOf(ByVal value As clsCCVProfile) As Integer
		Return List.IndexOf(value)
	End Function

	Public Sub Insert(ByVal index As Integer, ByVal value As clsCCVProfile)
		List.Insert(index, value)
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As clsCCVProfile
		Get
			Return CType(List(index), clsCCVProfile)
		End Get
	End Property

	''' <summary>
	''' Linear case-insensitive search that returns the first match or Nothing; a Nothing argument
	''' throws on ToLower.
	''' </summary>
	Public ReadOnly Property ItemByID(ByVal ProfileID As String) As clsCCVProfile
		Get
			ProfileID = ProfileID.ToLower
			For Each obj As clsCCVProfile In List
				If obj.ProfileID.ToLower = ProfileID Then Return (obj)
			Next
			Return (Nothing)
		End Get
	End Property

	''' <summary>
	''' Removes only the first case-insensitive match; leaving the loop straight after Remove keeps
	''' the enumerator from moving over the changed list.
	''' </summary>
	Public Sub RemoveByID(ByVal ProfileID As String)
		ProfileID = ProfileID.ToLower
		For Each obj As clsCCVProfile In List
			If obj.ProfileID.ToLower = ProfileID Then
				List.Remove(obj)
				Exit For
			End If
		Next
	End Sub

	Public Sub Remove(ByVal value As clsCCVProfile)
		List.Remove(value)
	End Sub

	''' <summary>
	''' Sorts InnerList directly, so the CollectionBase change hooks are not raised; ArrayList.Sort
	''' is not stable, so profiles with equal titles may end in any order.
	''' </summary>
	Public Sub SortByTitle(ByVal UseOriginalTitle As Boolean, ByVal UseCustomTitle As Boolean)
		Dim SortByTitle As New SortTitleSort
		SortByTitle.UseCustomTitle = UseCustomTitle
		SortByTitle.UseOriginalTitle = UseOriginalTitle

		InnerList.Sort(SortByTitle)
	End Sub

	Public Function ProfileIDs() As List(Of String)
		Dim myList As New List(Of String)
		For Each CCVProfile As clsCCVProfile In List
			myList.Add(CCVProfile.ProfileID)
		Next
		Return (myList)
	End Function

	''' <summary>
	''' Sets the progress maximum to the profile count, then reports each title before writing it
	''' and raises an item-processed event after it.
	''' </summary>
	Public Sub WriteXML(XMLWriter As XmlWriter, ExportType As clsCCVDB.CCVExportType, bAwardsInProfilerExport As Boolean, bIncludeAdditionalInfos As Boolean, bIncludeCovers As Boolean, bIncludeEpisodes As Boolean)
		Dim sTitle As String
		mDB.RaiseEventMaxValueSet(List.Count)
		' Both Profiler formats share the Collection root element.
		If (ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Profiler2) Then
			XMLWriter.WriteStartElement("Collection")
		ElseIf (ExportType = clsCCVDB.CCVExportType.Viewer) Then
			XMLWriter.WriteStartElement("CCVCollection")
		ElseIf (ExportType = clsCCVDB.CCVExportType.Android) Then
			XMLWriter.WriteStartElement("CCVAndroidCollection")
		End If
		For Each CCVProfile As clsCCVProfile In List
			' Progress shows Title, falling back to the original and then the custom title, which
			' is a different order from the sort comparer.
			sTitle = CCVProfile.Title
			If (sTitle = "") Then sTitle = CCVProfile.OriginalTitle
			If (sTitle = "") Then sTitle = CCVProfile.CustomTitle
			mDB.RaiseEventInfo(sTitle)
			CCVProfile.WriteXML(XMLWriter, ExportType, bAwardsInProfilerExport, bIncludeAdditionalInfos, bIncludeCovers, bIncludeEpisodes)
			mDB.RaiseEventItemProcessed("")
		Next
		XMLWriter.WriteEndElement()
	End Sub
End Class
