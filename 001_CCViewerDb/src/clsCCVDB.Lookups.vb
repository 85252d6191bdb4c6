' Reads lookup data through mDB and OpenRecordSet and turns it into lists, dictionaries and award
' collections for callers. Media types, collection types, translations, cross-links, currencies,
' case types, users and retailers are each built on first access and kept in a member field until
' a Reload or Reread method or a property setter clears it, so the next read queries the table
' again. Award queries build SQL text and pass the resulting DataTable to FillAwardCollection,
' which shapes rows into clsCCVAward objects and can filter them by nominee name and birth year.
' Save methods delete the whole table and reinsert rows one statement at a time. The import and
' export methods forward to their _intern counterparts, some with fixed option flags.
Imports System.Xml
Imports System.Text

Partial Public Class clsCCVDB

#Region "Member variables"

#End Region

    ''' <summary>
    ''' Finds awards for a movie or, when IsEpisode is True, for an episode. In episode mode
    ''' ProductionYear is not used as a year but as text searched for inside the Nominee column. A
    ''' movie search that finds nothing and whose title contains a colon is retried once using only
    ''' the text before the first colon.
    ''' </summary>
    Private Function GetMovieAwards(ByVal MovieTitle As String, ByVal ProductionYear As String, ByVal IsEpisode As Boolean) As clsCCVAwards
        Dim dt As DataTable
        Dim sqlCommand As String

        MovieTitle = MovieTitle.Trim

        If IsEpisode = False Then
            sqlCommand = "SELECT * FROM Awards WHERE MovieTitle = '" & ReplaceApos(MovieTitle) & "'"
            ' An empty year or "0" adds no year condition, so every award row with that title is
            ' returned.
            If ProductionYear <> "" And ProductionYear <> "0" Then
                ' ProductionYear is a string, so the subtraction and addition convert it to a
                ' number and it must be numeric here. For ProductionYear "1999" the filter keeps
                ' rows with MovieYear 1999, rows whose MovieYear is NULL, 0 or equal to Year and
                ' whose Year lies from 1998 to 2001, and rows with Year 0.
                sqlCommand = sqlCommand & " AND (((MovieYear = " & ProductionYear & ") OR ((Year BETWEEN " & ProductionYear - 1 & " AND " & ProductionYear + 2 & ") AND (MovieYear IS NULL OR MovieYear = 0 OR Year = MovieYear)) OR Year = 0))"
            End If
            sqlCommand = sqlCommand & " ORDER BY Award, Category, Year, Nominee"
            dt = mDB.OpenRecordSet(sqlCommand)
        Else
            sqlCommand = "SELECT * FROM Awards WHERE MovieTitle = '" & ReplaceApos(MovieTitle) & "'"
            ' Wildcards on both sides mean any nominee text that contains the value matches.
            sqlCommand = sqlCommand & " AND Nominee LIKE '%" & ReplaceApos(ProductionYear) & "%'"
            sqlCommand = sqlCommand & " ORDER BY Award, Category, Year, Nominee"
            dt = mDB.OpenRecordSet(sqlCommand)
        End If

        ' The colon retry applies only to movies; an episode lookup returns whatever the first
        ' query found, even when empty.
        If dt.Rows.Count = 0 And IsEpisode = False Then
            If MovieTitle.IndexOf(":") <> -1 Then
                'Remove the subtitle after the : and retry
                MovieTitle = MovieTitle.Substring(0, MovieTitle.IndexOf(":")).Trim
                ' Same query shape as the first attempt, now with the shortened title, e.g.
                ' "Alien: Resurrection" becomes "Alien".
                sqlCommand = "SELECT * FROM Awards WHERE MovieTitle = '" & ReplaceApos(MovieTitle) & "'"
                If ProductionYear <> "" And ProductionYear <> "0" Then
                    sqlCommand = sqlCommand & " AND (((MovieYear = " & ProductionYear & ") OR ((Year BETWEEN " & ProductionYear - 1 & " AND " & ProductionYear + 2 & ") AND (MovieYear IS NULL OR MovieYear = 0 OR Year = MovieYear)) OR Year = 0))"
                End If
                sqlCommand = sqlCommand & " ORDER BY Award, Category, Year, Nominee"
                dt = mDB.OpenRecordSet(sqlCommand)
            End If
        End If


        ' An empty filter name and birth year 0 make FillAwardCollection keep every row.
        Return FillAwardCollection(dt, "", 0)

    End Function

