' Helpers on the database class for several jobs: parsing a crew mapping string, clearing birth
' years that no longer tell people apart, translating UI text through the dictionary in
' mDB.Translation, loading additional infos and headshot paths, wrapping the clipboard, collecting
' a person's TV and movie appearances across aliases, listing localities, and upgrading the schema
' step by step. The form translators walk forms, menus and controls and send each text through
' GetString, or through GetRevString to map translated text back to its key. GetAppearances builds
' its SQL from the common name returned by GetCommonName and from each alias in the Alias table.
' UpdateDatabase applies its upgrade blocks in ascending schema order and records DbSchema only
' after all of them.
Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Drawing.Imaging
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class clsCCVDB

#Region "Declarations"


#End Region

    ''' <summary>
    ''' Parses "key=value|key=value" into CrewMapping. The map is cleared first, so it reflects only
    ''' the latest string. Parts without "=" are skipped, and the first occurrence of a duplicate
    ''' key wins. Only the first two "="-separated pieces are used, so " Dir = Director |Writer"
    ''' gives {"Dir" -&gt; "Director"}, and "Writer" is dropped.
    ''' </summary>
    Sub UpdateCrewMap(ByVal CrewMapString As String)
        CrewMapping.Clear()
        Dim tmp() As String
        Dim tmp2() As String

        tmp = Split(CrewMapString, "|")
        For i As Integer = 0 To tmp.Count - 1
            tmp2 = Split(tmp(i), "=")
            If tmp2.Length > 1 AndAlso Not CrewMapping.ContainsKey(Trim(tmp2(0))) Then CrewMapping.Add(Trim(tmp2(0)), Trim(tmp2(1)))
        Next

    End Sub
    ''' <summary>
    ''' A birth year is kept only when another row with the same name, or a row whose name is an
    ''' alias of that name, has a different non-zero year. Otherwise the year is reset to 0 in both
    ''' cast/crew tables. For example, "A" stored only with 1960 is reset, but "A" with both 1960
    ''' and 1975 keeps both years.
    ''' </summary>
    Public Sub RemoveUnneededBirthYears()
        Dim DT As DataTable
        Dim DT2 As DataTable
        Dim Name As String
        mDB.RaiseEventInfo("Identify BirthYears")

        ' UNION removes duplicate pairs, so each distinct name/year combination across movies and
        ' TV is checked once, and the progress maximum matches the loop count.
        DT = mDB.OpenRecordSet("SELECT Name, BirthYear FROM CastCrew WHERE BirthYear <> 0 UNION SELECT Name, BirthYear FROM TVCastCrew WHERE BirthYear <> 0")
        mDB.RaiseEventMaxValueSet(DT.Rows.Count)
        For Each DR As DataRow In DT.Rows
            ' The name is passed through ReplaceApos because it is concatenated into quoted SQL
            ' literals below.
            Name = ReplaceApos(DR.Item("Name").ToString)
            ' The LEFT JOIN keeps rows that have no alias. Matching on a.CommonName also finds
            ' rows stored under an alias of this name, so a conflicting year under an alias keeps
            ' this year.
            DT2 = mDB.OpenRecordSet("(" _
                                   & "SELECT Name FROM CastCrew c LEFT JOIN Alias a ON c.Name = a.AliasName " _
                                   & "WHERE (c.Name = '" & Name & "' OR a.CommonName = '" & Name & "') AND (c.BirthYear <> " & DR.Item("BirthYear").ToString & " AND c.BirthYear <> 0)) " _
                                   & "UNION " _
                                   & "(" _
                                   & "SELECT Name FROM TVCastCrew c LEFT JOIN Alias a ON c.Name = a.AliasName " _
                                   & "WHERE (c.Name = '" & Name & "' OR a.CommonName = '" & Name & "') AND (c.BirthYear <> " & DR.Item("BirthYear").ToString & " AND c.BirthYear <> 0))")

            ' No rows means no conflicting non-zero year exists, so the year is not needed to
            ' distinguish this person.
            If DT2.Rows.Count = 0 Then
                mDB.RaiseEventInfo(Name)
                ' Only rows stored under exactly this name and year are cleared. Rows under alias
                ' names are left unchanged.
                mDB.ExecuteSQL("UPDATE CastCrew SET BirthYear = 0 WHERE Name = '" & Name & "' AND BirthYear = " & DR.Item("BirthYear").ToString)
                mDB.ExecuteSQL("UPDATE TVCastCrew SET BirthYear = 0 WHERE Name = '" & Name & "' AND BirthYear = " & DR.Item("BirthYear").ToString)
            End If
            ' Reported for every source row, whether or not it was changed, so progress reaches
            ' the maximum set before the loop.
            mDB.RaiseEventItemProcessed("")
        Next

    End Sub

