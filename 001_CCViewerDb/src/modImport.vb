Option Explicit On
Imports System.Xml
Imports SevenZip
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions

Module modImport
  ''' <summary>
  ''' Imports a DVD Profiler collection in two streaming passes over the same file. The first pass
  ''' only counts DVD elements so that progress can be sized. The second pass hands each DVD
  ''' element's XML to CreateCCVProfileFromProfilerXML_intern. Afterwards, unresolved box-set
  ''' placeholders are removed and the media and collection type lists are reloaded. For .db3
  ''' databases the whole import runs inside one SQL transaction.
  ''' </summary>
  Friend Sub ImportProfiler3XML_intern(ByVal FilePath As String)
    ' Extract7z returns a path inside TempFolder for .7z, .gz and .zip archives, and the unchanged
    ' path otherwise. Reassigning FilePath makes both passes read the extracted file. Cleanup7z at
    ' the end receives the same path and deletes it only when it lies in TempFolder, so a plain
    ' XML source file chosen by the user is left in place.
    FilePath = Extract7z(FilePath)

    Try
      'First pass, count number of profiles
      Using aXML As New XmlTextReader(FilePath)
        ' Whitespace nodes are dropped so that, after MoveToContent, Read and Skip, the reader
        ' lands on element nodes. Without this, the Name checks in both loops would meet
        ' whitespace text nodes between the DVD elements.
        aXML.WhitespaceHandling = WhitespaceHandling.None
        aXML.MoveToContent()
        ' The root may be a Collection holding many DVD elements or a single DVD element exported
        ' on its own. Any other root is rejected before anything is written to the database.
        If Not aXML.Name = "Collection" And Not aXML.Name = "DVD" Then
          mDB.RaiseEventErrorMessage("XML File is not a DVD Profiler collection file")
          Return
        End If
        'Set DB Type to Profiler3
        mDB.WriteDbInfo("Profiler3", "True", "")

        ' For a Collection root, Read steps inside to its first child. For a DVD root the reader
        ' stays on that element, so the counting loop below counts exactly one profile and the
        ' import loop hands that one element over.
        If aXML.Name = "Collection" Then aXML.Read()
        Dim MaxProfiles As Integer = 0

        ' Skip jumps over the whole current subtree, so only direct children of Collection are
        ' looked at. For example, a Collection with three DVD children and one other child gives
        ' MaxProfiles = 3.
        Do Until aXML.EOF
          If aXML.Name = "DVD" Then
            MaxProfiles += 1
          End If

          aXML.Skip()
        Loop
        ' The maximum is raised before any profile is processed.
        ' CreateCCVProfileFromProfilerXML_intern raises ItemProcessed both when it skips an
        ' unchanged or fully locked profile and when it saves one, so those paths advance the bar
        ' by one step each.
        mDB.RaiseEventMaxValueSet(MaxProfiles)
      End Using

      'Open X2 transaction
      If mDB.Type = ".db3" Then mDB.ExecuteSQL("begin")
      'Second pass, start import
      Using aXML As New XmlTextReader(FilePath)
        ' The second reader is configured exactly like the first so the element positions met here
        ' match the ones that were counted.
        aXML.WhitespaceHandling = WhitespaceHandling.None
        aXML.MoveToContent()

        ' Same positioning rule as in the counting pass: step into a Collection root, stay on a
        ' lone DVD root.
        If aXML.Name = "Collection" Then aXML.Read()

        ' ReadOuterXml both returns the element's markup and moves the reader past it, so the DVD
        ' branch must not also call Skip. Doing so would jump over the following sibling. Only
        ' non-DVD nodes go through Skip.
        Do Until aXML.EOF
          If aXML.Name = "DVD" Then
            ' Each profile is parsed from its own small XML string, so the full collection is
            ' never held in a DOM at once.
            ImportSingleProfiler3XML_intern(aXML.ReadOuterXml)
          Else
            aXML.Skip()
          End If
        Loop
        ' The reader is closed before the dummy cleanup and commit below run; the Using block
        ' disposes it again.
        aXML.Close()
      End Using

      'Remove dummy profiles
      Dim lstRemoveProfiles As New List(Of String)
      ' Box-set children that are referenced but not present in the file were created with
      ' DataSource "Dummy" by CreateCCVProfileFromProfilerXML_intern. A child whose own DVD
      ' element was imported later in the same run had its DataSource set to "DVDProfiler" (unless
      ' that field is locked), so only unresolved placeholders match here. The IDs are gathered
      ' first and removed in a second loop, so the profile collection is not changed while it is
      ' being enumerated.
      For Each tmpProfile In mDB.GetProfiles
        If tmpProfile.DataSource = "Dummy" Then lstRemoveProfiles.Add(tmpProfile.profileid)
      Next
      For Each RemoveProfile In lstRemoveProfiles
        mDB.RemoveProfile(RemoveProfile)
      Next

      'Commit X2 transaction
      If mDB.Type = ".db3" Then mDB.ExecuteSQL("commit")

      'Reload media types
      mDB.ReloadMediaTypes()
      'Reload collection types
      mDB.ReloadCollectionTypes()
    Catch exXML As XmlException
      ' Parse errors from either reader pass, and from XmlDocument.LoadXml inside the per-profile
      ' importer, end up here and are reported with line and position. Only XmlException is caught
      ' at this level.
      mDB.RaiseEventErrorMessage(exXML.Message & vbNewLine & "Line: " & exXML.LineNumber & " - " & exXML.LinePosition)
    End Try

    ' Reached after a normal run and after a caught XML error, so the extracted temporary file is
    ' removed in both cases.
    Cleanup7z(FilePath)
  End Sub

  ''' <summary>
  ''' Thin wrapper that imports into the open database and discards the profile returned by
  ''' CreateCCVProfileFromProfilerXML_intern.
  ''' </summary>
  Friend Sub ImportSingleProfiler3XML_intern(ByVal strXML As String)
    CreateCCVProfileFromProfilerXML_intern(strXML, False)
  End Sub

  ''' <summary>
  ''' Builds or updates one profile from a DVD Profiler DVD element. With OnlyCreate False, the
  ''' profile is looked up in mDB.GetProfiles by its "Key_" ID, added if absent, filled field group
  ''' by field group and saved with mDB.SaveToDB. With OnlyCreate True, a detached profile is filled
  ''' and returned without being registered or saved. Nothing is returned when the element has no
  ''' ID, or when the profile is unchanged or locked as a whole. Field groups whose name appears in
  ''' Locks keep their stored values. Several groups read child elements without a null check, so
  ''' those elements must exist in the input.
  ''' </summary>
  Friend Function CreateCCVProfileFromProfilerXML_intern(ByVal strXML As String, Optional ByVal OnlyCreate As Boolean = False) As clsCCVProfile
    Dim xDoc As New XmlDocument
    xDoc.LoadXml(strXML)

    Dim ProfileXML As XmlNode
    Dim tempNode As XmlNode
    Dim tmpNode As XmlNode
    Dim CurrentProfile As clsCCVProfile
    Dim strTemp As String
    Dim FirstName As String
    Dim LastName As String

    Dim ReceivedFrom As String
    Dim EMailAddress As String
    Dim PhoneNumber As String

    'Get MD5 checksum
    Dim strMD5 As String = ComputeMD5(strXML)

    'Get ProfileXML node
    ProfileXML = xDoc.SelectSingleNode("DVD")

    'Get profile id
    Dim ProfileID As String = GetNodeValue(ProfileXML, "ID", "")
    ' A DVD element with no ID, or an empty one, is dropped here without raising ItemProcessed,
    ' unlike the unchanged-profile path below.
    If ProfileID = "" Then Return Nothing
    ' The same "Key_" prefix is put in front of box-set child IDs further down, so parents and
    ' children resolve to the same profile keys. For example, an ID "12345.2" becomes
    ' "Key_12345.2".
    ProfileID = "Key_" & ProfileID

    'Get title
    Dim strTitle As String = GetNodeValue(ProfileXML, "Title", "")

    ' A detached profile only gets its ID. No lookup in mDB happens, so the checksum and lock
    ' checks below run against the new object's initial values.
    If OnlyCreate Then
      CurrentProfile = New clsCCVProfile()
      CurrentProfile.ProfileID = ProfileID
    Else
      'Get profile
      CurrentProfile = mDB.GetProfiles.ItemByID(ProfileID)
      ' The new profile is added to the collection before its fields are filled. A later DVD
      ' element in the same run that lists this ID as a box-set child therefore finds it instead
      ' of creating a placeholder.
      If CurrentProfile Is Nothing Then
        'If Profile does not exists, create a new one
        CurrentProfile = New clsCCVProfile(ProfileID)
        mDB.GetProfiles.AddProfile(CurrentProfile)
      End If
    End If

    ' The hash covers the entire raw element text and is stored in MD5 further down. Re-importing
    ' an identical element is therefore skipped, while any change anywhere in the element
    ' re-applies all unlocked fields. An "Entire" lock skips the profile regardless of the hash.
    ' ItemProcessed is still raised so the progress count stays in step with the count from the
    ' first pass.
    If CurrentProfile.MD5 = strMD5 Or CurrentProfile.Locks.Contains("Entire") Then
      mDB.RaiseEventItemProcessed("")
      Return Nothing
    End If

    mDB.RaiseEventInfo(strTitle)


    'Get UPC
    Dim strUPC As String
    ' Each field group below is guarded by a lock name matched as an exact string. Some lock names
    ' differ from the property they guard: "Description" guards Edition, and "Medium" guards
    ' MediaType.
    If Not CurrentProfile.Locks.Contains("UPC") Then
      strUPC = GetNodeValue(ProfileXML, "UPC", "")
      CurrentProfile.UPC = strUPC
    End If

    'Get Locality
    If Not CurrentProfile.Locks.Contains("Locality") Then
      Dim strLocality As String = GetNodeValue(ProfileXML, "ID_LocalityDesc", "")
      ' When the file gives no locality description, "United States" is the default unless the ID
      ' carries a suffix after its last dot. That suffix is parsed as an integer and looked up in
      ' Localities. For example, "Key_123.5" yields 5, and Localities(5) replaces the default when
      ' that key exists. A suffix that is not a number makes Integer.Parse throw.
      If strLocality = "" Then
        strLocality = "United States"
        If ProfileID.Contains(".") Then
          Dim tmpLocality As Integer
          ' The substring length is total length minus dot index minus one. For "Key_123.5":
          ' length 9, LastIndexOf(".") 7, so the start is 8 and the length is 1, giving "5".
          tmpLocality = Integer.Parse(ProfileID.Substring(ProfileID.LastIndexOf(".") + 1, ProfileID.Length - ProfileID.LastIndexOf(".") - 1))

          If Localities.ContainsKey(tmpLocality) Then
            strLocality = Localities.Item(tmpLocality)
          End If
        End If
      End If
      CurrentProfile.Locality = strLocality
    End If

    'Get Media
    If Not CurrentProfile.Locks.Contains("Medium") Then
      ' "DVD" is kept only when there is no MediaTypes element at all. When the element is
      ' present, the name is built entirely from its flags.
      Dim MediaTypeName As String = "DVD"
      Dim MediaTypeList As XmlNode = ProfileXML.SelectSingleNode("MediaTypes")
      If Not MediaTypeList Is Nothing Then
        Dim lstMedia As New ArrayList
        ' Each known flag adds its display name when its text is "true" in any letter case.
        ' CustomMediaType adds its text verbatim when it is not empty. Names are added in the
        ' order the children appear in the XML.
        For Each tmpMediaType As XmlNode In MediaTypeList.ChildNodes
          Select Case tmpMediaType.Name
            Case "DVD"
              If LCase(tmpMediaType.InnerText) = "true" Then
                lstMedia.Add("DVD")
              End If
            Case "HDDVD"
              If LCase(tmpMediaType.InnerText) = "true" Then
                lstMedia.Add("HD DVD")
              End If
            Case "BluRay"
              If LCase(tmpMediaType.InnerText) = "true" Then
                lstMedia.Add("Blu-ray Disc")
              End If
            Case "UltraHD"
              If LCase(tmpMediaType.InnerText) = "true" Then
                lstMedia.Add("Ultra HD")
              End If
            Case "CustomMediaType"
              If Not tmpMediaType.InnerText = "" Then
                lstMedia.Add(tmpMediaType.InnerText)
              End If
          End Select
        Next
        ' For example, DVD true and BluRay true give "DVD/Blu-ray Disc". Adding a custom type
        ' "VHS" after them gives "DVD/Blu-ray Disc/VHS".
        MediaTypeName = Join(lstMedia.ToArray, "/")

        ' Turns a Nothing result from Join into an empty string, so MediaType is not set to
        ' Nothing when no flag is true.
        If MediaTypeName Is Nothing Then MediaTypeName = ""
      End If
      CurrentProfile.MediaType = MediaTypeName
    End If

    If Not CurrentProfile.Locks.Contains("Title") Then
      CurrentProfile.Title = strTitle
    End If


    If Not CurrentProfile.Locks.Contains("OriginalTitle") Then
      CurrentProfile.OriginalTitle = GetNodeValue(ProfileXML, "OriginalTitle", "")
    End If

    If Not CurrentProfile.Locks.Contains("CollectionNumber") Then
      CurrentProfile.CollectionNumber = GetNodeValue(ProfileXML, "CollectionNumber", "")
    End If

    If Not CurrentProfile.Locks.Contains("Description") Then
      ' The edition text comes from the DistTrait element but sits behind the "Description" lock.
      CurrentProfile.Edition = GetNodeValue(ProfileXML, "DistTrait", "")
    End If

    If Not CurrentProfile.Locks.Contains("CollectionType") Then
      Dim tempColType As XmlNode = ProfileXML.SelectSingleNode("CollectionType")
      If Not tempColType Is Nothing Then
        ' Spaces are removed from the collection type, so "Wish List" is stored as "WishList".
        ' When the type is marked as part of the owned collection and is not "Owned" itself, its
        ' name is appended to the include-in-owned list and persisted. The Contains check keeps
        ' the list free of duplicates, and this code only ever adds to it.
        CurrentProfile.CollectionType = Replace(tempColType.InnerText, " ", "")
        If GetAttributValue(tempColType, "IsPartOfOwnedCollection", "") = "true" Then
          If Not CurrentProfile.CollectionType = "Owned" Then
            Dim tmpOwnedCol As List(Of String) = mDB.GetIncludeInOwnedList
            If Not tmpOwnedCol.Contains(CurrentProfile.CollectionType) Then
              tmpOwnedCol.Add(CurrentProfile.CollectionType)
              mDB.UpdateIncludeInOwnedList(tmpOwnedCol)
            End If
          End If
        End If
      End If
    End If

    If Not CurrentProfile.Locks.Contains("SortTitle") Then
      CurrentProfile.SortTitle = GetNodeValue(ProfileXML, "SortTitle", "")
    End If

    ' The profile timestamp is written without a lock check. CorrectTimeStamp runs before
    ' Date.Parse, and the fixed fallback string is used when the element is absent. Date.Parse
    ' follows the current culture.
    CurrentProfile.ProfileTimestamp = Date.Parse(CorrectTimeStamp(GetNodeValue(ProfileXML, "ProfileTimestamp", "1899-12-30")))

    If Not CurrentProfile.Locks.Contains("Rating") Then
      CurrentProfile.Rating.Rating = GetNodeValue(ProfileXML, "Rating", "")
      CurrentProfile.Rating.RatingSystem = GetNodeValue(ProfileXML, "RatingSystem", "")
      CurrentProfile.Rating.RatingDetails = GetNodeValue(ProfileXML, "RatingDetails", "")
    End If
    If Not CurrentProfile.Locks.Contains("ProductionYear") Then
      ' "0" is passed as the fallback, but an element that is present with non-numeric or empty
      ' text makes Integer.Parse throw, and the exception leaves this function.
      CurrentProfile.ProductionYear = Integer.Parse(GetNodeValue(ProfileXML, "ProductionYear", "0"))
    End If

    If Not CurrentProfile.Locks.Contains("ReleaseDate") Then
      ' Release date follows the same correct-then-parse path as the profile timestamp.
      CurrentProfile.ReleaseDate = Date.Parse(CorrectTimeStamp(GetNodeValue(ProfileXML, "Released", "1899-12-30")))
    End If
    If Not CurrentProfile.Locks.Contains("RunningTime") Then
      CurrentProfile.RunningTime = Integer.Parse(GetNodeValue(ProfileXML, "RunningTime", "0"))
    End If

    If Not CurrentProfile.Locks.Contains("CaseType") Then
      CurrentProfile.CaseType = GetNodeValue(ProfileXML, "CaseType", "")
      strTemp = GetNodeValue(ProfileXML, "CaseSlipCover", "")
      If LCase(strTemp) = "true" Then
        CurrentProfile.SlipCover = True
      Else
        CurrentProfile.SlipCover = False
      End If
    End If

    If Not CurrentProfile.Locks.Contains("Overview") Then
      ' XML parsing turns line breaks into bare LF. Replacing them with vbNewLine restores CR LF
      ' pairs for the multi-line text fields.
      CurrentProfile.Overview = GetNodeValue(ProfileXML, "Overview", "").Replace(vbLf, vbNewLine)
    End If
    If Not CurrentProfile.Locks.Contains("Notes") Then
      CurrentProfile.Notes = GetNodeValue(ProfileXML, "Notes", "").Replace(vbLf, vbNewLine)
    End If
    If Not CurrentProfile.Locks.Contains("EasterEggs") Then
      CurrentProfile.Eastereggs = GetNodeValue(ProfileXML, "EasterEggs", "").Replace(vbLf, vbNewLine)
    End If

    Dim LastEdit As Date = Date.Parse(CorrectTimeStamp(GetNodeValue(ProfileXML, "LastEdited", "1899-12-30")))
    ' LastEdited only moves forward. If the stored value is newer than the file's value, for
    ' example after a local edit, the older date from the file does not overwrite it.
    If Date.Compare(LastEdit, CurrentProfile.LastEdited) > 0 Then
      CurrentProfile.LastEdited = LastEdit
    End If
    If Not CurrentProfile.Locks.Contains("WishListPriority") Then
      ' Wish-list priority falls back to 0. CountAs below falls back to 1, so a profile without
      ' that element counts as a single item.
      CurrentProfile.WishlistPriority = Integer.Parse(GetNodeValue(ProfileXML, "WishPriority", "0"))
    End If
    If Not CurrentProfile.Locks.Contains("CountAs") Then
      CurrentProfile.CountAs = Integer.Parse(GetNodeValue(ProfileXML, "CountAs", "1"))
    End If
    If Not CurrentProfile.Locks.Contains("CountryOfOrigin") Then
      Dim CoOsource As String = GetNodeValue(ProfileXML, "CountryOfOrigin", "")
      ' Up to three countries are joined with "/". For example, CountryOfOrigin "X",
      ' CountryOfOrigin2 "Y" and an empty CountryOfOrigin3 give "X/Y".
      If Not GetNodeValue(ProfileXML, "CountryOfOrigin2", "") = "" Then CoOsource &= "/" & GetNodeValue(ProfileXML, "CountryOfOrigin2", "")
      If Not GetNodeValue(ProfileXML, "CountryOfOrigin3", "") = "" Then CoOsource &= "/" & GetNodeValue(ProfileXML, "CountryOfOrigin3", "")
      CurrentProfile.CountryOfOrigin = CoOsource
    End If


    ' The checksum is stored without a lock check, so the next import of the same unchanged
    ' element is skipped by the comparison above.
    CurrentProfile.MD5 = strMD5
    If Not CurrentProfile.Locks.Contains("DataSource") Then
      ' Setting the source to "DVDProfiler" overwrites the "Dummy" marker on placeholders. A
      ' box-set child that later gets its own element is therefore not removed by the cleanup in
      ' ImportProfiler3XML_intern.
      CurrentProfile.DataSource = "DVDProfiler"
    End If


    'Get cast
    If Not CurrentProfile.Locks.Contains("Cast") Then
      ' SelectSingleNode gives Nothing when there is no Actors element, and GetCastFromXML_intern
      ' then returns an empty credit list. Passing False means dubbing artists are not taken from
      ' profile files.
      CurrentProfile.Cast = GetCastFromXML_intern(ProfileXML.SelectSingleNode("Actors"), False)
    End If
    'Get Crew
    If Not CurrentProfile.Locks.Contains("Crew") Then
      CurrentProfile.Crew = GetCrewFromXML_intern(ProfileXML.SelectSingleNode("Credits"))
    End If


    If Not CurrentProfile.Locks.Contains("BoxSet") Then
      'Find child profiles
      Dim tmpChilds As New clsCCVBoxset
      ' A profile without a BoxSet element ends up with an empty child list rather than keeping
      ' its old one.
      Dim tempNodeList As XmlNode = ProfileXML.SelectSingleNode("BoxSet")
      If Not tempNodeList Is Nothing Then
        Dim tempChild As XmlNode
        Dim ChildProfile As clsCCVProfile
        ' A BoxSet element must contain a Contents element; otherwise the SelectNodes call on
        ' Nothing throws. Each Content text is an ID without the prefix, so "Key_" is added to
        ' match keys created elsewhere.
        For Each tempChild In tempNodeList.SelectSingleNode("Contents").SelectNodes("Content")
          ChildProfile = mDB.GetProfiles.ItemByID("Key_" & tempChild.InnerText)
          ' A referenced child that is not known yet becomes a "Dummy" placeholder. It is added
          ' and saved at once so the box set can point at a stored profile. It is overwritten if
          ' its own element appears later, or removed by the cleanup after the import.
          If ChildProfile Is Nothing Then
            'If Profile does not exists, create a new one
            ChildProfile = New clsCCVProfile("Key_" & tempChild.InnerText)
            ChildProfile.DataSource = "Dummy"
            mDB.GetProfiles.AddProfile(ChildProfile)
            ChildProfile.Save()
          End If
          tmpChilds.Add(ChildProfile)
        Next
      End If
      CurrentProfile.BoxsetChilds = tmpChilds
    End If


    If Not CurrentProfile.Locks.Contains("Discs") Then
      Dim tmpDiscs As New clsCCVDiscs
      Dim CurrentDisc As clsCCVDisc

      ' A Discs element must be present. Each Disc child becomes one disc, in XML order, and
      ' Flipper is set to False because this format does not supply it.
      For Each DiscNode In ProfileXML.SelectSingleNode("Discs").SelectNodes("Disc")
        CurrentDisc = New clsCCVDisc
        CurrentDisc.DescriptionA = GetNodeValue(DiscNode, "DescriptionSideA", "")
        CurrentDisc.DescriptionB = GetNodeValue(DiscNode, "DescriptionSideB", "")
        CurrentDisc.DiscIDA = GetNodeValue(DiscNode, "DiscIDSideA", "")
        CurrentDisc.LabelA = GetNodeValue(DiscNode, "LabelSideA", "")
        CurrentDisc.DiscIDB = GetNodeValue(DiscNode, "DiscIDSideB", "")
        CurrentDisc.LabelB = GetNodeValue(DiscNode, "LabelSideB", "")
        CurrentDisc.DualSided = GetNodeValue(DiscNode, "DualSided", "False")
        CurrentDisc.Flipper = False
        CurrentDisc.DualLayeredA = GetNodeValue(DiscNode, "DualLayeredSideA", "False")
        CurrentDisc.DualLayeredB = GetNodeValue(DiscNode, "DualLayeredSideB", "False")
        CurrentDisc.Location = GetNodeValue(DiscNode, "Location", "")
        CurrentDisc.Slot = GetNodeValue(DiscNode, "Slot", "")
        tmpDiscs.AddDisc(CurrentDisc)
      Next
      CurrentProfile.Discs = tmpDiscs
    End If


    If Not CurrentProfile.Locks.Contains("Regions") Then
      Dim tmpRegion As New clsCCVRegions
      Dim tmpRegionNodelist As XmlNodeList = ProfileXML.SelectSingleNode("Regions").SelectNodes("Region")
      ' No Region children gives the single region 0. Otherwise "All" maps to 0, "A" to 1, "B" to
      ' 2 and "C" to 3, and numeric text is parsed directly, so "B" and "2" both give region 2.
      ' Any other text makes Integer.Parse throw. A Regions element must exist.
      If tmpRegionNodelist.Count = 0 Then
        tmpRegion.Add(0)
      Else
        For Each tempNode In tmpRegionNodelist
          strTemp = tempNode.InnerText
          If strTemp = "All" Then strTemp = "0"
          If strTemp = "A" Then strTemp = "1"
          If strTemp = "B" Then strTemp = "2"
          If strTemp = "C" Then strTemp = "3"
          tmpRegion.Add(Integer.Parse(strTemp))
        Next
      End If
      CurrentProfile.Regions = tmpRegion
    End If


    If Not CurrentProfile.Locks.Contains("VideoFormats") Then
      Dim tmpFormat As New clsCCVVideoFormat
      Dim formatXML As XmlNode
      Dim ColorFormat As XmlNode

      ' A Format element must be present. The four boolean flags go through CBool, which accepts
      ' "True"/"False" in any case and throws on other text.
      formatXML = ProfileXML.SelectSingleNode("Format")
      tmpFormat.AspectRatio = GetNodeValue(formatXML, "FormatAspectRatio", "")
      tmpFormat.VideoStandard = GetNodeValue(formatXML, "FormatVideoStandard", "")
      tmpFormat.Widescreen = CBool(GetNodeValue(formatXML, "FormatLetterBox", "False"))
      tmpFormat.PanAndScan = CBool(GetNodeValue(formatXML, "FormatPanAndScan", "False"))
      tmpFormat.FullFrame = CBool(GetNodeValue(formatXML, "FormatFullFrame", "False"))
      tmpFormat.Anamorphic = CBool(GetNodeValue(formatXML, "Format16X9", "False"))

      'Fallback for older versions (2.418)
      ColorFormat = formatXML.SelectSingleNode("ColorFormat")
      ' A ColorFormat child indicates the older layout, with one boolean element per colour kind.
      ' Matches are case-sensitive against "true" and joined with "/"; for example, ClrColor and
      ' ClrMixed both true give "Color/Mixed". Without ColorFormat, the single FormatColor text is
      ' used.
      If Not ColorFormat Is Nothing Then
        Dim lstColorFormats As New List(Of String)
        If GetNodeValue(ColorFormat, "ClrColor", "false") = "true" Then lstColorFormats.Add("Color")
        If GetNodeValue(ColorFormat, "ClrBlackAndWhite", "false") = "true" Then lstColorFormats.Add("Black & White")
        If GetNodeValue(ColorFormat, "ClrColorized", "false") = "true" Then lstColorFormats.Add("Colorized")
        If GetNodeValue(ColorFormat, "ClrMixed", "false") = "true" Then lstColorFormats.Add("Mixed")
        If lstColorFormats.Count = 0 Then
          tmpFormat.Color = ""
        Else
          tmpFormat.Color = Join(lstColorFormats.ToArray, "/")
        End If
      Else
        'This is the primary parser (2.5+)
        tmpFormat.Color = GetNodeValue(formatXML, "FormatColor", "")
      End If

      ColorFormat = formatXML.SelectSingleNode("Dimensions")
      ' Dimensions is optional. When it is missing, the 2D and 3D flags keep whatever a new
      ' clsCCVVideoFormat starts with.
      If Not ColorFormat Is Nothing Then
        tmpFormat.Is2D = CBool(GetNodeValue(ColorFormat, "Dim2D", "True"))
        tmpFormat.Is3DAnaglyph = CBool(GetNodeValue(ColorFormat, "Dim3DAnaglyph", "False"))
        tmpFormat.Is3DBluRay = CBool(GetNodeValue(ColorFormat, "Dim3DBluRay", "False"))
      End If

      CurrentProfile.VideoFormat = tmpFormat
    End If

    If Not CurrentProfile.Locks.Contains("Features") Then
      Dim tmpFeatures As New clsCCVFeatures
      Dim tmpFeatureNodelist As XmlNode = ProfileXML.SelectSingleNode("Features")
      ' Each child of Features is mapped to a display label. A flag child adds its label only when
      ' its text is "true" in any case. Unknown element names map to an empty label and are
      ' ignored. "FeatureOther" and "OtherFeatures" are instead treated as a free-text list. A
      ' Features element must be present.
      For Each tempNode In tmpFeatureNodelist.ChildNodes
        Select Case tempNode.Name
          Case "FeatureSceneAccess"
            strTemp = "Scene Access"
          Case "FeatureCommentary"
            strTemp = "Commentary"
          Case "FeatureTrailer"
            strTemp = "Trailers"
          Case "FeaturePhotoGallery"
            strTemp = "Photo Gallery"
          Case "FeatureDeletedScenes"
            strTemp = "Deleted Scenes"
          Case "FeatureMakingOf"
            strTemp = "Featurettes"
          Case "FeatureProductionNotes"
            strTemp = "Production Notes"
          Case "FeatureGame"
            strTemp = "Interactive Game"
          Case "FeatureDVDROMContent"
            strTemp = "DVD-ROM Content"
          Case "FeatureMultiAngle"
            strTemp = "Multi Angle"
          Case "FeatureMusicVideos"
            strTemp = "Music Videos"
          Case "FeatureClosedCaptioned"
            strTemp = "Closed Captioned"
          Case "FeatureTHXCertified"
            strTemp = "THX certified"
          Case "FeatureInterviews"
            strTemp = "Interviews"
          Case "FeatureOuttakes"
            strTemp = "Outtakes"
          Case "FeatureStoryboardComparisons"
            strTemp = "Storyboard Comparisons"
          Case "FeaturePIP"
            strTemp = "Picture-in-picture"
          Case "FeatureBDLive"
            strTemp = "BD-Live"
          Case "FeatureBonusTrailers"
            strTemp = "Bonus Trailers"
          Case "FeatureDigitalCopy"
            strTemp = "Digital Copy"
          Case "FeatureDBOX"
            strTemp = "DBox"
          Case "FeatureCineChat"
            strTemp = "Cine Chat"
          Case "FeaturePlayAll"
            strTemp = "Play all"
          Case "FeatureMovieIQ"
            strTemp = "Movie IQ"
          Case "FeatureOther", "OtherFeatures"
            strTemp = "Other"

          Case Else
            strTemp = ""
        End Select

        If strTemp = "Other" Then
          Dim strSplit As String
          strSplit = tempNode.InnerText
          If Not strSplit = "" Then
            ' vbNewLine is replaced before vbLf so a CR LF pair turns into one separator instead
            ' of leaving a stray CR. For example, "Bloopers" LF "Poster, Card" becomes "Bloopers,
            ' Poster, Card" and splits into three trimmed features. Empty pieces, such as those
            ' from doubled commas, are dropped.
            strSplit = Replace(strSplit, vbNewLine, ", ")
            strSplit = Replace(strSplit, vbLf, ", ")

            Dim strArray() As String = Split(strSplit, ",")
            Dim i As Integer
            For i = 0 To UBound(strArray)
              strArray(i) = Trim(strArray(i))
              If Not strArray(i) = "" Then tmpFeatures.Add(strArray(i))
            Next
          End If
        Else
          If Not strTemp = "" Then
            ' Flag features need the literal text "true" in any case. Any other value, including
            ' "false", adds nothing.
            If LCase(tempNode.InnerText) = "true" Then tmpFeatures.Add(strTemp)
          End If
        End If
      Next
      CurrentProfile.Features = tmpFeatures
    End If


    If Not CurrentProfile.Locks.Contains("Studios") Then
      Dim tmpStudios As New clsCCVStudios
      tmpNode = ProfileXML.SelectSingleNode("Studios")
      ' Studio entries are added with the default studio type. A Studios element must exist.
      ' MediaPublisher and each MediaCompany are added with the type "Media Company", and empty
      ' names are skipped for those two.
      For Each tempNode In tmpNode.SelectNodes("Studio")
        tmpStudios.AddStudio(New clsCCVStudio(tempNode.InnerText))
      Next

      tmpNode = ProfileXML.SelectSingleNode("MediaPublisher")
      If Not tmpNode Is Nothing AndAlso Not tmpNode.InnerText = "" Then tmpStudios.AddStudio(New clsCCVStudio(tmpNode.InnerText, "Media Company"))

      Dim tmpMediaCompanies As XmlNode = ProfileXML.SelectSingleNode("MediaCompanies")
      If Not tmpMediaCompanies Is Nothing Then
        For Each tempNode In tmpMediaCompanies.SelectNodes("MediaCompany")
          If Not tempNode.InnerText = "" Then tmpStudios.AddStudio(New clsCCVStudio(tempNode.InnerText, "Media Company"))
        Next
      End If
      CurrentProfile.Studios = tmpStudios
    End If


    If Not CurrentProfile.Locks.Contains("Genres") Then
      Dim tmpGenres As New clsCCVGenres
      tmpNode = ProfileXML.SelectSingleNode("Genres")
      ' A Genres element must exist. Empty genre texts are skipped, so the list holds only named
      ' genres.
      For Each tempNode In tmpNode.SelectNodes("Genre")
        If tempNode.InnerText <> "" Then tmpGenres.Add(tempNode.InnerText)
      Next
      CurrentProfile.Genres = tmpGenres
    End If


    If Not CurrentProfile.Locks.Contains("Subtitles") Then
      Dim tmpSubtitles As New clsCCVSubtitles
      tmpNode = ProfileXML.SelectSingleNode("Subtitles")
      ' A Subtitles element must exist. Every Subtitle text is added as it is, including empty
      ' ones.
      For Each tempNode In tmpNode.SelectNodes("Subtitle")
        tmpSubtitles.Add(tempNode.InnerText)
      Next
      CurrentProfile.Subtitles = tmpSubtitles
    End If


    If Not CurrentProfile.Locks.Contains("AudioFormats") Then
      Dim tmpAudioTracks As New clsCCVAudioTracks
      tmpNode = ProfileXML.SelectSingleNode("Audio")
      For Each tempNode In tmpNode.SelectNodes("AudioTrack")
        Dim tmpAudioTrack As New clsCCVAudioTrack
        tmpAudioTrack.Language = GetNodeValue(tempNode, "AudioContent", "")
        tmpAudioTrack.Compression = GetNodeValue(tempNode, "AudioFormat", "")
        tmpAudioTrack.Channels = GetNodeValue(tempNode, "AudioChannels", "")

        ' Only these two channel descriptions are renamed. Every other channel text is stored
        ' verbatim.
        Select Case tmpAudioTrack.Channels
          Case "Dolby Surround"
            tmpAudioTrack.Channels = "2.0 Surround"
          Case "2-Channel Stereo"
            tmpAudioTrack.Channels = "2.0 Stereo"
        End Select

        tmpAudioTracks.AddTrack(tmpAudioTrack)
      Next
      CurrentProfile.AudioTracks = tmpAudioTracks
    End If

    If Not CurrentProfile.Locks.Contains("SRPInfo") Then
      Dim tmpSRP As New clsCCVSRPInfo
      Dim strCurrency As String = ""
      tmpNode = ProfileXML.SelectSingleNode("SRP")
      ' The SRP element's DenominationType is the currency code. When present, the currency is
      ' registered first, with its symbol taken from FormattedValue by GetCurrency, and then
      ' looked up in mDB.Currencies by the same code. That order lets the lookup find codes seen
      ' for the first time. An empty SRP text leaves SRPValue at its initial value; otherwise the
      ' invariant culture reads "19.99" the same way in every locale.
      strCurrency = GetAttributValue(tmpNode, "DenominationType", "")
      If Not strCurrency = "" Then
        Dim CurrencyDescription As String = ""
        Dim CurrencySymbol As String = ""
        CurrencySymbol = GetCurrency(GetAttributValue(tmpNode, "FormattedValue", ""))
        CurrencyDescription = GetAttributValue(tmpNode, "DenominationDesc", "")
        mDB.AddCurrency(strCurrency, CurrencyDescription, CurrencySymbol)
      End If

      If Not strCurrency = "" Then
        tmpSRP.Currency = mDB.Currencies.Item(strCurrency)
        strTemp = tmpNode.InnerText
        If Not strTemp = "" Then tmpSRP.SRPValue = Double.Parse(tmpNode.InnerText, Globalization.CultureInfo.InvariantCulture)
      End If
      CurrentProfile.SRPInfo = tmpSRP
    End If

    If Not CurrentProfile.Locks.Contains("Reviews") Then
      Dim tmpReviews As New clsCCVReview
      Dim FilmReview As String
      Dim VideoReview As String
      Dim AudioReview As String
      Dim ExtraReview As String

      tmpNode = ProfileXML.SelectSingleNode("Review")

      ' Review scores are read from attributes with "0" as the fallback. Integer.Parse throws on
      ' non-numeric text.
      FilmReview = GetAttributValue(tmpNode, "Film", "0")
      VideoReview = GetAttributValue(tmpNode, "Video", "0")
      AudioReview = GetAttributValue(tmpNode, "Audio", "0")
      ExtraReview = GetAttributValue(tmpNode, "Extras", "0")

      tmpReviews.Film = Integer.Parse(FilmReview)
      tmpReviews.Video = Integer.Parse(VideoReview)
      tmpReviews.Audio = Integer.Parse(AudioReview)
      tmpReviews.Extras = Integer.Parse(ExtraReview)
      CurrentProfile.Review = tmpReviews
    End If

    Dim strExclusion As String
    ' Exclusions carry no lock check. The names of the child elements, not their texts, are joined
    ' with ", ". For example, empty MovieTitle and Genres children give "MovieTitle, Genres". A
    ' missing element stores an empty string, which clears earlier exclusions.
    tmpNode = ProfileXML.SelectSingleNode("Exclusions")
    If tmpNode Is Nothing Then
      CurrentProfile.MetaInfos.AddOrUpdateInfo("Exclusions", "")
    Else
      Dim tmpNodes As New ArrayList
      For Each tempNode In tmpNode.ChildNodes
        If Not tempNode.Name = "" Then tmpNodes.Add(tempNode.Name)
      Next
      CurrentProfile.MetaInfos.AddOrUpdateInfo("Exclusions", Join(tmpNodes.ToArray, ", "))
    End If

    tmpNode = ProfileXML.SelectSingleNode("MediaBanners")
    If Not tmpNode Is Nothing Then
      ' "Automatic" for the front banner and "Off" for the back banner are stored as empty
      ' strings. Both values are written only when a MediaBanners element exists.
      strExclusion = GetAttributValue(tmpNode, "Front", "")
      If strExclusion = "Automatic" Then strExclusion = ""
      CurrentProfile.MetaInfos.AddOrUpdateInfo("MediaBannerFront", strExclusion)

      strExclusion = GetAttributValue(tmpNode, "Back", "")
      If strExclusion = "Off" Then strExclusion = ""
      CurrentProfile.MetaInfos.AddOrUpdateInfo("MediaBannerBack", strExclusion)
    End If


    If Not CurrentProfile.Locks.Contains("PurchaseInfo") Then
      Dim tmpPurchaseInfo As New clsCCVPurchaseInfo
      Dim PurchaseDate As String
      Dim PurchasePlace As String
      Dim PurchasePlaceType As String = ""
      Dim PurchasePlaceWebsite As String
      tmpNode = ProfileXML.SelectSingleNode("PurchaseInfo")

      ' The purchase date string is corrected now but only parsed further down, after the retailer
      ' and gift data have been handled.
      PurchaseDate = CorrectTimeStamp(GetNodeValue(tmpNode, "PurchaseDate", "1899-12-30"))
      PurchasePlace = GetNodeValue(tmpNode, "PurchasePlace", "")
      PurchasePlaceType = ""
      PurchasePlaceType = GetNodeValue(tmpNode, "PurchPlaceType", "")
      ' Single-letter place types are expanded: "O" becomes "Online" and "L" becomes "Local". Any
      ' other value is kept as given.
      If PurchasePlaceType = "O" Then PurchasePlaceType = "Online"
      If PurchasePlaceType = "L" Then PurchasePlaceType = "Local"

      PurchasePlaceWebsite = GetNodeValue(tmpNode, "PurchasePlaceWebsite", "")

      ' The retailer is registered under the place name before mDB.Retailers.Item(PurchasePlace)
      ' is used further down, so the lookup finds names seen for the first time.
      mDB.AddRetailer(PurchasePlace, PurchasePlaceType, PurchasePlaceWebsite)

      If GetNodeValue(tmpNode, "ReceivedAsGift", "false") = "true" Then
        tmpPurchaseInfo.IsGift = True
        Dim tmpGiftNode As XmlNode
        tmpGiftNode = tmpNode.SelectSingleNode("GiftFrom")
        FirstName = GetAttributValue(tmpGiftNode, "FirstName", "")
        LastName = GetAttributValue(tmpGiftNode, "LastName", "")
        ' The giver's key is first and last name joined by a space and trimmed, so a giver with
        ' only a first name gets no trailing space. AddUser and Users.Item use this same string,
        ' so givers with identical names share one user record.
        ReceivedFrom = FirstName
        ReceivedFrom &= " " & LastName
        ReceivedFrom = ReceivedFrom.Trim()
        PhoneNumber = GetAttributValue(tmpGiftNode, "PhoneNumber", "")
        EMailAddress = GetAttributValue(tmpGiftNode, "EmailAddress", "")

        mDB.AddUser(ReceivedFrom, PhoneNumber, EMailAddress)

        tmpPurchaseInfo.ReceivedFrom = mDB.Users.Item(ReceivedFrom)
      Else
        tmpPurchaseInfo.IsGift = False
      End If

      ' tmpNode now points at the PurchasePrice child. Without it, Currency and Price stay at
      ' their initial values. The currency is registered before it is looked up, as with the SRP,
      ' and an empty price text is read as 0.
      tmpNode = tmpNode.SelectSingleNode("PurchasePrice")
      If Not tmpNode Is Nothing Then
        Dim PriceType As String = GetAttributValue(tmpNode, "DenominationType", "")
        Dim PriceName As String = GetAttributValue(tmpNode, "DenominationDesc", "")
        Dim PriceSymbol As String = GetCurrency(GetAttributValue(tmpNode, "FormattedValue", ""))
        mDB.AddCurrency(PriceType, PriceName, PriceSymbol)
        tmpPurchaseInfo.Currency = mDB.Currencies.Item(PriceType)

        Dim strPrice As String = tmpNode.InnerText
        If strPrice = "" Then strPrice = "0"
        tmpPurchaseInfo.Price = Double.Parse(strPrice, Globalization.NumberFormatInfo.InvariantInfo)
      End If
      tmpPurchaseInfo.PurchaseDate = Date.Parse(PurchaseDate)
      tmpPurchaseInfo.PurchasePlace = mDB.Retailers.Item(PurchasePlace)
      CurrentProfile.PurchaseInfo = tmpPurchaseInfo
    End If


    If Not CurrentProfile.Locks.Contains("Events") Then
      Dim tmpEvents As New clsCCVEvents
      Dim CurrentEvent As clsCCVEvent

      Dim eventUser As String
      Dim eventXML As XmlNode
      tmpNode = ProfileXML.SelectSingleNode("Events")
      ' An Events element must exist. Each event's user is registered before Users.Item looks it
      ' up by the same trimmed "first last" string.
      For Each tempNode In tmpNode.SelectNodes("Event")
        CurrentEvent = New clsCCVEvent
        eventXML = tempNode.SelectSingleNode("User")
        FirstName = GetAttributValue(eventXML, "FirstName", "")
        LastName = GetAttributValue(eventXML, "LastName", "")
        PhoneNumber = GetAttributValue(eventXML, "PhoneNumber", "")
        EMailAddress = GetAttributValue(eventXML, "EmailAddress", "")
        eventUser = FirstName & " " & LastName
        eventUser = eventUser.Trim()

        mDB.AddUser(eventUser, PhoneNumber, EMailAddress)

        CurrentEvent.EventType = GetNodeValue(tempNode, "EventType", "")
        CurrentEvent.Timestamp = Date.Parse(CorrectTimeStamp(GetNodeValue(tempNode, "Timestamp", "1899-12-30")))
        CurrentEvent.User = mDB.Users.Item(eventUser)
        CurrentEvent.Comment = GetNodeValue(tempNode, "Note", "")

        tmpEvents.AddEvent(CurrentEvent)
      Next
      CurrentProfile.Events = tmpEvents
    End If

    If Not CurrentProfile.Locks.Contains("LoanInfo") Then
      Dim tmpLoan As New clsCCVLoanInfo
      tmpNode = ProfileXML.SelectSingleNode("LoanInfo")

      Dim LoanedTo As String = ""
      Dim LoanDue As String = ""
      ' A Loaned child must exist. When it is "true", the borrower is registered and the Due text
      ' is read. The loan date and user are only set when the borrower's name is not empty, so a
      ' loan flagged without names leaves an empty loan record.
      If LCase(tmpNode.SelectSingleNode("Loaned").InnerText) = "true" Then
        Dim LoanXML As XmlNode = tmpNode.SelectSingleNode("User")
        FirstName = GetAttributValue(LoanXML, "FirstName", "")
        LastName = GetAttributValue(LoanXML, "LastName", "")
        EMailAddress = GetAttributValue(LoanXML, "EmailAddress", "")
        PhoneNumber = GetAttributValue(LoanXML, "PhoneNumber", "")
        LoanedTo = FirstName & " " & LastName
        LoanedTo = LoanedTo.Trim()
        mDB.AddUser(LoanedTo, PhoneNumber, EMailAddress)
        LoanDue = tmpNode.SelectSingleNode("Due").InnerText
      End If

      If Not LoanedTo = "" Then
        tmpLoan.LoanDue = Date.Parse(CorrectTimeStamp(LoanDue))
        tmpLoan.User = mDB.Users.Item(LoanedTo)
      End If

      CurrentProfile.LoanInfo = tmpLoan
    End If

    If Not CurrentProfile.Locks.Contains("AdditionalInfo") Then
      ' The existing info collection is changed in place rather than replaced. A link whose
      ' Description already exists keeps its stored value, and only new descriptions are added.
      ' For an "IMDb" link only the title ID is kept: a URL ending in "/title/tt0123456/" stores
      ' "tt0123456". A URL without that pattern stores an empty string, and IMDb entries get no
      ' "Link" type.
      Dim tmpInfos As clsCCVInfos = CurrentProfile.AdditionalInfos

      Dim CurrentInfo As clsCCVInfo
      Dim strDescription As String
      Dim strURL As String

      tmpNode = ProfileXML.SelectSingleNode("MyLinks")
      If Not tmpNode Is Nothing Then
        tmpNode = tmpNode.SelectSingleNode("CustomLinks")
        If Not tmpNode Is Nothing Then
          For Each tempNode In tmpNode.SelectNodes("UserLink")
            strDescription = GetAttributValue(tempNode, "Description", "")
            If Not tmpInfos.Contains(strDescription) Then
              strURL = GetAttributValue(tempNode, "URL", "")
              CurrentInfo = New clsCCVInfo
              If strDescription = "IMDb" Then
                CurrentInfo.Value = Regex.Match(strURL, "tt\d+").Value
              Else
                CurrentInfo.Value = strURL
                CurrentInfo.Type = "Link"
              End If
              CurrentInfo.Name = strDescription
              CurrentInfo.Category = GetAttributValue(tempNode, "Category", "")
              tmpInfos.AddInfo(CurrentInfo)
            End If
          Next
        End If
      End If
      CurrentProfile.AdditionalInfos = tmpInfos
    End If


    If Not CurrentProfile.Locks.Contains("Tags") Then
      ' Tags are de-duplicated by FullName within one import; only the first tag with a given full
      ' name is kept.
      Dim tmpTags As New clsCCVTags
      Dim CurrentTag As clsCCVTag
      tmpNode = ProfileXML.SelectSingleNode("Tags")
      If Not tmpNode Is Nothing Then
        For Each tempNode In tmpNode.SelectNodes("Tag")
          CurrentTag = New clsCCVTag
          CurrentTag.Name = GetAttributValue(tempNode, "Name", "")
          CurrentTag.FullName = GetAttributValue(tempNode, "FullName", "")
          If Not tmpTags.Contains(CurrentTag.FullName) Then
            tmpTags.Add(CurrentTag)
          End If
        Next
      End If
      CurrentProfile.Tags = tmpTags
    End If

    tmpNode = ProfileXML.SelectSingleNode("AdditionalInfos")
    ' Entries in the AdditionalInfos element are merged with AddOrUpdateInfo keyed by their Name
    ' attribute, so existing infos with other names stay.
    If Not tmpNode Is Nothing Then
      If Not CurrentProfile.Locks.Contains("AdditionalInfos") Then
        For Each tempNode In tmpNode.SelectNodes("Info")
          Dim Category As String = GetAttributValue(tempNode, "Name", "")
          Dim Value As String = tempNode.InnerText
          Dim Type As String = GetAttributValue(tempNode, "Type", "")
          CurrentProfile.AdditionalInfos.AddOrUpdateInfo(Category, Value, Type)
        Next
      End If
    End If

    tmpNode = ProfileXML.SelectSingleNode("Covers")
    ' Covers hold base64 image data. Each non-empty value is decoded and written to the profile's
    ' cover path, replacing any file already there. Text that is not valid base64 makes
    ' Convert.FromBase64String throw.
    If Not tmpNode Is Nothing Then
      If Not CurrentProfile.Locks.Contains("Covers") Then

        Dim strB64 As String
        strB64 = GetNodeValue(tmpNode, "Front", "")
        If Not strB64 = "" Then
          IO.File.WriteAllBytes(CurrentProfile.GetFrontCoverPath, System.Convert.FromBase64String(strB64))
        End If

        strB64 = GetNodeValue(tmpNode, "Back", "")
        If Not strB64 = "" Then
          IO.File.WriteAllBytes(CurrentProfile.GetBackCoverPath, System.Convert.FromBase64String(strB64))
        End If
      End If
    End If


    ' Detached profiles are not saved, but ItemProcessed is raised in both modes.
    If Not OnlyCreate Then mDB.SaveToDB(CurrentProfile)
    mDB.RaiseEventItemProcessed("")

    Return CurrentProfile
  End Function

  ''' <summary>
  ''' Derives a normalised spelling of a person's name and, when it differs from the input,
  ''' registers it as the common name with the original spelling as its alias. Step one drops a
  ''' leading title: "Dr. Sample Name" becomes "Sample Name". Step two spaces out two leading
  ''' initials: "J.R. Sample" becomes "J. R. Sample". Step three rewrites a Jr/Sr suffix: "Sample
  ''' Name Jr" and "Sample Name, Jr." both become "Sample Name, Jr.".
  ''' </summary>
  Public Sub SetAutoAlias(ByVal Name As String, ByVal BirthYear As Integer)
    Dim strAlias As String
    Dim regEx As Regex
    Dim regEx_Results As Match
    strAlias = Name
    ' Only one title is removed, because the pattern is anchored at the start and applied once.
    ' Group 2 is everything after the title and its following space. The match ignores case.
    regEx = New Regex("^(sir|lady|madame|capt\.|lt\.|captain|mr\.|miss|mrs\.|ms\.|mr|mrs|dr\.|ssgt\.|dr|corporal|constable|sergeant|reverend|professor|prof\.|dame|inspector|senator|sen\.) (.+)", RegexOptions.IgnoreCase)
    regEx_Results = regEx.Match(strAlias)
    If regEx_Results.Success Then
      strAlias = regEx_Results.Groups(2).Value
    End If

    regEx = New Regex("^(\w\.)(\w\. .+)")
    regEx_Results = regEx.Match(strAlias)
    If regEx_Results.Success Then
      strAlias = regEx_Results.Groups(1).Value & " " & regEx_Results.Groups(2).Value
    End If
    ' The lazy first group with the optional comma means any existing comma before the suffix is
    ' left out of group 1. The suffix group keeps its leading space, so the result always reads ",
    ' Jr." or ", Sr." with the case used in the input.
    regEx = New Regex("(.*?),?( [js]r)\.?$", RegexOptions.IgnoreCase)
    regEx_Results = regEx.Match(strAlias)
    If regEx_Results.Success Then
      strAlias = regEx_Results.Groups(1).Value & "," & regEx_Results.Groups(2).Value & "."
    End If

    ' Names that pass through all three steps unchanged create no alias.
    If Not strAlias = Name Then
      mDB.AddAlias(strAlias, Name, BirthYear, "")
    End If
  End Sub


  ''' <summary>
  ''' Restores a full table dump. The listed tables are emptied, then the XML is streamed: Table
  ''' elements hold TableRow elements, each made of Field elements whose first attribute is the
  ''' column name and whose second is a type code. Covers and Headshots sections hold base64 images.
  ''' For .mdb and .db3, each row becomes one INSERT statement. For .db3 the deletes and inserts
  ''' share one transaction, which is committed at the end or rolled back in the Catch blocks.
  ''' </summary>
  Friend Sub ImportTables_Intern(ByVal FilePath As String)
    FilePath = Extract7z(FilePath)
    ' The transaction starts before the deletes so that, for .db3, emptying the tables and
    ' refilling them are committed together.
    If mDB.Type = ".db3" Then mDB.ExecuteSQL("begin")

    ' Every listed table is cleared before the file is read, so the import replaces the database
    ' contents instead of merging with them.
    mDB.ExecuteSQL("DELETE FROM AdditionalInfo")
    mDB.ExecuteSQL("DELETE FROM Alias")
    mDB.ExecuteSQL("DELETE FROM AudioFormats")
    mDB.ExecuteSQL("DELETE FROM Awards")
    mDB.ExecuteSQL("DELETE FROM BoxSet")
    mDB.ExecuteSQL("DELETE FROM CastCrew")
    mDB.ExecuteSQL("DELETE FROM CurrencyRates")
    mDB.ExecuteSQL("DELETE FROM DBInfo")
    mDB.ExecuteSQL("DELETE FROM Discs")
    mDB.ExecuteSQL("DELETE FROM Episodes")
    mDB.ExecuteSQL("DELETE FROM Events")
    mDB.ExecuteSQL("DELETE FROM Features")
    mDB.ExecuteSQL("DELETE FROM Genres")
    mDB.ExecuteSQL("DELETE FROM LoanInfo")
    mDB.ExecuteSQL("DELETE FROM Locks")
    mDB.ExecuteSQL("DELETE FROM MetaInfo")
    mDB.ExecuteSQL("DELETE FROM Profile2Episodes")
    mDB.ExecuteSQL("DELETE FROM Profiles")
    mDB.ExecuteSQL("DELETE FROM PurchaseInfo")
    mDB.ExecuteSQL("DELETE FROM Regions")
    mDB.ExecuteSQL("DELETE FROM Reviews")
    mDB.ExecuteSQL("DELETE FROM SQLQueries")
    mDB.ExecuteSQL("DELETE FROM SRPInfo")
    mDB.ExecuteSQL("DELETE FROM Studios")
    mDB.ExecuteSQL("DELETE FROM Subtitles")
    mDB.ExecuteSQL("DELETE FROM Tags")
    mDB.ExecuteSQL("DELETE FROM [Translation]")
    mDB.ExecuteSQL("DELETE FROM TVCastCrew")
    mDB.ExecuteSQL("DELETE FROM TVSeries")
    mDB.ExecuteSQL("DELETE FROM VideoFormat")
    mDB.ExecuteSQL("DELETE FROM Users")
    mDB.ExecuteSQL("DELETE FROM Currencies")
    mDB.ExecuteSQL("DELETE FROM Retailers")

    Using aXML As New XmlTextReader(FilePath)
      Try
        Dim CurrentReader As IDataAdapter
        Dim CurrentRow As DataRow
        Dim CurrentData As DataSet
        Dim CurrentTable As DataTable

        Dim CurrentTableName As String = ""
        Dim CurrentFieldName As String = ""
        Dim CurrentValue As String = ""

        Dim tmpFields As New Dictionary(Of String, String)
        Dim FieldValue As String = ""

        CurrentTable = Nothing
        CurrentRow = Nothing
        CurrentData = Nothing
        CurrentReader = Nothing
        ' The progress maximum is a fixed count, not one read from the file. ItemProcessed is
        ' raised at each Table end, each empty Table, and each Covers or Headshots end.
        mDB.RaiseEventMaxValueSet(34)
        Dim CurrentCounter As Long = 0

        ' Read visits start and end tags alike, so Table and TableRow are each met twice and
        ' NodeType tells the start from the end. Field, Cover and Headshot are read whole by
        ' ReadElementContentAsString, which leaves the reader after the element.
        Do While aXML.Read
          If mDB.Type = ".d_b3" Then
            Select Case aXML.Name
              Case "Table"
                If Not aXML.IsEmptyElement Then
                  If aXML.NodeType = XmlNodeType.Element Then
                    CurrentTableName = aXML(0).Replace("]", "")
                    mDB.RaiseEventInfo(CurrentTableName)
                    'Set up datatable and dataset
                    CurrentTable = New DataTable
                    CurrentData = New DataSet
                    CurrentReader = mDB.OpenDataSet(CurrentData, "SELECT * FROM [" & CurrentTableName & "]", CurrentTableName)
                    CurrentTable = CurrentData.Tables(CurrentTableName)
                  End If

                  If aXML.NodeType = XmlNodeType.EndElement Then
                    mDB.SaveDataSet(CurrentReader, CurrentData, CurrentTableName)
                    mDB.RaiseEventItemProcessed("")
                  End If
                Else
                  'Empty Table node
                  mDB.RaiseEventItemProcessed(aXML(0) & " skipped")
                End If

                CurrentCounter = 0
              Case "TableRow"
                Select Case aXML.NodeType
                  Case XmlNodeType.Element
                    CurrentRow = CurrentTable.NewRow
                  Case XmlNodeType.EndElement
                    Dim intCol As Integer
                    For intCol = 0 To CurrentTable.Columns.Count - 1
                      If CurrentTable.Columns(intCol).DataType Is System.Type.GetType("System.Boolean") AndAlso IsDBNull(CurrentRow(intCol)) Then
                        CurrentRow(intCol) = False
                      End If
                      If IsDBNull(CurrentRow(intCol)) Then
                        Select Case CurrentTable.Columns(intCol).DataType
                          Case System.Type.GetType("System.Boolean")
                            CurrentRow(intCol) = False
                          Case System.Type.GetType("System.String")
                            CurrentRow(intCol) = ""
                          Case System.Type.GetType("System.Integer")
                            CurrentRow(intCol) = 0
                          Case System.Type.GetType("System.Double")
                            CurrentRow(intCol) = 0
                        End Select
                      End If
                    Next
                    'Add to dataset
                    CurrentTable.Rows.Add(CurrentRow)
                    CurrentCounter += 1
                    If CurrentCounter Mod 500 = 0 Then mDB.RaiseEventSubInfo(CurrentCounter & " Items processed")
                End Select
              Case "Field"
                CurrentFieldName = aXML(0)
                CurrentValue = aXML(1)
                FieldValue = aXML.ReadElementContentAsString
                Select Case CurrentValue
                  Case "1" 'Boolean
                    If FieldValue = "True" Then
                      CurrentRow(CurrentFieldName) = True
                    Else
                      CurrentRow(CurrentFieldName) = False
                    End If

                  Case "7" 'Double
                    FieldValue = FieldValue.Replace(".", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
                    If FieldValue = "" Then FieldValue = "0"
                    CurrentRow(CurrentFieldName) = Double.Parse(FieldValue)
                  Case "4" 'Integer
                    If FieldValue = "" Then FieldValue = "0"
                    CurrentRow(CurrentFieldName) = Integer.Parse(FieldValue)
                  Case "8" 'Date
                    CurrentRow(CurrentFieldName) = Date.Parse(FieldValue)
                  Case Else 'String
                    FieldValue = FieldValue.Replace(vbLf, vbNewLine)
                    CurrentRow(CurrentFieldName) = FieldValue
                End Select
            End Select
          ElseIf mDB.Type = ".mdb" Or mDB.Type = ".db3" Then
            ' For .mdb and .db3, OpenDataSet is used to learn each table's columns and their data
            ' types. Rows are written with INSERT statements built from tmpFields, not through the
            ' DataSet.
            Select Case aXML.Name
              Case "Table"
                If Not aXML.IsEmptyElement Then
                  If aXML.NodeType = XmlNodeType.Element Then
                    ' The table name is the first attribute, with "]" removed so it can be wrapped
                    ' in square brackets in the SQL. For example, "Profiles" is used as
                    ' "[Profiles]".
                    CurrentTableName = aXML(0).Replace("]", "")
                    mDB.RaiseEventInfo(CurrentTableName)
                    'Set up datatable and dataset
                    CurrentTable = New DataTable
                    CurrentData = New DataSet
                    CurrentReader = mDB.OpenDataSet(CurrentData, "SELECT * FROM [" & CurrentTableName & "]", CurrentTableName)
                    CurrentTable = CurrentData.Tables(CurrentTableName)
                  ElseIf aXML.NodeType = XmlNodeType.EndElement Then
                    mDB.RaiseEventItemProcessed("")
                  End If
                Else
                  'Empty Table node
                  mDB.RaiseEventItemProcessed(aXML(0) & " skipped")
                End If

                ' The row counter restarts at every Table start and end, so the "Items processed"
                ' messages count per table.
                CurrentCounter = 0
              Case "TableRow"
                If aXML.NodeType = XmlNodeType.Element Then
                  'Set default values for all columns
                  tmpFields.Clear()
                  Dim intCol As Integer
                  ' Each column is given a default SQL literal by type, so the INSERT lists every
                  ' known column even when the row's Field elements leave some out. Booleans get
                  ' False, strings get '' (except ReceivedFrom and PurchasePlace, which get null),
                  ' and integer and double columns get 0. Columns of other types get no entry and
                  ' are left out of the INSERT.
                  For intCol = 0 To CurrentTable.Columns.Count - 1
                    Select Case CurrentTable.Columns(intCol).DataType
                      Case System.Type.GetType("System.Boolean")
                        tmpFields.Item(CurrentTable.Columns(intCol).ColumnName) = "False"
                      Case System.Type.GetType("System.String")
                        Select Case CurrentTable.Columns(intCol).ColumnName
                          Case "ReceivedFrom", "PurchasePlace"
                            tmpFields.Item(CurrentTable.Columns(intCol).ColumnName) = "null"
                          Case Else
                            tmpFields.Item(CurrentTable.Columns(intCol).ColumnName) = "''"
                        End Select
                      Case System.Type.GetType("System.Integer"), System.Type.GetType("System.Int32"), System.Type.GetType("System.Int64")
                        tmpFields.Item(CurrentTable.Columns(intCol).ColumnName) = "0"
                      Case System.Type.GetType("System.Double")
                        tmpFields.Item(CurrentTable.Columns(intCol).ColumnName) = "0"
                    End Select

                  Next

                ElseIf aXML.NodeType = XmlNodeType.EndElement Then
                  'Insert row into table
                  Dim tmpSQL As String = "INSERT INTO [" & CurrentTableName & "] ([" & Join(tmpFields.Keys.ToArray, "], [") & "]) VALUES (" & Join(tmpFields.Values.ToArray, ", ") & ")"
                  ' Keys and Values of the same Dictionary are enumerated in matching order, and
                  ' the values are already SQL literals. For example, {ID: 'Key_1', Count: 0}
                  ' becomes INSERT INTO [T] ([ID], [Count]) VALUES ('Key_1', 0).
                  mDB.ExecuteSQL(tmpSQL)
                  CurrentCounter += 1
                  ' A progress message is raised every 500 inserted rows of the current table.
                  If CurrentCounter Mod 500 = 0 Then mDB.RaiseEventSubInfo(CurrentCounter & " Items processed")
                End If
              Case "Field"
                ' The column name comes from attribute 0 and the type code from attribute 1.
                ' ReadElementContentAsString reads the text and moves past the closing tag. Code
                ' "1" is Boolean: exactly "True" becomes 1 and anything else 0. "7" is Double, "4"
                ' is integer, "8" is date, and any other code is a string.
                CurrentFieldName = aXML(0)
                CurrentValue = aXML(1)
                FieldValue = aXML.ReadElementContentAsString
                Select Case CurrentValue

                  Case "1" 'Boolean
                    If FieldValue = "True" Then
                      FieldValue = "1"
                    Else
                      FieldValue = "0"
                    End If
                  Case "7" 'Double
                    If FieldValue = "" Then FieldValue = "0"
                    ' Parsing and re-emitting with the invariant culture and the "R" format keeps
                    ' a dot as the decimal separator whatever the user's locale, so "3.5" stays
                    ' "3.5". Empty text becomes 0.
                    FieldValue = Double.Parse(FieldValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture).ToString("R", Globalization.CultureInfo.InvariantCulture)
                  Case "4" 'Integer
                    If FieldValue = "" Then FieldValue = "0"
                    ' Integers are checked by a Long parse and written back in invariant form.
                    ' Non-numeric text throws and ends in the Catch block, which rolls back .db3
                    ' imports.
                    FieldValue = Long.Parse(FieldValue, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
                  Case "8" 'Date
                    ' Date text is normalised by CorrectTimeStamp and passed through ReplaceApos
                    ' before being wrapped in single quotes; string values get the same quoting
                    ' below.
                    FieldValue = "'" & ReplaceApos(CorrectTimeStamp(FieldValue)) & "'"
                  Case Else 'String
                    FieldValue = FieldValue.Replace(vbLf, vbNewLine)
                    FieldValue = "'" & ReplaceApos(FieldValue) & "'"
                End Select
                ' Fields for columns the target table does not have are ignored. A dump with extra
                ' columns therefore still imports, and known fields replace the seeded defaults.
                If CurrentTable.Columns.Contains(CurrentFieldName) Then tmpFields.Item(CurrentFieldName) = FieldValue
              ' Covers and Headshots are section markers that only report progress; the images
              ' themselves are the Cover and Headshot children.
              Case "Covers", "Headshots"
                If Not aXML.IsEmptyElement Then
                  If aXML.NodeType = XmlNodeType.Element Then
                    mDB.RaiseEventInfo(aXML.Name)
                  ElseIf aXML.NodeType = XmlNodeType.EndElement Then
                    mDB.RaiseEventItemProcessed("")
                  End If
                Else
                  'Empty node
                  mDB.RaiseEventItemProcessed(aXML(0) & " skipped")
                End If

                CurrentCounter = 0
              Case "Cover"
                ' The file name comes from attribute 0 and the base64 body is written as CoverPath
                ' & name & ".jpg". Names containing any character from
                ' Path.GetInvalidFileNameChars, which includes directory separators, are not
                ' written.
                Dim CoverName As String = aXML(0)
                Dim CoverData As String = aXML.ReadElementContentAsString
                If IsPlainFileName(CoverName) Then
                  Dim CoverFile As String = mDB.CoverPath & CoverName & ".jpg"
                  IO.File.WriteAllBytes(CoverFile, System.Convert.FromBase64String(CoverData))
                End If

                CurrentCounter += 1
                ' Covers report progress every 100 items, headshots every 500.
                If CurrentCounter Mod 100 = 0 Then mDB.RaiseEventSubInfo(CurrentCounter & " Items processed")
              Case "Headshot"
                Dim HeadshotName As String = aXML(0)
                Dim HeadshotData As String = aXML.ReadElementContentAsString
                If IsPlainFileName(HeadshotName) Then
                  Dim HeadshotFile As String = mDB.HeadshotFolderPath & HeadshotName & ".jpg"
                  IO.File.WriteAllBytes(HeadshotFile, System.Convert.FromBase64String(HeadshotData))
                End If
                CurrentCounter += 1
                If CurrentCounter Mod 500 = 0 Then mDB.RaiseEventSubInfo(CurrentCounter & " Items processed")
            End Select
          End If
        Loop

        ' Commit happens only after the whole file has been read. ReloadDatabase then refreshes
        ' the loaded data from the new table contents.
        If mDB.Type = ".db3" Then mDB.ExecuteSQL("commit")
        mDB.ReloadDatabase()
        mDB.RaiseEventSetProgress(100)
      Catch exXML As XmlException
        ' Only .db3 runs inside a transaction here, so only that type is rolled back; the error is
        ' then reported with the XML position.
        If mDB.Type = ".db3" Then mDB.ExecuteSQL("rollback")
        mDB.RaiseEventErrorMessage(exXML.Message, "Line: {0} - Position: {1}", exXML.LineNumber, exXML.LinePosition)
      Catch ex As Exception
        If mDB.Type = ".db3" Then mDB.ExecuteSQL("rollback")
        mDB.RaiseEventErrorMessage(ex.Message, "")
      Finally
        ' Runs on every exit from the Try, closing the reader and deleting the extracted temporary
        ' file.
        aXML.Close()
        Cleanup7z(FilePath)
      End Try
    End Using
  End Sub

  ''' <summary>
  ''' True when the name contains none of the characters that Path.GetInvalidFileNameChars reports.
  ''' </summary>
  Private Function IsPlainFileName(ByVal Name As String) As Boolean
    Return Name Is Nothing OrElse Name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
  End Function

  ''' <summary>
  ''' Reads a cast list in either of two layouts. Elements with no attributes carry their data as
  ''' child elements; elements with attributes are Actor or Divider entries as written by DVD
  ''' Profiler. CurrentGroup lives across iterations, so actors with an empty role inherit the
  ''' caption of the group divider before them until an end divider clears it. Each credit gets an
  ''' alias through mDB.AddAlias or SetAutoAlias.
  ''' </summary>
  Friend Function GetCastFromXML_intern(ByVal CastNode As XmlNode, ByVal ImportDubbingArtist As Boolean) As clsCCVCredits
    Dim Actors As New clsCCVCredits(True)

    Dim tempNode As XmlNode
    Dim tmpCast As clsCCVCredit
    Dim CreditedName As String
    Dim DividerType As String
    Dim FirstName As String
    Dim MiddleName As String
    Dim LastName As String
    Dim Role As String
    Dim IsVoice As String
    Dim IsUncredited As String
    Dim IsRegular As String
    Dim IsCreditOnly As String
    Dim BirthYear As Integer
    Dim str_BirthYear As String
    Dim CastDivider As Boolean
    Dim CurrentGroup As String = ""

    If Not CastNode Is Nothing Then
      For Each tempNode In CastNode.ChildNodes
        tmpCast = New clsCCVCredit

        ' Per-credit values are reset for each child; CurrentGroup is deliberately not reset,
        ' which is what lets group membership carry over.
        Role = ""
        CreditedName = ""
        IsVoice = "False"
        IsUncredited = "False"
        IsRegular = "False"
        IsCreditOnly = "False"
        BirthYear = 0
        str_BirthYear = ""
        CastDivider = False
        FirstName = ""
        MiddleName = ""
        LastName = ""

        ' A child without an attributes collection (a text or comment node, for instance) ends the
        ' whole loop instead of only skipping that child.
        If tempNode.Attributes Is Nothing Then Exit For
        If tempNode.Attributes.Count = 0 Then
          'Detailed cast list must be imported
          For Each detailNode As XmlNode In tempNode.ChildNodes
            Select Case detailNode.Name
              Case "FirstName"
                FirstName = detailNode.InnerText
              Case "MiddleName"
                MiddleName = detailNode.InnerText
              Case "LastName"
                LastName = detailNode.InnerText
              Case "Role"
                Role = detailNode.InnerText
                ' In the child-element layout, a "[DivGroup]" role takes its group name from the
                ' same element's Name child. Any other "[Div" role clears the group. A credit
                ' whose Role child is empty takes the current group name.
                If Role = "[DivGroup]" Then
                  Dim tmpNameNode As XmlNode
                  tmpNameNode = tempNode.SelectSingleNode("Name")
                  If Not tmpNameNode Is Nothing Then
                    CurrentGroup = tmpNameNode.InnerText
                  Else
                    CurrentGroup = ""
                  End If
                  CastDivider = True
                ElseIf Left(Role, 4) = "[Div" Then
                  CurrentGroup = ""
                  CastDivider = True
                ElseIf Not CurrentGroup = "" And Role = "" Then
                  Role = CurrentGroup
                End If
              Case "Name"
                tmpCast.FullName = detailNode.InnerText
              Case "BirthYear"
                str_BirthYear = detailNode.InnerText
                ' A birth year that is not numeric leaves BirthYear at 0.
                If IsNumeric(str_BirthYear) Then
                  BirthYear = CInt(str_BirthYear)
                End If
              Case "IsVoice"
                IsVoice = detailNode.InnerText
              Case "IsUncredited"
                IsUncredited = detailNode.InnerText
              Case "IsRegular"
                IsRegular = detailNode.InnerText
              Case "IsCreditOnly"
                IsCreditOnly = detailNode.InnerText
              Case "DubbingArtist"
                ' Dubbing artists are kept only when the caller asks for them. The TV importer
                ' passes its language-match flag here.
                If ImportDubbingArtist Then tmpCast.DubbingArtist = detailNode.InnerText
            End Select
          Next
        Else
          If tempNode.Name = "Actor" Then
            FirstName = GetAttributValue(tempNode, "FirstName", "")
            MiddleName = GetAttributValue(tempNode, "MiddleName", "")
            LastName = GetAttributValue(tempNode, "LastName", "")
            Role = GetAttributValue(tempNode, "Role", "")
            ' For example, a Divider with Type "Group" and Caption "Band", followed by an Actor
            ' without a Role, gives that actor the role "Band", until a Divider with Type "EndDiv"
            ' comes.
            If Role = "" AndAlso Not CurrentGroup = "" Then Role = CurrentGroup
            CreditedName = GetAttributValue(tempNode, "CreditedAs", "")
            str_BirthYear = GetAttributValue(tempNode, "BirthYear", "0")
            If IsNumeric(str_BirthYear) Then BirthYear = CInt(str_BirthYear)
            IsVoice = GetAttributValue(tempNode, "Voice", "False")
            IsUncredited = GetAttributValue(tempNode, "Uncredited", "False")
          ElseIf tempNode.Name = "Divider" Then
            tmpCast.FullName = GetAttributValue(tempNode, "Caption", "")

            ' Divider types become bracketed role markers: "Episode" becomes "[DivEpisode]",
            ' "Group" becomes "[DivGroup]" (and sets the current group), "Team" becomes
            ' "[DivTeam]", and "EndDiv" becomes "[DivEnd]" (and clears the group). A missing type
            ' gives "[Divider]", and other values are kept as given.
            DividerType = GetAttributValue(tempNode, "Type", "[Divider]")
            If DividerType = "Episode" Then
              DividerType = "[DivEpisode]"
            End If
            If DividerType = "Group" Then
              DividerType = "[DivGroup]"
              CurrentGroup = tmpCast.FullName
            End If
            If DividerType = "Team" Then
              DividerType = "[DivTeam]"
            End If

            If DividerType = "EndDiv" Then
              DividerType = "[DivEnd]"
              CurrentGroup = ""
            End If
            Role = DividerType
            CastDivider = True
          End If
        End If

        ' A regular credit without a Name child gets its full name composed from its parts by
        ' SetNewName. Dividers keep their caption as the name.
        If tmpCast.FullName = "" And CastDivider = False Then tmpCast.SetNewName(FirstName, MiddleName, LastName)

        ' With a CreditedAs value, the real name is registered as the common name with the
        ' credited spelling as its alias, and the credit shows the credited spelling. Otherwise
        ' regular credits go through SetAutoAlias for title and suffix normalisation.
        If Not CreditedName = "" Then
          mDB.AddAlias(tmpCast.FullName, CreditedName, BirthYear, "")
          tmpCast.FullName = CreditedName
        Else
          If Not CastDivider Then SetAutoAlias(tmpCast.FullName, BirthYear)
        End If
        tmpCast.Role = Role
        tmpCast.IsVoice = IsVoice
        tmpCast.IsUncredited = IsUncredited
        tmpCast.IsRegular = IsRegular
        tmpCast.IsCreditOnly = IsCreditOnly
        tmpCast.BirthYear = BirthYear
        Actors.AddCredit(tmpCast)
      Next
    End If

    Return Actors
  End Function

  ''' <summary>
  ''' Reads a crew list in the same two layouts as GetCastFromXML_intern, with no group inheritance.
  ''' In the attribute layout, CustomRole overrides CreditSubtype. An "Other" credit type can carry
  ''' its real type inside the subtype. Subtypes missing from mDB.CrewMapping are added to the
  ''' stored mapping.
  ''' </summary>
  Friend Function GetCrewFromXML_intern(ByVal CrewNode As XmlNode) As clsCCVCredits
    Dim Crew As clsCCVCredits

    Dim tempNode As XmlNode
    Dim tmpCrew As clsCCVCredit
    Dim CreditedName As String
    Dim DividerType As String
    Dim CreditSubtype As String
    Dim MiddleName As String = ""
    Dim LastName As String = ""
    Dim IsUncredited As String
    Dim IsRegular As String
    Dim BirthYear As Integer
    Dim str_BirthYear As String
    Dim CrewDivider As Boolean = False
    Dim strTemp As String = ""
    Crew = New clsCCVCredits(False)
    If Not CrewNode Is Nothing Then
      For Each tempNode In CrewNode.ChildNodes
        tmpCrew = New clsCCVCredit

        CreditSubtype = ""
        CreditedName = ""
        BirthYear = 0
        str_BirthYear = ""
        IsUncredited = "False"
        IsRegular = "False"
        CrewDivider = False
        strTemp = ""
        MiddleName = ""
        LastName = ""

        If tempNode.Attributes Is Nothing Then Exit For
        If tempNode.Attributes.Count = 0 Then
          'Detailed crew list must be imported
          For Each detailNode As XmlNode In tempNode.ChildNodes
            Select Case detailNode.Name
              Case "FirstName"
                ' strTemp holds the first name here and is passed to SetNewName further down.
                strTemp = detailNode.InnerText
              Case "MiddleName"
                MiddleName = detailNode.InnerText
              Case "LastName"
                LastName = detailNode.InnerText
              Case "CreditSubtype"
                CreditSubtype = detailNode.InnerText
              Case "Name"
                tmpCrew.FullName = detailNode.InnerText
              Case "Role"
                ' A Role child overwrites any CreditSubtype read earlier, and a "[Div" prefix
                ' marks the entry as a divider.
                CreditSubtype = detailNode.InnerText
                If Left(CreditSubtype, 4) = "[Div" Then CrewDivider = True
              Case "BirthYear"
                str_BirthYear = detailNode.InnerText
                If IsNumeric(str_BirthYear) Then BirthYear = CInt(str_BirthYear)
              Case "IsUncredited"
                IsUncredited = detailNode.InnerText
              Case "IsRegular"
                IsRegular = detailNode.InnerText
            End Select
          Next
        Else
          'Use only one line of details
          If tempNode.Name = "Credit" Then
            strTemp = GetAttributValue(tempNode, "FirstName", "")
            MiddleName = GetAttributValue(tempNode, "MiddleName", "")
            LastName = GetAttributValue(tempNode, "LastName", "")
            CreditSubtype = GetAttributValue(tempNode, "CreditSubtype", "")
            ' A non-empty CustomRole replaces the standard subtype as the role shown.
            If Not GetAttributValue(tempNode, "CustomRole", "") = "" Then CreditSubtype = GetAttributValue(tempNode, "CustomRole", "")
            Dim strType As String = GetAttributValue(tempNode, "CreditType", "")
            ' For type "Other" with a role such as "Music: Orchestrator", the text before ": "
            ' becomes the type and the text after it the subtype. Only the first two pieces are
            ' used, so "A: B: C" gives type "A" and subtype "B".
            If strType = "Other" Then
              If InStr(1, CreditSubtype, ": ") Then
                Dim tmpArray() As String = Split(CreditSubtype, ": ")
                strType = tmpArray(0)
                CreditSubtype = tmpArray(1)
              End If
            End If

            ' A subtype not yet mapped is appended to the "CrewMapping" DbInfo string as
            ' "subtype=type", with "|" between entries. For example, "Director=Direction" plus a
            ' new "Gaffer=Crew" becomes "Director=Direction|Gaffer=Crew". The new string is then
            ' handed to UpdateCrewMap. Credits still typed "Other" are not added.
            If Not mDB.CrewMapping.ContainsKey(CreditSubtype) Then
              If Not strType = "Other" Then
                Dim newCrewMap As String = mDB.ReadDbInfo("CrewMapping", "")
                If Not newCrewMap = "" Then newCrewMap &= "|"
                newCrewMap &= CreditSubtype & "=" & strType
                mDB.WriteDbInfo("CrewMapping", newCrewMap, "Crew role mapping table for crew tree")
                mDB.UpdateCrewMap(newCrewMap)
              End If
            End If


            CreditedName = GetAttributValue(tempNode, "CreditedAs", "")
            str_BirthYear = GetAttributValue(tempNode, "BirthYear", "0")
            If IsNumeric(str_BirthYear) Then BirthYear = CInt(str_BirthYear)
          ElseIf tempNode.Name = "Divider" Then
            tmpCrew.FullName = GetAttributValue(tempNode, "Caption", "")
            DividerType = GetAttributValue(tempNode, "Type", "[Divider]")

            If DividerType = "Episode" Then
              DividerType = "[DivEpisode]"
            End If
            If DividerType = "Group" Then
              DividerType = "[DivGroup]"
            End If
            If DividerType = "Team" Then
              DividerType = "[DivTeam]"
            End If

            If DividerType = "EndDiv" Then
              DividerType = "[DivEnd]"
            End If
            CreditSubtype = DividerType
            CrewDivider = True
          End If
        End If

        If tmpCrew.FullName = "" And CrewDivider = False Then tmpCrew.SetNewName(strTemp, MiddleName, LastName)

        If Not CreditedName = "" Then
          mDB.AddAlias(tmpCrew.FullName, CreditedName, BirthYear, "")
          tmpCrew.FullName = CreditedName
        Else
          If Not CrewDivider Then SetAutoAlias(tmpCrew.FullName, BirthYear)
        End If
        tmpCrew.Role = CreditSubtype
        ' Crew credits are stored as non-voice in both layouts.
        tmpCrew.IsVoice = False
        tmpCrew.IsUncredited = IsUncredited
        tmpCrew.IsRegular = IsRegular
        tmpCrew.BirthYear = BirthYear
        Crew.AddCredit(tmpCrew)
      Next
    End If

    Return Crew
  End Function


  ''' <summary>
  ''' Extracts the currency symbol from a formatted price by scanning it right to left and
  ''' collecting every character that is neither a digit nor "." or ",". The collected characters
  ''' keep their original order. For example, "$19.99" gives "$", and "19,99 €" gives " €" with its
  ''' leading space.
  ''' </summary>
  Friend Function GetCurrency(ByVal str As String) As String
    Dim temp As Char
    Dim i As Integer
    Dim FirstNumber As Boolean = True
    Dim strNumber As String = ""
    Dim strChar As String = ""

    For i = Len(str) To 1 Step -1
      temp = Mid(str, i, 1)

      If CStr(temp) = "." Or CStr(temp) = "," Then
        If FirstNumber Then
          strNumber = temp & strNumber
        Else
          strNumber = temp & strChar
        End If
        FirstNumber = False
      End If

      If Asc(temp) <= Asc("9") And Asc(temp) >= Asc("0") Then
        strNumber = temp & strNumber
      Else
        If Not CStr(temp) = "." And Not CStr(temp) = "," Then
          strChar = temp & strChar
        End If
      End If
    Next i
    Return strChar
  End Function

  ''' <summary>
  ''' Replaces the translation table from a Strings file. The existing table is cleared only after
  ''' the root element has been found, so a wrong file leaves the current translations in place.
  ''' Entries whose translation equals the original are skipped, and for a repeated Original text
  ''' the first entry wins. The result is persisted with SaveTranslation.
  ''' </summary>
  Friend Sub ImportTranslation_intern(ByVal FilePath As String)
    FilePath = Extract7z(FilePath)
    Dim tempNode As XmlNode
    Dim Document As New XmlDocument
    Document.Load(FilePath)

    Dim StringsNode As XmlNode = Document.SelectSingleNode("Strings")

    If StringsNode Is Nothing Then
      mDB.RaiseEventErrorMessage("File is not a translation file")
      Return
    Else
      mDB.Translation.Clear()
    End If

    Dim orgTranslation As String
    Dim newTranslation As String

    For Each tempNode In StringsNode.SelectNodes("String")
      orgTranslation = GetAttributValue(tempNode, "Original", "")
      newTranslation = tempNode.InnerText

      If Not orgTranslation = newTranslation Then
        If Not mDB.Translation.ContainsKey(orgTranslation) Then mDB.Translation.Add(orgTranslation, newTranslation)
      End If

    Next
    mDB.SaveTranslation(mDB.Translation)
    ' Loading a one-element document replaces the parsed file content before the reference is
    ' dropped.
    Document.LoadXml("<empty />")
    Document = Nothing
    Cleanup7z(FilePath)
  End Sub

  ''' <summary>
  ''' Imports a TV collection. All Series elements are first copied into a list as XML strings,
  ''' which also gives the progress maximum. Each is then passed to ImportSingleTVData_intern inside
  ''' one .db3 transaction. The Finally block closes the reader and deletes the extracted file on
  ''' every path, including the early return for a wrong root.
  ''' </summary>
  Friend Sub ImportTVData_intern(ByVal FilePath As String)
    FilePath = Extract7z(FilePath)
    Dim xml As New XmlTextReader(FilePath)

    Try
      Dim strXML As String
      Dim lstSeries As ArrayList
      xml.WhitespaceHandling = WhitespaceHandling.None
      xml.MoveToContent()
      If Not xml.Name = "CCVTVCollection" Then
        mDB.RaiseEventErrorMessage("XML File is not a TV collection file")
        Return
      End If
      lstSeries = New ArrayList

      ' One Read moves inside the root. After that, ReadOuterXml and Skip each advance past a
      ' whole child element.
      xml.Read()
      Do Until xml.EOF
        If xml.Name = "Series" Then
          lstSeries.Add(xml.ReadOuterXml)
        Else
          xml.Skip()
        End If
      Loop

      mDB.RaiseEventMaxValueSet(lstSeries.Count)

      'Open X2 transaction
      If mDB.Type = ".db3" Then mDB.ExecuteSQL("begin")

      For Each strXML In lstSeries
        ImportSingleTVData_intern(strXML)
      Next
      'Commit X2 transaction
      If mDB.Type = ".db3" Then mDB.ExecuteSQL("commit")

      lstSeries.Clear()

    Catch exXML As XmlException
      mDB.RaiseEventErrorMessage(exXML.Message, "Line: {0} - Position: {1}", exXML.LineNumber, exXML.LinePosition)
    Finally
      xml.Close()
      Cleanup7z(FilePath)
    End Try
  End Sub

  ''' <summary>
  ''' Imports one series and its episodes. The series is found or created by its "Key_" ID. Titles
  ''' are picked for the current UI language. Each episode is found or created inside the series,
  ''' its unlocked fields are filled, and it is saved with mDB.SaveToDB. Fields whose element is
  ''' missing keep their current value.
  ''' </summary>
  Friend Sub ImportSingleTVData_intern(ByVal strXML As String)
    Dim xDoc As New XmlDocument
    xDoc.LoadXml(strXML)
    Dim SeriesXML As XmlNode
    Dim tmpNode As XmlNode
    Dim idRestricted As Boolean
    Dim SeriesName As String
    Dim SeriesId As String
    Dim sTitle As String
    Dim TitleNode As XmlNode
    Dim sSortTitle As String
    Dim SortTitleNode As XmlNode

    SeriesXML = xDoc.SelectSingleNode("Series")
    sTitle = ""
    ' The prefix is added only when it is missing, so "123" and "Key_123" resolve to the same
    ' series.
    SeriesId = SeriesXML.SelectSingleNode("SeriesID").InnerText
    If Not Left(SeriesId, 4) = "Key_" Then
      SeriesId = "Key_" & SeriesId
    End If

    ' lngType is the two-letter language of the current culture, such as "de". idRestricted
    ' becomes True when the series' LanguageID starts with it. It also becomes True when
    ' LanguageID has empty text, because strLang is empty.
    Dim lngType As String = System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName
    Dim strLang As String = ""
    tmpNode = SeriesXML.SelectSingleNode("LanguageID")
    idRestricted = False
    If Not tmpNode Is Nothing Then
      If tmpNode.InnerText.StartsWith(lngType) Then
        idRestricted = True
      End If
      If tmpNode.InnerText = strLang Then idRestricted = True
    End If

    SeriesName = SeriesXML.SelectSingleNode("OriginalTitle").InnerText
    mDB.RaiseEventInfo(SeriesName)

    Dim sOriginalSortTitle As String
    tmpNode = SeriesXML.SelectSingleNode("OriginalSortTitle")
    If Not tmpNode Is Nothing Then sOriginalSortTitle = tmpNode.InnerText Else sOriginalSortTitle = SeriesName

    sTitle = ""
    ' Title choice: a Title whose LanguageID equals the UI language wins. Failing that, the first
    ' Title is used only when the series language matches, and otherwise the title stays empty.
    ' Sort titles follow the same rule but fall back to the original sort title. For example, with
    ' UI language "fr" and series LanguageID "fr-CA", a file without Title[@LanguageID="fr"] uses
    ' its first Title.
    TitleNode = SeriesXML.SelectSingleNode("Title[@LanguageID=""" & lngType & """]")
    If Not TitleNode Is Nothing Then
      sTitle = TitleNode.InnerText
    Else
      If idRestricted Then
        TitleNode = SeriesXML.SelectSingleNode("Title")
        If Not TitleNode Is Nothing Then
          sTitle = TitleNode.InnerText
        End If
      End If
    End If
    sSortTitle = ""
    SortTitleNode = SeriesXML.SelectSingleNode("SortTitle[@LanguageID=""" & lngType & """]")
    If Not SortTitleNode Is Nothing Then
      sSortTitle = SortTitleNode.InnerText
    Else
      If idRestricted Then
        SortTitleNode = SeriesXML.SelectSingleNode("SortTitle")
        If Not SortTitleNode Is Nothing Then
          sSortTitle = SortTitleNode.InnerText
        Else
          sSortTitle = sOriginalSortTitle
        End If
      Else
        sSortTitle = sOriginalSortTitle
      End If
    End If

    Dim CurrentSeries As clsCCVTVShow
    'Get Series
    CurrentSeries = mDB.GetTVShows.ItemByID(SeriesId)
    If CurrentSeries Is Nothing Then
      'If Series does not exists, create a new one
      CurrentSeries = New clsCCVTVShow(SeriesId)
      mDB.GetTVShows.AddTVShow(CurrentSeries)
    End If
    ' The series is already in the collection at this point, so an "Entire" lock only stops the
    ' updates and saves below; the show object itself still exists in memory.
    If CurrentSeries.Locks.Contains("Entire") Then Return
    tmpNode = SeriesXML.SelectSingleNode("IsConcluded")
    If Not tmpNode Is Nothing Then
      CurrentSeries.IsConcluded = tmpNode.InnerText
    End If

    ' The "Title" lock guards all four title fields and the save of the series record.
    If Not CurrentSeries.Locks.Contains("Title") Then
      CurrentSeries.Title = sTitle
      CurrentSeries.OriginalTitle = SeriesName
      CurrentSeries.SortTitle = sSortTitle
      CurrentSeries.OriginalSortTitle = sOriginalSortTitle
      mDB.SaveToDB(CurrentSeries)
    End If

    Dim nSeasons As XmlNode
    Dim nEpisodes As XmlNode
    Dim SeasonName As String
    Dim CurrentEpisode As clsCCVEpisode
    Dim EpisodeNr As String
    Dim EpisodeId As String
    Dim EpisodeTitle As String
    Dim TitleXML As XmlNode
    Dim AirDate As String
    Dim Overview As String
    Dim Notes As String
    Dim Rating As String
    Dim RatingDetails As String
    Dim RatingSystem As String
    Dim RunningTime As String
    Dim EpisodeOriginalTitle As String
    ' Seasons must exist. Each Season needs an Episodes child, and each Episode needs
    ' EpisodeNumber and EpisodeID children.
    For Each nSeasons In SeriesXML.SelectSingleNode("Seasons").SelectNodes("Season")
      SeasonName = GetNodeValue(nSeasons, "SeasonName", "")
      mDB.RaiseEventSubInfo(SeasonName)
      For Each nEpisodes In nSeasons.SelectSingleNode("Episodes").SelectNodes("Episode")
        EpisodeNr = nEpisodes.SelectSingleNode("EpisodeNumber").InnerText
        ' A non-numeric episode number is replaced by "00", which Integer.Parse reads as 0.
        If Not IsNumeric(EpisodeNr) Then EpisodeNr = "00"

        EpisodeId = nEpisodes.SelectSingleNode("EpisodeID").InnerText
        EpisodeOriginalTitle = GetNodeValue(nEpisodes, "OriginalTitle", "")

        EpisodeTitle = ""
        TitleXML = nEpisodes.SelectSingleNode("Title[@LanguageID=""" & lngType & """]")
        If Not TitleXML Is Nothing Then
          EpisodeTitle = TitleXML.InnerText
        Else
          If idRestricted Then EpisodeTitle = GetNodeValue(nEpisodes, "Title", "")
        End If
        AirDate = ""
        ' "excluded" is the fallback that marks a missing element. Such fields are left untouched
        ' on the episode, while an element that is present but empty clears or resets the field.
        ' Empty AirDate and RunningTime become the fallback date and 0 respectively.
        AirDate = GetNodeValue(nEpisodes, "Airdate", "excluded")
        RunningTime = GetNodeValue(nEpisodes, "RunningTime", "excluded")
        Overview = ""
        Overview = GetNodeValue(nEpisodes, "Overview", "excluded")
        Overview = Replace(Overview, vbLf, vbNewLine)
        Notes = GetNodeValue(nEpisodes, "Notes", "excluded")
        Notes = Replace(Notes, vbLf, vbNewLine)
        Rating = GetNodeValue(nEpisodes, "Rating", "excluded")
        RatingSystem = GetNodeValue(nEpisodes, "RatingSystem", "")
        RatingDetails = GetNodeValue(nEpisodes, "RatingDetails", "")

        If RunningTime = "" Then RunningTime = "0"
        If AirDate = "" Then AirDate = "1899-12-30"

        'Get Episode
        CurrentEpisode = CurrentSeries.Episodes.ItemByID(EpisodeId)
        If CurrentEpisode Is Nothing Then
          'If Episode does not exists, create a new one
          CurrentEpisode = New clsCCVEpisode(EpisodeId)
          CurrentSeries.Episodes.AddEpisode(CurrentEpisode)
        End If
        ' The series link is set even for fully locked episodes, and every episode is saved at the
        ' end of its iteration whatever its locks say.
        CurrentEpisode.SeriesID = SeriesId
        If Not CurrentEpisode.Locks.Contains("Entire") Then
          If Not CurrentEpisode.Locks.Contains("Title") Then CurrentEpisode.Title = EpisodeTitle
          If Not CurrentEpisode.Locks.Contains("OriginalTitle") Then CurrentEpisode.OriginalTitle = EpisodeOriginalTitle
          If Not CurrentEpisode.Locks.Contains("EpisodeNumber") Then CurrentEpisode.EpisodeNumber = Integer.Parse(EpisodeNr)
          If Not CurrentEpisode.Locks.Contains("SeasonName") Then CurrentEpisode.Season = SeasonName
          If Not CurrentEpisode.Locks.Contains("AirDate") AndAlso Not AirDate = "excluded" Then CurrentEpisode.AirDate = Date.Parse(AirDate)
          If Not CurrentEpisode.Locks.Contains("RunningTime") AndAlso Not RunningTime = "excluded" Then CurrentEpisode.RunningTime = Integer.Parse(RunningTime)
          If Not CurrentEpisode.Locks.Contains("Overview") AndAlso Not Overview = "excluded" Then CurrentEpisode.Overview = Overview
          If Not CurrentEpisode.Locks.Contains("Notes") AndAlso Not Notes = "excluded" Then CurrentEpisode.Notes = Notes
          If Not CurrentEpisode.Locks.Contains("Rating") AndAlso Not Rating = "excluded" Then
            CurrentEpisode.Rating.Rating = Rating
            CurrentEpisode.Rating.RatingSystem = RatingSystem
            CurrentEpisode.Rating.RatingDetails = RatingDetails
          End If

          If Not CurrentEpisode.Locks.Contains("Cast") Then
            tmpNode = nEpisodes.SelectSingleNode("Cast")
            If Not tmpNode Is Nothing Then
              ' Dubbing artists are imported only when the series language matches the UI
              ' language.
              CurrentEpisode.Cast = GetCastFromXML_intern(tmpNode, idRestricted)
            End If
          End If
          If Not CurrentEpisode.Locks.Contains("Crew") Then
            tmpNode = nEpisodes.SelectSingleNode("Crew")
            If Not tmpNode Is Nothing Then
              CurrentEpisode.Crew = GetCrewFromXML_intern(tmpNode)
            End If
          End If

          'Import Events
          tmpNode = nEpisodes.SelectSingleNode("Events")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("Events") Then
              Dim tmpEvents As New clsCCVEvents
              Dim CurrentEvent As clsCCVEvent
              Dim user As String
              Dim EventNode As XmlNode
              For Each EventNode In tmpNode.SelectNodes("Event")
                CurrentEvent = New clsCCVEvent
                ' Episode events name their user as plain text. The user is registered with no
                ' phone or e-mail, and the timestamp is parsed without CorrectTimeStamp.
                user = GetNodeValue(EventNode, "User", "")
                CurrentEvent.EventType = GetNodeValue(EventNode, "EventType", "")
                mDB.AddUser(user, "", "")
                CurrentEvent.User = mDB.Users.Item(user)
                CurrentEvent.Timestamp = Date.Parse(GetNodeValue(EventNode, "TimeStamp", "1899-12-30"))
                CurrentEvent.Comment = GetNodeValue(EventNode, "Comment", "")

                tmpEvents.AddEvent(CurrentEvent)
              Next
              CurrentEpisode.Events = tmpEvents
            End If
          End If
          'Import Additional Infos
          tmpNode = nEpisodes.SelectSingleNode("AdditionalInfos")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("AdditionalInfos") Then
              ' As with profile links, the existing info collection is extended: names it already
              ' contains are kept, and only new names are added.
              Dim tmpInfos As clsCCVInfos = CurrentEpisode.AdditionalInfos
              Dim CurrentInfo As clsCCVInfo
              Dim InfoNode As XmlNode
              For Each InfoNode In tmpNode.SelectNodes("Info")
                If Not tmpInfos.Contains(GetNodeValue(InfoNode, "InfoName", "")) Then
                  CurrentInfo = New clsCCVInfo()
                  CurrentInfo.Name = GetNodeValue(InfoNode, "InfoName", "")
                  CurrentInfo.Value = GetNodeValue(InfoNode, "InfoValue", "")
                  CurrentInfo.Type = GetNodeValue(InfoNode, "InfoType", "")
                  CurrentInfo.Category = GetNodeValue(InfoNode, "InfoCategory", "")

                  tmpInfos.AddInfo(CurrentInfo)
                End If
              Next
              CurrentEpisode.AdditionalInfos = tmpInfos
            End If
          End If

          'Import Review
          tmpNode = nEpisodes.SelectSingleNode("Review")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("Reviews") Then
              Dim tmpReview As New clsCCVReview
              tmpReview.Film = Integer.Parse(GetNodeValue(tmpNode, "Film", "0"))
              tmpReview.Video = Integer.Parse(GetNodeValue(tmpNode, "Video", "0"))
              tmpReview.Audio = Integer.Parse(GetNodeValue(tmpNode, "Audio", "0"))
              tmpReview.Extras = Integer.Parse(GetNodeValue(tmpNode, "Extras", "0"))
              CurrentEpisode.Review = tmpReview
            End If
          End If

          tmpNode = nEpisodes.SelectSingleNode("VideoFormat")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("VideoFormats") Then
              Dim tmpVideoFormat As New clsCCVVideoFormat
              tmpVideoFormat.AspectRatio = GetNodeValue(tmpNode, "AspectRatio", "")
              ' Boolean.Parse accepts "True" or "False" in any case, ignoring surrounding
              ' whitespace, and throws on any other text.
              tmpVideoFormat.Widescreen = Boolean.Parse(GetNodeValue(tmpNode, "LetterBox", "False"))
              tmpVideoFormat.PanAndScan = Boolean.Parse(GetNodeValue(tmpNode, "PanAndScan", "False"))
              tmpVideoFormat.FullFrame = Boolean.Parse(GetNodeValue(tmpNode, "FullFrame", "False"))
              tmpVideoFormat.Anamorphic = Boolean.Parse(GetNodeValue(tmpNode, "Anamorphic", "False"))
              tmpVideoFormat.VideoStandard = GetNodeValue(tmpNode, "VideoStandard", "")
              CurrentEpisode.VideoFormat = tmpVideoFormat
            End If
          End If

          tmpNode = nEpisodes.SelectSingleNode("AudioFormats")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("AudioFormats") Then
              Dim tmpAudioTracks As New clsCCVAudioTracks
              Dim CurrentAudioTrack As clsCCVAudioTrack
              Dim AudioNode As XmlNode
              For Each AudioNode In tmpNode.SelectNodes("AudioFormat")
                CurrentAudioTrack = New clsCCVAudioTrack
                CurrentAudioTrack.Language = GetNodeValue(AudioNode, "Language", "")
                CurrentAudioTrack.Compression = GetNodeValue(AudioNode, "Compression", "")
                CurrentAudioTrack.Channels = GetNodeValue(AudioNode, "Channels", "")

                tmpAudioTracks.AddTrack(CurrentAudioTrack)
              Next
              CurrentEpisode.AudioTracks = tmpAudioTracks
            End If
          End If

          tmpNode = nEpisodes.SelectSingleNode("Features")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("Features") Then
              Dim tmpFeatures As New clsCCVFeatures
              Dim FeatureNode As XmlNode
              For Each FeatureNode In tmpNode.SelectNodes("Feature")
                tmpFeatures.Add(FeatureNode.InnerText)
              Next
              CurrentEpisode.Features = tmpFeatures
            End If
          End If

          tmpNode = nEpisodes.SelectSingleNode("Tags")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("Tags") Then
              Dim tmpTags As New clsCCVTags
              Dim CurrentTag As clsCCVTag
              Dim TagNode As XmlNode
              For Each TagNode In tmpNode.SelectNodes("Tag")
                CurrentTag = New clsCCVTag
                CurrentTag.Name = GetNodeValue(TagNode, "TagName", "")
                CurrentTag.FullName = GetNodeValue(TagNode, "FullyQualifiedName", "")
                tmpTags.Add(CurrentTag)
              Next
              CurrentEpisode.Tags = tmpTags
            End If
          End If

          tmpNode = nEpisodes.SelectSingleNode("Studios")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("Studios") Then
              Dim tmpStudios As New clsCCVStudios
              Dim CurrentStudio As clsCCVStudio
              Dim StudioNode As XmlNode
              For Each StudioNode In tmpNode.SelectNodes("Studio")
                CurrentStudio = New clsCCVStudio
                CurrentStudio.Name = GetNodeValue(StudioNode, "Name", "")
                CurrentStudio.Type = GetNodeValue(StudioNode, "Type", "")
                tmpStudios.AddStudio(CurrentStudio)
              Next
              CurrentEpisode.Studios = tmpStudios
            End If
          End If

          tmpNode = nEpisodes.SelectSingleNode("Genres")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("Genres") Then
              Dim tmpGenres As New clsCCVGenres
              Dim GenreNode As XmlNode
              For Each GenreNode In tmpNode.SelectNodes("Genre")
                tmpGenres.Add(GenreNode.InnerText)
              Next
              CurrentEpisode.Genres = tmpGenres
            End If
          End If

          tmpNode = nEpisodes.SelectSingleNode("Subtitles")
          If Not tmpNode Is Nothing Then
            If Not CurrentEpisode.Locks.Contains("Subtitles") Then
              Dim tmpSubtitles As New clsCCVSubtitles
              Dim SubtitleNode As XmlNode
              For Each SubtitleNode In tmpNode.SelectNodes("Subtitle")
                tmpSubtitles.Add(SubtitleNode.InnerText)
              Next
              CurrentEpisode.Subtitles = tmpSubtitles
            End If
          End If

        End If

        ' Saved once per episode, while ItemProcessed is raised once per series, matching the
        ' progress maximum of one step per series.
        mDB.SaveToDB(CurrentEpisode)
      Next
    Next
    mDB.RaiseEventItemProcessed("")
  End Sub

  ''' <summary>
  ''' Imports award data from XML (Awards, Award, Category, Movie) or, for .txt and .csv files, from
  ''' pipe-separated text lines. Each XML Award element is saved as its own group under its name and
  ''' year. Text lines are grouped by consecutive award name. The extension check is case-sensitive.
  ''' </summary>
  Friend Sub ImportAward_intern(ByVal FilePath As String)
    If Not Path.GetExtension(FilePath) = ".txt" And Not Path.GetExtension(FilePath) = ".csv" Then
      Dim tempNodeList As XmlNodeList
      Dim tempNode As XmlNode

      FilePath = Extract7z(FilePath)
      Dim Document As New XmlDocument()
      Document.Load(FilePath)
      Dim AwardNode As XmlNode = Document.SelectSingleNode("Awards")

      If AwardNode Is Nothing Then
        mDB.RaiseEventErrorMessage("Given file does not contain any valid award data")
        Cleanup7z(FilePath)
        Return
      End If

      tempNodeList = AwardNode.SelectNodes("Award")
      Dim AwardName As String = ""
      Dim AwardYear As Integer
      mDB.RaiseEventMaxValueSet(tempNodeList.Count)

      Dim CurrentCategory As String
      Dim CurrentAward As clsCCVAward
      Dim CurrentAwardGroup As clsCCVAwards

      For Each tempNode In tempNodeList
        ' The Info event is raised only when the award name differs from the previous element's,
        ' so consecutive years of one award show the name once.
        If Not GetAttributValue(tempNode, "Name", "") = AwardName Then
          AwardName = GetAttributValue(tempNode, "Name", "")
          mDB.RaiseEventInfo(AwardName)
        End If
        AwardYear = Integer.Parse(GetAttributValue(tempNode, "Year", "0"))
        mDB.RaiseEventSubInfo(AwardYear.ToString)
        CurrentAwardGroup = New clsCCVAwards
        Dim CategoryNode As XmlNode
        Dim MovieNode As XmlNode
        For Each CategoryNode In tempNode.SelectNodes("Category")
          CurrentCategory = GetAttributValue(CategoryNode, "Name", "")
          For Each MovieNode In CategoryNode.SelectNodes("Movie")
            CurrentAward = New clsCCVAward

            CurrentAward.MovieTitle = GetAttributValue(MovieNode, "Name", "[no specific film title]")
            ' The nominee text is the Movie element's inner text, and the film title comes from
            ' the Name attribute with a fixed placeholder when it is missing. Year defaults to 0,
            ' and "true" in Won (any case) marks a win.
            CurrentAward.AddNominee(MovieNode.InnerText, True)
            CurrentAward.MovieYear = Integer.Parse(GetAttributValue(MovieNode, "Year", "0"))
            If LCase(GetAttributValue(MovieNode, "Won", "")) = "true" Then
              CurrentAward.HasWon = True
            End If

            CurrentAward.Category = CurrentCategory
            CurrentAward.AwardName = AwardName
            CurrentAward.AwardYear = AwardYear

            CurrentAwardGroup.AddAward(CurrentAward)
          Next
        Next
        mDB.SaveToDB(CurrentAwardGroup, AwardName, AwardYear)
        mDB.RaiseEventItemProcessed("")
      Next

      Document.LoadXml("<empty />")
      Cleanup7z(FilePath)
    Else
      Dim linenr As Integer = 0
      Dim l As String
      Dim AwardName As String = ""
      ' Encoding.Default reads the file in the system's default code page.
      Dim sr As New StreamReader(FilePath, Encoding.Default)
      Dim AwardGrp As New clsCCVAwards
      While Not sr.EndOfStream
        linenr += 1
        l = ""
        Try
          l = sr.ReadLine
        Catch ex As Exception
          mDB.RaiseEventErrorMessage("Award file has error in a line {0}", linenr)
          Continue While
        End Try

        If Not l = "" Then
          Dim element() As String = Split(l, "|")
          ' Lines without any "|" are skipped, as is a header line whose sixth column is "Award".
          ' Columns by index: 0 film title, 3 award year, 5 award name, 6 category, 7 "X" for a
          ' win, 8 nominee, and an optional 9 for the film year.
          If Not UBound(element) = 0 AndAlso Not element(5) = "Award" Then
            ' Consecutive lines with the same award name form one group. When the name changes,
            ' the finished group is saved before a new one starts, so a file sorted by award name
            ' yields one save per award.
            If Not element(5) = AwardName Then
              If AwardGrp.Count > 0 Then mDB.SaveToDB(AwardGrp, AwardName)
              AwardGrp = New clsCCVAwards
              AwardName = element(5)
              mDB.RaiseEventInfo(AwardName)
            End If

            If element(0) = "" Then
              element(0) = "[no specific film title]"
            End If

            Dim EventTitle As String = ""
            If UBound(element) > 8 Then EventTitle = element(9)
            Dim Winning As Boolean = False
            If UCase(element(7)) = "X" Then Winning = True
            Dim CurrentAwards As New clsCCVAward
            CurrentAwards.MovieTitle = element(0)
            CurrentAwards.AwardYear = Integer.Parse(element(3))
            CurrentAwards.AwardName = AwardName
            CurrentAwards.Category = element(6)
            CurrentAwards.AddNominee(element(8), True) 'Nominee
            CurrentAwards.HasWon = Winning
            If Not EventTitle = "" Then CurrentAwards.MovieYear = Integer.Parse(EventTitle)
            AwardGrp.AddAward(CurrentAwards)
          End If


        End If
      End While
      ' The last group is saved here, because no later name change triggers its save.
      If AwardGrp.Count > 0 Then mDB.SaveToDB(AwardGrp, AwardName)
      sr.Close()
    End If
  End Sub

  ''' <summary>
  ''' Imports saved SQL queries from a SQLQueries file. Each SQLQuery element becomes one
  ''' clsCCVSQLQuery saved through mDB.SaveToDB. IsFilter text such as "True" or "False" is
  ''' converted to Boolean by VB's implicit string conversion.
  ''' </summary>
  Friend Sub ImportSQLQueries_intern(ByVal FilePath As String)
    Dim tempNode As XmlNode
    FilePath = Extract7z(FilePath)
    Dim Document As New XmlDocument()
    Document.Load(FilePath)
    Dim QueryNode As XmlNode = Document.SelectSingleNode("SQLQueries")

    If QueryNode Is Nothing Then
      mDB.RaiseEventErrorMessage("File is not a SQL Queries file")
      Return
    End If

    Dim ReadOnlyQuery As Boolean
    Dim queryItem As String
    Dim CurrentQuery As clsCCVSQLQuery
    Dim CurrentSQL As String
    For Each tempNode In QueryNode.SelectNodes("SQLQuery")
      queryItem = GetNodeValue(tempNode, "SQLName", "")
      CurrentSQL = GetNodeValue(tempNode, "SQLStatement", "")
      ReadOnlyQuery = GetNodeValue(tempNode, "IsFilter", "False")
      CurrentQuery = New clsCCVSQLQuery
      CurrentQuery.Name = queryItem
      CurrentQuery.Statement = CurrentSQL
      CurrentQuery.IsFilter = ReadOnlyQuery
      mDB.SaveToDB(CurrentQuery)
    Next
    Document.LoadXml("<empty />")
    Document = Nothing
    Cleanup7z(FilePath)

  End Sub

  ''' <summary>
  ''' Imports aliases either from XML, where Aliases holds Common elements with Alias children, or
  ''' from ".txt" lines of the form alias;name;comment;year. AddAlias receives the common name first
  ''' and the alias second in both branches. The birth year is passed on as text.
  ''' </summary>
  Friend Sub ImportAliases_intern(ByVal FilePath As String)
    If Not Path.GetExtension(FilePath) = ".txt" Then
      Dim tempNodeList As XmlNodeList
      Dim tempNode As XmlNode
      Dim strName As String
      Dim str_BirthYear As String

      FilePath = Extract7z(FilePath)
      Dim Document As New XmlDocument()
      Document.Load(FilePath)
      Dim AliasNode As XmlNode = Document.SelectSingleNode("Aliases")

      If AliasNode Is Nothing Then
        mDB.RaiseEventErrorMessage("File is not a Alias file")
        Return
      End If

      ' Progress counts Common elements, so a name with many aliases still advances the bar by one
      ' step.
      tempNodeList = AliasNode.SelectNodes("Common")
      mDB.RaiseEventMaxValueSet(tempNodeList.Count)

      For Each tempNode In tempNodeList

        strName = GetAttributValue(tempNode, "Name", "")
        str_BirthYear = GetAttributValue(tempNode, "BirthYear", "0")
        For Each tmpAlias As XmlNode In tempNode.SelectNodes("Alias")
          Dim strAlias As String = GetAttributValue(tmpAlias, "Name", "")
          Dim strComment As String = GetAttributValue(tmpAlias, "Comment", "")
          mDB.AddAlias(strName, strAlias, str_BirthYear, strComment)
        Next
        mDB.RaiseEventItemProcessed("")
      Next

      Document.LoadXml("<empty />")
      Document = Nothing
      Cleanup7z(FilePath)
    Else
      Dim sr As New StreamReader(FilePath, Encoding.Default)
      While Not sr.EndOfStream
        Dim line() As String = Split(sr.ReadLine, ";")
        Dim [Alias] As String
        Dim Name As String
        Dim Comment As String = ""
        Dim Year As String = "0"

        ' Lines with fewer than two fields are skipped; comment and year are optional. For
        ' example, "Nick;Full Name;;0" gives alias "Nick", name "Full Name", an empty comment and
        ' year "0". Lines where either the alias or the name is empty are ignored.
        If UBound(line) < 1 Then Continue While
        [Alias] = line(0)
        Name = line(1)
        If UBound(line) > 1 Then Comment = line(2)
        If UBound(line) > 2 Then Year = line(3)

        If Not [Alias] = "" And Not Name = "" Then
          mDB.AddAlias(Name, [Alias], Year, Comment)
        End If
      End While
      sr.Close()
    End If
  End Sub

  ''' <summary>
  ''' Splits an IMDb list entry into "title|year". Medium markers and episode parts in braces are
  ''' removed, and an unknown year "(????" becomes 0000. In title and movie-link lists the title is
  ''' everything before the last " (". In the other lists the leading marker up to the first space
  ''' is dropped: "MV: Some Film (1999)" gives "Some Film|1999". A short trailing article is moved
  ''' to the front: "Film, The" becomes "The Film". Double quotes around series names are removed.
  ''' </summary>
  Private Function IMDbExtractTitle(ByVal istring As String, ByVal Mode As String) As String
    Dim strTitle As String = ""
    Dim strYear As String = ""
    istring = Replace(istring, " (TV)", "")
    istring = Replace(istring, " (V)", "")
    istring = Replace(istring, " (VG)", "")
    istring = Replace(istring, " (mini)", "")
    istring = Replace(istring, "(????", "(0000")
    If InStr(1, istring, "{") <> 0 Then
      istring = Left(istring, InStr(1, istring, "{") - 1)
    End If
    If Not Mode = "IMDbTitles" And Not Mode = "IMDbMovieLinks" Then
      If InStrRev(istring, " (") <> 0 Then
        ' The title runs from after the first space up to the last space, which dropped both the
        ' marker and the year part. For "MV: Some Film (1999)" that is Mid from position 5 with
        ' length 14 − 4 − 1 = 9.
        strTitle = Mid(istring, InStr(1, istring, " ") + 1, InStrRev(istring, " ") - InStr(1, istring, " ") - 1)
        strYear = Mid(istring, InStrRev(istring, " (") + 2, 4)
      Else
        strTitle = Right(istring, Len(istring) - InStr(1, istring, " "))
      End If
    Else
      strTitle = Left(istring, InStrRev(istring, " (") - 1)
      strYear = Mid(istring, InStrRev(istring, " (") + 2, 4)
    End If
    If strYear = "" Then strYear = "0"
    ' The swap only happens when ", " lies within the last five characters, so "Film, The" (", "
    ' at 5, length 9) qualifies, while a comma early in a long title does not.
    If InStr(1, strTitle, ", ") <> 0 AndAlso InStrRev(strTitle, ", ") + 6 > Len(strTitle) Then
      strTitle = Mid(strTitle, InStrRev(strTitle, ", ") + 2, Len(Right(strTitle, Len(strTitle) - InStrRev(strTitle, ", "))) - 1) & " " & Left(strTitle, InStrRev(strTitle, ",") - 1)
    End If
    strTitle = Replace(strTitle, """", "")
    Return strTitle & "|" & strYear
  End Function

  ''' <summary>
  ''' Normalises an IMDb person name. An "(aka ...)" wrapper is removed, "Surname, Given" is
  ''' reversed to "Given Surname", and roman-numeral markers from (I) to (X) are stripped. For
  ''' example, "Surname, Given (II)" becomes "Given (II) Surname" and then "Given Surname". A name
  ''' with more than one ", " keeps only its first part.
  ''' </summary>
  Private Function ExtractName(ByVal istring As String) As String
    If InStr(1, istring, "(aka ") <> 0 Then
      istring = Replace(istring, "(aka ", "")
      istring = Left(istring, Len(istring) - 1)
    End If
    Dim NameParts() As String = Split(istring, ", ")
    If UBound(NameParts) = 1 Then
      istring = NameParts(1) & " " & NameParts(0)
    Else
      istring = NameParts(0)
    End If
    istring = Replace(istring, " (I)", "")
    istring = Replace(istring, " (II)", "")
    istring = Replace(istring, " (III)", "")
    istring = Replace(istring, " (IV)", "")
    istring = Replace(istring, " (V)", "")
    istring = Replace(istring, " (VI)", "")
    istring = Replace(istring, " (VII)", "")
    istring = Replace(istring, " (VIII)", "")
    istring = Replace(istring, " (IX)", "")
    istring = Replace(istring, " (X)", "")
    istring = Replace(istring, " in Englishcredits", "")
    Return istring
  End Function

  ''' <summary>
  ''' Imports IMDb plain-text list files. The list type is recognised from the file name in the
  ''' first line, and the header is skipped up to the line starting with "=". Each following entry's
  ''' title and year are matched against profiles, and the entry's text is stored in the profile's
  ''' additional infos under the mode name. For the aka-names list, alternate names are stored as
  ''' aliases instead. The Catch closes the reader, deletes the temporary file and reports the line
  ''' number.
  ''' </summary>
  Friend Sub ImportIMDbData_intern(ByVal FilePath As String)
    Dim linenr As Long = 0
    Dim l As String = ""
    Dim strMode As String = ""
    Dim strIMDbData As String
    Dim sr As StreamReader = Nothing

    Try
      Dim linestart As Long = 0
      l = ""
      FilePath = Extract7z(FilePath)
      sr = New StreamReader(FilePath, Encoding.Default)

      l = sr.ReadLine()
      linenr += 1
      ' linestart adds up characters read, without line breaks, and is compared with the file size
      ' in bytes, so the progress percentage is approximate.
      linestart = Len(l)

      strMode = ""
      Dim profilecounter As Long = 0
      If InStr(1, l, "trivia.list") Then strMode = "IMDbTrivia"
      If InStr(1, l, "goofs.list") Then strMode = "IMDbGoofs"
      If InStr(1, l, "plot.list") Then strMode = "IMDbPlot"
      If InStr(1, l, "mpaa-ratings-reasons.list") Then strMode = "IMDbRatingReasons"
      If InStr(1, l, "aka-titles.list") Then strMode = "IMDbTitles"
      If InStr(1, l, "alternate-versions.list") Then strMode = "IMDbCuts"
      If InStr(1, l, "crazy-credits.list") Then strMode = "IMDbCrazyCredits"
      If InStr(1, l, "movie-links.list") Then strMode = "IMDbMovieLinks"
      If InStr(1, l, "quotes.list") Then strMode = "IMDbQuotes"
      If InStr(1, l, "soundtracks.list") Then strMode = "IMDbSoundtracks"
      If InStr(1, l, "taglines.list") Then strMode = "IMDbTaglines"
      If InStr(1, l, "aka-names.list") Then strMode = "IMDbAKANames"
      ' A first line naming none of the known lists ends the import before any data is touched.
      If strMode = "" Then
        mDB.RaiseEventErrorMessage("Data cannot be imported!")
        sr.Close()
        Cleanup7z(FilePath)
        Exit Sub
      End If
      Dim fInfo As New IO.FileInfo(FilePath)
      Dim numBytes As Long = fInfo.Length

      mDB.RaiseEventInfo("Importing IMDb Data...")
      Dim profileIDs As New List(Of String)
      strIMDbData = ""
      While Not Left(l, 1) = "="
        l = sr.ReadLine
        linestart += Len(l)
        linenr += 1
      End While
      ' The line after the "=" underline is read so the main loop starts on the first entry.
      l = sr.ReadLine
      linestart += Len(l)
      linenr += 1
      'AKANames have a different ending
      While Not sr.EndOfStream
        If IsEntryStart(l, strMode) Then
          If Not strMode = "IMDbAKANames" Then
            Dim result() As String = Split(IMDbExtractTitle(l, strMode), "|")
            strIMDbData = ""
            Dim movieName As String = result(0)
            Dim movieYear As Integer = Integer.Parse(result(1))

            Dim profilesList As New List(Of clsCCVProfile)
            For Each tmpProfile As clsCCVProfile In mDB.GetProfiles
              ' A profile matches when its OriginalTitle equals the entry title, or when it has no
              ' original title and its Title matches. The production year must also be within one
              ' year of the entry: an entry from 2000 matches profiles from 1999 to 2001.
              If Not tmpProfile.OriginalTitle = movieName Then
                If Not tmpProfile.OriginalTitle = "" Then
                  Continue For
                Else
                  If Not tmpProfile.Title = movieName Then Continue For
                End If
              End If

              If tmpProfile.ProductionYear >= movieYear - 1 AndAlso tmpProfile.ProductionYear <= movieYear + 1 Then profilesList.Add(tmpProfile)
            Next

            l = sr.ReadLine
            linestart += Len(l)
            linenr += 1
            'Info-Begin has been found
            If profilesList.Count > 0 Then
              ' Lines are collected until the next entry start or a "----" separator, with "PL: "
              ' and "RE: " prefixes removed. The line that ends the loop stays in l, so the outer
              ' loop examines it as the next possible entry start.
              While Not sr.EndOfStream And Not (IsEntryStart(l, strMode) Or (Left(l, 4) = "----"))
                l = Replace(l, "PL: ", "")
                l = Replace(l, "RE: ", "")

                strIMDbData &= vbNewLine & l
                l = sr.ReadLine
                linestart += Len(l)
                linenr += 1
              End While
            Else
              'Skip current data
              l = sr.ReadLine
              ' With no matching profile only one line is read here. The outer loop's else branch
              ' then keeps reading until the next entry start.
              linestart += Len(l)
              linenr += 1
            End If

            Dim newData As String
            For Each tmpProfile As clsCCVProfile In profilesList
              newData = strIMDbData
              ' The first time a profile receives data in this run, its stored value for this mode
              ' is replaced. Further matching entries for the same profile get the stored text
              ' added after their own, so a profile hit by several entries accumulates all of
              ' them. profilecounter counts distinct profiles.
              If Not profileIDs.Contains(tmpProfile.ProfileID) Then
                profileIDs.Add(tmpProfile.ProfileID)

                profilecounter += 1
              Else
                newData &= tmpProfile.AdditionalInfos.InfoValueByName(strMode, "")
              End If

              If Not tmpProfile.Locks.Contains("IMDbData") Then
                tmpProfile.AdditionalInfos.AddOrUpdateInfo(strMode, newData.Trim)
                ' Only the additional-info collection is written back for each matched profile.
                mDB.SaveToDB(tmpProfile.AdditionalInfos, tmpProfile.ProfileID, False)
                mDB.RaiseEventSubInfo(movieName)
              End If
            Next

            ' For example, 5,000 characters read from a 100,000-byte file reports 5 percent.
            mDB.RaiseEventSetProgress(linestart / numBytes * 100)
          Else
            Dim tmpMovieName As String
            Dim tmpFSName As String

            tmpMovieName = ExtractName(l)
            l = sr.ReadLine
            linestart += Len(l)
            linenr += 1
            ' Indented lines after a name are its alternate names, until a blank line or the next
            ' entry. Each is stored as an alias of the main name with year 0 and the comment
            ' "IMDB".
            While Not sr.EndOfStream And Not IsEntryStart(l, strMode) And Not l = ""
              tmpFSName = ExtractName(Trim(l))
              l = sr.ReadLine
              linestart += Len(l)
              linenr += 1

              mDB.AddAlias(tmpMovieName, tmpFSName, 0, "IMDB")
            End While
            mDB.RaiseEventSetProgress(linestart / numBytes * 100)
          End If

        Else
          l = sr.ReadLine
          linestart += Len(l)
          linenr += 1
        End If
      End While
      sr.Close()
      mDB.RaiseEventSetProgress(100)
      If Not strMode = "IMDbAKANames" Then mDB.RaiseEventInfo("Imported IMDb data for {0} profiles!", profilecounter)
      Cleanup7z(FilePath)
    Catch ex As Exception
      If sr IsNot Nothing Then sr.Close()
      Cleanup7z(FilePath)
      mDB.RaiseEventError(ex, "An error occured in line {0}", linenr)
      mDB.RaiseEventSetProgress(100)
    End Try
  End Sub

  ''' <summary>
  ''' In title, movie-link and aka-name lists, any non-empty line that does not start with a space
  ''' begins an entry. In the other lists, entries start with "#", a double quote or "MV:".
  ''' </summary>
  Private Function IsEntryStart(ByVal line As String, ByVal Mode As String) As Boolean
    Dim tmpBool As Boolean = False
    If Mode = "IMDbTitles" Or Mode = "IMDbMovieLinks" Or Mode = "IMDbAKANames" Then
      If Not line = "" And Not Left(line, 1) = " " Then
        tmpBool = True
      End If
    Else
      tmpBool = Left(line, 1) = "#" Or Left(line, 1) = """" Or Left(line, 3) = "MV:"
    End If
    Return tmpBool
  End Function

  ''' <summary>
  ''' Imports a MyMovies collection with the same two-pass scheme as the DVD Profiler import, using
  ''' Titles and Title elements. It records "False" under the "Profiler3" DbInfo key. Parent titles
  ''' that never get their own data remain "Dummy" placeholders and are removed after the second
  ''' pass.
  ''' </summary>
  Friend Sub ImportMyMoviesXML_intern(ByVal FilePath As String)
    FilePath = Extract7z(FilePath)
    Dim xmlMM As New XmlTextReader(FilePath)
    Try
      xmlMM.WhitespaceHandling = WhitespaceHandling.None
      xmlMM.MoveToContent()
      If Not xmlMM.Name = "Titles" And Not xmlMM.Name = "Title" Then
        mDB.RaiseEventErrorMessage("XML File is not a MyMovies collection file")
        Return
      End If
      'Set DB Type to MyMovies
      mDB.WriteDbInfo("Profiler3", "False", "")
      If xmlMM.Name = "Titles" Then xmlMM.Read()
      Dim MaxProfiles As Integer = 0
      Do Until xmlMM.EOF
        If xmlMM.Name = "Title" Then
          MaxProfiles += 1
        End If
        xmlMM.Skip()
      Loop
      mDB.RaiseEventMaxValueSet(MaxProfiles)

      If mDB.Type = ".db3" Then mDB.ExecuteSQL("begin")

      ' The counting reader is closed and replaced by a fresh one for the second pass; the Finally
      ' block closes whichever reader is current.
      xmlMM.Close()
      xmlMM = New XmlTextReader(FilePath)
      xmlMM.WhitespaceHandling = WhitespaceHandling.None
      xmlMM.MoveToContent()
      If xmlMM.Name = "Titles" Then xmlMM.Read()
      Do Until xmlMM.EOF
        If xmlMM.Name = "Title" Then
          ImportSingleMyMoviesXML_intern(xmlMM.ReadOuterXml)
        Else
          xmlMM.Skip()
        End If

      Loop
      'Remove dummy profiles
      Dim lstRemoveProfiles As New List(Of String)
      For Each tmpProfile In mDB.GetProfiles
        If tmpProfile.DataSource = "Dummy" Then lstRemoveProfiles.Add(tmpProfile.profileid)
      Next


      For Each RemoveProfile In lstRemoveProfiles
        mDB.RemoveProfile(RemoveProfile)
      Next

      'Commit X2 transaction
      If mDB.Type = ".db3" Then mDB.ExecuteSQL("commit")

      'Reload media types
      mDB.ReloadMediaTypes()
      'Reload collection types
      mDB.ReloadCollectionTypes()
    Catch xmlEx As XmlException
      mDB.RaiseEventErrorMessage(xmlEx.Message & vbNewLine & "Line: " & xmlEx.LineNumber & " - " & xmlEx.LinePosition)
    Finally
      xmlMM.Close()
      Cleanup7z(FilePath)
    End Try
  End Sub

  ''' <summary>
  ''' Builds or updates one profile from a MyMovies Title element. The key comes from the barcode,
  ''' or from the MyMovies ID when the barcode is the fixed value tested below, plus a locality
  ''' suffix when the country is known. Unchanged or fully locked titles are skipped. Otherwise
  ''' unlocked fields are overwritten, collections are cleared and refilled, the profile is linked
  ''' into its parent box set, and Save is called.
  ''' </summary>
  Private Sub ImportSingleMyMoviesXML_intern(ByVal TitleXML As String)
    Dim xDoc As New XmlDocument
    xDoc.LoadXml(TitleXML)
    Dim titleNode As XmlNode
    Dim tmpCheckSum As String
    Dim CurrentProfile As clsCCVProfile
    Dim strTemp As String
    Dim Consists As XmlNode
    Dim tmpUPC As String

    'Get new Title node
    titleNode = xDoc.SelectSingleNode("Title")

    'Get UPC
    tmpUPC = GetNodeValue(titleNode, "Barcode", "")
    Dim tmpKey As String = ""
    ' When the barcode equals the fixed value tested here, the UPC is cleared and the key uses the
    ' "MM_" prefix with the MyMovies ID instead of the "Key_" barcode form.
    If tmpUPC = "000000000000" Then
      tmpUPC = ""
      tmpKey = "MM_" & GetNodeValue(titleNode, "ID", "")
    Else
      tmpKey = "Key_" & tmpUPC
    End If

    'Get country id
    strTemp = GetNodeValue(titleNode, "Country", "")
    Dim tmpLocality As Integer = 0
    ' The first Localities entry whose name equals the country gives the locality number. A
    ' non-zero number is appended after a dot, the same suffix form that the Profiler importer
    ' reads back, for example "Key_012345678905.3". No match leaves the key unsuffixed and
    ' tmpLocality at 0.
    For Each ColType In Localities
      If ColType.Value = strTemp Then
        tmpLocality = ColType.Key
        If Not tmpLocality = 0 Then tmpKey &= "." & tmpLocality
        Exit For
      End If
    Next

    'Get profile
    CurrentProfile = mDB.GetProfiles.ItemByID(tmpKey)
    If CurrentProfile Is Nothing Then
      'If Profile does not exists, create a new one
      CurrentProfile = New clsCCVProfile(tmpKey)
      mDB.GetProfiles.AddProfile(CurrentProfile)
    End If

    'Get checksum, if available
    tmpCheckSum = GetNodeValue(titleNode, "CheckSum", "")

    ' Skipped when fully locked, or when a stored checksum exists and equals the file's CheckSum.
    ' A title without a CheckSum never matches, so it is re-imported every time.
    If CurrentProfile.Locks.Contains("Entire") _
      Or (Not CurrentProfile.MD5 = "" And CurrentProfile.MD5 = tmpCheckSum) Then
      mDB.RaiseEventItemProcessed("")
      Return
    End If

    If Not CurrentProfile.Locks.Contains("Title") Then CurrentProfile.Title = GetNodeValue(titleNode, "LocalTitle", "")
    mDB.RaiseEventInfo(CurrentProfile.Title)

    'Get UPC
    If Not CurrentProfile.Locks.Contains("UPC") Then CurrentProfile.UPC = tmpUPC
    'Get locality
    If Not CurrentProfile.Locks.Contains("Locality") Then CurrentProfile.Locality = strTemp

    CurrentProfile.MD5 = tmpCheckSum
    If Not CurrentProfile.Locks.Contains("CollectionNumber") Then CurrentProfile.CollectionNumber = GetNodeValue(titleNode, "CollectionNumber", "")

    Dim tmpType As XmlNode = titleNode.SelectSingleNode("Type")
    If Not CurrentProfile.Locks.Contains("Medium") Then CurrentProfile.MediaType = GetNodeValue(titleNode, "Type", "")
    ' Convert.ToBoolean accepts "True" or "False" in any case; other text throws.
    If Not CurrentProfile.Locks.Contains("VideoFormats") Then CurrentProfile.VideoFormat.Is3DBluRay = Convert.ToBoolean(GetAttributValue(tmpType, "BluRay3D", "False"))
    If Not CurrentProfile.Locks.Contains("CustomTitle") Then CurrentProfile.CustomTitle = GetNodeValue(titleNode, "LocalTitleDisplay", "")
    If Not CurrentProfile.Locks.Contains("OriginalTitle") Then CurrentProfile.OriginalTitle = GetNodeValue(titleNode, "OriginalTitle", "")
    If Not CurrentProfile.Locks.Contains("SortTitle") Then CurrentProfile.SortTitle = GetNodeValue(titleNode, "SortTitle", "")
    If Not CurrentProfile.Locks.Contains("CustomSortTitle") Then CurrentProfile.CustomSortTitle = GetNodeValue(titleNode, "SortTitleDisplay", "")
    If Not CurrentProfile.Locks.Contains("Description") Then CurrentProfile.Edition = GetNodeValue(titleNode, "Edition", "")
    If Not CurrentProfile.Locks.Contains("CollectionType") Then CurrentProfile.CollectionType = "Owned"
    If Not CurrentProfile.Locks.Contains("IMDbLink") Then
      strTemp = GetNodeValue(titleNode, "IMDB", "")
      ' Empty IDs and the fixed placeholder ID tested here are not stored.
      If Not strTemp = "" And Not strTemp = "tt0000000" Then
        CurrentProfile.AdditionalInfos.AddOrUpdateInfo("IMDb", strTemp)
      End If
    End If
    If Not CurrentProfile.Locks.Contains("IMDb Data") Then
      strTemp = GetNodeValue(titleNode, "Rating", "0")
      If Not strTemp = "0" Then
        CurrentProfile.AdditionalInfos.AddOrUpdateInfo("IMDBRating", strTemp)
      End If
    End If

    If Not CurrentProfile.Locks.Contains("VideoFormats") Then
      ' The ":1" suffix is removed, so "2.35:1" is stored as "2.35".
      CurrentProfile.VideoFormat.AspectRatio = GetNodeValue(titleNode, "AspectRatio", "").Replace(":1", "")
      CurrentProfile.VideoFormat.VideoStandard = GetNodeValue(titleNode, "VideoStandard", "")
    End If
    If Not CurrentProfile.Locks.Contains("ProductionYear") Then CurrentProfile.ProductionYear = Convert.ToInt32(GetNodeValue(titleNode, "ProductionYear", "0"))
    ' Dates are parsed with the en-US culture, so month/day order is read the same way whatever
    ' the user's locale.
    If Not CurrentProfile.Locks.Contains("ReleaseDate") Then CurrentProfile.ReleaseDate = DateTime.Parse(GetNodeValue(titleNode, "ReleaseDate", "1899-12-30"), New Globalization.CultureInfo("en-US"))
    If Not CurrentProfile.Locks.Contains("RunningTime") Then CurrentProfile.RunningTime = Convert.ToInt32(GetNodeValue(titleNode, "RunningTime", "0"))
    If Not CurrentProfile.Locks.Contains("Overview") Then CurrentProfile.Overview = GetNodeValue(titleNode, "Description", "")
    If Not CurrentProfile.Locks.Contains("DataSource") Then CurrentProfile.DataSource = "MyMovies"

    If Not CurrentProfile.Locks.Contains("Features") Then
      Dim MMExtras As String
      Dim MMExtra As String
      MMExtras = GetNodeValue(titleNode, "ExtraFeatures", "")

      ' Features are cleared and rebuilt from the ExtraFeatures lines, splitting on both CR and LF
      ' with empty entries dropped so CR LF pairs give no blank features. Keyword checks run in
      ' order and later ones overwrite earlier ones: "Making of featurette" ends up as
      ' "Featurettes", and a line naming both trailers and commentary ends up as "Commentary".
      ' Lines matching no keyword keep their trimmed text, with leading bullet characters removed.
      CurrentProfile.Features.Clear()
      For Each MMExtra In MMExtras.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        MMExtra = MMExtra.Trim()

        If MMExtra.ToLower.Contains("interview") Then MMExtra = "Interviews"
        If MMExtra.ToLower.Contains("deleted scene") Then MMExtra = "Deleted Scenes"
        If MMExtra.ToLower.Contains("trailer") Then MMExtra = "Trailers"
        If MMExtra.ToLower.Contains("commentar") Then MMExtra = "Commentary"
        If MMExtra.ToLower.Contains("outtake") Then MMExtra = "Outtakes"
        If MMExtra.ToLower.Contains("behind-the-scenes") Then MMExtra = "Featurettes"
        If MMExtra.ToLower.Contains("production notes") Then MMExtra = "ProductionNotes"
        If MMExtra.ToLower.Contains("making of") Then MMExtra = "Featurettes"
        If MMExtra.ToLower.Contains("gallery") Then MMExtra = "Photo Gallery"
        If MMExtra.ToLower.Contains("featurette") Then MMExtra = "Featurettes"

        MMExtra = MMExtra.TrimStart("•"c)
        CurrentProfile.Features.Add(MMExtra)
      Next
    End If

    If Not CurrentProfile.Locks.Contains("Covers") Then
      Dim tmpCoversXML As XmlNode = titleNode.SelectSingleNode("Covers")
      Dim strCover As String
      strCover = GetNodeValue(tmpCoversXML, "Front", "")
      ' Cover values are file paths on the local disk, not embedded images. Existing files are
      ' copied over the profile's cover files, and missing paths are ignored.
      If IO.File.Exists(strCover) Then
        IO.File.Copy(strCover, CurrentProfile.GetFrontCoverPath, True)
      End If

      strCover = GetNodeValue(tmpCoversXML, "Back", "")
      If IO.File.Exists(strCover) Then
        IO.File.Copy(strCover, CurrentProfile.GetBackCoverPath, True)
      End If
    End If

    ' Neither timestamp is lock-guarded. Both are parsed as en-US dates, and an empty value makes
    ' DateTime.Parse throw. LastEdited only moves forward, as in the Profiler import.
    CurrentProfile.ProfileTimestamp = DateTime.Parse(GetNodeValue(titleNode, "DataChanged", ""), New Globalization.CultureInfo("en-US"))

    Dim LastEdit As Date = DateTime.Parse(GetNodeValue(titleNode, "RecordChanged", ""), New Globalization.CultureInfo("en-US"))
    If Date.Compare(LastEdit, CurrentProfile.LastEdited) > 0 Then
      CurrentProfile.LastEdited = LastEdit
    End If

    ' The parent key is built like the child's, from the strUPC and strId attributes with the same
    ' locality suffix. An unknown parent becomes a "Dummy" placeholder. Unless the parent's box
    ' set is locked, this title is appended to the parent's children and the parent is saved.
    Dim tmpParent As XmlNode = titleNode.SelectSingleNode("ParentTitle")
    If Not tmpParent Is Nothing Then
      tmpUPC = GetAttributValue(tmpParent, "strUPC", "")
      If tmpUPC = "000000000000" Then
        tmpUPC = "MM_" & GetAttributValue(tmpParent, "strId", "")
      Else
        tmpUPC = "Key_" & tmpUPC
      End If
      If Not tmpLocality = 0 Then tmpUPC &= "." & tmpLocality
      Dim tmpParentProfile As clsCCVProfile = mDB.GetProfiles.ItemByID(tmpUPC)
      If tmpParentProfile Is Nothing Then
        tmpParentProfile = New clsCCVProfile(tmpUPC)
        tmpParentProfile.DataSource = "Dummy"
        mDB.GetProfiles.AddProfile(tmpParentProfile)
      End If
      'Add current profile as child to the parent's boxset
      If Not tmpParentProfile.Locks.Contains("BoxSet") Then
        tmpParentProfile.BoxsetChilds.Add(CurrentProfile)
        tmpParentProfile.Save()
      End If
    End If

    If Not CurrentProfile.Locks.Contains("Genres") Then
      Dim tmpGenres As XmlNode = titleNode.SelectSingleNode("Genres")
      CurrentProfile.Genres.Clear()
      For Each tmpGenre As XmlNode In tmpGenres.SelectNodes("Genre")
        CurrentProfile.Genres.Add(tmpGenre.InnerText)
      Next
    End If

    If Not CurrentProfile.Locks.Contains("AudioTracks") Then
      Dim tmpAudioTracks As XmlNode = titleNode.SelectSingleNode("AudioTracks")
      CurrentProfile.AudioTracks.Clear()
      For Each tmpAudioTrack As XmlNode In tmpAudioTracks.SelectNodes("AudioTrack")
        Dim tmpAudioObject As New clsCCVAudioTrack
        tmpAudioObject.Language = GetAttributValue(tmpAudioTrack, "Language", "")
        tmpAudioObject.Compression = GetAttributValue(tmpAudioTrack, "Type", "")
        tmpAudioObject.Channels = GetAttributValue(tmpAudioTrack, "Channels", "")
        CurrentProfile.AudioTracks.AddTrack(tmpAudioObject)
      Next
    End If

    If Not CurrentProfile.Locks.Contains("Subtitles") Then
      Dim tmpSubtitles As XmlNode = titleNode.SelectSingleNode("Subtitles")
      CurrentProfile.Subtitles.Clear()
      For Each tmpSubtitle As XmlNode In tmpSubtitles.SelectNodes("Subtitle")
        CurrentProfile.Subtitles.Add(GetAttributValue(tmpSubtitle, "Language", ""))
      Next
    End If

    If Not CurrentProfile.Locks.Contains("Studios") Then
      Dim tmpStudios As XmlNode = titleNode.SelectSingleNode("Studios")
      CurrentProfile.Studios.Clear()
      For Each tmpStudio As XmlNode In tmpStudios.SelectNodes("Studio")
        Dim tmpStudioObject As New clsCCVStudio(tmpStudio.InnerText)
        CurrentProfile.Studios.AddStudio(tmpStudioObject)
      Next
    End If

    'Disc Info
    If Not CurrentProfile.Locks.Contains("Discs") Then
      Dim tmpDiscinfo As XmlNode = titleNode.SelectSingleNode("Discs")
      CurrentProfile.Discs.Clear()
      For Each tmpDisc As XmlNode In tmpDiscinfo.SelectNodes("Disc")
        Dim tmpDiscObject As New clsCCVDisc
        tmpDiscObject.DualSided = Convert.ToBoolean(GetNodeValue(tmpDisc, "DoubleSided", "False"))
        tmpDiscObject.LabelA = GetNodeValue(tmpDisc, "Name", "")
        tmpDiscObject.DiscIDA = GetNodeValue(tmpDisc, "DiscIdSideA", "")
        tmpDiscObject.DiscIDB = GetNodeValue(tmpDisc, "DiscIdSideB", "")
        tmpDiscObject.Location = GetNodeValue(tmpDisc, "LocationSideA", "")
        tmpDiscObject.Slot = GetNodeValue(tmpDisc, "ChangerSlot", "")

        CurrentProfile.Discs.AddDisc(tmpDiscObject)
      Next
    End If

    'Cast
    Consists = titleNode.SelectSingleNode("Persons")

    ' Cast and crew are cleared unless locked and then refilled from Persons. "Actor" entries go
    ' to the cast with their Role, and every other type goes to the crew with the type as the
    ' role. Entries for a locked list are skipped. A Persons element must exist.
    If Not CurrentProfile.Locks.Contains("Cast") Then CurrentProfile.Cast.Clear()
    If Not CurrentProfile.Locks.Contains("Crew") Then CurrentProfile.Crew.Clear()
    For Each tmpPerson As XmlNode In Consists.SelectNodes("Person")
      Dim tmpPersonType As String = GetNodeValue(tmpPerson, "Type", "")
      If tmpPersonType = "Actor" And CurrentProfile.Locks.Contains("Cast") Then Continue For
      If Not tmpPersonType = "Actor" And CurrentProfile.Locks.Contains("Crew") Then Continue For

      Dim tmpPersonObject As New clsCCVCredit
      tmpPersonObject.FullName = GetNodeValue(tmpPerson, "Name", "")
      If tmpPersonType = "Actor" Then
        tmpPersonObject.Role = GetNodeValue(tmpPerson, "Role", "")
        CurrentProfile.Cast.AddCredit(tmpPersonObject)
      Else
        tmpPersonObject.Role = tmpPersonType
        CurrentProfile.Crew.AddCredit(tmpPersonObject)
      End If
    Next

    ' Unlike the Profiler path, which calls mDB.SaveToDB, this title is stored through the
    ' profile's own Save.
    CurrentProfile.Save()
    mDB.RaiseEventItemProcessed("")
  End Sub

  ''' <summary>
  ''' Merges exchange rates into mDB.ExchangeRates and saves the list. The XML form has Currencies
  ''' elements with from and to attributes and Rate children carrying a Date attribute. The CSV form
  ''' has lines of date,from,to,rate with optional double quotes. The extension check here ignores
  ''' case.
  ''' </summary>
  Friend Sub ImportExchangeRates_intern(ByVal FilePath As String)
    If Not Path.GetExtension(FilePath).ToLower = ".csv" Then
      FilePath = Extract7z(FilePath)
      Dim Document As New XmlDocument()
      Document.Load(FilePath)
      Dim ExchangeNode As XmlNode = Document.SelectSingleNode("ExchangeRates")

      If ExchangeNode Is Nothing Then
        mDB.RaiseEventErrorMessage("File is not a Exchange Rates file")
        Return
      End If

      Dim tempNodelist As XmlNodeList = ExchangeNode.SelectNodes("Currencies")
      mDB.RaiseEventMaxValueSet(tempNodelist.Count)

      Dim currencyRates As List(Of ExchangeRate) = mDB.ExchangeRates
      Dim currentExchangeRate As ExchangeRate
      Dim rateMatch As XmlNode
      Dim currencyFrom As String
      Dim currencyTo As String

      For Each currencyMatch As XmlNode In tempNodelist
        currencyFrom = GetAttributValue(currencyMatch, "from", "")
        currencyTo = GetAttributValue(currencyMatch, "to", "")

        For Each rateMatch In currencyMatch.SelectNodes("Rate")
          currentExchangeRate = New ExchangeRate
          currentExchangeRate.ExchangeDate = Date.Parse(GetAttributValue(rateMatch, "Date", ""))
          currentExchangeRate.Currency_From = currencyFrom
          currentExchangeRate.Currency_To = currencyTo
          ' Only a decimal point is allowed: "1.2345" parses, while a sign or thousands separator
          ' throws.
          currentExchangeRate.ConversionValue = Double.Parse(rateMatch.InnerText, System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture)

          AddOrUpdateExchangeRate(currencyRates, currentExchangeRate, False)
        Next
        mDB.RaiseEventItemProcessed("")
      Next
      mDB.SaveExchangeRates(currencyRates)

      Document.LoadXml("<empty />")
      Document = Nothing
      Cleanup7z(FilePath)
    Else
      Dim sr As New StreamReader(FilePath, Encoding.Default)
      Dim currencyRates As List(Of ExchangeRate) = mDB.ExchangeRates

      While Not sr.EndOfStream
        Dim line() As String = Split(sr.ReadLine, ",")
        ' Lines that do not have exactly four fields are ignored, as are lines whose date (current
        ' culture) or rate (invariant culture, decimal point only) fails to parse.
        If line.Length = 4 Then
          Dim CurrentRate As New ExchangeRate
          'Read Date
          If Not Date.TryParse(line(0).Replace(Chr(34), ""), CurrentRate.ExchangeDate) Then Continue While
          CurrentRate.Currency_From = line(1).Replace(Chr(34), "")
          CurrentRate.Currency_To = line(2).Replace(Chr(34), "")
          If Not Double.TryParse(line(3).Replace(Chr(34), ""), Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, CurrentRate.ConversionValue) Then Continue While

          AddOrUpdateExchangeRate(currencyRates, CurrentRate, False)
        End If
      End While
      sr.Close()
      mDB.SaveExchangeRates(currencyRates)
    End If
  End Sub

  ''' <summary>
  ''' Stores each currency pair in alphabetical order. When From sorts after To, the codes are
  ''' swapped and the rate is inverted and rounded to four decimals: USD→EUR 0.9 becomes EUR→USD
  ''' 1.1111. An entry for the same pair and date is replaced only when its value differs, and a new
  ''' pair/date is appended.
  ''' </summary>
  Private Sub AddOrUpdateExchangeRate(ByRef ListRates As List(Of ExchangeRate), ByVal ExchangeRate As ExchangeRate, ByVal DeleteAllOld As Boolean)
    Dim SwapStr As String
    If ExchangeRate.Currency_From > ExchangeRate.Currency_To Then
      'Swap currency codes
      SwapStr = ExchangeRate.Currency_From
      ExchangeRate.Currency_From = ExchangeRate.Currency_To
      ExchangeRate.Currency_To = SwapStr
      ExchangeRate.ConversionValue = Math.Round(1 / ExchangeRate.ConversionValue, 4)
    End If

    If Not DeleteAllOld Then
      For Each tmpItem As ExchangeRate In ListRates
        If Not tmpItem.Currency_From = ExchangeRate.Currency_From Then Continue For
        If Not tmpItem.Currency_To = ExchangeRate.Currency_To Then Continue For
        If Not Date.Compare(tmpItem.ExchangeDate, ExchangeRate.ExchangeDate) = 0 Then Continue For

        'Same value, nothing to update
        If tmpItem.ConversionValue = ExchangeRate.ConversionValue Then Exit Sub

        'Currency type allready exists, remove old item
        ListRates.Remove(tmpItem)
        ' The list is changed inside the For Each, so the method exits at once; continuing the
        ' loop would use an enumerator over a modified collection.
        ListRates.Add(ExchangeRate)
        Exit Sub
      Next
      'If no entry was found, add it
      ListRates.Add(ExchangeRate)
    Else
      ' Appends without looking for an existing entry; both callers in this module pass False and
      ' never reach this branch.
      ListRates.Add(ExchangeRate)
    End If
  End Sub

  ''' <summary>
  ''' Extracts .7z, .gz and .zip archives into TempFolder with SevenZipSharp and returns the path of
  ''' the file expected inside. That path is the archive name without its extension, plus ".xml" for
  ''' .7z and .zip. So "backup.7z" gives TempFolder &amp; "backup.xml", and "data.xml.gz" gives
  ''' TempFolder &amp; "data.xml". TempFolder is concatenated directly, so it must end with a path
  ''' separator. Other files are returned unchanged.
  ''' </summary>
  Private Function Extract7z(ByVal FilePath As String) As String
    Select Case Path.GetExtension(FilePath).ToLower
      Case ".7z", ".gz", ".zip"
        Dim SevenZipFile As SevenZipExtractor
        mDB.RaiseEventInfo("Extracting file...")

        SevenZipFile = New SevenZipExtractor(FilePath)
        SevenZipFile.ExtractArchive(TempFolder)
        SevenZipFile.Dispose()

        Dim strTmp As String = TempFolder & Path.GetFileNameWithoutExtension(FilePath)
        If Path.GetExtension(FilePath).ToLower = ".7z" Or Path.GetExtension(FilePath).ToLower = ".zip" Then strTmp &= ".xml"
        Return strTmp
      Case Else
        Return FilePath
    End Select
  End Function

  Private Sub Cleanup7z(ByVal FilePath As String)
    ' Deletes only files whose directory plus "\" equals TempFolder exactly, so only extracted
    ' copies are removed and original source files are kept. On Error Resume Next ignores a failed
    ' delete, for example when the file is missing or still open.
    If Path.GetDirectoryName(FilePath) & "\" = TempFolder Then
      On Error Resume Next
      System.IO.File.Delete(FilePath)
    End If
  End Sub

End Module
