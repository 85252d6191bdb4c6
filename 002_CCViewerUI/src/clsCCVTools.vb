Imports System.IO
Imports System.Windows.Forms.Form
Imports System.Xml

''' <summary>
''' Renders CCViewer data into WinForms controls: awards go into a TreeView, and cast, crew and
''' episodes go into ListViews. It also opens input and credit-editing dialogs, builds display
''' titles and fetches update files from the web. Many members rely on the database object injected
''' through the write-only CCVDB property: GetString translates through it when it is set and
''' returns the raw text otherwise, the cast and crew renderers return early without it, and the
''' edit, update and file-download methods call it directly. Renderers wrap their work in
''' BeginUpdate/EndUpdate and finish with ColorList to stripe rows, and ShowEpisodes installs a
''' ListViewColumnSorter before sorting through ListViewColumnSort. The update routines download a
''' pipe-separated list, let the user pick entries, download and import each pick into the temp
''' folder the constructor creates while a progress form listens to database events, and then store
''' the server's LastUpdate stamp.
''' </summary>
Public Class clsCCVTools

    ''' <summary>
    ''' The CCViewer database instance used for translations and data access.
    ''' </summary>
    Private mDB As CCViewerDb.clsCCVDB = Nothing
    ''' <summary>
    ''' Selects how GetTitle appends an edition: 1 gives "Title: Edition", 2 gives "Title - Edition"
    ''' and 3 gives "Title (Edition)"; any other value appends nothing.
    ''' </summary>
    Public iEditionFormat As Integer = 1

    ''' <summary>
    ''' Chooses the grouping and nesting in DisplayAwards: Category and Editor group the roots by
    ''' award category and show movie titles with their nominees, while Movie and Person group by
    ''' award name and show a category level.
    ''' </summary>
    Public Enum AwardMode
        Category = 0
        Movie = 1
        Editor = 2
        Person = 3
    End Enum

    ''' <summary>
    ''' Write-only injection point for the database; until it is set, GetString returns untranslated
    ''' text and ShowCastList, ShowCrewList and AddCrewGroups return without doing anything.
    ''' </summary>
    Public WriteOnly Property CCVDB As CCViewerDb.clsCCVDB
        Set(value As CCViewerDb.clsCCVDB)
            mDB = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a tree of root group, then a Won or Nominated branch, then optional category or
    ''' movie, song and nominee or movie levels, reusing nodes by key so awards with the same group
    ''' merge. Keys are "A" plus the group name, with "Won" or "Nom" appended for the branches. Tags
    ''' such as "Category|name|year|category", "Movie|year", "Song" and "Nominee" tell later
    ''' handlers what a node holds. Example in Movie mode: two awards named X, one won and one lost,
    ''' give one root X whose two branches each hold their own category node.
    ''' </summary>
    Public Sub DisplayAwards(ByVal Awards As CCViewerDb.clsCCVAwards, ByVal Mode As clsCCVTools.AwardMode, ByRef treeAwards As TreeView)
        'Display awards in tree view
        treeAwards.BeginUpdate()
        ' Clearing first makes each call a full rebuild, and resetting the selection prevents a
        ' node from the previous content staying selected.
        treeAwards.Nodes.Clear()

        treeAwards.SelectedNode = Nothing

        For Each Award As CCViewerDb.clsCCVAward In Awards
            'Answer as Category / Movie / Production (Editor Mode) / Person
            Dim CatName = Award.AwardName
            ' In Category and Editor mode the root text is the award category; in the other modes
            ' it is the award name.
            If Mode = AwardMode.Category Or Mode = AwardMode.Editor Then CatName = Award.Category

            'Award Name
            Dim nodeCurrent As TreeNode
            If treeAwards.Nodes.ContainsKey("A" + CatName) = False Then
                nodeCurrent = treeAwards.Nodes.Add("A" + CatName, CatName)
                nodeCurrent.NodeFont = New Font(treeAwards.Font.Name, treeAwards.Font.Size, FontStyle.Bold)
                ' The root's Tag comes from whichever award created the node first; awards merged
                ' into an existing root later leave it unchanged.
                nodeCurrent.Tag = "Category|" + Award.AwardName + "|" + CStr(Award.AwardYear) + "|" + Award.Category
            Else
                nodeCurrent = treeAwards.Nodes.Item("A" + CatName)
            End If

            'Won/Lost
            If nodeCurrent.Nodes.ContainsKey("A" + CatName + "Won") = False Then
                ' Both branch nodes are created for each root before the current award is placed,
                ' so Won always sits above Nominated whichever kind of award arrives first;
                ' outside Editor mode, branches that stay empty are pruned after the loop.
                Dim nde = nodeCurrent.Nodes.Add("A" + CatName + "Won", GetString("Won") + " ")
                nde.Tag = "Won"
                nde.ForeColor = Color.DarkGreen
                nde.NodeFont = New Font(treeAwards.Font.Name, treeAwards.Font.Size, FontStyle.Bold)

            End If
            If nodeCurrent.Nodes.ContainsKey("A" + CatName + "Nom") = False Then
                Dim nde = nodeCurrent.Nodes.Add("A" + CatName + "Nom", GetString("Nominated"))
                nde.Tag = "Lost"
                nde.ForeColor = Color.DarkRed
                nde.NodeFont = New Font(treeAwards.Font.Name, treeAwards.Font.Size, FontStyle.Bold)
            End If

            ' nodeCurrent moves down to the Won or Nominated branch that matches this award, so
            ' every deeper level added below nests under that branch.
            If Award.HasWon Then
                If nodeCurrent.Nodes.ContainsKey("A" + CatName + "Won") = False Then
                    nodeCurrent = nodeCurrent.Nodes.Add("A" + CatName + "Won", GetString("Won") + " ")
                    nodeCurrent.Tag = "Won"
                    nodeCurrent.ForeColor = Color.DarkGreen
                    nodeCurrent.NodeFont = New Font(treeAwards.Font.Name, treeAwards.Font.Size, FontStyle.Bold)
                Else
                    nodeCurrent = nodeCurrent.Nodes.Item("A" + CatName + "Won")
                End If
            Else
                If nodeCurrent.Nodes.ContainsKey("A" + CatName + "Nom") = False Then
                    nodeCurrent = nodeCurrent.Nodes.Add("A" + CatName + "Nom", GetString("Nominated"))
                    nodeCurrent.Tag = "Lost"
                    nodeCurrent.ForeColor = Color.DarkRed
                    nodeCurrent.NodeFont = New Font(treeAwards.Font.Name, treeAwards.Font.Size, FontStyle.Bold)
                Else
                    nodeCurrent = nodeCurrent.Nodes.Item("A" + CatName + "Nom")
                End If
            End If

            'Category / Production
            If Mode = AwardMode.Movie Or Mode = AwardMode.Person Then
                ' Movie and Person modes add a category node under the branch, appending the award
                ' year in brackets when it is non-zero; for example, category "Best Score" with
                ' year 1994 gives "Best Score (1994)". A new node is added for each award, so
                ' repeated categories are not merged.
                Dim CategoryName = Award.Category
                If Award.AwardYear <> 0 Then CategoryName += " (" + CStr(Award.AwardYear) + ")"

                nodeCurrent = nodeCurrent.Nodes.Add(CategoryName)
                nodeCurrent.Tag = "Category|" + Award.AwardName + "|" + CStr(Award.AwardYear) + "|" + Award.Category
                nodeCurrent.ForeColor = Color.DarkBlue
            ElseIf Mode = AwardMode.Category Or Mode = AwardMode.Editor Then
                ' Category and Editor modes add the movie title instead, skipping empty titles and
                ' the placeholder text; when the movie year is 0, the Tag year falls back to the
                ' award year. If the title is skipped, later levels attach directly to the branch.
                If Award.MovieTitle <> "" And Award.MovieTitle <> "[no specific film title]" Then
                    nodeCurrent = nodeCurrent.Nodes.Add(Award.MovieTitle)
                    Dim YearString As String
                    If Award.MovieYear <> 0 Then YearString = Award.MovieYear.ToString Else YearString = Award.AwardYear.ToString
                    nodeCurrent.Tag = "Movie|" + YearString
                    nodeCurrent.ForeColor = Color.DarkBlue
                End If
            End If

            'EpisodeNameSongTitle
            If Award.EpisodeNameSongTitle <> "" Then
                ' The song or episode level nests under whatever node is current, so any nominees
                ' added below attach to it rather than to the category or movie node.
                nodeCurrent = nodeCurrent.Nodes.Add(Award.EpisodeNameSongTitle)
                nodeCurrent.Tag = "Song"
                nodeCurrent.ForeColor = Color.Green
            End If


            'Nominees / Movie
            If Mode = AwardMode.Movie Or Mode = AwardMode.Category Or Mode = AwardMode.Editor Then
                ' Each nominee becomes a leaf under the deepest node built so far for this award;
                ' Person mode adds the movie title as the last level instead of nominees.
                For Each Nominee In Award.Nominees
                    Dim nodeNominee = nodeCurrent.Nodes.Add(Nominee)
                    nodeNominee.Tag = "Nominee"
                Next
            ElseIf Mode = AwardMode.Person Then
                If Award.MovieTitle <> "[no specific film title]" And Award.MovieTitle <> "" Then
                    nodeCurrent = nodeCurrent.Nodes.Add(Award.MovieTitle)
                    Dim YearString As String
                    If Award.MovieYear <> 0 Then YearString = Award.MovieYear.ToString Else YearString = Award.AwardYear.ToString
                    nodeCurrent.Tag = "Movie|" + YearString
                End If
            End If
        Next

        'Delete unnecessary up-templates
        If Mode <> AwardMode.Editor Then
            ' Outside Editor mode, Won or Nominated branches that received no children are
            ' removed, so a group with only wins shows no empty Nominated node. The loop walks
            ' child indexes backwards so that each removal does not shift the indexes still to be
            ' visited.
            For Each nodeCategory As TreeNode In treeAwards.Nodes
                For nodeIndex = nodeCategory.Nodes.Count - 1 To 0 Step -1
                    Dim node = nodeCategory.Nodes(nodeIndex)
                    If (node.Tag = "Lost" Or node.Tag = "Won") And node.Nodes.Count = 0 Then node.Remove()
                Next
            Next
        End If

        treeAwards.ExpandAll()
        ' After expanding, the view is scrolled to the first root so the tree is shown from its
        ' top.
        If treeAwards.Nodes.Count <> 0 Then treeAwards.TopNode = treeAwards.Nodes(0)

        treeAwards.EndUpdate()
    End Sub

    ''' <summary>
    ''' Convenience overload: a repeated call for the current sort column toggles the direction
    ''' instead of forcing it.
    ''' </summary>
    Public Sub ListViewColumnSort(ByRef lView As ListView, ByVal Column As Integer, ByVal DefaultSortOrder As System.Windows.Forms.SortOrder)
        ListViewColumnSort(lView, Column, DefaultSortOrder, False)
    End Sub

    ''' <summary>
    ''' Requires lView.ListViewItemSorter to already be a ListViewColumnSorter; ShowEpisodes
    ''' installs one before calling. Without ForceSortOrder, the same column flips Ascending and
    ''' Descending, while a different column takes DefaultSortOrder. Example: sorted by column 0
    ''' ascending, a call for column 0 gives descending, and a call for column 2 sorts column 2 in
    ''' DefaultSortOrder.
    ''' </summary>
    Public Sub ListViewColumnSort(ByRef lView As ListView, ByVal Column As Integer, ByVal DefaultSortOrder As System.Windows.Forms.SortOrder, ByVal ForceSortOrder As Boolean)
        Dim Sorter As ListViewColumnSorter = lView.ListViewItemSorter
        If Column = Sorter.SortColumn And ForceSortOrder = False Then
            If Sorter.Order = SortOrder.Ascending Then Sorter.Order = SortOrder.Descending Else Sorter.Order = SortOrder.Ascending
        Else
            Sorter.SortColumn = Column
            Sorter.Order = DefaultSortOrder
        End If
        lView.Sort()
    End Sub

    ''' <summary>
    ''' Stripes rows with alternating Azure and window colour, changing only items whose background
    ''' is already one of those two, so rows given another colour, such as the light-green dividers,
    ''' keep it. With groups shown, the stripe counter runs across groups in group order, following
    ''' the grouped display rather than Items order. Without groups, each item's own index decides.
    ''' </summary>
    Public Sub ColorList(ByRef lView As ListView)
        'Set item background colors
        If lView.ShowGroups Then
            Dim iIndex As Integer = 0
            For Each lGroup As ListViewGroup In lView.Groups
                For Each lItem As ListViewItem In lGroup.Items
                    If lItem.BackColor = Color.FromName("Window") Or lItem.BackColor = Color.Azure Then
                        If iIndex Mod 2 = 0 Then lItem.BackColor = Color.Azure Else lItem.BackColor = Color.FromName("Window")
                    End If
                    iIndex += 1
                Next
            Next
        Else
            For Each lItem As ListViewItem In lView.Items
                If lItem.BackColor = Color.FromName("Window") Or lItem.BackColor = Color.Azure Then
                    If lItem.Index Mod 2 = 0 Then lItem.BackColor = Color.Azure Else lItem.BackColor = Color.FromName("Window")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Saves Address to FilePath and announces the download through the database info event, so
    ''' CCVDB must be set. Any exception is shown in a message box and turned into False; the update
    ''' routines import or copy a file only when True comes back.
    ''' </summary>
    Public Function DownloadFile(ByVal Address As String, ByVal FilePath As String) As Boolean
        Dim grabber As New System.Net.WebClient

        Try
            mDB.RaiseEventInfo(mDB.GetString("Downloading file {0}...", Path.GetFileName(FilePath)))
            grabber.DownloadFile(Address, FilePath)
        Catch ex As Exception
            MessageBox.Show(GetString("Error downloading from {0}", Address) + vbNewLine + ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the downloaded text, or "" after showing an error, so callers treat "" as failure;
    ''' an empty response from the server looks the same.
    ''' </summary>
    Public Function DownloadFile(ByVal Address As String) As String
        Dim grabber As New System.Net.WebClient
        Dim str As String = ""

        Try
            str = grabber.DownloadString(Address)
        Catch ex As Exception
            MessageBox.Show(GetString("Error downloading from {0}", Address) + vbNewLine + ex.Message)
            Return ""
        End Try

        Return str
    End Function

    ''' <summary>
    ''' Shows the shared input dialog with a free-text drop-down, owned by OwnerForm. It returns the
    ''' entered text on OK and Nothing for any other dialog result; an empty DefaultValue leaves the
    ''' box unchanged.
    ''' </summary>
    Public Function InputText(ByVal Message As String, ByVal Title As String, ByVal DefaultValue As String, ByRef OwnerForm As Form) As String
        Dim frmInput As New frmInputCombo(ComboBoxStyle.DropDown)

        frmInput.Text = Title
        frmInput.LabelText = Message
        If DefaultValue <> "" Then frmInput.InputText = DefaultValue

        If frmInput.ShowDialog(OwnerForm) = DialogResult.OK Then Return frmInput.InputText
        Return Nothing
    End Function

    ''' <summary>
    ''' A non-empty DefaultValue goes into the text box; otherwise the first value is preselected
    ''' when the list has any, and with an empty list the box starts blank. Returns Nothing unless
    ''' the dialog is confirmed with OK.
    ''' </summary>
    Public Function InputCombo(ByVal Message As String, ByVal ComboStyle As ComboBoxStyle, ByVal Values As List(Of String), ByVal Title As String, ByRef OwnerForm As Form, Optional ByVal DefaultValue As String = "") As String
        Dim frmInput As New frmInputCombo(ComboStyle)

        frmInput.Text = Title
        frmInput.LabelText = Message
        frmInput.AddItems(Values)
        If DefaultValue <> "" Then
            frmInput.InputText = DefaultValue
        ElseIf Values.Count > 0 Then
            frmInput.SelectedIndex = 0
        End If

        If frmInput.ShowDialog(OwnerForm) = DialogResult.OK Then Return frmInput.InputText
        Return Nothing
    End Function

    ''' <summary>
    ''' Works like the list overload but fills the combo from a DataTable through AddBySQL;
    ''' preselection depends on the table's row count.
    ''' </summary>
    Public Function InputCombo(ByVal Message As String, ByVal ComboStyle As ComboBoxStyle, ByVal DataTable As DataTable, ByVal Title As String, ByRef OwnerForm As Form, Optional ByVal DefaultValue As String = "") As String
        Dim frmInput As New frmInputCombo(ComboStyle)

        frmInput.Text = Title
        frmInput.LabelText = Message
        frmInput.AddBySQL(DataTable)
        If DefaultValue <> "" Then
            frmInput.InputText = DefaultValue
        ElseIf DataTable.Rows.Count > 0 Then
            frmInput.SelectedIndex = 0
        End If

        If frmInput.ShowDialog(OwnerForm) = DialogResult.OK Then Return frmInput.InputText
        Return Nothing
    End Function

    ''' <summary>
    ''' Falls back to the untranslated text when no database is set, so UI strings still appear
    ''' before CCVDB is assigned.
    ''' </summary>
    Public Function GetString(ByVal str As String) As String
        If mDB Is Nothing Then Return str Else Return mDB.GetString(str)
    End Function

    ''' <summary>
    ''' Without a database, the arguments are applied with String.Format; for example, "Error
    ''' downloading from {0}" with "a.txt" gives "Error downloading from a.txt". With a database,
    ''' the text and arguments are passed to its GetString.
    ''' </summary>
    Public Function GetString(ByVal str As String, ParamArray Args() As Object) As String
        If mDB Is Nothing Then Return String.Format(str, Args) Else Return mDB.GetString(str, Args)
    End Function

    ''' <summary>
    ''' Fills a name/role list from cast credits and treats roles starting with "[Div" as markers: a
    ''' divider row is bold, [DivGroup] indents the following rows by two spaces, and [DivEnd] ends
    ''' the indent without adding a row. Each row's Tag holds its credit, or the artist's name for
    ''' the extra dubbing row. Returns without touching the list when no database is set.
    ''' </summary>
    Public Sub ShowCastList(ByRef lView As ListView, ByRef CCVCast As CCViewerDb.clsCCVCredits, ByVal LastNameFirst As Boolean)
        If mDB Is Nothing Then Return

        lView.BeginUpdate()
        lView.Items.Clear()
        ' A fresh image list holds the single person icon, which marks credits that have a
        ' headshot file on disk.
        Dim lImageList As New ImageList
        lImageList.Images.Add("icon_person", My.Resources.icon_person)
        lView.SmallImageList = lImageList

        Dim Padding As Integer = 0

        'Write actors to listview
        Dim strDiv As String = ""
        Dim lItem As ListViewItem = Nothing
        For Each Credit As CCViewerDb.clsCCVCredit In CCVCast
            Dim CreditRole As String
            ' A null role becomes "" so that StartsWith and the comparisons below always work on a
            ' string.
            If String.IsNullOrEmpty(Credit.Role) Then CreditRole = "" Else CreditRole = Credit.Role
            If CreditRole <> "[DivEnd]" Then
                'Show Person
                lItem = lView.Items.Add(Space(Padding) + Credit.FullName)
                lItem.Tag = Credit
            End If

            If CreditRole.StartsWith("[Div") Then
                If CreditRole <> "[DivEnd]" Then
                    'Divider

                    '[DivGroup] allows a "level in between", changes the padding
                    If CreditRole = "[DivGroup]" Then
                        ' A group divider is shown unindented in dark red, and it sets Padding to
                        ' 2 so the rows after it are indented until [DivEnd].
                        lItem.ForeColor = Color.DarkRed
                        lItem.Text = lItem.Text.Trim
                        Padding = 2
                    Else
                        ' Other dividers, such as [DivEpisode], get a light-green background,
                        ' which ColorList then leaves alone.
                        lItem.BackColor = Color.LightGreen
                    End If
                    lItem.Font = New System.Drawing.Font(lItem.Font, FontStyle.Bold)
                    ' An episode divider that is not the first row gets a blank row inserted at
                    ' its position, pushing the divider down by one to separate episodes.
                    If CreditRole = "[DivEpisode]" And lItem.Index > 0 Then lView.Items.Insert(lItem.Index, "")
                    ' The divider text is remembered so that a later credit whose role equals it
                    ' shows an empty role instead of repeating it.
                    strDiv = lItem.Text
                Else
                    'End of Divider
                    Padding = 0
                    strDiv = ""
                End If
            Else
                ' For last-name-first display the name is rebuilt as "Last, First Middle": for
                ' example, Smith, John and A give "Smith, John A". A last name alone gets no
                ' comma, and a middle name without a first name gives "Smith, A".
                If LastNameFirst Then
                    Dim strLastName As String = Credit.LastName
                    Dim strMiddleName As String = Credit.MiddleName
                    Dim strFirstName As String = Credit.FirstName
                    If strMiddleName <> "" Or strFirstName <> "" Then strLastName += ", "
                    strLastName += strFirstName
                    If strFirstName <> "" Then strLastName += " "
                    strLastName += strMiddleName
                    lItem.Text = Space(Padding) + strLastName
                End If

                'Character
                If strDiv = CreditRole Then CreditRole = ""
                ' Each set flag appends its translated marker after the role, always in the order
                ' voice, uncredited, credit only, puppeteer.
                If Credit.IsVoice Then CreditRole += " " + GetString("(voice)")
                If Credit.IsUncredited Then CreditRole += " " + GetString("(uncredited)")
                If Credit.IsCreditOnly Then CreditRole += " " + GetString("(credit only)")
                If Credit.IsPuppeteer Then CreditRole += " " + GetString("(Puppeteer)")
                lItem.SubItems.Add(CreditRole)
                ' The person icon is shown only when the headshot file exists locally.
                If mDB IsNot Nothing AndAlso System.IO.File.Exists(Credit.GetHeadshotFilePath) Then
                    lItem.ImageKey = "icon_person"
                End If
            End If

            'reg. recurring line
            If Credit.IsRegular Then lItem.ForeColor = Color.Blue

            'Dubbing Artist
            If Credit.DubbingArtist <> "" Then
                ' A dubbing artist gets an extra row below the credit, with an empty name and the
                ' artist in grey brackets in the role column. Turning off UseItemStyleForSubItems
                ' lets that sub-item keep its own colour.
                lItem = lView.Items.Add("")
                lItem.UseItemStyleForSubItems = False
                lItem.Tag = Credit.DubbingArtist
                Dim DatItem = lItem.SubItems.Add("(" + Credit.DubbingArtist + ")")
                DatItem.ForeColor = Color.Gray
            End If
        Next

        ' Striping runs last so the alternating colours follow the final rows, including the
        ' inserted blank rows and dubbing rows.
        ColorList(lView)
        lView.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds one group per crew role value in the database mapping, named DividerName plus the role,
    ''' and then a headerless DividerName + "Default" group. The name check stops a role that
    ''' several mapping keys share from creating repeat groups. ShowCrewList calls this once with an
    ''' empty prefix and again with each episode name, so every episode gets its own set of groups.
    ''' </summary>
    Private Sub AddCrewGroups(ByRef lView As ListView, ByVal DividerName As String)
        If mDB Is Nothing Then Return

        'Add groups according to crew roles
        For Each CrewRole As String In mDB.CrewMapping.Values
            Dim Found As Boolean = False
            For Each objGroup As ListViewGroup In lView.Groups
                If objGroup.Name = DividerName + CrewRole Then
                    Found = True
                    Exit For
                End If
            Next
            If Found = False Then lView.Groups.Add(New ListViewGroup(DividerName + CrewRole, GetString(CrewRole)))
        Next
        lView.Groups.Add(New ListViewGroup(DividerName + "Default", ""))
    End Sub

    ''' <summary>
    ''' Renders crew credits into the prefixed groups that AddCrewGroups creates. strDiv holds the
    ''' current episode prefix, which is empty before the first episode marker, and strGroup holds
    ''' the group of an active [DivGroup] block so that its members are indented. Items are placed
    ''' in groups by name key, so each group must exist before an item is assigned to it.
    ''' </summary>
    Public Sub ShowCrewList(ByRef lView As ListView, ByRef CCVCrew As CCViewerDb.clsCCVCredits, ByVal LastNameFirst As Boolean)
        If mDB Is Nothing Then Return

        lView.BeginUpdate()
        lView.Items.Clear()
        ' Groups are cleared along with items because they are rebuilt on each call and again for
        ' each episode.
        lView.Groups.Clear()
        Dim lImageList As New ImageList
        lImageList.Images.Add("icon_person", My.Resources.icon_person)
        lView.SmallImageList = lImageList

        'Add groups according to crew roles
        AddCrewGroups(lView, "")

        'Write actors to listview
        Dim lItem As ListViewItem
        Dim strDiv As String = ""
        Dim strGroup As String = ""
        Dim strName, IDString As String
        For Each Credit As CCViewerDb.clsCCVCredit In CCVCrew
            Dim CreditRole As String
            If String.IsNullOrEmpty(Credit.Role) Then CreditRole = "" Else CreditRole = Credit.Role
            ' An episode marker is filed under the previous prefix's Default group, then becomes
            ' the new prefix and gets its own role groups, so the credits that follow are grouped
            ' under this episode.
            If CreditRole = "[DivEpisode]" Then
                'Episode:
                strGroup = ""
                lItem = lView.Items.Add(Credit.FullName)
                lItem.Tag = Credit
                lItem.Group = lView.Groups(strDiv + "Default")
                strDiv = Credit.FullName

                AddCrewGroups(lView, strDiv)

                lItem.BackColor = Color.LightGreen
                lItem.Font = New System.Drawing.Font(lItem.Font, FontStyle.Bold)
            ElseIf CreditRole = "[DivGroup]" Then
                'GroupID
                lItem = lView.Items.Add(Credit.FullName)
                lItem.Tag = Credit
                lItem.ForeColor = Color.BlueViolet
                ' A group marker first joins the Default group, and strGroup records that group so
                ' the members that follow can be indented.
                strGroup = strDiv + "Default"
                lItem.Group = lView.Groups(strGroup)
                ' The marker looks ahead to the next credit: if that credit's role is in the
                ' mapping, the marker moves into that role's group; if the marker is the last
                ' credit, it stays in Default.
                Dim Index As Integer = CCVCrew.IndexOf(Credit) + 1
                If Not CCVCrew.Count <= Index Then
                    Dim NextCreditRole As String = CCVCrew(Index).Role
                    If mDB.CrewMapping.ContainsKey(NextCreditRole) Then
                        strGroup = strDiv + mDB.CrewMapping(NextCreditRole)
                        lItem.Group = lView.Groups(strGroup)
                    End If
                End If
            ElseIf CreditRole = "[DivEnd]" Then
                ' The end marker adds no row and clears strGroup, which ends any indentation.
                strGroup = ""
            Else
                'normal line
                If LastNameFirst Then
                    ' Uses the same "Last, First Middle" rebuild as ShowCastList.
                    strName = Credit.LastName
                    Dim strMiddleName As String = Credit.MiddleName
                    Dim strFirstName As String = Credit.FirstName
                    If strMiddleName <> "" Or strFirstName <> "" Then strName += ", "
                    strName += strFirstName
                    If strFirstName <> "" Then strName += " "
                    strName += strMiddleName
                Else
                    strName = Credit.FullName
                End If
                lItem = lView.Items.Add(strName)

                'divider
                IDString = strDiv + "Default"
                ' Mapped roles go into the episode's role group, and all other roles go into its
                ' Default group.
                If mDB.CrewMapping.ContainsKey(CreditRole) Then
                    IDString = strDiv + mDB.CrewMapping(CreditRole)
                    lItem.Group = lView.Groups(IDString)
                Else
                    lItem.Group = lView.Groups(IDString)
                End If
                ' Landing in a group other than the active block's group ends the block for good,
                ' so only consecutive credits that share the marker's group are indented.
                If IDString <> strGroup Then strGroup = ""

                'Indent, if in GroupId
                If strGroup <> "" Then lItem.IndentCount = 1

                lItem.Tag = Credit

                ' The role is translated for display only; the Tag keeps the credit object with
                ' its raw role.
                CreditRole = GetString(CreditRole)
                If Credit.IsUncredited Then CreditRole += " " + GetString("(uncredited)")
                If Credit.IsCreditOnly Then CreditRole += " " + GetString("(credit only)")

                lItem.SubItems.Add(CreditRole)
                If mDB IsNot Nothing AndAlso System.IO.File.Exists(Credit.GetHeadshotFilePath) Then
                    lItem.ImageKey = "icon_person"
                End If

                'reg. recurring line
                If Credit.IsRegular Then lItem.ForeColor = Color.Blue

            End If
        Next

        ColorList(lView)
        lView.EndUpdate()
    End Sub

    ''' <summary>
    ''' Generates a title string for a CCVProfile instance based on the given options.
    ''' </summary>
    Public Function GetTitle(ByRef CCVProfile As CCViewerDb.clsCCVProfile, ByVal UseOriginalTitle As Boolean, ByVal UseCustomTitle As Boolean, ByVal UseEdition As Boolean) As String
        ' Takes the first non-empty title that the flags allow, checking custom, then original,
        ' then main, and appends the edition in the iEditionFormat style; for example, "Alien"
        ' with edition "Special" and format 3 gives "Alien (Special)". If no title is found and no
        ' edition was appended, the original title is returned even when UseOriginalTitle is
        ' False.
        Dim Title As String = ""
        If UseCustomTitle Then Title = CCVProfile.CustomTitle
        If Title = "" And UseOriginalTitle Then Title = CCVProfile.OriginalTitle
        If Title = "" Then Title = CCVProfile.Title
        If UseEdition And CCVProfile.Edition <> "" Then
            Select Case iEditionFormat
                Case 1 ': Edition
                    Title += ": " + CCVProfile.Edition
                Case 2 '- Edition
                    Title += " - " + CCVProfile.Edition
                Case 3 '() Edition
                    Title += " (" + CCVProfile.Edition + ")"
            End Select
        End If

        If Title = "" Then Return CCVProfile.OriginalTitle
        Return Title
    End Function

    ''' <summary>
    ''' Uses the preferred title, original or main according to the flag, and falls back to the
    ''' other one when the preferred title is empty; the result is "" only when both are empty.
    ''' </summary>
    Public Function GetTitle(ByRef CCVEpisode As CCViewerDb.clsCCVEpisode, ByVal UseOriginalTitle As Boolean) As String
        Dim Title As String = ""

        If UseOriginalTitle Then
            Title = CCVEpisode.OriginalTitle
            If Title = "" Then Title = CCVEpisode.Title
        Else
            Title = CCVEpisode.Title
            If Title = "" Then Title = CCVEpisode.OriginalTitle
        End If

        Return Title
    End Function

    ''' <summary>
    ''' Same preference and fallback as the episode overload, written with early returns.
    ''' </summary>
    Public Function GetTitle(ByRef CCVTVShow As CCViewerDb.clsCCVTVShow, ByVal UseOriginalTitle As Boolean) As String
        Dim Title As String = ""

        If UseOriginalTitle Then
            Title = CCVTVShow.OriginalTitle
            If Title <> "" Then Return Title
        End If


        Title = CCVTVShow.Title

        If Title = "" Then
            Return CCVTVShow.OriginalTitle
        End If

        Return Title
    End Function

    ''' <summary>
    ''' Checks the original sort title and then the original title when the flag is set, then the
    ''' sort title, and finally defers to GetTitle. For example, with the flag off and no sort
    ''' title, the result is the main title or, if that is empty, the original title.
    ''' </summary>
    Public Function GetSortTitle(ByRef CCVTVShow As CCViewerDb.clsCCVTVShow, ByVal UseOriginalTitle As Boolean) As String
        Dim Title As String = ""

        If UseOriginalTitle Then
            Title = CCVTVShow.OriginalSortTitle
            If Title <> "" Then Return Title
            Title = CCVTVShow.OriginalTitle
            If Title <> "" Then Return Title
        End If

        Title = CCVTVShow.SortTitle

        If Title <> "" Then Return Title
        Return GetTitle(CCVTVShow, UseOriginalTitle)
    End Function

    ''' <summary>
    ''' Lists episodes grouped by season, one group per distinct season text, with the word "Season"
    ''' replaced by its translation. Each row shows the episode number padded to two digits (7
    ''' becomes "07"), the title and an optional air date, and its Tag holds the episode.
    ''' </summary>
    Public Sub ShowEpisodes(ByRef listEpisodes As ListView, ByRef CCVEpisodes As CCViewerDb.clsCCVEpisodes, ByVal UseOriginalTitle As Boolean, ByVal ShowAirdate As Boolean)

        'Add list of episodes to selection
        listEpisodes.BeginUpdate()
        listEpisodes.Items.Clear()
        listEpisodes.Groups.Clear()
        listEpisodes.ShowGroups = True
        For Each Episode As CCViewerDb.clsCCVEpisode In CCVEpisodes
            'Season
            Dim SeasonGroup As ListViewGroup = Nothing
            ' The translated season text serves as both group name and header, so seasons whose
            ' text ends up identical share one group.
            Dim GroupString = Episode.Season.Replace("Season", GetString("Season"))
            For Each lGroup As ListViewGroup In listEpisodes.Groups
                If lGroup.Name = GroupString Then
                    SeasonGroup = lGroup
                    Exit For
                End If
            Next
            If SeasonGroup Is Nothing Then SeasonGroup = listEpisodes.Groups.Add(GroupString, GroupString)

            'Episode
            Dim lItem As ListViewItem = listEpisodes.Items.Add(Episode.EpisodeNumber.ToString.PadLeft(2, "0"c))
            lItem.SubItems.Add(GetTitle(Episode, UseOriginalTitle))
            If ShowAirdate Then
                Dim AirDateString As String = ""
                ' A date equal to the fixed literal leaves the cell empty; any other date is shown
                ' in short date format.
                If Episode.AirDate <> #12/30/1899# Then AirDateString = Episode.AirDate.ToShortDateString
                lItem.SubItems.Add(AirDateString)
            End If
            lItem.Group = SeasonGroup
            lItem.Tag = Episode
        Next

        ' A column sorter is created on first use because ListViewColumnSort requires one; the
        ' forced call then sorts column 0 ascending instead of toggling the direction.
        If listEpisodes.ListViewItemSorter Is Nothing Then listEpisodes.ListViewItemSorter = New ListViewColumnSorter
        ListViewColumnSort(listEpisodes, 0, SortOrder.Ascending, True)

        ColorList(listEpisodes)

        listEpisodes.EndUpdate()
    End Sub

    ''' <summary>
    ''' Hosts a ctlEditCredits grid, bound to the episode's cast or crew list, in an empty dialog.
    ''' On OK that list is saved under the episode ID; on cancel the episode's list is set to
    ''' Nothing, dropping the in-memory list the grid was bound to.
    ''' </summary>
    Public Sub EditCredits(ByRef CCVEpisode As CCViewerDb.clsCCVEpisode, ByVal IsCast As Boolean)
        'Show edit window
        Dim frmCredits As New frmEditEmpty
        mDB.TranslateForm(frmCredits, False)
        Dim EditCredits As New ctlEditCredits(mDB)
        EditCredits.Parent = frmCredits.Controls("panel")
        EditCredits.Dock = DockStyle.Fill
        ' Only the episode overload passes a series ID to the editor.
        EditCredits.SetSeriesID(CCVEpisode.SeriesID)
        mDB.TranslateForm(frmCredits, False)
        If IsCast = True Then
            EditCredits.SetCast(mDB)
            EditCredits.gridSource.DataSource = CCVEpisode.Cast
            EditCredits.gridCredits.DataSource = EditCredits.gridSource
        Else
            EditCredits.SetCrewTypes(mDB)
            EditCredits.gridSource.DataSource = CCVEpisode.Crew
            EditCredits.gridCredits.DataSource = EditCredits.gridSource
        End If
        EditCredits.Focus()
        If frmCredits.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            'Save
            If IsCast Then
                ' Saving passes True with the episode ID, whereas the profile overload passes
                ' False with the profile ID.
                mDB.SaveToDB(CCVEpisode.Cast(), CCVEpisode.EpisodeID, True)
            Else
                mDB.SaveToDB(CCVEpisode.Crew(), CCVEpisode.EpisodeID, True)
            End If
        Else
            'Cancel
            If IsCast Then
                CCVEpisode.Cast = Nothing
            Else
                CCVEpisode.Crew = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as the episode overload but sets no series ID. On OK it clears MD5 and
    ''' sets LastEdited to the current time before saving the list under the profile ID.
    ''' </summary>
    Public Sub EditCredits(ByRef CCVProfile As CCViewerDb.clsCCVProfile, ByVal IsCast As Boolean)
        'Show edit window
        Dim frmCredits As New frmEditEmpty
        mDB.TranslateForm(frmCredits, False)
        Dim EditCredits As New ctlEditCredits(mDB)
        EditCredits.Parent = frmCredits.Controls("panel")
        EditCredits.Dock = DockStyle.Fill
        mDB.TranslateForm(frmCredits, False)
        If IsCast = True Then
            EditCredits.SetCast(mDB)
            EditCredits.gridSource.DataSource = CCVProfile.Cast
            EditCredits.gridCredits.DataSource = EditCredits.gridSource
        Else
            EditCredits.SetCrewTypes(mDB)
            EditCredits.gridSource.DataSource = CCVProfile.Crew
            EditCredits.gridCredits.DataSource = EditCredits.gridSource
        End If
        EditCredits.Focus()
        If frmCredits.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            'Save
            CCVProfile.MD5 = ""
            CCVProfile.LastEdited = Now
            If IsCast Then
                mDB.SaveToDB(CCVProfile.Cast(), CCVProfile.ProfileID, False)
            Else
                mDB.SaveToDB(CCVProfile.Crew(), CCVProfile.ProfileID, False)
            End If
        Else
            'Cancel edit
            If IsCast Then
                CCVProfile.Cast = Nothing
            Else
                CCVProfile.Crew = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the server's list, where each line is either "LastUpdate:n" or "file|name|stamp". Each
    ''' three-field line becomes a selectable item that starts unchecked when its stamp is not
    ''' greater than the stored LastTVUpdate, and lines with any other field count are ignored.
    ''' Chosen files are downloaded to the temp folder, imported and deleted. The server stamp is
    ''' stored after OK even with nothing selected, but not after cancel.
    ''' </summary>
    Public Sub UpdateTVShows()
        Dim URL As String = "http://www.ccv-data.example/dvdprofiler/CastCrew/"
        Dim Data As String = DownloadFile(URL + "_List.txt")
        If Data = "" Then Exit Sub

        ' Line endings are normalised before splitting so that CRLF lists do not leave a carriage
        ' return at the end of each line.
        Data = Data.Replace(vbCrLf, vbLf)
        Dim DataList() As String = Data.Split(vbLf)

        'Verify last Update Dates
        Dim LastUpdate As Integer = Integer.Parse(mDB.ReadDbInfo("LastTVUpdate", "0"))
        Dim LastUpdateServer As Integer = 0

        'Show available CCVData files
        Dim frmNewCast As New frmSelection
        Dim lNewItem As ListViewItem
        frmNewCast.Text = GetString("Update TV Data")
        For Each strLine In DataList
            If strLine.StartsWith("LastUpdate:") Then
                LastUpdateServer = Integer.Parse(strLine.Replace("LastUpdate:", ""))
            Else
                Dim DataEntries() As String = Split(strLine, "|")
                If UBound(DataEntries) = 2 Then
                    'Add item
                    lNewItem = frmNewCast.AddItem(DataEntries(1), DataEntries(0))

                    'Uncheck if already installed and newer
                    If Integer.Parse(DataEntries(2)) <= LastUpdate Then lNewItem.Checked = False
                End If
            End If
        Next

        'Download files
        If frmNewCast.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Confirming with nothing selected still records the server stamp, so the same entries
            ' start unchecked next time.
            If frmNewCast.ListIDs.Count = 0 Then
                mDB.WriteDbInfo("LastTVUpdate", LastUpdateServer.ToString, "")
                Exit Sub
            End If

            Dim frmProgress As New frmProgress

            ' Database info events go to the progress form only while the downloads run; the
            ' handlers are detached afterwards so later events do not reach this form.
            AddHandler mDB.EVT_INFO, AddressOf frmProgress.AddInfo
            AddHandler mDB.EVT_SUBINFO, AddressOf frmProgress.AddSubInfo

            frmProgress.Text = GetString("Update TV Series...")
            frmProgress.ProgressSetMaxValue(frmNewCast.ListIDs.Count)
            frmProgress.Show()
            frmProgress.Refresh()
            For Each strURL In frmNewCast.ListIDs
                ' Relative entries are resolved against the list's base address, and entries
                ' starting with "http" are used as given.
                If Not strURL.StartsWith("http") Then strURL = URL + strURL
                Dim DataPath As String = IO.Path.GetFileName(strURL)
                ' The temp file is named after the entry's last path segment, so two entries with
                ' the same file name reuse the same temp path in turn.
                Dim DataFile As String = Globals.TempFolder + DataPath
                If DownloadFile(strURL, DataFile) Then
                    mDB.ImportTVData(DataFile)
                    System.IO.File.Delete(DataFile)
                End If

                frmProgress.ProgressIncrease()
            Next
            mDB.RaiseEventInfo(GetString("Finished"))
            RemoveHandler mDB.EVT_INFO, AddressOf frmProgress.AddInfo
            RemoveHandler mDB.EVT_SUBINFO, AddressOf frmProgress.AddSubInfo
            mDB.WriteDbInfo("LastTVUpdate", LastUpdateServer.ToString, "")
        End If
    End Sub

    ''' <summary>
    ''' Passes no version, so program-update rows in the list are ignored.
    ''' </summary>
    Public Sub DownloadCCVData(ByVal DataType As String)
        DownloadCCVData(DataType, "")
    End Sub

    ''' <summary>
    ''' Uses the same list layout as UpdateTVShows but with four fields, "file|type|name|stamp". It
    ''' keeps only rows of the requested DataType and compares them against the stamp stored as
    ''' "Last" + DataType + "Update". When VersionString is given, a "Program" row with a higher
    ''' version offers to download the file into the CCViewer3 folder under the user's documents.
    ''' </summary>
    Public Sub DownloadCCVData(ByVal DataType As String, ByVal VersionString As String)
        Dim URL As String = "http://www.ccv-data.example/dvdprofiler/Data/"
        Dim Data As String = DownloadFile(URL + "_List.txt")
        If Data = "" Then Exit Sub

        Data = Data.Replace(vbCrLf, vbLf)
        Dim DataList() As String = Data.Split(vbLf)

        'Verify last Update Dates
        Dim LastUpdate As Integer = Integer.Parse(mDB.ReadDbInfo("Last" + DataType + "Update", "0"))
        Dim LastUpdateServer As Integer = 0

        'Show available CCVData files
        Dim frmNewCast As New frmSelection()
        mDB.TranslateForm(frmNewCast, False)
        frmNewCast.Text = GetString("Update " + DataType)
        For Each strLine In DataList
            ' Blank lines, such as the one after a trailing newline, are skipped, and rows with
            ' fewer than four fields are ignored.
            If strLine = "" Then Continue For
            If strLine.StartsWith("LastUpdate:") Then
                LastUpdateServer = Integer.Parse(strLine.Replace("LastUpdate:", ""))
                Continue For
            End If

            Dim DataEntries() As String = strLine.Split("|"c)
            If UBound(DataEntries) < 3 Then Continue For
            If DataEntries(1) = DataType Then
                'Add item
                Dim lNewItem As ListViewItem = frmNewCast.AddItem(DataEntries(2), DataEntries(0))

                'Uncheck if already installed and newer
                If Integer.Parse(DataEntries(3)) <= LastUpdate Then lNewItem.Checked = False
            ElseIf DataEntries(1) = "Program" And VersionString <> "" Then
                'Check for new program update
                If New Version(VersionString) < New Version(DataEntries(2).Replace("Version ", "")) Then
                    ' Versions are compared with System.Version after "Version " is stripped, so
                    ' "3.2.1" counts as older than "3.10"; a malformed version string makes the
                    ' constructor throw.
                    If MsgBox(GetString("There is a new program version available ({0}).", DataEntries(2).Replace("Version ", "")) + vbNewLine + GetString("Download now?"), MsgBoxStyle.YesNo, GetString("Progam Update available")) = MsgBoxResult.Yes Then
                        Dim strPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & "\CCViewer3\"
                        Dim strURL As String = URL
                        ' An entry starting with "http" replaces the base address; any other entry
                        ' is appended to it.
                        If DataEntries(0).StartsWith("http") Then strURL = ""
                        If DownloadFile(strURL + DataEntries(0), strPath + IO.Path.GetFileName(DataEntries(0))) Then
                            MsgBox(GetString("{0} has been downloaded to {1}", DataEntries(0), strPath))
                        End If

                    End If
                End If
            End If
        Next

        'Download files
        If frmNewCast.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If frmNewCast.ListIDs.Count = 0 Then
                mDB.WriteDbInfo("Last" + DataType + "Update", LastUpdateServer.ToString, "")
                Exit Sub
            End If

            Dim frmProgress As New frmProgress

            AddHandler mDB.EVT_INFO, AddressOf frmProgress.AddInfo
            AddHandler mDB.EVT_SUBINFO, AddressOf frmProgress.AddSubInfo

            frmProgress.Text = GetString("Update " + DataType + "...")
            frmProgress.Show()
            frmProgress.Refresh()
            frmProgress.ProgressSetMaxValue(frmNewCast.ListIDs.Count)
            ' Tool and skin files are copied into this folder, and chart and script files into its
            ' Charts and Scripts subfolders, overwriting existing files. Award, query, alias,
            ' language and exchange-rate files are imported into the database. A file of any other
            ' type is only downloaded and deleted, and the temp copy is deleted in every case.
            Dim ProgramFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\CCViewer3\"
            For Each strURL As String In frmNewCast.ListIDs
                Dim DataURL As String
                If strURL.StartsWith("http") Then DataURL = strURL Else DataURL = URL + strURL
                Dim DataPath As String = IO.Path.GetFileName(strURL)
                Dim DataFile As String = Globals.TempFolder + DataPath
                If DownloadFile(DataURL, DataFile) Then
                    Select Case DataType
                        Case "Award"
                            mDB.ImportAward(DataFile)
                        Case "SQL Queries"
                            mDB.ImportSQLQueries(DataFile)
                        Case "Alias"
                            mDB.ImportAliases(DataFile)
                        Case "Language"
                            mDB.ImportTranslation(DataFile)
                        Case "Tool"
                            System.IO.File.Copy(DataFile, ProgramFolder & DataPath, True)
                            MsgBox(GetString("{0} has been downloaded to {1}", DataPath, ProgramFolder))
                        Case "Skin"
                            System.IO.File.Copy(DataFile, ProgramFolder & DataPath, True)
                            MsgBox(GetString("{0} has been downloaded to {1}", DataPath, ProgramFolder) + vbNewLine + GetString("Unzip skin in folder {0}", ProgramFolder + "Skins"))
                        Case "Chart"
                            System.IO.File.Copy(DataFile, ProgramFolder & "Charts\" & DataPath, True)
                        Case "Script"
                            System.IO.File.Copy(DataFile, ProgramFolder & "Scripts\" & DataPath, True)
                        Case "ExchangeRates"
                            mDB.ImportExchangeRates(DataFile)
                    End Select
                    System.IO.File.Delete(DataFile)
                End If

                frmProgress.ProgressIncrease()
            Next
            mDB.RaiseEventInfo(GetString("Finished"))
            RemoveHandler mDB.EVT_INFO, AddressOf frmProgress.AddInfo
            RemoveHandler mDB.EVT_SUBINFO, AddressOf frmProgress.AddSubInfo
            mDB.WriteDbInfo("Last" + DataType + "Update", LastUpdateServer.ToString, "")
        End If
    End Sub

    ''' <summary>
    ''' Builds a CastInformation or CrewInformation XML document in memory, with a Title element
    ''' followed by the credits written twice: first with SeparateFields, then with DVDPro. The
    ''' resulting text is placed on the clipboard. Whether Ctrl is held while this runs is passed as
    ''' the flag of the first WriteXML call.
    ''' </summary>
    Public Sub CopyCreditsToClipboard(ByVal CCVCredits As CCViewerDb.clsCCVCredits, ByVal Title As String)
        Dim MS As New MemoryStream
        ' The writer and the reader below use the same ISO-8859-1 encoding, so the text decodes
        ' exactly as it was written.
        Dim XMLw As New XmlTextWriter(MS, System.Text.Encoding.GetEncoding("ISO-8859-1"))
        XMLw.Formatting = Xml.Formatting.Indented
        XMLw.WriteStartDocument()
        If CCVCredits.IsCast Then
            XMLw.WriteStartElement("CastInformation")
        Else
            XMLw.WriteStartElement("CrewInformation")
        End If

        'Title
        XMLw.WriteElementString("Title", Title)

        'Names
        CCVCredits.WriteXML(XMLw, CCViewerDb.clsCCVDB.CCVExportType.SeparateFields, ModifierKeys.HasFlag(Keys.Control))

        'Items
        CCVCredits.WriteXML(XMLw, CCViewerDb.clsCCVDB.CCVExportType.DVDPro, False)

        XMLw.WriteEndElement() 'CastInformation / CrewInformation
        XMLw.WriteEndDocument()
        XMLw.Flush()

        'Warning: After closing the XML writer, the stream is also closed (and cannot be read)
        'Read stream
        MS.Position = 0
        ' The stream was rewound to position 0 after Flush, so the reader gets the whole document
        ' starting at the XML declaration.
        Dim SR As New StreamReader(MS, System.Text.Encoding.GetEncoding("ISO-8859-1"))
        Dim strXML As String = SR.ReadToEnd
        XMLw.Close()
        SR.Close()

        ' Clipboard.SetText throws when the clipboard cannot be opened; here the failure is
        ' reported in a message box instead of propagating.
        Try
            Clipboard.SetText(strXML)
        Catch ex As Exception
            MsgBox(GetString("Error accessing clipboard!"), MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the temp folder up front because both update routines download into it;
    ''' CreateDirectory does nothing when the folder already exists.
    ''' </summary>
    Public Sub New()
        'Ensure Temp Folder
        System.IO.Directory.CreateDirectory(Globals.TempFolder)
    End Sub

End Class
