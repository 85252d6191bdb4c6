' Writes the viewer database's contents out as files, one Friend entry point per kind of data:
' translations, profiles, TV series, raw database tables, awards, SQL queries, aliases, additional
' infos and exchange rates. Most exports write an indented XML file, and a few write delimited
' text when the target extension asks for it. Archive7zTempPath picks where the XML is written: a
' temp XML file when the target ends in .7z or .zip, otherwise the target itself. Archive7z then
' packs that temp file into the requested archive and deletes it. Progress and status are reported
' through mDB's RaiseEvent methods, and data is read through mDB.OpenRecordSet or mDB's
' collections.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports SevenZip

Module modExport

#Region "Export Translation"

    ''' <summary>
    ''' Builds the translation file in memory as an XmlDocument rather than streaming it, then lets
    ''' the XmlDocument overload of Archive7z decide whether to save it plainly or compress it.
    ''' </summary>
    Friend Sub ExportTranslation_intern(FilePath As String)

        Dim xmlDoc As New XmlDocument

        ' Header einer XML-Datei schreiben
        Dim sXMLDoc As String = "<?xml version=""1.0"" encoding=""utf-8""?>"
        sXMLDoc &= "<!-- " & VersionString & " Language File Export -->"
        sXMLDoc &= "<!-- Exported: " & Now.ToString("s") & " -->"
        ' LoadXml receives the declaration, both header comments and an empty Strings root in one
        ' string, so the root node exists before any String element is appended to it.
        xmlDoc.LoadXml(sXMLDoc & "<Strings/>")

        Dim xmlRoot As XmlNode = xmlDoc.SelectSingleNode("Strings")

        Dim sUntranslated As KeyValuePair(Of String, String)
        Dim xmlElem As XmlNode

        For Each sUntranslated In mDB.Translation

            ' Only real translations are kept. An entry whose value equals its key, or whose value
            ' is empty, is skipped. For example, a value "Titel" for the key "Title" is exported
            ' as a String element with text "Titel" and an Original attribute of "Title".
            If sUntranslated.Value <> sUntranslated.Key And sUntranslated.Value <> "" Then
                xmlElem = AppendNode(xmlDoc, xmlRoot, "String", sUntranslated.Value)
                SetAttribute(xmlDoc, xmlElem, "Original", sUntranslated.Key)
            End If

        Next sUntranslated

        ' Plain extensions are saved directly to FilePath, while .7z and .zip go through a temp
        ' XML file and are compressed.
        Archive7z(xmlDoc, FilePath)
    End Sub
#End Region

#Region "Export Profiles"

    ''' <summary>
    ''' Writes the header comments, then hands the open writer to Profiles.WriteXML for the body.
    ''' The export type and the four include flags are passed through unchanged.
    ''' </summary>
    Friend Sub ExportProfiles_intern(FilePath As String, Profiles As clsCCVProfiles, ExportType As clsCCVDB.CCVExportType, bAwardsInProfilerExport As Boolean, bIncludeAdditionalInfos As Boolean, bIncludeCovers As Boolean, bIncludeEpisodes As Boolean)

        ' For .7z or .zip targets this is a temp XML path; for any other extension it is FilePath
        ' itself, and the writer produces the final file directly.
        Dim TempPath As String = Archive7zTempPath(FilePath)

        Using xmlWriter As New XmlTextWriter(TempPath, System.Text.Encoding.UTF8)

            xmlWriter.Formatting = XmlFormatting.Indented
            xmlWriter.WriteStartDocument()
            ' The header comment depends on the export type. Export types other than Profiler3,
            ' Profiler2 and Viewer get only the "Exported" comment.
            If ExportType = clsCCVDB.CCVExportType.Profiler3 Then
                xmlWriter.WriteComment(VersionString & " DVD Profiler 3 Collection Export")
            ElseIf ExportType = clsCCVDB.CCVExportType.Profiler2 Then
                xmlWriter.WriteComment(VersionString & " DVD Profiler 2 Collection Export")
            ElseIf ExportType = clsCCVDB.CCVExportType.Viewer Then
                xmlWriter.WriteComment(VersionString & " Collection Export")
            End If
            xmlWriter.WriteComment("Exported: " & Now.ToString("s"))

            Profiles.WriteXML(xmlWriter, ExportType, bAwardsInProfilerExport, bIncludeAdditionalInfos, bIncludeCovers, bIncludeEpisodes)

            xmlWriter.WriteEndDocument()
            xmlWriter.Flush()
            xmlWriter.Close()

        End Using

        ' The Using block has already closed the writer, so the temp file is complete before it is
        ' compressed. When TempPath equals FilePath, this call does nothing.
        Archive7z(FilePath, TempPath)

    End Sub

#End Region

