''' <summary>
''' One row of table Awards. Several nominees are stored in the one Nominee column, joined by ", ",
''' after the song or episode title in double quotes, if there is one.
''' </summary>
Public Class clsCCVAward

  Public Property AwardName As String = ""
  Public Property AwardYear As Integer
  Public Property Category As String = ""
  Public Property HasWon As Boolean
  Public Property MovieTitle As String = ""
  Public Property MovieYear As Integer
  Public Property EpisodeNameSongTitle As String = ""
  Public ReadOnly Property Nominees As New List(Of String)

  ''' <summary>
  ''' With Split the text is taken as a list of nominees separated by commas; without, as one nominee.
  ''' With Split a leading title in double quotes, as GetNomineeString writes it, is the EpisodeNameSongTitle.
  ''' </summary>
  Public Sub AddNominee(ByVal Nominee As String, ByVal Split As Boolean)
    Dim Title As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Nominee, "^\s*("".*?"")\s*(,|$)")
    If Split AndAlso Title.Success Then
      EpisodeNameSongTitle = Title.Groups(1).Value
      Nominee = Nominee.Substring(Title.Length)
    End If
    For Each sNominee As String In If(Split, Nominee.Split(","c), {Nominee})
      If sNominee.Trim <> "" Then Nominees.Add(sNominee.Trim)
    Next
  End Sub

  Public Function GetNomineeString() As String
    Dim Items As New List(Of String)(Nominees)
    If EpisodeNameSongTitle <> "" Then Items.Insert(0, EpisodeNameSongTitle)
    Return String.Join(", ", Items)
  End Function

  Public Sub AddToDB()
    mDB.ExecuteSQL("INSERT INTO Awards(Award, [Year], Category, MovieTitle, MovieYear, Nominee, Won) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                   AwardName, AwardYear, Category, MovieTitle, MovieYear, GetNomineeString, HasWon)
  End Sub

End Class