#Region "Translation"
    Public Function GetString(ByVal str As String) As String
        Return GetString(str, Nothing)
    End Function
    ''' <summary>
    ''' Looks up the key case-insensitively, so "title" finds an entry "Title" -&gt; "Titel" and
    ''' returns "Titel". An entry with an empty value counts as found but leaves the text unchanged.
    ''' An unknown text is added mapped to itself, so GetString("Year") stores "Year" -&gt; "Year".
    ''' An empty string, or a missing mDB, returns at once without any formatting, even when Args
    ''' are given.
    ''' </summary>
    Public Function GetString(ByVal str As String, ByVal ParamArray Args() As Object) As String
        Dim bFound As Boolean

        If str = "" Then Return ""

        If mDB Is Nothing Then Return str

        If bUseTranslation Then
            'not in ro Selfautodetection so we write string down
            bFound = False
            ' The scan is linear because the comparison lowercases both sides rather than relying
            ' on the dictionary's own key lookup.
            For Each Item In mDB.Translation
                If str.ToLower() = Item.Key.ToLower Then
                    If Item.Value <> "" Then str = Item.Value
                    bFound = True
                    Exit For
                End If
            Next
            ' Add cannot meet an existing identical key here, because an identical key would
            ' already have matched in the case-insensitive loop.
            If bFound = False Then mDB.Translation.Add(str, str)
        End If

        ' Formatting runs after translation, so the key is the template with its placeholders. The
        ' one-argument overload passes Nothing and never formats, so braces in plain texts stay
        ' literal. String.Format throws FormatException if a translation has malformed braces or
        ' an index beyond Args.
        If Not Args Is Nothing Then Return String.Format(str, Args)
        Return str

    End Function
    ''' <summary>
    ''' Reverse lookup from translated text back to its key. It acts when translation is enabled, or
    ''' when Reverse forces it while translation is off. Matching is exact and case-sensitive. When
    ''' several keys share the same value, the first one enumerated wins. Keys that are empty are
    ''' skipped, and nothing is ever added to the table.
    ''' </summary>
    Public Function GetRevString(ByVal str As String, ByVal Reverse As Boolean) As String
        If str = "" Then Return ""
        If mDB Is Nothing Then Return str

        If bUseTranslation Or Reverse Then
            ' ContainsValue gives a quick negative, so the loop runs only when a match is known to
            ' exist.
            If mDB.Translation.ContainsValue(str) Then 'avoid the expensive loop
                For Each Item In mDB.Translation
                    If Item.Value = str Then
                        If Item.Key <> "" Then Return Item.Key
                    End If
                Next
            End If
        End If
        Return str

    End Function
    ''' <summary>
    ''' Without Reverse, this returns str unchanged unless bUseTranslation is set.
    ''' </summary>
    Public Function GetRevString(ByVal str As String) As String
        Return GetRevString(str, False)
    End Function

