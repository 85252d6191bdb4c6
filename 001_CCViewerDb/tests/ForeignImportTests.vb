''' <summary>
''' Imports data written by other programs. A MyMovies title list becomes profiles keyed by barcode,
''' and a ParentTitle element makes one title a box-set child of another. A single Title without the
''' Titles root also imports. IMDb text lists add trivia to the profile whose title and year match,
''' and turn aka names into aliases.
''' </summary>
Public Class ForeignImportTests

    <Fact>
    Public Sub MyMoviesTitlesBecomeProfiles()
        Dim db = NewDatabase()
        Dim moonRoad As String = "<Title><ID>7</ID><Barcode>012345678905</Barcode><Country>United States</Country><CheckSum>abc</CheckSum>" &
            "<LocalTitle>Moon Road</LocalTitle><OriginalTitle>Moon Road</OriginalTitle><SortTitle>Moon Road</SortTitle><Type>Blu-ray</Type><ProductionYear>2000</ProductionYear>" &
            "<ReleaseDate>05/01/2001</ReleaseDate><RunningTime>112</RunningTime><Description>Night drive.</Description><IMDB>tt1234567</IMDB><Rating>7</Rating>" &
            "<Covers><Front></Front><Back></Back></Covers><DataChanged>01/02/2021 10:00:00</DataChanged><RecordChanged>01/02/2021 10:00:00</RecordChanged>" &
            "<Genres><Genre>Drama</Genre></Genres><AudioTracks><AudioTrack Language=""English"" Type=""DTS"" Channels=""5.1""/></AudioTracks>" &
            "<Subtitles><Subtitle Language=""English""/></Subtitles><Studios><Studio>North Light</Studio></Studios><Discs><Disc><Name>Disc 1</Name></Disc></Discs>" &
            "<Persons><Person><Type>Actor</Type><Name>Ann Lee</Name><Role>Mara</Role></Person><Person><Type>Director</Type><Name>Cy Dunn</Name></Person></Persons>" &
            "</Title>"
        ' The second title gets its own ID and barcode and points back to the first by UPC and ID,
        ' so it must become the first profile's only box-set child.
        Dim boxSetPart As String = moonRoad.Replace("<ID>7</ID><Barcode>012345678905</Barcode>", "<ID>8</ID><Barcode>012345678912</Barcode><ParentTitle strUPC=""012345678905"" strId=""7""/>")
        db.ImportMyMoviesXML(WriteFile(".xml", "<Titles>" & moonRoad & boxSetPart & "</Titles>"))

        Dim moon As clsCCVProfile = db.GetProfiles().ItemByID("Key_012345678905")
        Assert.Equal(2, db.GetProfiles().Count)
        Assert.Equal("Key_012345678912", moon.BoxsetChilds.Cast(Of clsCCVProfile)().Single().ProfileID)
        Assert.Equal("Moon Road", moon.Title)
        Assert.Equal("MyMovies", moon.DataSource)
        Assert.Equal(112, moon.RunningTime)
        Assert.Equal("Ann Lee", moon.Cast.Cast(Of clsCCVCredit)().Single().FullName)
        Assert.Equal("Director", moon.Crew.Cast(Of clsCCVCredit)().Single().Role)
        Assert.Equal("DTS", moon.AudioTracks.Cast(Of clsCCVAudioTrack)().Single().Compression)
        ' The IMDB element must land in the additional info named IMDb.
        Assert.Equal("tt1234567", moon.AdditionalInfos.InfoValueByName("IMDb", ""))

        Dim lone = NewDatabase()
        lone.ImportMyMoviesXML(WriteFile(".xml", moonRoad))
        Assert.Equal({"Moon Road"}, Titles(lone))
    End Sub

    <Fact>
    Public Sub IMDbListsAddInfosToMatchingProfilesAndAliases()
        Dim db = NewDatabase()
        db.ImportProfiler3XML(WriteFile(".xml", Collection()))
        ' Both files end in .list and use LF line endings, so which list is meant shows only in
        ' the header text; Other Film (1990) has no profile and must change nothing.
        db.ImportIMDbData(WriteFile(".list", String.Join(vbLf, {"CRC: 0x0 File: trivia.list Date: today", "", "TRIVIA LIST", "===========", "",
            "# Moon Road (2000)", "- Shot at night.", "", "# Other Film (1990)", "- Not ours.", "", "-----", "END"})))
        ' Names come as Last, First, and the aka line under Lee, Ann must give the alias Annie Lee
        ' for Ann Lee.
        db.ImportIMDbData(WriteFile(".list", String.Join(vbLf, {"CRC: 0x0 File: aka-names.list Date: today", "", "AKA NAMES LIST", "==============", "",
            "Lee, Ann", "   (aka Lee, Annie)", "", "END"})))

        Assert.Equal("- Shot at night.", db.GetProfiles().ItemByID("Key_111").AdditionalInfos.InfoValueByName("IMDbTrivia", ""))
        ' Sun Lane got no trivia, so the default empty string comes back.
        Assert.Equal("", db.GetProfiles().ItemByID("Key_222").AdditionalInfos.InfoValueByName("IMDbTrivia", ""))
        Assert.Equal("Ann Lee", db.GetCommonName("Annie Lee", "0"))
    End Sub

End Class
