''' <summary>
''' Checks that awards imported from XML into a new database are drawn into a TreeView as category,
''' then Won/Lost group, then movie, then nominee. NewDatabaseWithAwards builds this fixture and
''' InfoEditorTests reuses it.
''' </summary>
Public Class DisplayTests

    Friend Shared Function NewDatabaseWithAwards() As clsCCVDB
        Dim db As New clsCCVDB()
        ' A GUID-named file in the temp folder gives each run its own database, and the assert
        ' stops the test before the import if creation failed.
        Assert.True(db.CreateDatabase(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db3")))
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' One award with one category: the first movie has its own year and Won set, and the
        ' second has neither.
        IO.File.WriteAllText(file,
            "<Awards><Award Name=""Film Prize"" Year=""2001""><Category Name=""Best Actor"">" &
            "<Movie Name=""Moon Road"" Year=""2000"" Won=""true"">Ann Lee (1960)</Movie>" &
            "<Movie Name=""Sun Lane"">Bo Park</Movie></Category></Award></Awards>")
        db.ImportAward(file)
        Return db
    End Function

    <Fact>
    Public Sub DisplayAwardsDrawsCategoryWonMovieAndNominee()
        Dim db = NewDatabaseWithAwards()
        Dim tools As New clsCCVTools()
        tools.CCVDB = db
        Dim tree As New TreeView()

        tools.DisplayAwards(db.FindAwardsByYear("Film Prize", 2001), clsCCVTools.AwardMode.Category, tree)

        Dim category = tree.Nodes.Cast(Of TreeNode)().Single()
        Assert.Equal("Best Actor", category.Text)
        Dim won = category.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Tag = "Won")
        Assert.Equal("Moon Road", won.Nodes(0).Text)
        Assert.Equal("Movie|2000", won.Nodes(0).Tag)
        Assert.Equal("Ann Lee (1960)", won.Nodes(0).Nodes(0).Text)
        Dim lost = category.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Tag = "Lost")
        ' The test expects the movie with no Year to take the award's year, 2001, and the movie
        ' with no Won to land under Lost.
        Assert.Equal("Movie|2001", lost.Nodes(0).Tag)
    End Sub

End Class