#Region "Export TVCollection"

    ''' <summary>
    ''' Exports TV series as XML. The Android variant writes every show sorted by title and ignores
    ''' SeriesIDs, while the normal variant writes only the series whose IDs are listed, in list
    ''' order.
    ''' </summary>
    Friend Sub ExportTVCollection_intern(FilePath As String, SeriesIDs As List(Of String), IncludePersonalInfo As Boolean, ForAndroid As Boolean)

        Dim TempPath As String = Archive7zTempPath(FilePath)
        Dim xmlEncoding As Encoding = System.Text.Encoding.UTF8
        ' Encoding.UTF8 writes a byte order mark at the start of the file. New UTF8Encoding(False)
        ' writes UTF-8 without it, which is used for the Android export.
        If ForAndroid Then
            xmlEncoding = New UTF8Encoding(False)
        End If

        Using xmlWriter As New XmlTextWriter(TempPath, xmlEncoding)

            xmlWriter.Formatting = XmlFormatting.Indented
            xmlWriter.WriteStartDocument()
            xmlWriter.WriteComment(VersionString & " TVSeries Export")
            xmlWriter.WriteComment("Exported: " & Now.ToString("s"))

            Dim TVShows As New clsCCVTVShows
            If ForAndroid Then
                TVShows = mDB.GetTVShows()
                TVShows.SortByTitle(True)
            Else
                For Each SeriesID As String In SeriesIDs
                    ' The full show collection is fetched again for every ID, and ItemByID picks
                    ' one show from it. The result is added as is, so whatever ItemByID returns
                    ' for an unknown ID ends up in the list.
                    TVShows.AddTVShow(mDB.GetTVShows.ItemByID(SeriesID))
                Next
            End If
            ' The export type passed to WriteXML follows the same ForAndroid switch as the
            ' encoding and the show selection, so all three always change together.
            Dim ExportType As clsCCVDB.CCVExportType = clsCCVDB.CCVExportType.TV
            If ForAndroid Then
                ExportType = clsCCVDB.CCVExportType.Android
            End If
            TVShows.WriteXML(xmlWriter, ExportType, IncludePersonalInfo)

            xmlWriter.WriteEndDocument()
            xmlWriter.Flush()
            xmlWriter.Close()

        End Using

        Archive7z(FilePath, TempPath)

    End Sub

#End Region

#Region "Export DatabaseTables"

    ''' <summary>
    ''' Writes one child element. With IgnoreEmpty set, values that count as empty are dropped
    ''' entirely instead of being written as empty elements.
    ''' </summary>
    Friend Sub WriteXMLElement(ByRef XMLWriter As XmlTextWriter, NodeName As String, NodeValue As String, IgnoreEmpty As Boolean)

        If IgnoreEmpty Then
            ' Nothing must be turned into "" first, because the StartsWith call below would fail
            ' on a null string.
            If NodeValue Is Nothing Then
                NodeValue = ""
            End If
            ' Any value that begins with this fixed placeholder date, including one with a time
            ' part, is treated as empty.
            If NodeValue.StartsWith("1899-12-30") Then
                NodeValue = ""
            End If
            If NodeValue = "0" Then
                NodeValue = ""
            End If
            ' The comparison ignores case, so "False", "FALSE" and "false" are all dropped, as is
            ' "0". A value such as "10" or "True" is still written.
            If NodeValue.ToLower = "false" Then
                NodeValue = ""
            End If
        End If

        ' Without IgnoreEmpty, every value is written, including an empty string.
        If Not (IgnoreEmpty And NodeValue = "") Then
            XMLWriter.WriteElementString(NodeName, NodeValue)
        End If

    End Sub

    ''' <summary>
    ''' Dumps every listed table, and optionally the cover and headshot images, into one CCVDatabase
    ''' XML document. The result is compressed when the target is .7z or .zip.
    ''' </summary>
    Friend Sub ExportDatabaseTables_intern(FilePath As String, bIncludeCovers As Boolean, bIncludeHeadshots As Boolean)

        Dim TempPath As String = Archive7zTempPath(FilePath)

        Using xmlWriter As New XmlTextWriter(TempPath, System.Text.Encoding.UTF8)

            xmlWriter.Formatting = XmlFormatting.Indented
            xmlWriter.WriteStartDocument()
            xmlWriter.WriteComment(VersionString & " Tables Export")
            xmlWriter.WriteComment("Exported: " & Now.ToString("s"))

            xmlWriter.WriteStartElement("CCVDatabase")

            ' The progress maximum counts one step per exported table (33 calls below), one each
            ' for covers and headshots when they are included, and one for compression. The
            ' compression step is counted only for .7z. For example, a .7z export with covers but
            ' no headshots gives 33 + 1 + 0 + 1 = 35 steps.
            mDB.RaiseEventMaxValueSet(33 + If(bIncludeCovers, 1, 0) + If(bIncludeHeadshots, 1, 0) + If(Path.GetExtension(FilePath).ToLower = ".7z", 1, 0))

            ExportDatabaseTable(xmlWriter, "Users")
            ExportDatabaseTable(xmlWriter, "Currencies")
            ExportDatabaseTable(xmlWriter, "Retailers")
            ExportDatabaseTable(xmlWriter, "AdditionalInfo")
            ExportDatabaseTable(xmlWriter, "Alias")
            ExportDatabaseTable(xmlWriter, "AudioFormats")
            ExportDatabaseTable(xmlWriter, "Awards")
            ExportDatabaseTable(xmlWriter, "BoxSet")
            ExportDatabaseTable(xmlWriter, "CastCrew")
            ExportDatabaseTable(xmlWriter, "CurrencyRates")
            ExportDatabaseTable(xmlWriter, "DBInfo")
            ExportDatabaseTable(xmlWriter, "Discs")
            ExportDatabaseTable(xmlWriter, "Episodes")
            ExportDatabaseTable(xmlWriter, "Events")
            ExportDatabaseTable(xmlWriter, "Features")
            ExportDatabaseTable(xmlWriter, "Genres")
            ExportDatabaseTable(xmlWriter, "LoanInfo")
            ExportDatabaseTable(xmlWriter, "Locks")
            ExportDatabaseTable(xmlWriter, "MetaInfo")
            ExportDatabaseTable(xmlWriter, "Profile2Episodes")
            ExportDatabaseTable(xmlWriter, "Profiles")
            ExportDatabaseTable(xmlWriter, "PurchaseInfo")
            ExportDatabaseTable(xmlWriter, "Regions")
            ExportDatabaseTable(xmlWriter, "Reviews")
            ExportDatabaseTable(xmlWriter, "SQLQueries")
            ExportDatabaseTable(xmlWriter, "SRPInfo")
            ExportDatabaseTable(xmlWriter, "Studios")
            ExportDatabaseTable(xmlWriter, "Subtitles")
            ExportDatabaseTable(xmlWriter, "Tags")
            ExportDatabaseTable(xmlWriter, "Translation")
            ExportDatabaseTable(xmlWriter, "TVCastCrew")
            ExportDatabaseTable(xmlWriter, "TVSeries")
            ExportDatabaseTable(xmlWriter, "VideoFormat")

            ' Images are appended after all tables, inside the same CCVDatabase root element.
            If bIncludeCovers Then
                ExportDatabaseTableCovers(xmlWriter)
            End If

            If bIncludeHeadshots Then
                ExportDatabaseTableHeadshots(xmlWriter)
            End If

            xmlWriter.WriteEndElement()

            xmlWriter.WriteEndDocument()
            xmlWriter.Flush()
            xmlWriter.Close()

        End Using
        ' A .zip target is compressed here too, but only .7z reports the extra progress step,
        ' which matches how the maximum was counted above.
        Archive7z(FilePath, TempPath)
        If Path.GetExtension(FilePath).ToLower = ".7z" Then
            mDB.RaiseEventItemProcessed("")
        End If

    End Sub

    ''' <summary>
    ''' Writes one Table element holding a TableRow per record. Each non-empty column becomes a
    ''' Field element with its column name and a numeric Type code chosen by the column's .NET type.
    ''' Zero, false, null and placeholder-date values are omitted, so a reader must supply defaults
    ''' for missing fields. Each call raises exactly one ItemProcessed event.
    ''' </summary>
    Private Sub ExportDatabaseTable(ByRef XMLWriter As XmlTextWriter, TableName As String)

        mDB.RaiseEventInfo(TableName)

        ' The whole table is loaded into a DataTable before writing starts. The table name is
        ' placed inside brackets in the query text.
        Dim myDataTable As DataTable = mDB.OpenRecordSet("SELECT * FROM [" & TableName & "]")

        XMLWriter.WriteStartElement("Table")
        XMLWriter.WriteAttributeString("Name", TableName)

        Dim lCounter = 0L
        For Each R As DataRow In myDataTable.Rows
            lCounter += 1
            XMLWriter.WriteStartElement("TableRow")
            For iField As Integer = 0 To myDataTable.Columns.Count - 1
                Dim Col As DataColumn = myDataTable.Columns(iField)

                ' Each branch writes the same Field layout and differs only in the skip rule and
                ' the Type attribute. Column types that match no other case fall through to the
                ' text branch.
                Select Case Col.DataType
                    Case Type.GetType("System.Boolean")
                        ' DBNull converts to "", so the first test stops the comparison from ever
                        ' seeing a null value. A true flag is always written as the literal
                        ' "True", and false flags are left out.
                        If R(iField).ToString <> "" AndAlso (R(iField) = True Or R(iField) = 1) Then
                            XMLWriter.WriteStartElement("Field")
                            XMLWriter.WriteAttributeString("Name", Col.ColumnName)
                            XMLWriter.WriteAttributeString("Type", "1")
                            XMLWriter.WriteValue("True")
                            XMLWriter.WriteEndElement()
                        End If
                    Case Type.GetType("System.Double")
                        ' A zero or null number is skipped by comparing its string form. For
                        ' example, 0 becomes "0" and is omitted, while 2.5 is written with Type 7.
                        If R(iField).ToString <> "0" And R(iField).ToString <> "" Then
                            XMLWriter.WriteStartElement("Field")
                            XMLWriter.WriteAttributeString("Name", Col.ColumnName)
                            XMLWriter.WriteAttributeString("Type", "7")
                            XMLWriter.WriteValue(R(iField))
                            XMLWriter.WriteEndElement()
                        End If
                    Case Type.GetType("System.Int32"), Type.GetType("System.Int64")
                        If R(iField).ToString <> "0" And R(iField).ToString <> "" Then
                            XMLWriter.WriteStartElement("Field")
                            XMLWriter.WriteAttributeString("Name", Col.ColumnName)
                            XMLWriter.WriteAttributeString("Type", "4")
                            XMLWriter.WriteValue(R(iField))
                            XMLWriter.WriteEndElement()
                        End If
                    Case Type.GetType("System.DateTime")
                        ' The DBNull check must come before the comparison with the placeholder
                        ' date. Dates equal to that placeholder are skipped like nulls.
                        If Not IsDBNull(R(iField)) Then
                            If R(iField) <> #12/30/1899# Then
                                XMLWriter.WriteStartElement("Field")
                                XMLWriter.WriteAttributeString("Name", Col.ColumnName)
                                XMLWriter.WriteAttributeString("Type", "8")
                                XMLWriter.WriteValue(R(iField))
                                XMLWriter.WriteEndElement()
                            End If
                        End If
                    Case Else
                        If R(iField).ToString <> "" Then
                            XMLWriter.WriteStartElement("Field")
                            XMLWriter.WriteAttributeString("Name", Col.ColumnName)
                            XMLWriter.WriteAttributeString("Type", "10")
                            ' Line breaks are normalized from CRLF to LF. Any other value is
                            ' written as its ToString text.
                            XMLWriter.WriteValue(R(iField).ToString.Replace(vbCrLf, vbLf))
                            XMLWriter.WriteEndElement()
                        End If
                End Select

            Next
            XMLWriter.WriteEndElement()

            ' A status message is raised after every 500 rows, for example at 500, 1000 and 1500.
            ' A table with fewer rows raises none.
            If lCounter Mod 500 = 0 Then
                mDB.RaiseEventSubInfo(lCounter & " Items processed")
            End If
        Next

        XMLWriter.WriteEndElement()
        mDB.RaiseEventItemProcessed("")

    End Sub
    ''' <summary>
    ''' Embeds every .jpg in mDB.CoverPath as Base64 text. The name attribute is the file name
    ''' without its extension.
    ''' </summary>
    Private Sub ExportDatabaseTableCovers(ByRef XMLWriter As XmlTextWriter)

        mDB.RaiseEventInfo("Covers")

        XMLWriter.WriteStartElement("Covers")
        Dim lCounter = 0L
        For Each CoverFile As String In Directory.GetFiles(mDB.CoverPath, "*.jpg").ToList
            lCounter += 1
            XMLWriter.WriteStartElement("Cover")
            XMLWriter.WriteAttributeString("Name", Path.GetFileNameWithoutExtension(CoverFile))
            ' Each image is read whole into memory and encoded with InsertLineBreaks, so the
            ' Base64 text is wrapped into 76-character lines inside the element.
            XMLWriter.WriteString(Convert.ToBase64String(File.ReadAllBytes(CoverFile), Base64FormattingOptions.InsertLineBreaks))
            XMLWriter.WriteEndElement()
            ' Covers report progress every 100 files, while tables and headshots report every 500.
            If lCounter Mod 100 = 0 Then
                mDB.RaiseEventSubInfo(lCounter & " Items processed")
            End If
        Next

        XMLWriter.WriteEndElement()
        mDB.RaiseEventItemProcessed("")

    End Sub

    ''' <summary>
    ''' Works the same way as the cover export, but reads the .jpg files from mDB.HeadshotFolderPath
    ''' into a Headshots element.
    ''' </summary>
    Private Sub ExportDatabaseTableHeadshots(ByRef XMLWriter As XmlTextWriter)

        mDB.RaiseEventInfo("Headshots")

        XMLWriter.WriteStartElement("Headshots")
        Dim lCounter = 0L
        For Each HeadShotFile As String In Directory.GetFiles(mDB.HeadshotFolderPath, "*.jpg").ToList
            lCounter += 1
            XMLWriter.WriteStartElement("Headshot")
            XMLWriter.WriteAttributeString("Name", Path.GetFileNameWithoutExtension(HeadShotFile))
            XMLWriter.WriteString(Convert.ToBase64String(File.ReadAllBytes(HeadShotFile), Base64FormattingOptions.InsertLineBreaks))
            XMLWriter.WriteEndElement()

            If lCounter Mod 500 = 0 Then
                mDB.RaiseEventSubInfo(lCounter & " Items processed")
            End If

        Next

        XMLWriter.WriteEndElement()
        mDB.RaiseEventItemProcessed("")

    End Sub

#End Region

#Region "Export Awards"

    ''' <summary>
    ''' Exports the award records of one award, or of all awards when AwardName is empty. The format
    ''' is nested XML, or pipe-separated text when the extension is exactly ".txt" or ".csv".
    ''' </summary>
    Friend Sub ExportAwards_intern(FilePath As String, AwardName As String)

        Dim myDataTable As DataTable
        ' The nesting below depends on this ordering: rows of the same award and year, and then of
        ' the same category, must be adjacent.
        If AwardName <> "" Then
            myDataTable = mDB.OpenRecordSet("SELECT * FROM Awards WHERE Award = '" & ReplaceApos(AwardName) & "' ORDER BY [Year], Category, MovieTitle, Nominee")
        Else
            myDataTable = mDB.OpenRecordSet("SELECT * FROM Awards ORDER BY Award, [Year], Category, MovieTitle, Nominee")
        End If

        ' The extension comparison is case-sensitive, so only lowercase ".txt" and ".csv" choose
        ' the text branch.
        If Not Path.GetExtension(FilePath) = ".txt" And Not Path.GetExtension(FilePath) = ".csv" Then
            Dim TempPath As String = Archive7zTempPath(FilePath)
            Using xmlWriter As New XmlTextWriter(TempPath, System.Text.Encoding.UTF8)

                xmlWriter.Formatting = XmlFormatting.Indented
                xmlWriter.WriteStartDocument()
                xmlWriter.WriteComment(VersionString & " Award Export")
                xmlWriter.WriteComment("Exported: " & Now.ToString("s"))

                xmlWriter.WriteStartElement("Awards")

                ' These hold the previous row's key values, so a new element is opened only when
                ' the grouping key changes. Each Award element holds exactly one award name and
                ' year.
                Dim sLastAward As String = ""
                Dim sLastYear As String = ""
                Dim sLastCategory As String = ""
                For Each R As DataRow In myDataTable.Rows
                    Dim bNewAward As Boolean = False
                    ' A change of award name or year closes both the open Category and the open
                    ' Award, then opens a new Award. On the first row sLastAward is still empty,
                    ' so nothing is closed yet.
                    If sLastAward <> R("Award").ToString.Trim Or sLastYear <> R("Year").ToString Then
                        If sLastAward <> "" Then
                            xmlWriter.WriteEndElement()
                            xmlWriter.WriteEndElement()
                        End If
                        xmlWriter.WriteStartElement("Award")
                        xmlWriter.WriteAttributeString("Name", R("Award").ToString.Trim)
                        xmlWriter.WriteAttributeString("Year", R("Year").ToString)
                        bNewAward = True
                    Else
                        bNewAward = False
                    End If
                    ' A new award always needs a new Category. Its old Category was already closed
                    ' above, so only a category change within the same award closes one here. For
                    ' example, the rows (A,2000,X), (A,2000,Y), (A,2001,X) produce Award A/2000
                    ' holding X and then Y, followed by Award A/2001 holding X.
                    If sLastCategory <> R("Category").ToString.Trim Or bNewAward Then
                        If Not bNewAward Then
                            xmlWriter.WriteEndElement()
                        End If
                        xmlWriter.WriteStartElement("Category")
                        xmlWriter.WriteAttributeString("Name", R("Category").ToString.Trim)
                    End If
                    xmlWriter.WriteStartElement("Movie")
                    Dim sMovieTitle = R("MovieTitle").ToString.Trim
                    ' This placeholder title is exported as an empty Name attribute.
                    If sMovieTitle = "[no specific film title]" Then
                        sMovieTitle = ""
                    End If
                    xmlWriter.WriteAttributeString("Name", sMovieTitle)
                    ' The movie's own year is written only when it is numeric, not zero, and
                    ' different from the award year. For example, award year 2001 with movie year
                    ' 2000 writes Year="2000", while a movie year of 2001 writes nothing.
                    If IsNumeric(R("MovieYear").ToString) Then
                        If R("MovieYear").ToString <> "0" And R("MovieYear").ToString <> R("Year").ToString Then
                            xmlWriter.WriteAttributeString("Year", R("MovieYear").ToString)
                        End If
                    End If
                    ' Won="True" appears only for winners; the attribute is left out for nominees
                    ' who did not win.
                    If R("Won") Then
                        xmlWriter.WriteAttributeString("Won", "True")
                    End If
                    If R("Nominee").ToString <> "" Then
                        xmlWriter.WriteValue(R("Nominee").ToString)
                    End If
                    xmlWriter.WriteEndElement()

                    sLastAward = R("Award").ToString.Trim
                    sLastYear = R("year").ToString
                    sLastCategory = R("Category").ToString.Trim
                Next

                ' After the loop, the last Category and Award are still open and are closed before
                ' the root element. With no rows at all, only the empty root is written.
                If sLastAward <> "" Then
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndElement()
                End If
                xmlWriter.WriteEndElement()

                xmlWriter.Flush()
                xmlWriter.Close()

            End Using
            Archive7z(FilePath, TempPath)

        Else
            ' Textexport (separated by |)
            Dim sw As New StreamWriter(FilePath, False, System.Text.Encoding.Default)
            sw.WriteLine("Original Title|English Title|Sort Title|Year|Country|Award|Category|Winner?|Nominee(s)|MovieYear")

            For Each R As DataRow In myDataTable.Rows
                ' The line has ten fields, matching the header. English Title, Sort Title, Country
                ' and Winner stay empty unless the row won, in which case Winner holds "X". This
                ' file is written directly and is never compressed.
                Dim sLine As String = R("MovieTitle").ToString.Trim & "|||" & R("Year").ToString & "||" & R("Award").ToString.Trim & "|" & R("Category").ToString.Trim & "|"
                If R("Won") Then
                    sLine &= "X"
                End If
                sLine &= "|" & R("Nominee").ToString.Trim & "|" & R("MovieYear").ToString
                sw.WriteLine(sLine)
            Next

            sw.Close()

        End If

    End Sub

#End Region

#Region "Export SQLQueries"

    ''' <summary>
    ''' Exports every query the database holds by delegating to the overload below.
    ''' </summary>
    Friend Sub ExportSQLQueries_intern(FilePath As String)

        ExportSQLQueries_intern(FilePath, mDB.GetSQLQueries)

    End Sub
    ''' <summary>
    ''' Writes the given queries as SQLQuery elements. Name and statement are always written, even
    ''' when empty.
    ''' </summary>
    Friend Sub ExportSQLQueries_intern(FilePath As String, SQLQueries As clsCCVSQLQueries)

        Dim TempPath As String = Archive7zTempPath(FilePath)
        Using xmlWriter As New XmlTextWriter(TempPath, System.Text.Encoding.UTF8)

            xmlWriter.Formatting = XmlFormatting.Indented
            xmlWriter.WriteStartDocument()
            xmlWriter.WriteComment(VersionString & " SQL Queries Export")
            xmlWriter.WriteComment("Exported: " & Now.ToString("s"))

            xmlWriter.WriteStartElement("SQLQueries")

            For Each SQLQuery As clsCCVSQLQuery In SQLQueries
                xmlWriter.WriteStartElement("SQLQuery")
                xmlWriter.WriteElementString("SQLName", SQLQuery.Name)
                xmlWriter.WriteElementString("SQLStatement", SQLQuery.Statement)
                ' IsFilter goes through the empty-value rules of WriteXMLElement, so it appears
                ' only when its string form is not empty, "0" or "false".
                WriteXMLElement(xmlWriter, "IsFilter", ConvertBooleanToString(SQLQuery.IsFilter), True)
                xmlWriter.WriteEndElement()
            Next

            xmlWriter.WriteEndElement()

            xmlWriter.WriteEndDocument()
            xmlWriter.Flush()
            xmlWriter.Close()

        End Using

        Archive7z(FilePath, TempPath)

    End Sub

