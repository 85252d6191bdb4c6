''' <summary>
''' Round-trips TV collections, table dumps, aliases and saved SQL queries through export and
''' import, and checks how SQL runs on a .db3 file. Each test fills a source database, writes files,
''' reads them into another database made by NewDatabase and compares the results. The Series
''' constant holds two shows: one with a translated title and a credited episode, and one with no
''' translated title whose second season has an empty name.
''' </summary>
Public Class DataTests

    ''' <summary>
    ''' Cold Shore's unnamed season and its episode CS2E0 check that an empty SeasonName neither
    ''' drops the episode nor breaks the Android layout.
    ''' </summary>
    Private Const Series As String = "<CCVTVCollection><Series><SeriesID>HD1</SeriesID><LanguageID></LanguageID>" &
        "<OriginalTitle>Harbour Days</OriginalTitle><Title>Hafentage</Title><Seasons><Season><SeasonName>Season 1</SeasonName><Episodes>" &
        "<Episode><EpisodeID>HD1E1</EpisodeID><EpisodeNumber>1</EpisodeNumber><OriginalTitle>Arrival</OriginalTitle><Title>Ankunft</Title>" &
        "<Cast><CastMember><Name>Ann Lee</Name><Role>Mara</Role><BirthYear>1960</BirthYear></CastMember></Cast></Episode>" &
        "</Episodes></Season></Seasons></Series><Series><SeriesID>CS2</SeriesID><LanguageID></LanguageID><OriginalTitle>Cold Shore</OriginalTitle>" &
        "<Seasons><Season><SeasonName>Season 1</SeasonName><Episodes><Episode><EpisodeID>CS2E1</EpisodeID><EpisodeNumber>1</EpisodeNumber>" &
        "<OriginalTitle>Ice</OriginalTitle></Episode></Episodes></Season><Season><SeasonName></SeasonName><Episodes><Episode><EpisodeID>CS2E0</EpisodeID>" &
        "<EpisodeNumber>1</EpisodeNumber><OriginalTitle>Pilot</OriginalTitle></Episode></Episodes></Season></Seasons></Series></CCVTVCollection>"

    Private Shared Function Shows(ByVal db As clsCCVDB) As String()
        ' The titles are sorted so that the assertions do not depend on the order the collection
        ' returns.
        Return db.GetTVShows().Cast(Of clsCCVTVShow)().Select(Function(s) s.OriginalTitle).OrderBy(Function(t) t).ToArray()
    End Function

    <Fact>
    Public Sub TVCollectionsAreExportedAndReadBack()
        Dim source = NewDatabase()
        source.ImportTVData(WriteFile(".xml", Series))
        Dim all As String = TempFile(".xml"), chosen As String = TempFile(".7z"), android As String = TempFile(".xml")
        Dim tempFolder As String = Path.Combine(Path.GetTempPath(), "CCViewer3")
        ' The exports run with the CCViewer3 folder under the temp path removed, so they must cope
        ' with that folder being absent.
        If Directory.Exists(tempFolder) Then Directory.Delete(tempFolder, True)
        source.ExportTVCollection(all, True)
        ' Only the show listed by its Key_ ID goes into the packed file.
        source.ExportTVCollection(chosen, New List(Of String) From {"Key_CS2"}, False)
        source.ExportTVCollectionForAndroid(android)

        Dim copy = NewDatabase()
        copy.ImportTVData(all)
        Assert.Equal({"Cold Shore", "Harbour Days"}, Shows(copy))
        Assert.Equal("Ann Lee", copy.GetTVShows().ItemByID("Key_HD1").Episodes.ItemByID("HD1E1").Cast.Cast(Of clsCCVCredit)().Single().FullName)
        Dim one = NewDatabase()
        one.ImportTVData(chosen)
        Assert.Equal({"Cold Shore"}, Shows(one))
        ' Both episodes of Cold Shore must come back, including the one from the unnamed season.
        Assert.Equal({"CS2E0", "CS2E1"}, one.GetTVShows().ItemByID("Key_CS2").Episodes.Cast(Of clsCCVEpisode)().Select(Function(e) e.EpisodeID).OrderBy(Function(i) i))
        Assert.Contains("Arrival", IO.File.ReadAllText(android))
        ' In the Android file every Episode must sit two levels below a Season element.
        Assert.All(XDocument.Load(android).Descendants("Episode"), Sub(e) Assert.Equal("Season", e.Parent.Parent.Name.LocalName))

        Dim infos As New clsCCVInfos
        infos.AddOrUpdateInfo("Source", "Broadcast")
        ' The infos are saved against the bare episode ID CS2E1, while shows carry the Key_
        ' prefix.
        one.SaveToDB(infos, "CS2E1", True)
        Dim ice As clsCCVEpisode = one.GetTVShows().ItemByID("Key_CS2").Episodes.ItemByID("CS2E1")
        Assert.Equal("Broadcast", ice.MetaInfos.InfoValueByName("Source"))
        Dim viewer As New IO.StringWriter
        Using writer As New Xml.XmlTextWriter(viewer)
            ' The wrapping Export element gives the two episodes a single root, so XElement.Parse
            ' can read the output.
            writer.WriteStartElement("Export")
            ice.WriteXML(writer, clsCCVDB.CCVExportType.Viewer, False)
            ' This episode's show was never stored, yet its SeriesID must still be written as
            ' given.
            Dim orphan As New clsCCVEpisode("XX1E1") With {.SeriesID = "Key_XX1", .Season = "Season 1"}
            orphan.WriteXML(writer, clsCCVDB.CCVExportType.Viewer, False)
            writer.WriteEndElement()
        End Using
        Assert.Equal({"Key_CS2", "Key_XX1"}, XElement.Parse(viewer.ToString()).Descendants("SeriesID").Select(Function(e) e.Value))
    End Sub

    <Fact>
    Public Sub TablesAreBackedUpAndRestoredWhole()
        Dim source = NewDatabase()
        ' Region 0 instead of 1 checks that a zero value survives the table round trip, and the
        ' copy must still report one region.
        source.ImportProfiler3XML(WriteFile(".xml", Collection().Replace("<Region>1</Region>", "<Region>0</Region>")))
        source.AddAlias("Ann Lee", "Annie Lee", 0)
        ' Setting IsVoice to NULL puts null values into the table dump.
        source.ExecuteSQL("UPDATE CastCrew SET IsVoice = NULL")
        Dim tables As String = TempFile(".xml")
        source.ExportDatabaseTables(tables, False, False)
        Dim backup As String = TempFile(".7z")
        source.BackupDatabase(backup)

        Dim copy = NewDatabase()
        copy.ImportTables(tables)
        Assert.Equal({"Moon Road", "Sun Lane"}, Titles(copy))
        Assert.Equal("Ann Lee", copy.GetCommonName("Annie Lee", "0"))
        Assert.Equal(1, New clsCCVProfile("Key_111").Regions.Count)
        ' A truncated table file is imported over the copy, which must keep its two profile rows.
        copy.ImportTables(WriteFile(".xml", "<Tables><Table Name=""Profiles""><TableRow>"))
        Assert.Equal(2, copy.OpenRecordSet("SELECT * FROM Profiles").Rows.Count)
        ' This lists the archive with a 7z executable found through Process.Start, and the
        ' database file name must appear in the listing.
        Dim listing As New ProcessStartInfo("7z", "l """ & backup & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Assert.Contains(Path.GetFileName(source.DatabasePath), Process.Start(listing).StandardOutput.ReadToEnd())
    End Sub

    <Fact>
    Public Sub SqlWrittenForJetRunsOnADb3AndLeavesTextAsItWas()
        Dim db = NewDatabase()
        ' The words true and false in the title and overview must survive as plain text, and the
        ' second profile's director gets a different birth year.
        db.ImportProfiler3XML(WriteFile(".xml", "<Collection>" &
            Profile("111", "A True Story", 2000, "Ann Lee").Replace("About A True Story.", "It is false, true.") &
            Profile("222", "Sun Lane", 2003, "Bo Park").Replace("BirthYear=""1955""", "BirthYear=""1972""") & "</Collection>"))
        Dim story As New clsCCVProfile("Key_111")
        Assert.Equal("A True Story", story.Title)
        Assert.Equal("It is false, true.", story.Overview)
        ' IsCast must be stored as an SQLite integer, which typeof reports as integer.
        Assert.Equal("integer", db.OpenRecordSet("SELECT typeof(IsCast) FROM CastCrew WHERE Name = 'Ann Lee' AND IsCast = 1").Rows(0)(0))

        ' Ann Lee appears with only one birth year, so hers is cleared to 0, while Cy Dunn appears
        ' with both 1955 and 1972, so both of his years are kept.
        db.RemoveUnneededBirthYears()
        ' story was built before the removal, but its cast must still show the cleared year.
        Assert.Equal(0, story.Cast.Cast(Of clsCCVCredit)().Single().BirthYear)
        Assert.Equal(1955, New clsCCVProfile("Key_111").Crew.Cast(Of clsCCVCredit)().Single().BirthYear)
        Assert.Equal(1972, New clsCCVProfile("Key_222").Crew.Cast(Of clsCCVCredit)().Single().BirthYear)
    End Sub

    <Fact>
    Public Sub AliasesLeadToTheCommonNameAndItsAwards()
        Dim db = NewDatabase()
        db.ImportAward(WriteFile(".xml", "<Awards><Award Name=""Film Prize"" Year=""2001""><Category Name=""Best Actor""><Movie Name=""Moon Road"">Ann Lee</Movie></Category></Award></Awards>"))
        db.ImportAliases(WriteFile(".xml", "<Aliases><Common Name=""Ann Lee"" BirthYear=""0""><Alias Name=""Annie Lee"" Comment=""stage name""/></Common></Aliases>"))
        ' In the text form the first field is the alias and the second is the common name.
        db.ImportAliases(WriteFile(".txt", "A. Lee;Ann Lee;initial" & vbNewLine))
        db.AddAlias("Ann Lee", "Ann L.", 0)
        ' ANN L. differs from Ann L. only in case and is given for an alias rather than a common
        ' name, and the copy must hold no row for it.
        db.AddAlias("Annie Lee", "ANN L.", 0)

        For Each name As String In {"Annie Lee", "A. Lee", "Ann L."}
            Assert.Equal("Ann Lee", db.GetCommonName(name, "0"))
            Assert.Equal("Best Actor", db.FindAwardsForPerson(name, 0).Cast(Of clsCCVAward)().Single().Category)
        Next
        Dim exported As String = TempFile(".xml")
        db.ExportAliases(exported)
        Dim copy = NewDatabase()
        copy.ImportAliases(exported)
        Assert.Equal("Ann Lee", copy.GetCommonName("A. Lee", "0"))
        Assert.Equal(0, copy.OpenRecordSet("SELECT * FROM Alias WHERE AliasName = 'ANN L.'").Rows.Count)
    End Sub

    <Fact>
    Public Sub SqlQueriesAreImportedListedAndExported()
        Dim db = NewDatabase()
        db.ImportSQLQueries(WriteFile(".xml", "<SQLQueries><SQLQuery><SQLName>Dramas</SQLName><SQLStatement>SELECT * FROM Genres WHERE Genre = 'Drama'</SQLStatement><IsFilter>True</IsFilter></SQLQuery></SQLQueries>"))
        Dim query As clsCCVSQLQuery = db.GetSQLQueries().Cast(Of clsCCVSQLQuery)().Single()
        Assert.Equal("Dramas", query.Name)
        Assert.True(query.IsFilter)

        Dim exported As String = TempFile(".7z")
        db.ExportSQLQueries(exported)
        Dim copy = NewDatabase()
        copy.ImportSQLQueries(exported)
        Assert.Equal("SELECT * FROM Genres WHERE Genre = 'Drama'", copy.GetSQLQueries().Cast(Of clsCCVSQLQuery)().Single().Statement)

        Dim replacement As New clsCCVSQLQueries
        replacement.AddSQLQuery(New clsCCVSQLQuery With {.Name = "Comedies", .Statement = "SELECT * FROM Genres WHERE Genre = 'Comedy'"})
        ' Saving with True leaves only the given queries, so Dramas must be gone.
        copy.SaveToDB(replacement, True)
        Assert.Equal({"Comedies"}, copy.GetSQLQueries().Cast(Of clsCCVSQLQuery)().Select(Function(q) q.Name))
    End Sub

End Class