#Region "Crew"


    ''' <summary>
    ''' Builds a new list on each call from the keys of mDB.CrewMapping, in that dictionary's
    ''' enumeration order.
    ''' </summary>
    Public Function GetCrewTypes() As List(Of String)
        Dim retVal As List(Of String) = New List(Of String)
        Dim key As String

        For Each key In mDB.CrewMapping.Keys
            retVal.Add(key)
        Next

        Return retVal

    End Function

    Public Function GetDPCrewTypes() As Dictionary(Of String, String)

        Return CrewType

    End Function
#End Region

#Region "Media"

    ''' <summary>
    ''' Distinct non-empty Medium values from Profiles, sorted, are cached in mMediaTypes on the
    ''' first call; later calls return that same list instance until ReloadMediaTypes clears it.
    ''' </summary>
    Public Function GetMediaTypes() As List(Of String)
        Dim dt As DataTable

        If mMediaTypes Is Nothing Then
            mMediaTypes = New List(Of String)

            dt = OpenRecordSet("SELECT DISTINCT Medium FROM Profiles WHERE Medium <> '' ORDER BY 1")
            For Each r As DataRow In dt.Rows
                mMediaTypes.Add(r("Medium").ToString)
            Next

        End If

        Return mMediaTypes

    End Function

    ''' <summary>
    ''' Setting the cache to Nothing makes the next GetMediaTypes query the Profiles table again.
    ''' </summary>
    Public Sub ReloadMediaTypes()

        mMediaTypes = Nothing

    End Sub

    ''' <summary>
    ''' When the UseProfilerColTypes setting is on (read with True as the default) the list starts
    ''' with Owned, Ordered and WishList, then gets each distinct ColType from Profiles not already
    ''' present. The Contains check is case-sensitive, so a stored "owned" would still be added as a
    ''' separate entry.
    ''' </summary>
    Public Function GetCollectionTypes() As List(Of String)
        Dim dt As DataTable
        Dim sCollectionType As String

        If mCollectionTypes Is Nothing Then
            mCollectionTypes = New List(Of String)

            If LoadReadBoolDatabaseSetting("UseProfilerColTypes", True) = True Then
                mCollectionTypes.Add("Owned")
                mCollectionTypes.Add("Ordered")
                mCollectionTypes.Add("WishList")
            End If


            dt = OpenRecordSet("SELECT DISTINCT ColType FROM Profiles WHERE ColType <> '' ORDER BY 1")
            For Each r As DataRow In dt.Rows
                sCollectionType = r("ColType").ToString
                If mCollectionTypes.Contains(sCollectionType) = False Then
                    mCollectionTypes.Add(sCollectionType)
                End If
            Next

        End If

        Return mCollectionTypes

    End Function

    ''' <summary>
    ''' Setting the cache to Nothing makes the next GetCollectionTypes rebuild the list, including
    ''' rereading the UseProfilerColTypes setting.
    ''' </summary>
    Public Sub ReloadCollectionTypes()

        mCollectionTypes = Nothing

    End Sub

#End Region

#Region "SQLQueries"

    ''' <summary>
    ''' Builds a fresh collection on each call from every SQLQueries row, in name order; a NULL
    ''' IsFilter leaves the clsCCVSQLQuery default in place.
    ''' </summary>
    Public Function GetSQLQueries() As clsCCVSQLQueries
        Dim SQLQueries As clsCCVSQLQueries
        Dim dt As DataTable
        Dim SQLQuery As clsCCVSQLQuery

        SQLQueries = New clsCCVSQLQueries

        dt = mDB.OpenRecordSet("SELECT * FROM SQLQueries ORDER BY Name")

        For Each r As DataRow In dt.Rows
            SQLQuery = New clsCCVSQLQuery
            SQLQuery.Name = r("Name").ToString
            SQLQuery.Statement = r("SQLStatement").ToString

            If Not IsDBNull(r("IsFilter")) Then
                SQLQuery.IsFilter = CBool(r("IsFilter"))
            End If

            SQLQueries.AddSQLQuery(SQLQuery)
        Next

        Return SQLQueries

    End Function

#End Region

#Region "Awards"


    ''' <summary>
    ''' An empty Person returns an empty collection without querying. Otherwise the name is first
    ''' mapped through GetCommonName so an alias finds awards stored under the common name. The LIKE
    ''' query is broad, matching any Nominee that contains the text, and FillAwardCollection then
    ''' keeps only rows with a nominee whose name part matches exactly. BirthYear 0 becomes "0",
    ''' which GetCommonName treats as no birth year.
    ''' </summary>
    Public Function FindAwardsForPerson(ByVal Person As String, ByVal BirthYear As Integer) As clsCCVAwards

        Dim Awards As clsCCVAwards
        Dim dt As DataTable
        Dim sqlCommand As String

        If Person = "" Then Return New clsCCVAwards

        Person = GetCommonName(Person.Trim, CStr(BirthYear))

        sqlCommand = "SELECT * FROM Awards WHERE Nominee LIKE '%" & ReplaceApos(Person) & "%'"
        sqlCommand = sqlCommand & " ORDER BY Award, Category, Year"
        dt = mDB.OpenRecordSet(sqlCommand)

        Awards = FillAwardCollection(dt, Person, BirthYear)

        Return Awards
    End Function

    Public Function FindAwardsByYear(ByVal AwardName As String, ByVal Year As Integer) As clsCCVAwards
        Dim Awards As clsCCVAwards
        Dim dt As DataTable
        Dim sqlCommand As String

        ' Exact match on award name and year, sorted by category, movie title and nominee.
        sqlCommand = "SELECT * FROM Awards WHERE Award = '" & ReplaceApos(AwardName) & "' AND Year = " & CStr(Year) & " ORDER BY Category, MovieTitle, Nominee"
        dt = mDB.OpenRecordSet(sqlCommand)

        ' No filter is applied, so every returned row becomes an award.
        Awards = FillAwardCollection(dt, "", 0)

        Return Awards
    End Function

    ''' <summary>
    ''' Builds one award per row, with the nominees and song title taken from the Nominee column. An empty
    ''' FilterName keeps every row, and NULL Year, Won or MovieYear leave the award's defaults.
    ''' </summary>
    Private Function FillAwardCollection(ByRef AwardDataTable As DataTable, ByVal FilterName As String, ByVal FilterBirthYear As Integer) As clsCCVAwards

        Dim Awards As clsCCVAwards
        Dim Award As clsCCVAward
        Dim sNominee As String
        Dim iBirthYear As Integer
        Dim r As DataRow
        Dim regex As Text.RegularExpressions.Regex
        Dim m As Text.RegularExpressions.Match

        Awards = New clsCCVAwards

        For Each r In AwardDataTable.Rows
            Award = New clsCCVAward
            Award.AwardName = r("Award").ToString
            If Not IsDBNull(r("Year")) Then Award.AwardYear = CInt(r("Year"))
            Award.Category = r("Category").ToString
            If Not IsDBNull(r("Won")) Then Award.HasWon = CBool(r("Won"))
            Award.MovieTitle = r("MovieTitle").ToString
            If Not IsDBNull(r("MovieYear")) Then Award.MovieYear = CInt(r("MovieYear"))
            If r("Nominee").ToString <> "" Then Award.AddNominee(r("Nominee").ToString, True)

            ' A non-empty FilterName keeps an award only when at least one of its nominees matches
            ' by name and birth year.
            If FilterName <> "" Then
                ' Splits a nominee such as "John Smith (1950)" into name "John Smith" in group 1
                ' and "1950" in group 3; without a trailing parenthesis the whole text is the name
                ' and group 3 is empty.
                regex = New Text.RegularExpressions.Regex("(.*?)( \((.*?)\))?$")
                For Each sNominee In Award.Nominees
                    m = regex.Match(sNominee)
                    Dim sName As String = m.Groups(1).Value
                    Dim sBirthYear As String = m.Groups(3).Value
                    ' Reset for each nominee; TryParse leaves 0 when the year group is empty or
                    ' not a number.
                    iBirthYear = 0
                    Integer.TryParse(sBirthYear, iBirthYear)
                    ' A zero birth year on either side acts as a wildcard: filter 1950 accepts
                    ' nominee years 1950 or 0, and filter 0 accepts any year. The name must equal
                    ' FilterName exactly, including case.
                    If sName = FilterName AndAlso (FilterBirthYear = 0 Or iBirthYear = 0 Or FilterBirthYear = iBirthYear) Then
                        Awards.AddAward(Award)
                        ' Leaving the inner loop after the first match adds the award once, even
                        ' when several of its nominees match.
                        Exit For
                    End If
                Next
            Else
                Awards.AddAward(Award)
            End If
        Next

        Return Awards
    End Function


