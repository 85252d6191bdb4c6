''' <summary>
''' Represents one TV series record and writes it to XML. The record is filled either from a
''' TVSeries row or by looking up a series ID. Title fields and the concluded flag are set at once
''' in InitTVShow. Episodes and Locks are read from the database only on first access and then
''' cached, so a caller can assign them directly to skip the query. WriteXML writes the series
''' fields, hands the rest to the episode collection, and raises progress events on mDB before and
''' after; Save passes the whole object to mDB.SaveToDB.
''' </summary>
Public Class clsCCVTVShow
    'Define members of class
    Private mSeriesID As String = ""
    Private mTitle As String = ""
    Private mSortTitle As String = ""
    Private mOriginalTitle As String = ""
    Private mOriginalSortTitle As String = ""
    Private mIsConcluded As Boolean = False

    ''' <summary>
    ''' Stays Nothing until Episodes is first read or assigned, so Nothing means not loaded yet
    ''' rather than empty.
    ''' </summary>
    Private mEpisodes As clsCCVEpisodes 'Define tv series content object
    Private mLocks As clsCCVLocks

    Public Property SeriesID As String
        Get
            Return mSeriesID
        End Get
        Set(ByVal value As String)
            mSeriesID = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property

    Public Property SortTitle As String
        Get
            Return mSortTitle
        End Get
        Set(ByVal value As String)
            mSortTitle = value
        End Set
    End Property

    Public Property OriginalTitle As String
        Get
            Return mOriginalTitle
        End Get
        Set(ByVal value As String)
            mOriginalTitle = value
        End Set
    End Property

    Public Property OriginalSortTitle As String
        Get
            Return mOriginalSortTitle
        End Get
        Set(ByVal value As String)
            mOriginalSortTitle = value
        End Set
    End Property

    Public Property IsConcluded As Boolean
        Get
            Return mIsConcluded
        End Get
        Set(ByVal value As Boolean)
            mIsConcluded = value
        End Set
    End Property

    Public Property Episodes As clsCCVEpisodes
        Get
            ' The query runs only while the field is Nothing, and the collection takes the
            ' SeriesID current at that moment, so changing SeriesID later does not reload it; with
            ' no mDB the result is an empty collection.
            If IsNothing(mEpisodes) Then
                mEpisodes = New clsCCVEpisodes
                mEpisodes.SeriesID = SeriesID
                If Not IsNothing(mDB) Then
                    Dim dEpisodes As DataTable = mDB.OpenRecordSet("SELECT * FROM Episodes WHERE SeriesID = '" & ReplaceApos(Me.mSeriesID) & "'")
                    For Each Episode As DataRow In dEpisodes.Rows
                        mEpisodes.AddEpisode(New clsCCVEpisode(Episode))
                    Next
                End If
            End If
            ' Sorting runs on every read, including after the setter was used, so every caller of
            ' the getter sees episodes in sorted order.
            mEpisodes.SortEpisodes()
            Return mEpisodes
        End Get
        Set(value As clsCCVEpisodes)
            mEpisodes = value
        End Set
    End Property

    Public Property Locks As clsCCVLocks
        Get
            ' Same load-once pattern as Episodes, filled from the Locks table with this series ID
            ' as the key, and left empty when mDB is Nothing.
            If IsNothing(mLocks) Then
                mLocks = New clsCCVLocks
                If Not IsNothing(mDB) Then
                    Dim dLocks As DataTable = mDB.OpenRecordSet("SELECT LockName FROM Locks WHERE ProfileID = '" & ReplaceApos(Me.mSeriesID) & "'")
                    For Each Lock As DataRow In dLocks.Rows
                        mLocks.Add(Lock.Item("LockName").ToString)
                    Next
                End If
            End If
            Return mLocks
        End Get
        Set(ByVal value As clsCCVLocks)
            mLocks = value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' SeriesID is set before the lookup, so when no TVSeries row matches, the object keeps that ID
    ''' and every other field stays at its default; mDB must already be set here, as it is used
    ''' without a check.
    ''' </summary>
    Public Sub New(ByVal strSeriesID As String)
        SeriesID = strSeriesID
        Dim rsTVShow As DataTable = mDB.OpenRecordSet("SELECT * FROM TVSeries WHERE SeriesID = '" & ReplaceApos(strSeriesID) & "'")
        If rsTVShow.Rows.Count = 0 Then Exit Sub 'TV Series doesn't exist
        InitTVShow(rsTVShow.Rows(0))
    End Sub

    Public Sub New(ByRef TVShow As DataRow)
        InitTVShow(TVShow)
    End Sub

    ''' <summary>
    ''' CBool needs IsConcluded to hold a Boolean-convertible value, since DBNull there raises an
    ''' exception, whereas DBNull in the text columns becomes an empty string through ToString.
    ''' </summary>
    Private Sub InitTVShow(ByRef TVShow As DataRow)
        mSeriesID = TVShow("SeriesID").ToString
        mTitle = TVShow("Title").ToString
        mOriginalTitle = TVShow("OriginalTitle").ToString
        mSortTitle = TVShow("SortTitle").ToString
        mOriginalSortTitle = TVShow("OriginalSortTitle").ToString
        mIsConcluded = CBool(TVShow("IsConcluded"))
    End Sub

    Public Sub Save()
        mDB.SaveToDB(Me)
    End Sub

    ''' <summary>
    ''' For Android the ID becomes an attribute and LanguageID, SortTitle and OriginalSortTitle are
    ''' left out; other types tag titles with the current culture's two-letter language code. Empty
    ''' Title and SortTitle are skipped, but OriginalTitle and IsConcluded are always written.
    ''' </summary>
    Public Sub WriteXML(ByVal XMLWriter As System.Xml.XmlWriter, ByVal ExportType As clsCCVDB.CCVExportType, ByVal IncludePersonalInfo As Boolean)
        Dim strLanguage As String = System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName
        'Write starting element
        XMLWriter.WriteStartElement("Series")
        'Make sure we have an original title
        Dim strTitle As String = OriginalTitle
        ' This fallback title only feeds the progress event text; the XML still gets the raw
        ' fields.
        If strTitle = "" Then strTitle = Title
        'Raise event so we know what we are doing
        mDB.RaiseEventInfo(strTitle)

        'Write elements
        If ExportType = clsCCVDB.CCVExportType.Android Then
            ' An attribute must come straight after WriteStartElement, before any child element,
            ' so this branch has to stay first.
            XMLWriter.WriteAttributeString("ID", SeriesID)
        Else
            XMLWriter.WriteElementString("LanguageID", strLanguage)
            XMLWriter.WriteElementString("SeriesID", SeriesID)
        End If

        If Title <> "" Then
            XMLWriter.WriteStartElement("Title")
            If ExportType <> clsCCVDB.CCVExportType.Android Then XMLWriter.WriteAttributeString("LanguageID", strLanguage)
            XMLWriter.WriteValue(Title)
            XMLWriter.WriteEndElement()
        End If

        If SortTitle <> "" And ExportType <> clsCCVDB.CCVExportType.Android Then
            XMLWriter.WriteStartElement("SortTitle")
            If ExportType <> clsCCVDB.CCVExportType.Android Then XMLWriter.WriteAttributeString("LanguageID", strLanguage)
            XMLWriter.WriteValue(SortTitle)
            XMLWriter.WriteEndElement()
        End If

        XMLWriter.WriteElementString("OriginalTitle", OriginalTitle)
        If ExportType <> clsCCVDB.CCVExportType.Android Then XMLWriter.WriteElementString("OriginalSortTitle", OriginalSortTitle)
        XMLWriter.WriteElementString("IsConcluded", ConvertBooleanToString(IsConcluded))

        'Write Episodes
        Episodes.WriteXML(XMLWriter, ExportType, IncludePersonalInfo)

        'Write end element
        XMLWriter.WriteEndElement()
        mDB.RaiseEventItemProcessed("")
    End Sub

End Class