#End Region

#Region "Export Aliases"

    ''' <summary>
    ''' Exports aliases either as XML grouped by common name and birth year, or, for a ".txt"
    ''' target, as semicolon-separated lines.
    ''' </summary>
    Friend Sub ExportAliases_intern(FilePath As String)

        If Not Path.GetExtension(FilePath) = ".txt" Then

            Dim TempPath As String = Archive7zTempPath(FilePath)
            Using xmlWriter As New XmlTextWriter(TempPath, System.Text.Encoding.UTF8)
                xmlWriter.Formatting = XmlFormatting.Indented
                xmlWriter.WriteStartDocument()
                xmlWriter.WriteComment(VersionString & " Alias Export")
                xmlWriter.WriteComment("Exported: " & Now.ToString("s"))
                xmlWriter.WriteStartElement("Aliases")

                ' Each distinct pair of common name and birth year becomes one Common element.
                ' People who share a name but have different birth years therefore stay separate.
                Dim myDataTable As DataTable = mDB.OpenRecordSet("SELECT DISTINCT CommonName, BirthYear FROM Alias ORDER BY CommonName, BirthYear")
                For Each rowCommon As DataRow In myDataTable.Rows
                    xmlWriter.WriteStartElement("Common")
                    xmlWriter.WriteAttributeString("Name", rowCommon("CommonName").ToString)

                    ' A birth year of 0 or empty is left out of the Common element.
                    If rowCommon("BirthYear").ToString <> "" And rowCommon("BirthYear").ToString <> "0" Then
                        xmlWriter.WriteAttributeString("BirthYear", rowCommon("BirthYear").ToString)
                    End If
                    ' A second query per group fetches the aliases of exactly this name and birth
                    ' year, so the database is queried once per group.
                    Dim myDataTableAliases As DataTable = mDB.OpenRecordSet("SELECT AliasName, Comment FROM Alias WHERE CommonName = '" & ReplaceApos(rowCommon("CommonName").ToString) & "' AND BirthYear = " & rowCommon("BirthYear").ToString)
                    For Each rowAlias As DataRow In myDataTableAliases.Rows
                        xmlWriter.WriteStartElement("Alias")
                        xmlWriter.WriteAttributeString("Name", rowAlias("AliasName").ToString)
                        ' An empty Comment element is left out, and so is one whose value is "0",
                        ' "false" or starts with the placeholder date.
                        WriteXMLElement(xmlWriter, "Comment", rowAlias("Comment").ToString, True)
                        xmlWriter.WriteEndElement()
                    Next
                    xmlWriter.WriteEndElement()
                Next

                xmlWriter.WriteEndElement()

                xmlWriter.WriteEndDocument()

                xmlWriter.Flush()
                xmlWriter.Close()
            End Using

            Archive7z(FilePath, TempPath)

        Else
            ' Textexport (separated by ;)
            Dim sw As New StreamWriter(FilePath, False, System.Text.Encoding.Default)

            ' The text export is one line per alias, sorted by alias name, in the order
            ' AliasName;CommonName;Comment;BirthYear, with no header line.
            Dim myDataTable As DataTable = mDB.OpenRecordSet("SELECT * FROM Alias ORDER BY AliasName")
            For Each rowAlias As DataRow In myDataTable.Rows
                On Error Resume Next
                sw.WriteLine(rowAlias("AliasName").ToString & ";" & rowAlias("CommonName").ToString & ";" & rowAlias("Comment").ToString & ";" & rowAlias("BirthYear").ToString)
                On Error GoTo 0
            Next
            sw.Close()
        End If

    End Sub

