''' <summary>
''' Databases and files that the tests make for themselves.
''' </summary>
Module TestData

    ''' <summary>
    ''' Builds a unique path in the temp folder from a GUID without hyphens; the file itself is not
    ''' created.
    ''' </summary>
    Function TempFile(ByVal Extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & Extension)
    End Function

    Function NewDatabase() As clsCCVDB
        Dim db As New clsCCVDB()
        ' A failed CreateDatabase stops the calling test at once.
        Assert.True(db.CreateDatabase(TempFile(".db3")))
        Return db
    End Function

    Function WriteFile(ByVal Extension As String, ByVal Text As String) As String
        ' Returning the path lets tests pass inline XML or text straight to the import methods.
        Dim file As String = TempFile(Extension)
        IO.File.WriteAllText(file, Text)
        Return file
    End Function

    ''' <summary>Packs the file into an archive (.7z or .zip) named like it, as the library's exports do.</summary>
    Function Pack(ByVal File As String, ByVal Extension As String) As String
        ' The archive sits beside the file, so that x.xml becomes x.7z in the same folder.
        Dim archive As String = Path.ChangeExtension(File, Extension)
        ' This runs a 7z program that Process.Start must find, and waits for it so the archive is
        ' complete before its path is returned.
        Process.Start("7z", "a -bd """ & archive & """ """ & File & """").WaitForExit()
        Return archive
    End Function

    Function Profile(ByVal ID As String, ByVal Title As String, ByVal Year As Integer, ByVal Actor As String) As String
        ' The actor name is split at spaces, with the first word as FirstName and the second as
        ' LastName, so it needs at least two words and any third word is dropped.
        Dim names() As String = Actor.Split(" "c)
        ' Tests edit this text with Replace, matching literals such as <Region>1</Region>,
        ' BirthYear="1955", the Overview sentence and <Tags/>, so changing those literals here
        ' breaks those tests.
        Return "<DVD><ID>" & ID & "</ID><MediaTypes><DVD>true</DVD></MediaTypes><Title>" & Title & "</Title><OriginalTitle>" & Title & "</OriginalTitle>" &
            "<ProductionYear>" & Year & "</ProductionYear><Released>" & Year & "-05-01</Released><RunningTime>100</RunningTime><CaseType>Keep Case</CaseType>" &
            "<Genres><Genre>Drama</Genre></Genres><Regions><Region>1</Region></Regions><Format><FormatAspectRatio>1.85</FormatAspectRatio></Format><Features/>" &
            "<Studios><Studio>North Light</Studio></Studios><Audio><AudioTrack><AudioContent>English</AudioContent><AudioFormat>Dolby Digital</AudioFormat><AudioChannels>5.1</AudioChannels></AudioTrack></Audio>" &
            "<Subtitles><Subtitle>English</Subtitle></Subtitles><SRP DenominationType=""USD"" DenominationDesc=""US Dollar"" FormattedValue=""$9.99"">9.99</SRP>" &
            "<Actors><Actor FirstName=""" & names(0) & """ MiddleName="""" LastName=""" & names(1) & """ BirthYear=""1960"" Role=""Mara"" CreditedAs="""" Voice=""false"" Uncredited=""false"" Puppeteer=""false""/></Actors>" &
            "<Credits><Credit FirstName=""Cy"" MiddleName="""" LastName=""Dunn"" BirthYear=""1955"" CreditType=""Direction"" CreditSubtype=""Director"" CreditedAs=""""/></Credits>" &
            "<Discs><Disc><DescriptionSideA>Feature</DescriptionSideA><DualSided>false</DualSided></Disc></Discs><Overview>About " & Title & ".</Overview>" &
            "<PurchaseInfo><PurchasePrice DenominationType=""EUR"" DenominationDesc=""Euro"" FormattedValue=""€12.00"">12.00</PurchasePrice><PurchasePlace>Corner Store</PurchasePlace><PurchaseDate>2001-04-01</PurchaseDate><ReceivedAsGift>false</ReceivedAsGift></PurchaseInfo>" &
            "<Review Film=""8"" Video=""7"" Audio=""7"" Extras=""5""/><Events/><LoanInfo><Loaned>false</Loaned></LoanInfo><Tags/><Notes/></DVD>"
    End Function

    Function Collection() As String
        ' The two profiles, 111 with Ann Lee and 222 with Bo Park, are both credited to Cy Dunn as
        ' director with the same birth year.
        Return "<Collection>" & Profile("111", "Moon Road", 2000, "Ann Lee") & Profile("222", "Sun Lane", 2003, "Bo Park") & "</Collection>"
    End Function

    Function Titles(ByVal db As clsCCVDB) As String()
        ' The titles are sorted so that comparisons ignore the order in which profiles come back.
        Return db.GetProfiles().Cast(Of clsCCVProfile)().Select(Function(p) p.Title).OrderBy(Function(t) t).ToArray()
    End Function

End Module
