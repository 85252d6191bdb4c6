''' <summary>
''' Checks the collection files the database reads and writes: a plain and a 7z-packed collection, a
''' single profile without a Collection root, and each export flavour, with the Profiler 3 exports
''' read back into new databases. It also checks UPC check digits and how a full name is split into
''' first, middle and last names. A further test checks that credits stored for profile IDs outside
''' the collection are not attached when profiles are loaded.
''' </summary>
Public Class CollectionTests

    <Fact>
    Public Sub CollectionFilesAreReadAndWrittenInEachFormat()
        Dim xml As String = WriteFile(".xml", Collection())
        ' The same XML is read once as it is and once inside a 7z archive made by Pack, and both
        ' inputs must give the same two titles.
        For Each input As String In {xml, Pack(xml, ".7z")}
            Dim db = NewDatabase()
            db.ImportProfiler3XML(input)
            Assert.Equal({"Moon Road", "Sun Lane"}, Titles(db))
        Next

        Dim lone = NewDatabase()
        ' A file holding just one DVD element, with no Collection wrapper, must still import.
        lone.ImportProfiler3XML(WriteFile(".xml", Profile("111", "Moon Road", 2000, "Ann Lee")))
        Assert.Equal({"Moon Road"}, Titles(lone))

        Dim source = NewDatabase()
        ' The exclusion block goes in right after the empty Tags element, so the round trip can
        ' show that it is kept.
        source.ImportProfiler3XML(WriteFile(".xml", Collection().Replace("<Tags/>", "<Tags/><Exclusions><MoviePick>true</MoviePick></Exclusions>")))
        source.ImportAward(WriteFile(".xml", "<Awards><Award Name=""Film Prize"" Year=""2001""><Category Name=""Best Actor""><Movie Name=""Moon Road"" Year=""2000"">Ann Lee (1960)</Movie></Category></Award></Awards>"))
        Dim plain As String = TempFile(".xml"), full As String = TempFile(".xml"), packed As String = TempFile(".7z")
        ' With the default arguments the export leaves awards out but keeps exclusions, while the
        ' call with its two leading flags True is the one expected to include the award.
        source.ExportProfiler3(plain)
        source.ExportProfiler3(full, True, True, False, False)
        source.ExportProfiler3(packed, False, False, False, False)
        Dim profiler2 As String = TempFile(".xml"), viewer As String = TempFile(".xml"), android As String = TempFile(".xml")
        source.ExportProfiler2(profiler2)
        source.ExportViewer(viewer)
        source.ExportProfiles(android, clsCCVDB.CCVExportType.Android)

        Assert.DoesNotContain("<Awards>", IO.File.ReadAllText(plain))
        Assert.Contains("<MoviePick>true</MoviePick>", IO.File.ReadAllText(plain))
        Assert.Contains("Film Prize", IO.File.ReadAllText(full))
        For Each written As String In {plain, full, packed}
            Dim copy = NewDatabase()
            copy.ImportProfiler3XML(written)
            Assert.Equal({"Moon Road", "Sun Lane"}, Titles(copy))
            ' Profiles are keyed by the imported ID with a Key_ prefix, and the currency must be
            ' EUR from PurchasePrice, not the USD of the SRP.
            Dim moon As clsCCVProfile = copy.GetProfiles().ItemByID("Key_111")
            Assert.Equal("Ann Lee", moon.Cast.Cast(Of clsCCVCredit)().Single().FullName)
            Assert.Equal("Dolby Digital", moon.AudioTracks.Cast(Of clsCCVAudioTrack)().Single().Compression)
            Assert.Equal("EUR", moon.PurchaseInfo.Currency.ID)
        Next
        For Each written As String In {profiler2, viewer, android}
            Dim text As String = IO.File.ReadAllText(written)
            Assert.Contains("Moon Road", text)
            Assert.Contains("Sun Lane", text)
        Next
    End Sub

    <Fact>
    Public Sub OnlyANumberWithTheRightCheckDigitIsAValidUPC()
        Dim profile As New clsCCVProfile()
        ' Under the EAN-13 weighting of 1 and 3, the first twelve digits sum to 89, so only a
        ' final 1 completes the code and a final 2 must fail.
        Assert.True(profile.CheckUPC("4006381333931"))
        Assert.False(profile.CheckUPC("4006381333932"))
        ' An empty code, a letter among the digits and two codes run together must all be
        ' rejected.
        For Each code As String In {"", "40063813339X1", "400638133393140063813339314"}
            Assert.False(profile.CheckUPC(code))
        Next
    End Sub

    <Fact>
    Public Sub ATitleAndASuffixLeaveTheSurnameInTheLastNameAlone()
        ' A leading title stays in FirstName and a trailing suffix stays with the surname in
        ' LastName, and MiddleName stays empty even with four words.
        Dim credit As New clsCCVCredit With {.FullName = "Dr. Park Jr."}
        Assert.Equal({"Dr.", "", "Park Jr."}, {credit.FirstName, credit.MiddleName, credit.LastName})
        credit.FullName = "Dr. Bo Park Jr."
        Assert.Equal({"Dr. Bo", "", "Park Jr."}, {credit.FirstName, credit.MiddleName, credit.LastName})
    End Sub

    <Fact>
    Public Sub CreditsOfAProfileNotInTheCollectionAreLeftOut()
        Dim db = NewDatabase()
        db.ImportProfiler3XML(WriteFile(".xml", Collection()))
        For Each ID As String In {"Key_000", "Key_112"}
            For Position As Integer = 1 To 2
                ' The stray credits go straight through SQL to IDs that were never imported, with
                ' two positions each.
                db.ExecuteSQL("INSERT INTO CastCrew (ProfileID, Name, Role, IsCast, [Position]) VALUES ('" & ID & "', 'Stray " & Position & "', '', 1, " & Position & ")")
            Next
        Next
        db.GetProfiles().InitAllProfiles()
        Assert.Equal({"Ann Lee"}, db.GetProfiles().ItemByID("Key_111").Cast.Cast(Of clsCCVCredit)().Select(Function(c) c.FullName))
    End Sub

End Class