#End Region

#Region "Translation"

    ''' <summary>
    ''' Loaded once from the Translation table into mTranslation, keyed by OriginalString;
    ''' Dictionary.Add throws if two rows share an OriginalString. Assigning the property replaces
    ''' the cache, and assigning Nothing makes the next read load from the table again.
    ''' </summary>
    Public Property Translation() As Dictionary(Of String, String)
        Get
            Dim dt As DataTable

            If IsNothing(mTranslation) Then
                mTranslation = New Dictionary(Of String, String)
                dt = OpenRecordSet("SELECT * FROM [Translation] ORDER BY OriginalString")
                For Each r As DataRow In dt.Rows
                    mTranslation.Add(r("OriginalString").ToString, r("UserString").ToString)
                Next
            End If

            Return mTranslation
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mTranslation = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the whole table: every existing row is deleted first, then each DataTable row is
    ''' written with column 0 as the original and column 1 as the user string.
    ''' </summary>
    Public Sub SaveTranslation(ByRef translations As System.Data.DataTable)

        mDB.ExecuteSQL("DELETE FROM [Translation]")
        For Each r As DataRow In translations.Rows
            'Make sure the strings differ (ignoring case)
            If r(1).ToString.ToLower <> r(0).ToString.ToLower Then
                mDB.ExecuteSQL("INSERT INTO [Translation] (OriginalString, UserString) VALUES ('" & _
                               ReplaceApos(r(0).ToString) & _
                               "', '" & _
                               ReplaceApos(r(1).ToString) & _
                               "')")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same delete-then-insert behaviour as the DataTable overload, taking each key as the original
    ''' and each value as the user string.
    ''' </summary>
    Public Sub SaveTranslation(ByRef dic As System.Collections.Generic.Dictionary(Of String, String))


        mDB.ExecuteSQL("DELETE FROM [Translation]")
        For Each kvp As KeyValuePair(Of String, String) In dic
            'Make sure the strings differ (ignoring case)
            If kvp.Key.ToLower <> kvp.Value.ToLower Then
                mDB.ExecuteSQL("INSERT INTO [Translation] (OriginalString, UserString) VALUES ('" & _
                               ReplaceApos(kvp.Key) & _
                               "', '" & _
                               ReplaceApos(kvp.Value) & _
                               "')")
            End If
        Next

    End Sub
#End Region

#Region "Exchange Rates"

    ''' <summary>
    ''' Deletes all stored rates, then inserts each one with its date formatted as yyyy-MM-dd and
    ''' its value converted with CStr.
    ''' </summary>
    Public Sub SaveExchangeRates(ByVal Rates As List(Of ExchangeRate))

        mDB.ExecuteSQL("DELETE FROM CurrencyRates")

        For Each r As ExchangeRate In Rates
            mDB.ExecuteSQL("INSERT INTO CurrencyRates " & _
                           "(ExchangeDate, CurrencyID_from, CurrencyID_to, ConversionValue) VALUES " & _
                           "('" & r.ExchangeDate.ToString("yyyy-MM-dd") & "', '" & _
                           ReplaceApos(r.Currency_From) & "', '" & _
                           ReplaceApos(r.Currency_To) & "', '" & _
                           CStr(r.ConversionValue) & "')")
        Next

        ' Called only after all inserts, so the reload sees the complete new set of rates.
        ReloadExchangeRates()

    End Sub

#End Region

#Region "Import Methods"

    ''' <summary>
    ''' Each import method passes its argument to the matching _intern method unchanged.
    ''' </summary>
    Public Sub ImportProfiler3XML(ByVal FilePath As String)

        ImportProfiler3XML_intern(FilePath)

    End Sub

    Public Sub ImportMyMoviesXML(ByVal FilePath As String)

        ImportMyMoviesXML_intern(FilePath)

    End Sub

    Public Sub ImportSingleProfiler3XML(ByVal XML As String)

        ImportSingleProfiler3XML_intern(XML)

    End Sub

    Public Function CreateCCVProfileFromProfilerXML(ByVal XML As String) As clsCCVProfile

        ' The public entry always passes True as the second argument to the internal builder.
        Return CreateCCVProfileFromProfilerXML_intern(XML, True)

    End Function


    Public Sub ImportTables(ByVal FilePath As String)

        ImportTables_Intern(FilePath)

    End Sub

    Public Sub ImportTranslation(ByVal FilePath As String)

        ImportTranslation_intern(FilePath)

    End Sub

    Public Sub ImportTVData(ByVal FilePath As String)

        ImportTVData_intern(FilePath)

    End Sub

    Public Sub ImportAward(ByVal FilePath As String)

        ImportAward_intern(FilePath)

    End Sub

    Public Sub ImportSQLQueries(ByVal FilePath As String)

        ImportSQLQueries_intern(FilePath)

    End Sub

    Public Sub ImportAliases(ByVal FilePath As String)

        ImportAliases_intern(FilePath)

    End Sub

    Public Sub ImportIMDbData(ByVal FilePath As String)

        ImportIMDbData_intern(FilePath)

    End Sub

    Public Sub ImportExchangeRates(ByVal FilePath As String)

        ImportExchangeRates_intern(FilePath)

    End Sub

