''' <summary>
''' Feature names, kept distinct ignoring case and cut to 255 characters by Add. Insert skips both
''' rules.
''' </summary>
Public Class clsCCVFeatures
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Each call scans the whole list, so adding n names costs on the order of n squared
    ''' comparisons. With "Commentary" stored, Add("COMMENTARY") leaves the list unchanged, and
    ''' Contains("COMMENTARY") still returns False.
    ''' </summary>
    Public Sub Add(ByVal value As String)
        ' In VB, Nothing also equals "", so both are ignored.
        If value = "" Then
            Exit Sub
        End If
        ' Truncation comes before the duplicate check, so two names sharing their first 255
        ' characters count as one.
        value = Left(value, 255)
        Dim CurFeature As String
        ' List is the inner list of CollectionBase, which every other member reads and writes, so
        ' Insert-ed entries also take part in this check.
        For Each CurFeature In List
            ' Add ignores case here, but Contains, IndexOf, Remove and the export tests compare
            ' with exact case.
            If CurFeature.ToLower = value.ToLower Then
                Exit Sub
            End If
        Next
        ' New names go at the end, so the stored order is the order of first arrival, and the text
        ' keeps the case of that first arrival.
        List.Add(value)
    End Sub

    ''' <summary>
    ''' Plain String equality is used here, so the match is case-sensitive and ignores the case
    ''' folding that Add applies.
    ''' </summary>
    Public Function Contains(ByVal value As String) As Boolean
        Return List.Contains(value)
    End Function

    ''' <summary>
    ''' Returns -1 when there is no exact-case match.
    ''' </summary>
    Public Function IndexOf(ByVal value As String) As Integer
        Return List.IndexOf(value)
    End Function

    ''' <summary>
    ''' An index below zero or above Count throws ArgumentOutOfRangeException. Nothing stops an
    ''' empty name, a second copy or a name over 255 characters from entering this way.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal value As String)
        List.Insert(index, value)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As String
        Get
            ' Entries can only come in through Add or Insert, which both take String parameters,
            ' so the cast does not meet other types. The property has no setter, so entries cannot
            ' be replaced by index.
            Return CType(List.Item(index), String)
        End Get
    End Property

    ''' <summary>
    ''' Matching is exact-case, as in Contains, so Remove("commentary") does not match a stored
    ''' "Commentary".
    ''' </summary>
    Public Sub Remove(ByVal value As String)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Returns a copy; changing it does not change this collection.
    ''' </summary>
    Public Function ToList() As List(Of String)
        ' The copy keeps the stored order and any duplicates that came in through Insert.
        Dim Result As New List(Of String)
        Dim CurFeature As String
        For Each CurFeature In List
            Result.Add(CurFeature)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Joins with ", " every feature that has no element of its own in the chosen Profiler format.
    ''' Returns "" when none remain. The exclusion lists must stay in step with the elements written
    ''' in WriteXML.
    ''' </summary>
    Private Function GetOtherFeatures(ByVal Profiler3 As Boolean) As String
        ' Features keep their stored order in the result, which becomes the text of OtherFeatures
        ' or FeatureOther.
        Dim OtherFeatures As New List(Of String)
        Dim Feature As String
        For Each Feature In List
            ' Profiler3 has dedicated elements for more features, so it excludes more. For
            ' {"Commentary", "Outtakes", "Subtitles"}, Profiler3 gives "Subtitles" and Profiler2
            ' gives "Outtakes, Subtitles". Matches use exact case.
            If Feature <> "Scene Access" And Feature <> "Commentary" And Feature <> "Trailers" And Feature <> "Photo Gallery" And _
              Feature <> "Deleted Scenes" And Feature <> "Featurettes" And Feature <> "Production Notes" And Feature <> "Interactive Game" And _
              Feature <> "DVD-ROM Content" And Feature <> "Multi Angle" And Feature <> "Music Videos" And Feature <> "Closed Captioned" And _
              Feature <> "THX certified" And _
              (Profiler3 = False Or (Feature <> "Storyboard Comparisons" And Feature <> "Outtakes" And _
                                     Feature <> "Interviews" And Feature <> "Picture-in-picture" And _
                                     Feature <> "BD-Live" And Feature <> "Bonus Trailers" And _
                                     Feature <> "Digital Copy" And Feature <> "DBox" And _
                                     Feature <> "Cine Chat" And Feature <> "Play all" And Feature <> "Movie IQ")) Then
                OtherFeatures.Add(Feature)
            End If
        Next
        ' With {"Outtakes", "Subtitles"} and Profiler2 this gives "Outtakes, Subtitles". An empty
        ' list joins to "".
        Return Join(OtherFeatures.ToArray, ", ")
    End Function

    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)
        ' An ExportType that matches none of the three branches makes this method write nothing at
        ' all.
        If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
            ' This branch always writes the same 24 flag elements in a fixed order, plus
            ' OtherFeatures, even when the collection is empty.
            XMLWriter.WriteStartElement("Features")
            ' Profiler3 lowercases the ConvertBooleanToString text; Profiler2 writes it as
            ' returned.
            XMLWriter.WriteElementString("FeatureSceneAccess", ConvertBooleanToString(List.Contains("Scene Access")).ToLower)
            XMLWriter.WriteElementString("FeatureCommentary", ConvertBooleanToString(List.Contains("Commentary")).ToLower)
            XMLWriter.WriteElementString("FeatureTrailer", ConvertBooleanToString(List.Contains("Trailers")).ToLower)
            XMLWriter.WriteElementString("FeaturePhotoGallery", ConvertBooleanToString(List.Contains("Photo Gallery")).ToLower)
            XMLWriter.WriteElementString("FeatureDeletedScenes", ConvertBooleanToString(List.Contains("Deleted Scenes")).ToLower)
            XMLWriter.WriteElementString("FeatureMakingOf", ConvertBooleanToString(List.Contains("Featurettes")).ToLower)
            XMLWriter.WriteElementString("FeatureProductionNotes", ConvertBooleanToString(List.Contains("Production Notes")).ToLower)
            XMLWriter.WriteElementString("FeatureGame", ConvertBooleanToString(List.Contains("Interactive Game")).ToLower)
            XMLWriter.WriteElementString("FeatureDVDROMContent", ConvertBooleanToString(List.Contains("DVD-ROM Content")).ToLower)
            XMLWriter.WriteElementString("FeatureMultiAngle", ConvertBooleanToString(List.Contains("Multi Angle")).ToLower)
            XMLWriter.WriteElementString("FeatureMusicVideos", ConvertBooleanToString(List.Contains("Music Videos")).ToLower)
            XMLWriter.WriteElementString("FeatureInterviews", ConvertBooleanToString(List.Contains("Interviews")).ToLower)
            XMLWriter.WriteElementString("FeatureStoryboardComparisons", ConvertBooleanToString(List.Contains("Storyboard Comparisons")).ToLower)
            XMLWriter.WriteElementString("FeatureOuttakes", ConvertBooleanToString(List.Contains("Outtakes")).ToLower)
            XMLWriter.WriteElementString("FeatureClosedCaptioned", ConvertBooleanToString(List.Contains("Closed Captioned")).ToLower)
            XMLWriter.WriteElementString("FeatureTHXCertified", ConvertBooleanToString(List.Contains("THX certified")).ToLower)
            XMLWriter.WriteElementString("FeaturePIP", ConvertBooleanToString(List.Contains("Picture-in-picture")).ToLower)
            XMLWriter.WriteElementString("FeatureBDLive", ConvertBooleanToString(List.Contains("BD-Live")).ToLower)
            XMLWriter.WriteElementString("FeatureBonusTrailers", ConvertBooleanToString(List.Contains("Bonus Trailers")).ToLower)
            XMLWriter.WriteElementString("FeatureDigitalCopy", ConvertBooleanToString(List.Contains("Digital Copy")).ToLower)
            XMLWriter.WriteElementString("FeatureDBOX", ConvertBooleanToString(List.Contains("DBox")).ToLower)
            XMLWriter.WriteElementString("FeatureCineChat", ConvertBooleanToString(List.Contains("Cine Chat")).ToLower)
            XMLWriter.WriteElementString("FeaturePlayAll", ConvertBooleanToString(List.Contains("Play all")).ToLower)
            XMLWriter.WriteElementString("FeatureMovieIQ", ConvertBooleanToString(List.Contains("Movie IQ")).ToLower)
            ' OtherFeatures is written last and is written even when its text is empty. It
            ' collects every name that has no flag element above, so a name absent from the
            ' exclusion list in GetOtherFeatures appears here.
            XMLWriter.WriteElementString("OtherFeatures", GetOtherFeatures(True))
            XMLWriter.WriteEndElement()
        ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            ' Me.Contains has the same effect as List.Contains, so both branches test names with
            ' exact case. "commentary" therefore sets no flag in either branch and ends up in the
            ' other-features text.
            XMLWriter.WriteStartElement("Features")
            XMLWriter.WriteElementString("FeatureSceneAccess", ConvertBooleanToString(Me.Contains("Scene Access")))
            XMLWriter.WriteElementString("FeatureCommentary", ConvertBooleanToString(Me.Contains("Commentary")))
            XMLWriter.WriteElementString("FeatureTrailer", ConvertBooleanToString(Me.Contains("Trailers")))
            XMLWriter.WriteElementString("FeaturePhotoGallery", ConvertBooleanToString(Me.Contains("Photo Gallery")))
            XMLWriter.WriteElementString("FeatureDeletedScenes", ConvertBooleanToString(Me.Contains("Deleted Scenes")))
            XMLWriter.WriteElementString("FeatureMakingOf", ConvertBooleanToString(Me.Contains("Featurettes")))
            XMLWriter.WriteElementString("FeatureProductionNotes", ConvertBooleanToString(Me.Contains("Production Notes")))
            XMLWriter.WriteElementString("FeatureGame", ConvertBooleanToString(Me.Contains("Interactive Game")))
            ' Profiler2 places FeatureOther between FeatureGame and FeatureDVDROMContent; the
            ' element order is part of that format.
            WriteXMLElement(XMLWriter, "FeatureOther", Me.GetOtherFeatures(False), True)
            ' In Profiler2, names such as "Outtakes" and "Interviews" have no flag element, so
            ' they go into FeatureOther above rather than being dropped.
            XMLWriter.WriteElementString("FeatureDVDROMContent", ConvertBooleanToString(Me.Contains("DVD-ROM Content")))
            XMLWriter.WriteElementString("FeatureMultiAngle", ConvertBooleanToString(Me.Contains("Multi Angle")))
            XMLWriter.WriteElementString("FeatureMusicVideos", ConvertBooleanToString(Me.Contains("Music Videos")))
            XMLWriter.WriteElementString("FeatureClosedCaptioned", ConvertBooleanToString(Me.Contains("Closed Captioned")))
            XMLWriter.WriteElementString("FeatureTHXCertified", ConvertBooleanToString(Me.Contains("THX certified")))

            ' Profiler2 therefore carries 13 flag elements and FeatureOther, against the 24 flags
            ' and OtherFeatures of Profiler3.
            XMLWriter.WriteEndElement()
        ElseIf (ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.TV Or ExportType = clsCCVDB.CCVExportType.Android) AndAlso List.Count > 0 Then
            XMLWriter.WriteStartElement("Features")
            For Each CurFeature As String In List
                ' Each name is written once in stored order with its stored case. Duplicates that
                ' came in through Insert are written twice, and no name is filtered out, unlike
                ' the Profiler formats.
                XMLWriter.WriteElementString("Feature", CurFeature)
            Next
            XMLWriter.WriteEndElement()
        End If
    End Sub


End Class