#End Region

#Region "Export AdditionalInfos"

    ''' <summary>
    ''' Exports additional info values grouped under one AdditionalInfo element per info name. When
    ''' InfoName is empty, every info name is exported.
    ''' </summary>
    Friend Sub ExportAdditionalInfos_intern(FilePath As String, InfoName As String)

        Dim TempPath As String = Archive7zTempPath(FilePath)
        Using xmlWriter As New XmlTextWriter(TempPath, System.Text.Encoding.UTF8)

            xmlWriter.Formatting = XmlFormatting.Indented
            xmlWriter.WriteStartDocument()
            xmlWriter.WriteComment(VersionString & " Additional Infos Export")
            xmlWriter.WriteComment("Exported: " & Now.ToString("s"))

            xmlWriter.WriteStartElement("AdditionalInfos")

            Dim myDataTable As DataTable
            ' Both queries sort so that rows with the same InfoName are adjacent, which the
            ' grouping below needs.
            If InfoName = "" Then
                myDataTable = mDB.OpenRecordSet("SELECT * FROM AdditionalInfo ORDER BY InfoName, ProfileID")
            Else
                myDataTable = mDB.OpenRecordSet("SELECT * FROM AdditionalInfo WHERE InfoName = '" & ReplaceApos(InfoName) & "' ORDER BY ProfileID")
            End If

            Dim sLastInfoName As String = ""
            For Each R As DataRow In myDataTable.Rows
                ' A new group starts whenever the name changes, and the previous group is closed
                ' first. An info name that is itself empty never opens its own group, so its rows
                ' stay in whatever group is open at that point.
                If sLastInfoName <> R("InfoName").ToString Then
                    If sLastInfoName <> "" Then
                        xmlWriter.WriteEndElement()
                    End If
                    sLastInfoName = R("InfoName").ToString
                    xmlWriter.WriteStartElement("AdditionalInfo")
                    xmlWriter.WriteAttributeString("Name", sLastInfoName)
                End If
                xmlWriter.WriteStartElement("Info")
                xmlWriter.WriteAttributeString("ID", R("ProfileID").ToString)
                ' The Type attribute is written only when InfoType is not empty. The value is
                ' written as element text, and ID holds the profile ID.
                If R("InfoType").ToString <> "" Then
                    xmlWriter.WriteAttributeString("Type", R("InfoType").ToString)
                End If
                xmlWriter.WriteValue(R("InfoValue").ToString)
                xmlWriter.WriteEndElement()
            Next

            If sLastInfoName <> "" Then
                xmlWriter.WriteEndElement()
            End If

            xmlWriter.WriteEndElement()

            xmlWriter.WriteEndDocument()
            xmlWriter.Flush()
            xmlWriter.Close()

        End Using

        Archive7z(FilePath, TempPath)

    End Sub

