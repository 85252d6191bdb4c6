''' <summary>
''' Imports a one-award XML file into a fresh database and checks that its nominations come back
''' both by film and by nominee. Each Movie element holds nominee names in its text, optionally
''' followed by a birth year in brackets, and the person lookup must honour that year.
''' </summary>
Public Class AwardTests

    ''' <summary>
    ''' Creates an empty database at a new GUID-named .db3 path in the temp folder, and fails the
    ''' test at once if creation does not succeed.
    ''' </summary>
    Private Shared Function NewDatabase() As clsCCVDB
        Dim db As New clsCCVDB()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db3")
        Assert.True(db.CreateDatabase(file))
        Return db
    End Function

    <Fact>
    Public Sub ImportedAwardFileIsFoundByMovieAndByPerson()
        Dim db = NewDatabase()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        IO.File.WriteAllText(file,
            "<Awards><Award Name=""Film Prize"" Year=""2001"">" &
            "<Category Name=""Best Actor""><Movie Name=""Moon Road"" Year=""2000"" Won=""true"">Ann Lee (1960)</Movie></Category>" &
            "<Category Name=""Best Film""><Movie Name=""Moon Road"" Year=""2000"">Bo Park, Cy Dunn</Movie></Category>" &
            "</Award></Awards>")

        db.ImportAward(file)

        Dim byMovie = db.GetMovieAwards("Moon Road", 2000)
        Assert.Equal(2, byMovie.Count)
        Dim won = byMovie.Cast(Of clsCCVAward)().Single(Function(a) a.Category = "Best Actor")
        ' Won="true" on the Best Actor row makes it the won award, and its year 2001 comes from
        ' the Award element, not from the film's 2000.
        Assert.True(won.HasWon)
        Assert.Equal(2001, won.AwardYear)

        Dim byPerson = db.FindAwardsForPerson("Ann Lee", 1960)
        Assert.Equal("Best Actor", byPerson.Cast(Of clsCCVAward)().Single().Category)
        ' The file gives Ann Lee the year 1960, so asking with 1970 must find nothing.
        Assert.Equal(0, db.FindAwardsForPerson("Ann Lee", 1970).Count)
        ' A nominee who shares the row with another is found by name too.
        Assert.Equal("Best Film", db.FindAwardsForPerson("Cy Dunn", 0).Cast(Of clsCCVAward)().Single().Category)
    End Sub

End Class
