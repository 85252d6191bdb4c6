''' <summary>
''' Holds one title's lock names as strings. Add and Remove quietly accept duplicate and missing
''' names, while Insert checks neither.
''' </summary>
Public Class clsCCVLocks
    Inherits System.Collections.CollectionBase

    'Add and remove do not raise TitlesChanged events due
    'to the way a Remove operation happens. A Remove calls
    'the RemoveAt method in the base class which somehow 
    'uses Item to reference to the item to be removed... this
    'ends up calling our Set procedure, which we don't want. 
    'We want to treat the Set procedure as someone modifying 
    'an existing item in the collection.

    'Allow a client to add an item to the list
    Public Sub Add(ByVal value As String)
        ' Adding a name already present does nothing, so each name is kept once.
        If Not List.Contains(value) Then
            List.Add(value)
        End If
    End Sub

    'Allow a client to test for the presence of an item in 
    'the list
    Public Function Contains(ByVal value As String) As Boolean
        Return List.Contains(value)
    End Function

    'Allow a client to find out where in the list an 
    'item resides
    Public Function IndexOf(ByVal value As String) As Integer
        Return List.IndexOf(value)
    End Function

    ' Allow a client to insert into the list. Normally 
    ' we'd expect that to be allowed here only, not with the 
    ' indexer.
    Public Sub Insert(ByVal index As Integer, ByVal value As String)
        ' Unlike Add, no duplicate check is made here, so a name inserted twice is stored twice.
        List.Insert(index, value)
    End Sub

    ' The indexer. Careful - A Set method doesn't make 
    ' much sense in a list, but without it you get what could 
    ' be a pretty useless list class.
    Default Public ReadOnly Property Item(ByVal index As Integer) As String
        Get
            Return CType(List(index), String)
        End Get
    End Property

    ' A Remove procedure
    Public Sub Remove(ByVal value As String)
        ' The guard is needed because the base list's Remove throws ArgumentException for an
        ' absent value; removing a missing name is therefore a no-op.
        If List.Contains(value) Then
            List.Remove(value)
        End If
    End Sub

    ''' <summary>
    ''' Returns a new list, so changes to it do not alter the stored locks.
    ''' </summary>
    Public Function ToList() As List(Of String)
        Dim objList As New List(Of String)
        Dim strLock As String
        For Each strLock In Me.List
            objList.Add(strLock)
        Next
        Return objList
    End Function

    ''' <summary>
    ''' Builds a fresh list on each call. These names need not match the fixed set written by the
    ''' profiler formats in WriteXML, for example SRPInfo here against SRP there.
    ''' </summary>
    Public Function AvailableLocks() As List(Of String)
        'Giant wodge of code to duplicate the code from the cc viewer 
        'and provide a list to check against for ccviewerdroid (android, ios)


        Dim objList As New List(Of String)
        objList.Add("Entire")
        objList.Add("Title")
        objList.Add("OriginalTitle")
        objList.Add("Overview")
        objList.Add("Cast")
        objList.Add("Crew")
        objList.Add("AudioTracks")
        objList.Add("Subtitles")
        objList.Add("RunningTime")
        objList.Add("VideoFormats")
        objList.Add("Rating")
        objList.Add("Notes")
        objList.Add("Studios")
        objList.Add("Genres")
        objList.Add("Features")
        objList.Add("Events")
        objList.Add("IMDbLink")
        objList.Add("Reviews")
        objList.Add("Tags")
        objList.Add("IMDb Data")
        objList.Add("AdditionalInfo")
        objList.Add("Discs")
        objList.Add("BoxSet")
        objList.Add("SRPInfo")
        objList.Add("PurchaseInfo")
        objList.Add("EasterEggs")
        objList.Add("LoanInfo")
        objList.Add("Medium")
        objList.Add("DataSource")
        objList.Add("CollectionNumber")
        objList.Add("Description")
        objList.Add("CollectionType")
        objList.Add("UPC")
        objList.Add("ProductionYear")
        objList.Add("ReleaseDate")
        objList.Add("OriginalSortTitle")
        objList.Add("SortTitle")
        objList.Add("CaseType")
        objList.Add("WishListPriority")
        objList.Add("Locality")
        objList.Add("Regions")
        objList.Add("Covers")
        objList.Add("CustomTitle")
        objList.Add("CustomSortTitle")

        ' The default string comparer follows the current culture, so the order can differ between
        ' cultures.
        objList.Sort()

        Return objList
    End Function

    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType)

        'Export Locks Information as it should be for as many as 
        '2 versions back. 

        '
        '   Locks export
        '   When importing or restoring profile settings, only the current locks structure will be used
        '   Profiler3          = current version (3)
        '   Profiler2          = current version -1 (2)
        '   TV & Viewer & Load = current version (1)

        If ExportType = clsCCVDB.CCVExportType.Profiler3 Or ExportType = clsCCVDB.CCVExportType.Profiler2 Then
            'I wish I Could have made a more error ridden process, but thanks 
            '   to the evolution of profiles, I have been successful. :p
            XMLWriter.WriteStartElement("Locks")

            ' Profiler formats always write this whole fixed set as true or false, even for a
            ' title with no locks. Stored names outside the set are not exported. The element
            ' order is fixed, so keep it when adding names.
            XMLWriter.WriteElementString("Entire", ConvertBooleanToString(Contains("Entire")).ToLower)
            XMLWriter.WriteElementString("Covers", ConvertBooleanToString(Contains("Covers")).ToLower)
            XMLWriter.WriteElementString("Title", ConvertBooleanToString(Contains("Title")).ToLower)
            ' MediaType exists only in Profiler3, between Title and Overview; Profiler2 output
            ' must not contain it.
            If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
                XMLWriter.WriteElementString("MediaType", ConvertBooleanToString(Contains("MediaType")).ToLower)
            End If

            XMLWriter.WriteElementString("Overview", ConvertBooleanToString(Contains("Overview")).ToLower)
            XMLWriter.WriteElementString("Regions", ConvertBooleanToString(Contains("Regions")).ToLower)
            XMLWriter.WriteElementString("Genres", ConvertBooleanToString(Contains("Genres")).ToLower)
            XMLWriter.WriteElementString("SRP", ConvertBooleanToString(Contains("SRP")).ToLower)
            XMLWriter.WriteElementString("Studios", ConvertBooleanToString(Contains("Studios")).ToLower)
            XMLWriter.WriteElementString("DiscInformation", ConvertBooleanToString(Contains("DiscInformation")).ToLower)
            XMLWriter.WriteElementString("Cast", ConvertBooleanToString(Contains("Cast")).ToLower)
            XMLWriter.WriteElementString("Crew", ConvertBooleanToString(Contains("Crew")).ToLower)
            XMLWriter.WriteElementString("Features", ConvertBooleanToString(Contains("Features")).ToLower)
            XMLWriter.WriteElementString("AudioTracks", ConvertBooleanToString(Contains("AudioTracks")).ToLower)
            XMLWriter.WriteElementString("Subtitles", ConvertBooleanToString(Contains("Subtitles")).ToLower)
            XMLWriter.WriteElementString("EasterEggs", ConvertBooleanToString(Contains("EasterEggs")).ToLower)
            XMLWriter.WriteElementString("RunningTime", ConvertBooleanToString(Contains("RunningTime")).ToLower)
            XMLWriter.WriteElementString("ReleaseDate", ConvertBooleanToString(Contains("ReleaseDate")).ToLower)
            XMLWriter.WriteElementString("ProductionYear", ConvertBooleanToString(Contains("ProductionYear")).ToLower)
            XMLWriter.WriteElementString("CaseType", ConvertBooleanToString(Contains("CaseType")).ToLower)
            XMLWriter.WriteElementString("VideoFormats", ConvertBooleanToString(Contains("VideoFormats")).ToLower)
            XMLWriter.WriteElementString("Rating", ConvertBooleanToString(Contains("Rating")).ToLower)

            XMLWriter.WriteEndElement()

        ElseIf (ExportType = clsCCVDB.CCVExportType.Viewer Or ExportType = clsCCVDB.CCVExportType.TV Or ExportType = clsCCVDB.CCVExportType.Android) AndAlso List.Count > 0 Then

            ' Reached only when at least one lock is stored, so these formats omit Locks entirely
            ' for an unlocked title.
            XMLWriter.WriteStartElement("Locks")

            ' Writes one LockName per stored name, in stored order and spelled as stored, with no
            ' filtering against the profiler set.
            For Each thisLock As String In List
                XMLWriter.WriteElementString("LockName", thisLock)
            Next

            XMLWriter.WriteEndElement()

        End If

    End Sub

End Class