#End Region
#Region "Additional Information"
    ''' <summary>
    ''' Returns an empty collection when mDB is Nothing or the profile has no rows. Infos are added
    ''' in InfoName order, one clsCCVInfo per AdditionalInfo row.
    ''' </summary>
    Public Function GetAdditionalInfosByProfileID(ByVal ProfileID As String) As clsCCVInfos

        Dim Infos As New clsCCVInfos
        Dim DT As DataTable
        Dim Info As clsCCVInfo
        If Not IsNothing(mDB) Then
            DT = mDB.OpenRecordSet("SELECT * FROM AdditionalInfo WHERE ProfileID = '" & ReplaceApos(ProfileID) & "' ORDER BY InfoName")
            For Each DR As DataRow In DT.Rows
                Info = New clsCCVInfo
                Info.Name = DR.Item("InfoName").ToString
                Info.Value = DR.Item("InfoValue").ToString
                Info.Type = DR.Item("InfoType").ToString
                Info.Category = DR.Item("InfoCategory").ToString
                Infos.AddInfo(Info)
            Next
        End If

        Return Infos

    End Function
#End Region


    ''' <summary>
    ''' Forward mode replaces each text with its translation, which also registers unknown texts
    ''' through GetString. Reverse mode maps displayed texts back to their keys, with Reverse forced
    ''' so it works even when translation is disabled. The title, the control tree and the items of
    ''' MainMenuStrip are processed, in that order.
    ''' </summary>
    Public Sub TranslateForm(ByRef frm As Form, ByVal Reverse As Boolean)

        If Not Reverse Then
            frm.Text = GetString(frm.Text)
        Else
            frm.Text = GetRevString(frm.Text, True)
        End If
        TranslateControls(frm.Controls, Reverse)
        TranslateMenu(frm.MainMenuStrip, Reverse)
    End Sub
    Private Sub TranslateMenu(ByRef menu As MenuStrip, ByVal Reverse As Boolean)
        If menu Is Nothing Then Exit Sub

        TranslateToolStripItems(menu.Items, Reverse)

    End Sub
    Private Sub TranslateContextMenu(ByRef menu As ContextMenuStrip, ByVal Reverse As Boolean)
        If menu Is Nothing Then Exit Sub

        TranslateToolStripItems(menu.Items, Reverse)

    End Sub
    ''' <summary>
    ''' Recurses through DropDownItems, so submenus at any depth are translated. Menu items that
    ''' open submenus are ToolStripDropDownItems.
    ''' </summary>
    Private Sub TranslateToolStripItems(ByRef items As ToolStripItemCollection, ByVal Reverse As Boolean)
        For Each item As ToolStripItem In items
            If Not Reverse Then
                item.Text = GetString(item.Text)
            Else
                item.Text = GetRevString(item.Text, True)
            End If
            If TypeOf item Is ToolStripDropDownItem Then
                TranslateToolStripItems(DirectCast(item, ToolStripDropDownItem).DropDownItems, Reverse)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Depth-first over the whole control tree. A WebBrowser keeps its own Text and context menu
    ''' untouched, but its child controls are still visited.
    ''' </summary>
    Private Sub TranslateControls(ByRef ctls As Control.ControlCollection, ByVal Reverse As Boolean)
        For Each ctl As Control In ctls
            If Not TypeOf ctl Is WebBrowser Then
                If Not Reverse Then
                    ctl.Text = GetString(ctl.Text)
                Else
                    ctl.Text = GetRevString(ctl.Text, True)
                End If
                TranslateContextMenu(ctl.ContextMenuStrip, Reverse)
            End If
            ' Column headers are not part of Text, so DataGridView and ListView columns are
            ' handled separately here.
            If TypeOf ctl Is DataGridView Then
                For Each column As DataGridViewColumn In DirectCast(ctl, DataGridView).Columns
                    column.HeaderText = If(Reverse, GetRevString(column.HeaderText, True), GetString(column.HeaderText))
                Next
            End If
            If TypeOf ctl Is ListView Then
                For Each column As ColumnHeader In DirectCast(ctl, ListView).Columns
                    column.Text = If(Reverse, GetRevString(column.Text, True), GetString(column.Text))
                Next
            End If
            ' Called for every control, so controls nested in panels, group boxes and tab pages
            ' are reached too.
            TranslateControls(ctl.Controls, Reverse)
        Next
    End Sub

    ''' <summary>
    ''' First resolves the common name, then tries "&lt;name&gt;(&lt;year&gt;).jpg" when a year is
    ''' given, then "&lt;name&gt;.jpg". If neither file exists and the year is not zero, the
    ''' year-specific path is returned. For example, "X" with 1970 yields "X(1970).jpg" even though
    ''' that file is missing. With year 0 the plain path is returned whether or not it exists, so
    ''' callers must still check the file.
    ''' </summary>
    Public Function GetHeadshotFilePath(ByVal CreditName As String, ByVal BirthYear As Integer) As String
        Dim HeadshotFilePath As String

        CreditName = mDB.GetCommonName(CreditName, BirthYear.ToString)
        Dim HeadshotFilePathByBirthYear As String = ""
        If BirthYear <> 0 Then
            HeadshotFilePathByBirthYear = HeadshotFolderPath & ReplaceInvalidFileCharacters(CreditName) & "(" & BirthYear.ToString & ").jpg"
            If IO.File.Exists(HeadshotFilePathByBirthYear) Then
                Return HeadshotFilePathByBirthYear
            End If
        End If
        HeadshotFilePath = HeadshotFolderPath & ReplaceInvalidFileCharacters(CreditName) & ".jpg"
        If Not IO.File.Exists(HeadshotFilePath) And BirthYear <> 0 Then HeadshotFilePath = HeadshotFilePathByBirthYear

        Return HeadshotFilePath

    End Function

    ''' <summary>
    ''' Any exception from the clipboard, such as another process holding it or a non-STA thread,
    ''' yields an empty string.
    ''' </summary>
    Public Function GetClipboardContent() As String
        Try
            Return Clipboard.GetText
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Clipboard.SetText throws on null or empty text, so an empty content also returns False here.
    ''' </summary>
    Public Function SetClipboardContent(ByVal content As String) As Boolean
        Try
            Clipboard.SetText(content)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns episodes first, in the order of the SQL sort, then movie profiles sorted by title.
    ''' Each item appears once. Rows with roles like '?Div%' and credit-only rows are excluded.
    ''' IncludeCast and IncludeCrew choose between rows with IsCast set and rows without it. The
    ''' result is empty when CreditName is empty or neither data kind is requested.
    ''' </summary>
    Public Function GetAppearances(ByVal CreditName As String, ByVal BirthYear As Integer, ByVal IncludeCast As Boolean, ByVal IncludeCrew As Boolean, _
                                 ByVal bIncludeMovieData As Boolean, ByVal bIncludeTVData As Boolean, ByVal bOnlyIncludeAssignedEpisodes As Boolean, _
                                 ByVal bUseOriginalTitleForSorting As Boolean, ByVal bUseCustomTitleForSorting As Boolean) As ArrayList
        Dim DT As DataTable
        Dim DT2 As DataTable
        Dim AliasCount As Integer
        Dim Query As String
        Dim CastCrewField As String
        Dim Ep As clsCCVEpisode
        Dim IsSelected As Boolean
        Dim MovieProfiles As clsCCVProfiles
        Dim Profile As clsCCVProfile
        Dim SortBy As String

        Dim Appearances As New ArrayList

        If CreditName = "" Then
            Return Appearances
        End If
        If Not bIncludeTVData And Not bIncludeMovieData Then Return Appearances

        ' A BirthYear of -1 switches the search to the DubbingArtist column and then accepts any
        ' birth year by treating the year as 0.
        CastCrewField = "c.Name"
        If BirthYear = -1 Then
            CastCrewField = "c.DubbingArtist"
            BirthYear = 0
        End If

        ' Padding makes text episode numbers sort numerically where '+' concatenates: "7" becomes
        ' "0007" and then "007", and "12" becomes "00012" and then "012". The .db3 variant orders
        ' by EpisodeNo directly.
        SortBy = " ORDER BY s.SeriesID, e.Season, right('000' + e.EpisodeNo, 3)"
        If Type = ".db3" Then
            SortBy = " ORDER BY s.SeriesID, e.Season, e.EpisodeNo"
        End If
        ' Searches start from the common name. Every alias of that name is queried afterwards, so
        ' credits stored under any alias are found too.
        Dim CreditNameCommon As String = ReplaceApos(GetCommonName(CreditName, BirthYear))
        DT2 = OpenRecordSet("SELECT DISTINCT AliasName FROM Alias WHERE CommonName = '" & CreditNameCommon & "'")
        AliasCount = DT2.Rows.Count

        Dim CurrentName As String

        If bIncludeTVData Then
            ' Joining Profile2Episodes keeps only episodes that have a row in that table. An
            ' episode can then return several rows, which the Contains check below collapses.
            If bOnlyIncludeAssignedEpisodes Then
                Query = "SELECT s.OriginalTitle, s.Title, s.SortTitle, s.OriginalSortTitle, s.SeriesID, c.Role, c.Name, c.DubbingArtist, e.EpisodeTitle, e.EpisodeOriginalTitle, e.Season, e.EpisodeNo, " _
                      & "c.IsCast, e.EpisodeID, c.BirthYear, c.IsVoice, c.IsUncredited, c.IsCreditOnly FROM TVCastCrew c,TVSeries s, Episodes e, Profile2Episodes ep WHERE " _
                      & CastCrewField & " = '" & CreditNameCommon & "' AND s.SeriesID = e.SeriesID AND c.EpisodeID = e.EpisodeID AND c.EpisodeID = ep.EpisodeID AND c.Role NOT LIKE '?Div%' AND c.IsCreditOnly = false" _
                      & SortBy
            Else
                Query = "SELECT s.OriginalTitle, s.Title, s.SortTitle, s.OriginalSortTitle, s.SeriesID, c.Role, c.Name, c.DubbingArtist, e.EpisodeTitle, e.EpisodeOriginalTitle, e.Season, e.EpisodeNo, " _
                            & "c.IsCast, e.EpisodeID, c.BirthYear, c.IsVoice, c.IsUncredited, c.IsCreditOnly FROM TVCastCrew c, TVSeries s, Episodes e WHERE " _
                            & CastCrewField & " = '" & CreditNameCommon & "' AND s.SeriesID = e.SeriesID AND c.EpisodeID = e.EpisodeID AND c.Role NOT LIKE '?Div%' AND c.IsCreditOnly = false" _
                            & SortBy
            End If
            DT = OpenRecordSet(Query)
            For Each DR As DataRow In DT.Rows
                ' Relies on implicit conversion between Integer and String. Year 0 accepts every
                ' row, while 1970 accepts only rows whose BirthYear text is "1970".
                If BirthYear = "0" Or DR.Item("BirthYear").ToString = BirthYear Then 'if BirthYear = 0 no BY is set so we add ALL
                    Ep = GetTVShows.GetEpisodeByID(DR.Item("EpisodeID").ToString)
                    ' An episode is skipped once it has been added, even if a later row for it
                    ' would fall in the other cast/crew category.
                    If Appearances.Contains(Ep) Then Continue For

                    IsSelected = False
                    If DR.Item("IsCast") And IncludeCast Then IsSelected = True
                    If Not DR.Item("IsCast") And IncludeCrew Then IsSelected = True
                    If IsSelected Then Appearances.Add(Ep)
                End If
            Next
            ' Repeats the episode query for each alias, using the same year and cast/crew filters.
            If AliasCount <> 0 Then
                For Each DR2 As DataRow In DT2.Rows
                    CurrentName = ReplaceApos(DR2.Item("AliasName").ToString)
                    ' The alias equal to the common name, ignoring case, was already covered by
                    ' the first query.
                    If LCase(CurrentName) <> LCase(CreditNameCommon) Then
                        If bOnlyIncludeAssignedEpisodes Then
                            Query = "SELECT s.OriginalTitle, s.Title, s.SortTitle, s.OriginalSortTitle, e.SeriesID, c.Role, c.Name, c.DubbingArtist, e.EpisodeTitle, e.EpisodeOriginalTitle, e.Season, e.EpisodeNo, " _
                                  & "c.IsCast, e.EpisodeID, c.BirthYear, c.IsVoice, c.IsUncredited, c.IsCreditOnly FROM TVCastCrew c, TVSeries s, Episodes e, Profile2Episodes ep WHERE " _
                                  & CastCrewField & " = '" & CurrentName & "' AND e.SeriesID = s.SeriesID AND c.EpisodeID = e.EpisodeID AND c.EpisodeID = ep.EpisodeID AND c.Role NOT LIKE '?Div%' AND c.IsCreditOnly = false" _
                                  & SortBy
                        Else
                            Query = "SELECT s.OriginalTitle, s.Title, s.SortTitle, s.OriginalSortTitle, e.SeriesID, c.Role, c.Name, c.DubbingArtist, e.EpisodeTitle, e.EpisodeOriginalTitle, e.Season, e.EpisodeNo, " _
                                 & "c.IsCast, e.EpisodeID, c.BirthYear, c.IsVoice, c.IsUncredited, c.IsCreditOnly FROM TVCastCrew c, TVSeries s, Episodes e WHERE " _
                                 & CastCrewField & " = '" & CurrentName & "' AND e.SeriesID = s.SeriesID AND c.EpisodeID = e.EpisodeID AND c.Role NOT LIKE '?Div%' AND c.IsCreditOnly = false" _
                                 & SortBy
                        End If
                        DT = OpenRecordSet(Query)
                        For Each DR As DataRow In DT.Rows
                            If BirthYear = "0" Or DR.Item("BirthYear").ToString = BirthYear Then
                                Ep = GetTVShows.GetEpisodeByID(DR.Item("EpisodeID").ToString)
                                If Appearances.Contains(Ep) Then Continue For
                                IsSelected = False
                                If DR.Item("IsCast") And IncludeCast Then IsSelected = True
                                If Not DR.Item("IsCast") And IncludeCrew Then IsSelected = True
                                If IsSelected Then Appearances.Add(Ep)
                            End If
                        Next
                    End If
                Next
            End If
        End If
        ' Movie profiles are gathered in a separate collection so they can be sorted by title
        ' before being appended after the episodes.
        If bIncludeMovieData Then
            MovieProfiles = New clsCCVProfiles
            ' No ORDER BY is used because the order comes from SortByTitle below.
            Query = "SELECT m.Title, m.SortTitle, m.OriginalSortTitle, m.CustomTitle, m.CustomSortTitle, c.ProfileID, c.Role, c.Name, c.DubbingArtist, m.OriginalTitle, c.IsCast, c.BirthYear, c.IsVoice, c.IsUncredited, c.IsCreditOnly FROM CastCrew c, Profiles m WHERE " _
                  & CastCrewField & " = '" & CreditNameCommon & "' AND c.ProfileID = m.ProfileID AND c.Role NOT LIKE '?Div%' AND c.IsCreditOnly = false"
            DT = OpenRecordSet(Query)

            For Each DR As DataRow In DT.Rows
                If BirthYear = "0" Or DR.Item("BirthYear").ToString = BirthYear Then
                    Profile = GetProfiles.ItemByID(DR.Item("ProfileID").ToString)
                    If Appearances.Contains(Profile) Then Continue For
                    IsSelected = False
                    If DR.Item("IsCast") And IncludeCast Then IsSelected = True
                    If Not DR.Item("IsCast") And IncludeCrew Then IsSelected = True
                    If IsSelected Then MovieProfiles.AddProfile(Profile)
                End If
            Next
            ' Same alias expansion as for TV, applied to CastCrew and Profiles.
            If AliasCount <> 0 Then
                For Each DR2 As DataRow In DT2.Rows
                    CurrentName = ReplaceApos(DR2.Item("AliasName").ToString)
                    If LCase(CurrentName) <> LCase(CreditNameCommon) Then
                        Query = "SELECT m.Title, m.SortTitle, m.OriginalSortTitle, m.CustomTitle, m.CustomSortTitle, c.ProfileID, c.Role, c.Name, c.DubbingArtist, m.OriginalTitle, c.IsCast, c.BirthYear, c.IsVoice, c.IsUncredited, c.IsCreditOnly FROM CastCrew c, Profiles m WHERE " _
                              & CastCrewField & " = '" & CurrentName & "' AND c.ProfileID = m.ProfileID AND c.Role NOT LIKE '?Div%' AND c.IsCreditOnly = false"

                        DT = OpenRecordSet(Query)
                        For Each DR As DataRow In DT.Rows
                            If BirthYear = "0" Or DR.Item("BirthYear").ToString = BirthYear Then
                                Profile = GetProfiles.ItemByID(DR.Item("ProfileID").ToString)
                                If Appearances.Contains(Profile) Then Continue For
                                IsSelected = False
                                If DR.Item("IsCast") And IncludeCast Then IsSelected = True
                                If Not DR.Item("IsCast") And IncludeCrew Then IsSelected = True
                                If IsSelected Then MovieProfiles.AddProfile(Profile)
                            End If
                        Next
                    End If
                Next
            End If

            ' The two flags choose which title field SortByTitle uses as the sort key.
            MovieProfiles.SortByTitle(bUseOriginalTitleForSorting, bUseCustomTitleForSorting)

            'Distinct entries
            For Each Profile In MovieProfiles
                ' The Contains checks above look at Appearances, which holds no profiles until
                ' this loop, so this test is what keeps each profile once.
                If Not Appearances.Contains(Profile) Then Appearances.Add(Profile)
            Next
        End If

        Return Appearances

    End Function


    ''' <summary>
    ''' Returns the Description attribute of each Locality under the Localities node of
    ''' mLocalitiesXML, in document order.
    ''' </summary>
    Public Function GetLocalities() As List(Of String)
        Dim res As New List(Of String)
        For Each LocalityNode As XmlNode In mLocalitiesXML.SelectSingleNode("Localities").SelectNodes("Locality")
            res.Add(GetAttributValue(LocalityNode, "Description", ""))
        Next
        Return res
    End Function