#End Region

#Region "Export Methods"

    Public Sub ExportTranslation(ByVal FilePath As String)

        ExportTranslation_intern(FilePath)

    End Sub

    ''' <summary>
    ''' Overloads without a profile list export everything from mDB.GetProfiles; this one turns off
    ''' awards, additional infos, covers and episodes.
    ''' </summary>
    Public Sub ExportProfiler3(ByVal FilePath As String)

        ExportProfiles_intern(FilePath, mDB.GetProfiles, CCVExportType.Profiler3, False, False, False, False)

    End Sub

    Public Sub ExportProfiler3(ByVal FilePath As String, ByVal bIncludeAwards As Boolean, ByVal bIncludeAdditionalInfos As Boolean, ByVal bIncludeCovers As Boolean, ByVal bIncludeEpisodes As Boolean)

        ExportProfiles_intern(FilePath, mDB.GetProfiles, CCVExportType.Profiler3, bIncludeAwards, bIncludeAdditionalInfos, bIncludeCovers, bIncludeEpisodes)

    End Sub

    Public Sub ExportProfiler3(ByVal FilePath As String, ByVal Profiles As clsCCVProfiles, ByVal bIncludeAwards As Boolean, ByVal bIncludeAdditionalInfos As Boolean, ByVal bIncludeCovers As Boolean, ByVal bIncludeEpisodes As Boolean)

        ExportProfiles_intern(FilePath, Profiles, CCVExportType.Profiler3, bIncludeAwards, bIncludeAdditionalInfos, bIncludeCovers, bIncludeEpisodes)

    End Sub


    ''' <summary>
    ''' Profiler2 exports always pass False for all four include flags, in both overloads.
    ''' </summary>
    Public Sub ExportProfiler2(ByVal FilePath As String)

        ExportProfiles_intern(FilePath, mDB.GetProfiles, CCVExportType.Profiler2, False, False, False, False)

    End Sub

    Public Sub ExportProfiler2(ByVal FilePath As String, ByVal Profiles As clsCCVProfiles)

        ExportProfiles_intern(FilePath, Profiles, CCVExportType.Profiler2, False, False, False, False)

    End Sub

    ''' <summary>
    ''' Viewer exports always include awards, additional infos and episodes; covers are off here and
    ''' follow bIncludeCovers in the other overloads.
    ''' </summary>
    Public Sub ExportViewer(ByVal FilePath As String)

        ExportProfiles_intern(FilePath, mDB.GetProfiles, CCVExportType.Viewer, True, True, False, True)

    End Sub

    Public Sub ExportViewer(ByVal FilePath As String, ByVal bIncludeCovers As Boolean)

        ExportProfiles_intern(FilePath, mDB.GetProfiles, CCVExportType.Viewer, True, True, bIncludeCovers, True)

    End Sub

    Public Sub ExportViewer(ByVal FilePath As String, ByVal Profiles As clsCCVProfiles, ByVal bIncludeCovers As Boolean)

        ExportProfiles_intern(FilePath, Profiles, CCVExportType.Viewer, True, True, bIncludeCovers, True)

    End Sub

    ''' <summary>
    ''' Lets the caller pick the export type; this overload turns off all four include flags.
    ''' </summary>
    Public Sub ExportProfiles(ByVal FilePath As String, ByVal ExportType As CCVExportType)

        ExportProfiles_intern(FilePath, mDB.GetProfiles, ExportType, False, False, False, False)

    End Sub

    Public Sub ExportProfiles(ByVal FilePath As String, ByVal ExportType As CCVExportType, ByVal bIncludeAwards As Boolean, ByVal bIncludeAdditionalInfos As Boolean, ByVal bIncludeCovers As Boolean, ByVal bIncludeEpisodes As Boolean)

        ExportProfiles_intern(FilePath, mDB.GetProfiles, ExportType, bIncludeAwards, bIncludeAdditionalInfos, bIncludeCovers, bIncludeEpisodes)

    End Sub

    Public Sub ExportProfiles(ByVal FilePath As String, ByVal ExportType As CCVExportType, ByVal Profiles As clsCCVProfiles, ByVal bIncludeAwards As Boolean, ByVal bIncludeAdditionalInfos As Boolean, ByVal bIncludeCovers As Boolean, ByVal bIncludeEpisodes As Boolean)

        ExportProfiles_intern(FilePath, Profiles, ExportType, bIncludeAwards, bIncludeAdditionalInfos, bIncludeCovers, bIncludeEpisodes)

    End Sub
  
    ''' <summary>
    ''' Collects the SeriesID of every show from mDB.GetTVShows so the whole TV collection is
    ''' exported, with False as the final argument.
    ''' </summary>
    Public Sub ExportTVCollection(ByVal FilePath As String, ByVal IncludePersonalInfo As Boolean)
        Dim SeriesIDs As List(Of String)
        Dim Show As clsCCVTVShow

        SeriesIDs = New List(Of String)
        For Each Show In mDB.GetTVShows
            SeriesIDs.Add(Show.SeriesID)
        Next

        ExportTVCollection_intern(FilePath, SeriesIDs, IncludePersonalInfo, False)

    End Sub

    ''' <summary>
    ''' Exports only the given series, also with False as the final argument.
    ''' </summary>
    Public Sub ExportTVCollection(ByVal FilePath As String, ByVal SeriesIDs As List(Of String), ByVal IncludePersonalInfo As Boolean)

        ExportTVCollection_intern(FilePath, SeriesIDs, IncludePersonalInfo, False)

    End Sub

    Public Sub ExportTVCollectionForAndroid(ByVal FilePath As String)

        ' Passes Nothing for the series list, with personal info and the final argument both True.
        ExportTVCollection_intern(FilePath, Nothing, True, True)

    End Sub

    Public Sub ExportDatabaseTables(ByVal FilePath As String, ByVal IncludeCovers As Boolean, ByVal IncludeHeadshots As Boolean)

        ExportDatabaseTables_intern(FilePath, IncludeCovers, IncludeHeadshots)

    End Sub

    Public Sub ExportAwards(ByVal FilePath As String, ByVal AwardName As String)

        ExportAwards_intern(FilePath, AwardName)

    End Sub

    Public Sub ExportSQLQueries(ByVal FilePath As String)

        ExportSQLQueries_intern(FilePath)

    End Sub

    Public Sub ExportSQLQueries(ByVal FilePath As String, ByVal SQLQueries As clsCCVSQLQueries)

        ExportSQLQueries_intern(FilePath, SQLQueries)

    End Sub

    Public Sub ExportAliases(ByVal FilePath As String)

        ExportAliases_intern(FilePath)

    End Sub

    Public Sub ExportAdditionalInfos(ByVal FilePath As String)

        ' An empty InfoName is passed here, while ExportAdditionalInfo passes the one name it was
        ' given.
        ExportAdditionalInfos_intern(FilePath, "")

    End Sub

    Public Sub ExportAdditionalInfo(ByVal FilePath As String, ByVal InfoName As String)

        ExportAdditionalInfos_intern(FilePath, InfoName)

    End Sub

    Public Sub ExportExchangeRates(ByVal FilePath As String)

        ExportExchangeRates_intern(FilePath)

    End Sub

#End Region

#Region "Miscellaneous Database functions"

    Public Function GetCastFromXML(ByVal CastNode As XmlNode) As clsCCVCredits

        ' Always passes True as the second argument to GetCastFromXML_intern.
        Return GetCastFromXML_intern(CastNode, True)

    End Function

    Public Function GetCrewFromXML(ByVal CrewNode As XmlNode) As clsCCVCredits

        Return GetCrewFromXML_intern(CrewNode)

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Built once from the Alias table. Keys are the lowercased AliasName, a pipe and the birth
    ''' year, with an empty BirthYear stored as "0"; alias "Bob Smith" with no birth year becomes
    ''' "bob smith|0". Values are the CommonName. Dictionary.Add throws on a repeated key. Assigning
    ''' Nothing forces a reload on the next read.
    ''' </summary>
    Public Property CrossLinks() As Dictionary(Of String, String)
        Get
            If mCrosslinks Is Nothing Then
                mCrosslinks = New Dictionary(Of String, String)

                Dim dt As DataTable = mDB.OpenRecordSet("SELECT * FROM Alias")
                For Each r As DataRow In dt.Rows
                    Dim sBirthYear As String
                    sBirthYear = r("BirthYear").ToString
                    If sBirthYear = "" Then
                        sBirthYear = "0"
                    End If
                    mCrosslinks.Add(LCase(r("AliasName").ToString) & "|" & sBirthYear, r("CommonName").ToString)
                Next
            End If

            Return mCrosslinks
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mCrosslinks = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same key format as CrossLinks, so name case is ignored but the birth year must
    ''' match exactly: an alias stored with 1950 is not found when BirthYear is "" or "0". Names
    ''' with no entry come back unchanged, keeping the caller's casing.
    ''' </summary>
    Public Function GetCommonName(ByVal Name As String, ByVal BirthYear As String) As String
        If BirthYear = "" Then BirthYear = "0"

        If CrossLinks.ContainsKey(LCase(Name) & "|" & BirthYear) Then Return CrossLinks.Item(LCase(Name) & "|" & BirthYear)

        Return Name

    End Function

    ''' <summary>
    ''' Loaded once from Currencies, keyed by CurrencyID in ID order; RereadCurrencies clears the
    ''' cache.
    ''' </summary>
    Public ReadOnly Property Currencies() As Dictionary(Of String, clsCCVCurrency)
        Get
            Dim Currency As clsCCVCurrency
            Dim dt As DataTable

            If IsNothing(mCurrencies) Then
                mCurrencies = New Dictionary(Of String, clsCCVCurrency)
                dt = OpenRecordSet("SELECT * FROM Currencies ORDER BY CurrencyID")
                For Each r As DataRow In dt.Rows
                    Currency = New clsCCVCurrency
                    Currency.ID = r("CurrencyID").ToString
                    Currency.Name = r("CurrencyName").ToString
                    Currency.Symbol = r("CurrencySymbol").ToString
                    mCurrencies.Add(Currency.ID, Currency)
                Next
            End If

            Return mCurrencies
        End Get
    End Property

    ''' <summary>
    ''' Returns False without writing when the ID is already known.
    ''' </summary>
    Public Function AddCurrency(ByVal ID As String, ByVal Name As String, ByVal Symbol As String) As Boolean
        Dim Currency As clsCCVCurrency

        ' Reading Currencies here also loads the cache before the insert, so the Add below updates
        ' the loaded dictionary instead of a later load already containing the new row and the Add
        ' throwing on the duplicate key.
        If Currencies.ContainsKey(ID) Then Return False

        ExecuteSQL("INSERT INTO Currencies (CurrencyID, CurrencyName, CurrencySymbol) VALUES ('" & ReplaceApos(ID) & "', '" & ReplaceApos(Name) & "', '" & ReplaceApos(Symbol) & "')")
        Currency = New clsCCVCurrency
        Currency.ID = ID
        Currency.Name = Name
        Currency.Symbol = Symbol
        Currencies.Add(ID, Currency)

        Return True
    End Function

    Public Sub RereadCurrencies()

        mCurrencies = Nothing

    End Sub

    ''' <summary>
    ''' Built once from the distinct CaseType values in Profiles; the query has no ORDER BY, so list
    ''' order follows the rows the database returns.
    ''' </summary>
    Public Property CaseTypes() As List(Of String)
        Get
            Dim dt As DataTable
            Dim s As String

            If IsNothing(mCaseTypes) Then
                mCaseTypes = New List(Of String)
                dt = mDB.OpenRecordSet("SELECT DISTINCT CaseType FROM Profiles")
                For Each r As DataRow In dt.Rows
                    s = r("CaseType").ToString
                    ' Removing ", Slip Cover" makes "Standard, Slip Cover" and "Standard" collapse
                    ' into one entry; values that become empty are skipped.
                    s = s.Replace(", Slip Cover", "")
                    If s <> "" Then
                        If mCaseTypes.Contains(s) = False Then
                            mCaseTypes.Add(s)
                        End If
                    End If
                Next
            End If

            Return mCaseTypes
        End Get
        Set(ByVal value As List(Of String))
            mCaseTypes = value
        End Set
    End Property


    ''' <summary>
    ''' Loaded once from Users, keyed by UserID; a NULL IsActive leaves the clsCCVUser default, and
    ''' RereadUsers clears the cache.
    ''' </summary>
    Public ReadOnly Property Users() As Dictionary(Of String, clsCCVUser)
        Get
            Dim User As clsCCVUser
            Dim dt As DataTable

            If IsNothing(mUsers) Then
                mUsers = New Dictionary(Of String, clsCCVUser)
                dt = OpenRecordSet("SELECT * FROM Users")
                For Each r As DataRow In dt.Rows
                    User = New clsCCVUser
                    User.Name = r("UserID").ToString
                    User.PhoneNumber = r("PhoneNumber").ToString
                    User.EmailAddress = r("EmailAddress").ToString
                    If Not IsDBNull(r("IsActive")) Then User.IsActive = CBool(r("IsActive"))
                    mUsers.Add(User.Name, User)
                Next
            End If

            Return mUsers
        End Get
    End Property

    ''' <summary>
    ''' Returns False without writing when the name is already a key; reading Users first loads the
    ''' cache, so the Add after the insert does not meet the new row twice.
    ''' </summary>
    Public Function AddUser(ByVal Name As String, ByVal PhoneNumber As String, ByVal EmailAddress As String) As Boolean
        Dim User As clsCCVUser

        If Users.ContainsKey(Name) Then Return False

        ExecuteSQL("INSERT INTO Users (UserID, PhoneNumber, EmailAddress, IsActive) VALUES ('" & ReplaceApos(Name) & "', '" & ReplaceApos(PhoneNumber) & "', '" & ReplaceApos(EmailAddress) & "', True)")
        User = New clsCCVUser
        User.Name = Name
        User.PhoneNumber = PhoneNumber
        User.EmailAddress = EmailAddress
        Users.Add(Name, User)

        Return True
    End Function

    Public Sub RereadUsers()
        mUsers = Nothing
    End Sub

    ''' <summary>
    ''' Loaded once from Retailers in name order and keyed by Name, so Dictionary.Add throws if two
    ''' rows share a name; a NULL IsActive leaves the clsCCVRetailer default.
    ''' </summary>
    Public ReadOnly Property Retailers() As Dictionary(Of String, clsCCVRetailer)
        Get
            Dim Retailer As clsCCVRetailer
            Dim dt As DataTable

            If IsNothing(mRetailers) Then
                mRetailers = New Dictionary(Of String, clsCCVRetailer)
                dt = OpenRecordSet("SELECT * FROM Retailers ORDER BY Name")
                For Each r As DataRow In dt.Rows
                    Retailer = New clsCCVRetailer
                    Retailer.Name = r("Name").ToString
                    Retailer.Type = r("Type").ToString
                    Retailer.Website = r("Website").ToString
                    If Not IsDBNull(r("IsActive")) Then Retailer.IsActive = CBool(r("IsActive"))
                    mRetailers.Add(Retailer.Name, Retailer)
                Next
            End If

            Return mRetailers
        End Get
    End Property

#End Region

End Class