#End Region

#Region "Export ExchangeRates"

    ''' <summary>
    ''' Exports the stored exchange rates as XML or, for a .csv target, as comma-separated text.
    ''' </summary>
    Friend Sub ExportExchangeRates_intern(FilePath As String)

        Dim sExtension As String = Path.GetExtension(FilePath).ToLower

        If sExtension <> ".csv" Then
            Dim TempPath As String = Archive7zTempPath(FilePath)

            Using xmlWriter As New XmlTextWriter(TempPath, System.Text.Encoding.UTF8)

                xmlWriter.Formatting = XmlFormatting.Indented
                xmlWriter.WriteStartDocument()
                xmlWriter.WriteComment(VersionString & " Exchange Rates Export")
                xmlWriter.WriteComment("Exported: " & Now.ToString("s"))

                xmlWriter.WriteStartElement("ExchangeRates")

                Dim sLastCurrFrom As String = ""
                Dim sLastCurrTo As String = ""

                For Each exRate As ExchangeRate In mDB.ExchangeRates

                    ' Consecutive rates with the same from and to currencies share one Currencies
                    ' element. If a pair appears again after another pair, it opens a second
                    ' Currencies element, so grouping depends on the order of mDB.ExchangeRates.
                    If exRate.Currency_From <> sLastCurrFrom Or exRate.Currency_To <> sLastCurrTo Then

                        If sLastCurrFrom <> "" Then
                            xmlWriter.WriteEndElement()
                        End If

                        sLastCurrFrom = exRate.Currency_From
                        sLastCurrTo = exRate.Currency_To

                        xmlWriter.WriteStartElement("Currencies")
                        xmlWriter.WriteAttributeString("from", sLastCurrFrom)
                        xmlWriter.WriteAttributeString("to", sLastCurrTo)

                    End If

                    xmlWriter.WriteStartElement("Rate")
                    xmlWriter.WriteAttributeString("Date", exRate.ExchangeDate.ToString("yyyy-MM-dd"))
                    ' Rates are rounded to four decimals, for example 1.234567 becomes 1.2346.
                    ' Math.Round by default rounds exact midpoints to the nearest even digit.
                    xmlWriter.WriteValue(Math.Round(exRate.ConversionValue, 4))
                    xmlWriter.WriteEndElement()
                Next

                If sLastCurrFrom <> "" Then
                    xmlWriter.WriteEndElement()
                End If

                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndDocument()

                xmlWriter.Flush()
                xmlWriter.Close()

            End Using

            Archive7z(FilePath, TempPath)

        Else
            ' Textexport
            Dim sw As New StreamWriter(FilePath, False, System.Text.Encoding.Default)

            sw.WriteLine("Date,Currency_from,Currency_to,Rate")

            For Each exRate As ExchangeRate In mDB.ExchangeRates
                sw.Write(exRate.ExchangeDate.ToString("yyyy-MM-dd") & ",")
                sw.Write(exRate.Currency_From & "," & exRate.Currency_To & ",")
                ' The invariant culture keeps "." as the decimal separator, so the rate cannot
                ' clash with the comma that separates the fields.
                sw.Write(Math.Round(exRate.ConversionValue, 4).ToString(System.Globalization.CultureInfo.InvariantCulture))
                sw.Write(vbCrLf)
            Next

            sw.Close()

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Compresses TempPath into FilePath and removes the temp file afterwards. When both paths are
    ''' the same, the file was already written in its final place and nothing happens.
    ''' </summary>
    Private Sub Archive7z(FilePath As String, TempPath As String)

        If FilePath <> TempPath Then

            mDB.RaiseEventInfo("Compressing file...")

            ' The compressor works in Globals.TempFolder. The archive format is switched to Zip
            ' only for a .zip target; otherwise the compressor's default format is used.
            Dim zip As New SevenZip.SevenZipCompressor(Globals.TempFolder)
            If Path.GetExtension(FilePath.ToLower) = ".zip" Then
                zip.ArchiveFormat = OutArchiveFormat.Zip
            End If
            zip.CompressionLevel = CompressionLevel.Ultra
            zip.CompressFiles(FilePath, TempPath)

            ' The temp file is deleted only after CompressFiles has returned, so an exception
            ' during compression leaves it in place.
            File.Delete(TempPath)

        End If

    End Sub
    ''' <summary>
    ''' This overload is for XmlDocument exports. It saves the document to a temp XML file and
    ''' compresses it for .7z and .zip targets, or saves it directly to FilePath for any other
    ''' extension.
    ''' </summary>
    Private Sub Archive7z(ByRef XMLDoc As XmlDocument, FilePath As String)

        Select Case Path.GetExtension(FilePath).ToLower

            Case ".7z", ".zip"

                Directory.CreateDirectory(TempFolder)
                ' The temp name is built the same way as in Archive7zTempPath. For example, a
                ' target "Strings.7z" gives TempFolder & "Strings.xml".
                Dim XMLPath As String = TempFolder & Path.GetFileNameWithoutExtension(FilePath) & ".xml"

                mDB.RaiseEventInfo("Saving xml...")
                XMLDoc.Save(XMLPath)

                mDB.RaiseEventInfo("Compressing file...")
                Archive7z(FilePath, XMLPath)

            Case Else

                mDB.RaiseEventInfo("Saving xml...")
                XMLDoc.Save(FilePath)

        End Select

    End Sub

    ''' <summary>
    ''' Returns the file that the export should write its XML to. For example, "Collection.7z" or
    ''' "Collection.zip" gives TempFolder &amp; "Collection.xml", and "Collection.xml" comes back
    ''' unchanged.
    ''' </summary>
    Private Function Archive7zTempPath(FilePath As String) As String

        Select Case Path.GetExtension(FilePath).ToLower

            Case ".7z", ".zip"

                ' TempFolder is joined by plain concatenation, so it must end with a path
                ' separator. It may not exist yet.
                Directory.CreateDirectory(TempFolder)
                Return TempFolder & Path.GetFileNameWithoutExtension(FilePath) & ".xml"

            Case Else

                ' Returning FilePath itself makes the later Archive7z call a no-op, because the
                ' two paths are then equal.
                Return FilePath

        End Select

    End Function


End Module