#Region "SchemaUpdate"
    ''' <summary>
    ''' Each block runs only when the stored Schema is below its number, so a database at 95 runs
    ''' just the 96, 97 and 98 blocks. The blocks run in ascending order, and the new version is
    ''' written last, after all changes.
    ''' </summary>
    Private Sub UpdateDatabase()
        If Schema >= DbSchema Then Exit Sub

        If Schema < 87 Then
            ' ALTER TABLE ADD COLUMN gives existing rows no value, and these blocks set no default
            ' for IsCreditOnly.
            ExecuteSQL("ALTER TABLE CastCrew ADD COLUMN IsCreditOnly yesno")
            ExecuteSQL("ALTER TABLE TVCastCrew ADD COLUMN IsCreditOnly yesno")
        End If

        If Schema < 88 Then
            ExecuteSQL("ALTER TABLE Users ADD COLUMN IsActive yesno")
            ' Existing users get IsActive set to true so the new column starts true for all of
            ' them.
            ExecuteSQL("Update Users SET IsActive = true")
        End If

        If Schema < 89 Then
            ' Clears the MD5 value of every profile.
            ExecuteSQL("Update Profiles SET MD5 = ''")
        End If

        If Schema < 90 Then
            ExecuteSQL("ALTER TABLE Profiles ADD COLUMN CustomTitle varchar")
            ExecuteSQL("ALTER TABLE Profiles ADD COLUMN CustomSortTitle varchar")
        End If

        If Schema < 91 Then
            ' Statements with WITH COMPRESSION or REFERENCES go through CreateCommand instead of
            ' ExecuteSQL.
            CreateCommand("ALTER TABLE VideoFormat ADD COLUMN Color varchar WITH COMPRESSION")
            ExecuteSQL("ALTER TABLE VideoFormat ADD COLUMN Dim2D yesno")
            ExecuteSQL("ALTER TABLE VideoFormat ADD COLUMN Dim3DAnaglyph yesno")
            ExecuteSQL("ALTER TABLE VideoFormat ADD COLUMN Dim3DBluRay yesno")
            ' Existing video formats are marked as 2D, and both 3D flags are left unset.
            ExecuteSQL("UPDATE VideoFormat SET Dim2D = true")

            CreateCommand("ALTER TABLE CastCrew ADD COLUMN DubbingArtist varchar WITH COMPRESSION")
            CreateCommand("ALTER TABLE TVCastCrew ADD COLUMN DubbingArtist varchar WITH COMPRESSION")

            ExecuteSQL("ALTER TABLE PurchaseInfo ADD COLUMN IsGift yesno")
            CreateCommand("ALTER TABLE PurchaseInfo ADD COLUMN ReceivedFrom varchar WITH COMPRESSION REFERENCES Users(UserID)")
        End If

        If Schema < 92 Then
            CreateCommand("ALTER TABLE AdditionalInfo ADD COLUMN InfoCategory varchar WITH COMPRESSION")
        End If

        If Schema < 93 Then
            ExecuteSQL("ALTER TABLE SQLQueries ADD COLUMN IsFilter yesno")
            ' Case-insensitive, and Singleline lets "." span line breaks. Statements that select
            ' "*", or a column list containing profileid, from profiles match. "SELECT * FROM
            ' Profiles" and "SELECT p.ProfileID FROM Profiles p" match, while "SELECT Title FROM
            ' Profiles" does not.
            Dim rgx As New Regex("select (\*|.*(.+\.)?profileid).*from profiles", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

            ' Every saved query that matches is flagged IsFilter and written back. Queries that do
            ' not match keep the new column empty.
            For Each SQLQuery As clsCCVSQLQuery In GetSQLQueries()
                If rgx.IsMatch(SQLQuery.Statement) Then
                    SQLQuery.IsFilter = True
                    SaveToDB(SQLQuery)
                End If
            Next
        End If

        ' Creates the CurrencyRates table, keyed by date and currency pair.
        If Schema < 96 Then
            'new Table for currencies
            CreateCommand("CREATE TABLE CurrencyRates (ExchangeDate date, CurrencyID_from varchar(5) WITH COMPRESSION, CurrencyID_to varchar(5) WITH COMPRESSION, ConversionValue DOUBLE, PRIMARY KEY (ExchangeDate, CurrencyID_from, CurrencyID_to))")

        End If
        ' Existing retailers are set active after the column is added, as was done for users at
        ' 88.
        If Schema < 97 Then
            CreateCommand("ALTER TABLE Retailers ADD COLUMN IsActive yesno")
            CreateCommand("UPDATE Retailers SET IsActive = true")
        End If

        ' Adds IsConcluded to TVSeries. No update follows, so existing series have no value set.
        If Schema < 98 Then
            CreateCommand("ALTER TABLE TVSeries ADD COLUMN IsConcluded yesno")
        End If


        'after all necesary changes we need to save this carsch version
        WriteDbInfo("Schema", DbSchema.ToString, "")

    End Sub

#End Region

End Class
