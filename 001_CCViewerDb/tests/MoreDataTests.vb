''' <summary>
''' Covers currencies and exchange rates, additional-info exports, loans, removal of profiles and TV
''' data, image resizing and picture strips, the appearance lookup for a person, and the options
''' reported through IObjectSafety. Each test starts from a new database, and several fill it from
''' the Profiler 3 collection built in TestData.
''' </summary>
Public Class MoreDataTests

    <Fact>
    Public Sub ExchangeRatesConvertAndTravelThroughFiles()
        Dim db = NewDatabase()
        ' AddCurrency returns True for a new code and False for a code already present.
        Assert.True(db.AddCurrency("CHF", "Swiss Franc", "Fr."))
        Assert.False(db.AddCurrency("CHF", "Swiss Franc", "Fr."))
        db.ImportExchangeRates(WriteFile(".xml", "<ExchangeRates><Currencies from=""EUR"" to=""USD""><Rate Date=""2020-01-01"">1.1</Rate><Rate Date=""2021-01-01"">1.2</Rate></Currencies></ExchangeRates>"))
        ' Each quoted CSV field holds, in order, the date, the source currency, the target
        ' currency and the rate.
        db.ImportExchangeRates(WriteFile(".csv", """2020-01-01"",""USD"",""CHF"",""0.9""" & vbNewLine))

        ' 10 EUR at a date between the two stored rates uses 1.1 and gives 11, while after the
        ' second rate 1.2 gives 12.
        Assert.Equal(11.0, db.ConvertCurrency("EUR", "USD", 10, #6/1/2020#))
        Assert.Equal(12.0, db.ConvertCurrency("EUR", "USD", 10, #6/1/2021#))
        ' No USD to EUR rate is stored, so the EUR to USD rate is inverted: 12 / 1.2 = 10.
        Assert.Equal(10.0, db.ConvertCurrency("USD", "EUR", 12, #6/1/2021#))
        Assert.Equal(9.0, db.ConvertCurrency("USD", "CHF", 10, #6/1/2020#))
        ' A currency pair with no rate at all gives -1.
        Assert.Equal(-1.0, db.ConvertCurrency("EUR", "JPY", 10, #6/1/2020#))
        Dim rates = db.ExchangeRates
        ' The added rate of 1.3 must reach the database through SaveExchangeRates and then travel
        ' through the export file, giving 13 in the copy.
        rates.Add(New ExchangeRate With {.ExchangeDate = #1/1/2022#, .Currency_From = "EUR", .Currency_To = "USD", .ConversionValue = 1.3})
        db.SaveExchangeRates(rates)

        Dim exported As String = TempFile(".xml")
        db.ExportExchangeRates(exported)
        Dim copy = NewDatabase()
        copy.ImportExchangeRates(exported)
        Assert.Equal(13.0, copy.ConvertCurrency("EUR", "USD", 10, #6/1/2022#))
        Assert.Equal(9.0, copy.ConvertCurrency("USD", "CHF", 10, #6/1/2020#))
    End Sub

    <Fact>
    Public Sub AdditionalInfosAreExportedAllOrByName()
        Dim db = NewDatabase()
        Dim infos As New clsCCVInfos
        infos.AddOrUpdateInfo("Studio", "North")
        infos.AddOrUpdateInfo("Note", "Night shoot")
        ' The infos are stored for Key_111, although no profile was imported here.
        db.SaveToDB(infos, "Key_111", False)
        Dim all As String = TempFile(".xml"), one As String = TempFile(".xml")
        db.ExportAdditionalInfos(all)
        db.ExportAdditionalInfo(one, "Note")

        Dim allXml = XDocument.Load(all)
        ' The names must come out sorted, Note before Studio, not in the order they were added.
        Assert.Equal({"Note", "Studio"}, allXml.Root.Elements("AdditionalInfo").Select(Function(e) e.Attribute("Name").Value))
        Dim oneXml = XDocument.Load(one)
        Assert.Equal("Night shoot", oneXml.Root.Element("AdditionalInfo").Element("Info").Value)
        ' The single-name export writes each value with the ID it belongs to.
        Assert.Equal("Key_111", oneXml.Root.Element("AdditionalInfo").Element("Info").Attribute("ID").Value)
    End Sub

    <Fact>
    Public Sub LoansAreDueUntilAReturnedEvent()
        Dim db = NewDatabase()
        db.ImportProfiler3XML(WriteFile(".xml", Collection()))
        ' AddUser and AddRetailer return True on success, and a second retailer with the same name
        ' is refused.
        Assert.True(db.AddUser("Fay Hill", "555", "fay@mail.example"))
        Assert.True(db.AddRetailer("Corner Shop", "Local", ""))
        Assert.False(db.AddRetailer("Corner Shop", "Local", ""))
        Dim moon As clsCCVProfile = db.GetProfiles().ItemByID("Key_111")
        ' db.Users looks the user up by name, and the due date is already past.
        moon.LoanInfo = New clsCCVLoanInfo With {.User = db.Users("Fay Hill"), .LoanDue = #1/1/2020#}
        db.SaveToDB(moon.LoanInfo, moon.ProfileID)
        Dim due As String = TempFile(".xml")
        db.ExportProfiler3(due)
        ' An open loan must show as Loaned true in the export.
        Assert.Contains("<Loaned>true</Loaned>", IO.File.ReadAllText(due))

        Dim events As New clsCCVEvents
        ' A Returned event later than the due date ends the loan, so the next export must not show
        ' the profile as loaned.
        events.AddEvent(New clsCCVEvent With {.User = db.Users("Fay Hill"), .EventType = "Returned", .Timestamp = #2/1/2020#})
        db.SaveToDB(events, moon.ProfileID)
        Dim returned As String = TempFile(".xml")
        db.ExportProfiler3(returned)
        Assert.DoesNotContain("<Loaned>true</Loaned>", IO.File.ReadAllText(returned))
    End Sub

    <Fact>
    Public Sub RemovedProfilesEpisodesAndShowsLeaveNoRows()
        Dim db = NewDatabase()
        db.ImportProfiler3XML(WriteFile(".xml", Collection()))
        db.ImportTVData(WriteFile(".xml", "<CCVTVCollection><Series><SeriesID>HD1</SeriesID><OriginalTitle>Harbour Days</OriginalTitle><Seasons><Season><SeasonName>Season 1</SeasonName><Episodes>" &
            "<Episode><EpisodeID>HD1E1</EpisodeID><EpisodeNumber>1</EpisodeNumber><OriginalTitle>Arrival</OriginalTitle><Cast><CastMember><Name>Ann Lee</Name></CastMember></Cast></Episode>" &
            "<Episode><EpisodeID>HD1E2</EpisodeID><EpisodeNumber>2</EpisodeNumber><OriginalTitle>Storm</OriginalTitle></Episode></Episodes></Season></Seasons></Series></CCVTVCollection>"))

        ' Removing a profile must also drop its cast and crew rows.
        db.RemoveProfile("Key_111")
        Assert.Equal({"Sun Lane"}, Titles(db))
        Assert.Equal(0, db.OpenRecordSet("SELECT * FROM CastCrew WHERE ProfileID = 'Key_111'").Rows.Count)
        ' Removing one episode drops its TV credits and leaves the other episode in the show.
        db.RemoveEpisode("HD1E1")
        Assert.Equal(0, db.OpenRecordSet("SELECT * FROM TVCastCrew WHERE EpisodeID = 'HD1E1'").Rows.Count)
        Assert.Equal({"HD1E2"}, db.GetTVShows().ItemByID("Key_HD1").Episodes.Cast(Of clsCCVEpisode)().Select(Function(e) e.EpisodeID))
        ' Removing the show must clear every remaining episode and the series row.
        db.RemoveTVShow("Key_HD1")
        Assert.Equal(0, db.OpenRecordSet("SELECT * FROM Episodes").Rows.Count)
        Assert.Equal(0, db.OpenRecordSet("SELECT * FROM TVSeries").Rows.Count)
        Assert.Equal(0, db.GetTVShows().Count)
    End Sub

    <Fact>
    Public Sub ImagesAreResizedAndJoinedIntoAStrip()
        Dim db = NewDatabase()
        Dim source As String = TempFile(".png")
        Using picture As New Drawing.Bitmap(300, 450)
            picture.Save(source, Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim copy As String = TempFile(".jpg")
        ' A 300 by 450 picture resized to 100 keeps its proportions, 450 × 100 / 300 = 150, giving
        ' 100 by 150.
        Assert.True(db.CopyAndResizeImage(source, copy, 100, False))
        Using result = Drawing.Image.FromFile(copy)
            Assert.Equal(New Drawing.Size(100, 150), result.Size)
        End Using
        ' A source path that was never written must give False.
        Assert.False(db.CopyAndResizeImage(TempFile(".png"), TempFile(".jpg"), 100, False))

        ' GDI+ opens files itself, so the cover folder is given with this system's separators.
        Dim covers As String = TempFile("") & "/"
        IO.Directory.CreateDirectory(covers)
        db.WriteDbInfo("CoverPath", covers)
        db.ImportProfiler3XML(WriteFile(".xml", Collection()))
        ' Only Key_111 gets a front cover, copied to the path that the profile reports.
        IO.File.Copy(source, db.GetProfiles().ItemByID("Key_111").GetFrontCoverPath())
        Dim strip As String = TempFile(".png")
        ' Key_222 has no cover, so the strip holds one picture, and the expected size is 52 by 95.
        Assert.True(db.CreatePictureStrip(New List(Of String) From {"Key_111", "Key_222"}, strip, -1, "Covers {0}", 50, Drawing.Color.White, Drawing.Color.Black))
        Using result = Drawing.Image.FromFile(strip)
            Assert.Equal(New Drawing.Size(52, 95), result.Size)
        End Using
        ' A strip whose profiles have no cover cannot be made, so the call returns False.
        Assert.False(db.CreatePictureStrip(New List(Of String) From {"Key_222"}, TempFile(".png"), -1, "", 50, Drawing.Color.White, Drawing.Color.Black))
    End Sub

    <Fact>
    Public Sub AppearancesListTheFilmsAndEpisodesOfAPerson()
        Dim db = NewDatabase()
        db.ImportProfiler3XML(WriteFile(".xml", Collection()))
        db.ImportTVData(WriteFile(".xml", "<CCVTVCollection><Series><SeriesID>HD1</SeriesID><OriginalTitle>Harbour Days</OriginalTitle><Seasons><Season><SeasonName>Season 1</SeasonName><Episodes>" &
            "<Episode><EpisodeID>HD1E1</EpisodeID><EpisodeNumber>1</EpisodeNumber><OriginalTitle>Arrival</OriginalTitle><Cast><CastMember><Name>Ann Lee</Name><BirthYear>1960</BirthYear></CastMember></Cast></Episode>" &
            "</Episodes></Season></Seasons></Series></CCVTVCollection>"))

        ' Ann Lee is cast in Moon Road and in the episode Arrival, so both come back, one as a
        ' profile and one as an episode.
        Dim all = db.GetAppearances("Ann Lee", 1960, True, True, True, True, False, False, False)
        Assert.Equal({"Arrival", "Moon Road"}, all.Cast(Of Object)().Select(Function(a) If(TypeOf a Is clsCCVEpisode, CType(a, clsCCVEpisode).OriginalTitle, CType(a, clsCCVProfile).Title)).OrderBy(Function(t) t))
        ' With the first flag False, Ann Lee, who is only ever in a cast, gives nothing, while Cy
        ' Dunn, who directs both profiles, gives two.
        Assert.Empty(db.GetAppearances("Ann Lee", 1960, False, True, True, True, False, False, False))
        Assert.Equal(2, db.GetAppearances("Cy Dunn", 1955, False, True, True, True, False, False, False).Count)
        Assert.Empty(db.GetAppearances("Ann Lee", 1960, True, True, False, True, True, False, False))
    End Sub

    <Fact>
    Public Sub TheDatabaseIsNotMarkedSafeForScripting()
        Dim safety As IObjectSafety = NewDatabase()
        Dim supported, enabled As Integer
        ' The get call must succeed with 0 and report no options enabled, and the request to
        ' enable options must fail with a nonzero result.
        Assert.Equal(0, safety.GetInterfaceSafetyOptions(Guid.Empty, supported, enabled))
        Assert.Equal(0, enabled)
        Assert.NotEqual(0, safety.SetInterfaceSafetyOptions(Guid.Empty, 3, 3))
    End Sub

End Class
