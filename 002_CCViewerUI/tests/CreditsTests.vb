''' <summary>
''' Drives the credits editor through its modal dialog and checks what reaches the database, the
''' in-memory object and the clipboard. Answer runs a call that opens dialogs and polls with a timer
''' for new modal forms to script. AddCredit builds one such script, which adds a row through the
''' grid's BindingSource and presses a button. The editor needs tools.CCVDB set to the database
''' before use.
''' </summary>
Public Class CreditsTests

    ''' <summary>Runs the action; each modal window that opens meanwhile is handed to the next answer.</summary>
    Private Shared Sub Answer(ByVal Action As Action, ByVal ParamArray Answers() As Action(Of Form))
        Dim pending As New Queue(Of Action(Of Form))(Answers)
        ' Forms that are already open before the action are marked seen, so they are never
        ' answered.
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        ' A Windows Forms timer ticks through the message loop that a modal dialog keeps running,
        ' so the handler can act while Action is blocked inside that dialog.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' A copy of OpenForms is walked because an answer may close
                                   ' forms during the loop.
                                   For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       If seen.Contains(form) OrElse Not form.Modal OrElse Not form.Visible Then Continue For
                                       seen.Add(form)
                                       ' A modal form that arrives after the answers run out is
                                       ' only marked seen and is left open.
                                       If pending.Count > 0 Then pending.Dequeue()(form)
                                   Next
                               End Sub
        timer.Start()
        Try
            Action()
        Finally
            timer.Stop()
        End Try
        ' Every answer must have been used, otherwise an expected dialog never appeared.
        Assert.Empty(pending)
    End Sub

    ''' <summary>An answer for the credits editor: a credit of that name and role is added, then the button pressed.</summary>
    Private Shared Function AddCredit(ByVal Name As String, ByVal Role As String, ByVal Button As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim grid As DataGridView = FindAll(dialog).OfType(Of DataGridView)().Single(Function(g) g.Name = "gridCredits")
                   Dim source As BindingSource = grid.DataSource
                   ' AddNew on the BindingSource creates the credit, and EndEdit commits it to the
                   ' list before the button is pressed.
                   Dim credit As clsCCVCredit = source.AddNew()
                   credit.FullName = Name
                   credit.Role = Role
                   source.EndEdit()
                   FindAll(dialog).OfType(Of Button)().Single(Function(b) b.Text = Button).PerformClick()
               End Sub
    End Function

    Private Shared Function FindAll(ByVal Parent As Control) As IEnumerable(Of Control)
        ' The search is depth first, parent before children, so controls inside nested panels are
        ' found too.
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(FindAll(c)))
    End Function

    Private Shared Function Names(ByVal Credits As clsCCVCredits) As String()
        Return Credits.Cast(Of clsCCVCredit)().Select(Function(c) c.FullName & "|" & c.Role).ToArray()
    End Function

    <Fact>
    Public Sub EditedCreditsAreSavedOnOKKeptOnCancelAndCopiedAsXml()
        Dim db As New clsCCVDB()
        db.CreateDatabase(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db3"))
        Dim profile As New clsCCVProfile("Key_1") With {.Title = "Moon Road"}
        profile.Save()
        Dim episode As New clsCCVEpisode("HD1E1") With {.Title = "Arrival", .SeriesID = "Key_HD1"}
        db.SaveToDB(episode)
        Dim tools As New clsCCVTools()
        tools.CCVDB = db

        ' True edits the cast and False edits the crew, as the assertions below read Cast for the
        ' profile and Crew for the episode.
        Answer(Sub() tools.EditCredits(profile, True), AddCredit("Ann Lee", "Mara", "OK"))
        ' Cancel must discard Bo Park both in the database and in the profile object still held
        ' here.
        Answer(Sub() tools.EditCredits(profile, True), AddCredit("Bo Park", "Tom", "Cancel"))
        Answer(Sub() tools.EditCredits(episode, False), AddCredit("Cy Dunn", "Director", "OK"))

        Assert.Equal({"Ann Lee|Mara"}, Names(New clsCCVProfile("Key_1").Cast))
        Assert.Equal({"Ann Lee|Mara"}, Names(profile.Cast))
        Assert.Equal({"Cy Dunn|Director"}, Names(New clsCCVEpisode("HD1E1").Crew))

        tools.CopyCreditsToClipboard(profile.Cast, "Moon Road")
        Dim copied = Xml.Linq.XDocument.Parse(Clipboard.GetText())
        Assert.Equal("CastInformation", copied.Root.Name.LocalName)
        Assert.Equal("Moon Road", copied.Root.Element("Title").Value)
        ' The surname Lee must appear as a LastName attribute under Actors.
        Assert.Contains("Lee", copied.Root.Elements("Actors").Elements("Actor").Attributes("LastName").Select(Function(a) a.Value))
    End Sub

    <Fact>
    Public Sub RejectedBirthYearIsReportedAndEditingGoesOn()
        Dim db As New clsCCVDB()
        db.CreateDatabase(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db3"))
        Dim profile As New clsCCVProfile("Key_2") With {.Title = "Sun Lane"}
        profile.Save()
        Dim tools As New clsCCVTools()
        tools.CCVDB = db
        Dim shown As String = Nothing

        Answer(Sub() tools.EditCredits(profile, True),
               Sub(dialog)
                   Dim grid As DataGridView = FindAll(dialog).OfType(Of DataGridView)().Single(Function(g) g.Name = "gridCredits")
                   Dim source As BindingSource = grid.DataSource
                   Dim credit As clsCCVCredit = source.AddNew()
                   credit.FullName = "Ann Lee"
                   credit.BirthYear = 1960
                   source.EndEdit()
                   ' Typing abc into the birth year cell and then ending the edit must raise a
                   ' report.
                   grid.CurrentCell = grid.Rows(0).Cells("clnBirthYear")
                   grid.BeginEdit(True)
                   grid.EditingControl.Text = "abc"
                   ' The nested Answer catches the report and closes it; the report must be a
                   ' modal Form, since only Forms appear in OpenForms.
                   Answer(Sub() grid.EndEdit(),
                          Sub(message)
                              shown = message.Text
                              message.Close()
                          End Sub)
                   FindAll(dialog).OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
               End Sub)

        Assert.NotNull(shown)
        ' The rejected text must leave the stored birth year at 1960.
        Assert.Equal({1960}, New clsCCVProfile("Key_2").Cast.Cast(Of clsCCVCredit)().Select(Function(c) c.BirthYear).ToArray())
    End Sub

End Class
