' Edits the award records of one award name and one year at a time in a tree view, and writes them
' back through the clsCCVDB object handed to the constructor. Choosing an award in comboAwards
' loads its years, and choosing a year runs UpdateAwardsList, which draws the tree through
' clsCCVTools. Save walks the tree back into a clsCCVAwards list for SaveToDB. Each node's role
' lives in its Tag, which UpdateButtons, the drag handlers and Save all read, so tags and nesting
' must stay consistent. The mSaved flag is cleared by edits and checked through IsSaved before
' switching award or year, closing, exporting or mailing.
Imports CCViewerDb
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The tree nests Category nodes (keyed "A" plus the name) over a Won group and a Nominated group
''' tagged Lost. These groups hold Movie nodes tagged "Movie|&lt;year&gt;" or Nominee nodes. As the
''' buttons and drag rules arrange it, a Movie holds either a Song node first or Nominees, and a
''' Song holds Nominees.
''' </summary>
Public Class frmEditAwards

    ' Variables
    Private mSaved As Boolean = True
    Private mCCVTools As New clsCCVTools
    Private mDB As clsCCVDB
    ''' <summary>
    ''' Year and award name the tree was loaded for, both captured in UpdateAwardsList. Save writes
    ''' to these rather than to the combo texts, because the combo selection has already moved on
    ''' when a change handler asks to save. The change handlers also put these back when the user
    ''' cancels.
    ''' </summary>
    Private CurrentYear As String = ""
    Private CurrentAward As String = ""
    ''' <summary>
    ''' Set while a change handler restores the combo text itself, so the restoring change neither
    ''' prompts again nor reloads.
    ''' </summary>
    Private mAutoChange As Boolean = False
    ''' <summary>
    ''' Cleared around programmatic changes of numMovieYear, so numMovieYear_ValueChanged neither
    ''' rewrites a movie tag nor marks the data unsaved.
    ''' </summary>
    Private mnumMovieYearChangedByUser As Boolean = True
    ' End of variables

#Region " Form stuff "
    ''' <summary>
    ''' Checks wether data of current award is saved. Cancel close command if not
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmEditAwards_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is blocked only when the user picks Cancel in the save prompt.
        If IsSaved() = False Then e.Cancel = True
    End Sub

    Private Sub frmEditAwards_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The function keys honour the Enabled state of the matching buttons, so shortcuts follow
        ' the same tag rules that UpdateButtons applies; Delete still asks for confirmation in
        ' RemoveNode.
        Select Case e.KeyCode
            Case Keys.F2 'Label editieren
                If Me.treeAwards.SelectedNode IsNot Nothing Then Me.treeAwards.SelectedNode.BeginEdit()
            Case Keys.F4 'Add Category
                If btAddCategory.Enabled Then AddCategory()
            Case Keys.F5 'Add MovieTitle
                If btAddMovieTitle.Enabled Then AddMovie()
            Case Keys.F6 'Add Person
                If btAddPerson.Enabled Then AddPerson()
            Case Keys.F7 'Add Song
                If btAddSongTitle.Enabled Then AddSong()
            Case Keys.Delete 'Remove entry
                RemoveNode()
        End Select
    End Sub

    Private Sub frmEditAwards_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim SQL As String
        Dim dt As DataTable
        mDB.TranslateForm(Me, False)

        SQL = "SELECT DISTINCT Award FROM Awards"
        dt = mDB.OpenRecordSet(SQL)
        For Each dr In dt.Rows
            comboAwards.Items.Add(dr("Award").ToString)
        Next
        ' Selecting index 0 fires comboAwards_SelectedIndexChanged, which fills the years and, by
        ' selecting the first year, loads the tree.
        If comboAwards.Items.Count > 0 Then comboAwards.SelectedIndex = 0
    End Sub
#End Region

    Private Function IsSaved() As Boolean
        If Not mSaved Then
            ' Cancel returns False so callers abort or restore the combo; Yes saves and returns
            ' True; No returns True without saving and leaves mSaved as it was.
            Select Case MsgBox(mDB.GetString("Current changes are not saved. Save now?"), MsgBoxStyle.YesNoCancel, mDB.GetString("Save?"))
                Case MsgBoxResult.Cancel
                    Return False
                Case MsgBoxResult.Yes
                    Save()
            End Select
        End If
        Return True
    End Function

    Private Sub Save()

        Dim Award As String
        Dim CurAward As String
        Dim Year As String
        Dim HasWon As Boolean = False
        Dim oAwards As New CCViewerDb.clsCCVAwards
        Dim oAward As CCViewerDb.clsCCVAward
        Dim subNodes As TreeNodeCollection


        ' The flag is set before the walk; the database write happens once at the end.
        mSaved = True
        ' Read Awards from tree
        CurAward = CurrentAward
        Year = CurrentYear
        ' Walks Category, then Won or Nominated group, then each entry under it, building one
        ' clsCCVAward per entry; a category or group with no entries yields no record.
        For Each catNode As TreeNode In Me.treeAwards.Nodes
            Award = catNode.Text
            For Each wonNode As TreeNode In catNode.Nodes
                HasWon = False
                ' Only entries of the group tagged Won count as won; the Nominated group carries
                ' the tag Lost.
                If wonNode.Tag = "Won" Then HasWon = True
                For Each MovieTitleNode As TreeNode In wonNode.Nodes
                    'Loop thru nodes to get the whole tree
                    oAward = New CCViewerDb.clsCCVAward
                    ' Fill award properties
                    oAward.Category = Award
                    oAward.AwardName = CurAward
                    oAward.AwardYear = CInt(Year)
                    oAward.HasWon = HasWon

                    ' By default an entry's nominees are its direct children; the branches below
                    ' replace them with the song's children or with none.
                    subNodes = MovieTitleNode.Nodes
                    If MovieTitleNode.Tag.ToString.StartsWith("Movie") Then
                        ' MovieTitle
                        oAward.MovieTitle = MovieTitleNode.Text
                        ' The year follows the six-character prefix "Movie|", e.g. tag
                        ' "Movie|1999" gives Substring(6, 4) = "1999" and MovieYear 1999.
                        oAward.MovieYear = CInt(MovieTitleNode.Tag.ToString.Substring(6, MovieTitleNode.Tag.ToString.Length - 6))
                        ' Only the first child is checked for a song, which matches UpdateButtons
                        ' blocking songs once a movie has any child; the nominees are then read
                        ' from under the song.
                        If MovieTitleNode.Nodes.Count > 0 AndAlso MovieTitleNode.FirstNode.Tag.ToString = "Song" Then
                            oAward.EpisodeNameSongTitle = MovieTitleNode.FirstNode.Text
                            subNodes = MovieTitleNode.FirstNode.Nodes
                        End If
                    Else
                        'Nominee
                        If MovieTitleNode.Tag.ToString = "Nominee" Then
                            oAward.AddNominee(CStr(MovieTitleNode.Text), True)
                            subNodes = Nothing
                        End If
                    End If

                    If subNodes IsNot Nothing Then
                        For Each nomineNode As TreeNode In subNodes
                            oAward.AddNominee(CStr(nomineNode.Text), True)
                        Next nomineNode
                    End If
                    oAwards.AddAward(oAward)
                Next MovieTitleNode
            Next wonNode
        Next catNode
        ' Save to db
        mDB.SaveToDB(oAwards, CurAward, CInt(Year))

    End Sub

    ''' <summary>
    ''' Updates awards tree view
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateAwardsList()
        ' Reloading discards tree edits, so the flag is reset and the award and year now shown are
        ' recorded for the next Save.
        mSaved = True
        CurrentAward = comboAwards.Text
        CurrentYear = Me.comboYear.Text
        ' CInt needs numeric year text; years reach this combo from the database or from
        ' btAddYear, which accepts only numeric text no greater than 3000.
        Me.mCCVTools.DisplayAwards(Me.mDB.FindAwardsByYear(comboAwards.Text, CInt(Me.comboYear.Text)), clsCCVTools.AwardMode.Editor, Me.treeAwards)
        ' After drawing, the buttons follow the selected node, or all entry buttons go off when
        ' nothing is selected.
        If Me.treeAwards.SelectedNode Is Nothing Then DisableAllButtons() Else UpdateButtons(Me.treeAwards.SelectedNode)
    End Sub

    ''' <summary>
    ''' Set AlwaysOnTop depending on checkbox
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkAlwaysOnTop_CheckedChanged(sender As Object, e As EventArgs) Handles chkAlwaysOnTop.CheckedChanged
        Me.TopMost = Me.chkAlwaysOnTop.Checked
    End Sub

    ''' <summary>
    ''' Add new award name
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btAddAward_Click(sender As Object, e As EventArgs) Handles btAddAward.Click
        ' Current edits must be saved or discarded before the tree is emptied for the new award.
        If IsSaved() Then
            Dim NewName As String = mCCVTools.InputText(Me.mDB.GetString("Enter new name of new award:"), mDB.GetString("Enter Award Name"), "", Me)
            ' An empty input or a cancelled dialog (Nothing) ends without change.
            If NewName Is Nothing OrElse NewName = "" Then Exit Sub
            NewName = NewName.Trim()
            ' An existing name is only selected, which reloads its years instead of adding a
            ' duplicate item.
            If Me.comboAwards.Items.Contains(NewName) Then
                Me.comboAwards.Text = NewName
                Exit Sub
            End If
            Me.comboAwards.Items.Add(NewName)
            Me.comboAwards.Text = NewName
            ' A new award has no year yet, so category and entry actions stay off until a year is
            ' added through btAddYear.
            cmnuDash.Visible = True
            cmnuRemoveEntry.Visible = False
            btRemoveEntry.Enabled = False
            btAddCategory.Enabled = False
            btAddMovieTitle.Enabled = False
            cmnuAddMovieTitle.Visible = False
            btAddPerson.Enabled = False
            cmnuAddPerson.Visible = False
            btAddSongTitle.Enabled = False
            cmnuAddSong.Visible = False

            Me.treeAwards.Nodes.Clear()
            Me.treeAwards.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Add new award category
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddCategory()
        Dim tNode As TreeNode
        Dim sTmp As String

        ' The dropdown offers the categories already stored for this award, with single quotes
        ' doubled for the SQL literal, while still allowing a new name to be typed.
        sTmp = mCCVTools.InputCombo(Me.mDB.GetString("Enter category name:"), ComboBoxStyle.DropDown, Me.mDB.OpenRecordSet("SELECT DISTINCT Category FROM Awards WHERE Award = '" & Me.comboAwards.Text.Replace("'", "''") & "' ORDER BY Category"), mDB.GetString("Category Name"), Me, "")
        If sTmp Is Nothing OrElse sTmp = "" Then Exit Sub
        sTmp = sTmp.Trim()
        ' Category nodes are keyed "A" plus the name, so a second category with the same trimmed
        ' name is refused; only top-level nodes are checked.
        If Me.treeAwards.Nodes.ContainsKey("A" & sTmp) Then
            MsgBox(Me.mDB.GetString("Category already exists!"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information)
            Exit Sub
        End If

        With Me.treeAwards
            ' BeginUpdate and EndUpdate keep the tree from redrawing once per added node.
            .BeginUpdate()
            tNode = .Nodes.Add("A" & sTmp, sTmp)
            tNode.NodeFont = New Font(Me.treeAwards.Font, FontStyle.Bold)
            tNode.Tag = "Category"

            ' Save, BeforeLabelEdit and the drag rules find the two groups by tag, so their
            ' translated texts can be anything; the Won group is selected so movie and person
            ' buttons come on at once.
            Dim tNodeWon As TreeNode = tNode.Nodes.Add("A" & sTmp & "Won", mDB.GetString("Won"))
            tNodeWon.ForeColor = Color.DarkGreen
            tNodeWon.NodeFont = New Font(Me.treeAwards.Font, FontStyle.Bold)
            tNodeWon.Tag = "Won"
            Me.treeAwards.SelectedNode = tNodeWon
            UpdateButtons(tNodeWon)

            Dim tNodeNom As TreeNode = tNode.Nodes.Add("A" & sTmp & "Nom", mDB.GetString("Nominated"))
            tNodeNom.ForeColor = Color.DarkRed
            tNodeNom.NodeFont = New Font(Me.treeAwards.Font, FontStyle.Bold)
            tNodeNom.Tag = "Lost"

            .ExpandAll()
            .EndUpdate()
            tNodeWon.EnsureVisible() 'Scrollt den Baum, so dass er sichbar ist! Sehr wichtig!
        End With
    End Sub

    Private Sub btAddCategory_Click(sender As Object, e As EventArgs) Handles btAddCategory.Click
        AddCategory()
    End Sub

    ''' <summary>
    ''' Add a movie (+ year if given)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddMovie()
        Dim sTmp As String = mCCVTools.InputText(Me.mDB.GetString("Enter movie title:"), mDB.GetString("Movie Title"), "", Me)
        Dim tnode As TreeNode
        If sTmp Is Nothing OrElse sTmp = "" Then Exit Sub
        sTmp = sTmp.Trim()

        ' Climbs from the selected node to the nearest Won or Nominated group, so a movie added
        ' while a movie, song or nominee is selected lands beside the others in that group.
        ' Starting from a category node, the climb runs past the root and nothing is added.
        tnode = Me.treeAwards.SelectedNode
        While Not (tnode.Tag = "Won" Or tnode.Tag = "Lost")
            tnode = tnode.Parent
            If tnode Is Nothing Then Exit Sub
        End While
        tnode = tnode.Nodes.Add(sTmp)
        ' The year stays 0 until the user sets numMovieYear, enabled below, whose change handler
        ' rewrites this tag.
        tnode.Tag = "Movie|0"
        tnode.ForeColor = Color.DarkBlue
        tnode.EnsureVisible() 'Scrollt den Baum, so dass er sichbar ist! Sehr wichtig!
        Me.treeAwards.SelectedNode = tnode
        UpdateButtons(tnode)
        numMovieYear.Enabled = True
        mSaved = False
    End Sub

    Private Sub btAddMovieTitle_Click(sender As Object, e As EventArgs) Handles btAddMovieTitle.Click
        AddMovie()
        treeAwards.Focus()
    End Sub

    ''' <summary>
    ''' Add person
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddPerson()
        Dim sTmp As String = mCCVTools.InputText(Me.mDB.GetString("Enter name of person or group:"), mDB.GetString("Person Name"), "", Me)
        If sTmp Is Nothing OrElse sTmp = "" Then Exit Sub
        ' The input goes through clsCCVAward.AddNominee, and one Nominee node is created per entry
        ' of its Nominees list, so that class decides how many nodes the text becomes.
        Dim NewAward As New CCViewerDb.clsCCVAward
        Dim tNode As TreeNode
        sTmp = sTmp.Trim()

        'using oAward to add nominee
        NewAward.AddNominee(sTmp, True)
        'Add nominee to already existing nominees
        tNode = Me.treeAwards.SelectedNode
        For Each sPerson As String In NewAward.Nominees
            Dim NewTreeNode As TreeNode = tNode.Nodes.Add(sPerson)
            NewTreeNode.Tag = "Nominee"
            NewTreeNode.EnsureVisible() 'Scrollt den Baum, so dass er sichbar ist! Sehr wichtig!
        Next
        Me.treeAwards.SelectedNode = tNode
        UpdateButtons(tNode)
        mSaved = False
    End Sub

    Private Sub btAddPerson_Click(sender As Object, e As EventArgs) Handles btAddPerson.Click
        AddPerson()
        treeAwards.Focus()
    End Sub


    ''' <summary>
    ''' Add song
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddSong()
        Dim sTmp As String = mCCVTools.InputText(Me.mDB.GetString("Enter song/episode title:"), mDB.GetString("Song/Episode Title"), "", Me)
        Dim tnode As TreeNode
        If sTmp Is Nothing OrElse sTmp = "" Then Exit Sub
        sTmp = sTmp.Trim
        ' Song titles are kept in double quotes without doubling them: My Song becomes "My Song",
        ' while "My Song" stays unchanged.
        If Not sTmp.StartsWith("""") Then sTmp = """" & sTmp
        If Not sTmp.EndsWith("""") Then sTmp = sTmp & """"

        ' UpdateButtons allows this only on a movie without children, so the song becomes that
        ' movie's first child, where Save looks for it.
        tnode = Me.treeAwards.SelectedNode.Nodes.Add(sTmp)
        tnode.Tag = "Song"
        tnode.ForeColor = Color.Green
        tnode.EnsureVisible() 'Scrollt den Baum, so dass er sichbar ist! Sehr wichtig!
        Me.treeAwards.SelectedNode = tnode
        UpdateButtons(tnode)
        mSaved = False
    End Sub

    Private Sub btAddSongTitle_Click(sender As Object, e As EventArgs) Handles btAddSongTitle.Click
        AddSong()
        treeAwards.Focus()
    End Sub

    ''' <summary>
    ''' Add new award year
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btAddYear_Click(sender As Object, e As EventArgs) Handles btAddYear.Click
        ' Cancel in the save prompt aborts; otherwise the new year replaces the tree.
        If Not IsSaved() Then Exit Sub
        If Me.comboAwards.Text = "" Then
            MsgBox(Me.mDB.GetString("Select award first!"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.mDB.GetString("Select Award"))
        Else
            Dim NewYear As String
            NewYear = mCCVTools.InputText(Me.mDB.GetString("Enter new year:"), mDB.GetString("Enter Year"), "", Me)
            ' Non-numeric text and values above 3000 end the handler without change, e.g. "2015"
            ' is accepted while "abc" or "3001" are not.
            If NewYear = "" OrElse Not IsNumeric(NewYear) OrElse CDbl(NewYear) > 3000 Then Exit Sub
            If Not Me.comboYear.Items.Contains(NewYear) Then Me.comboYear.Items.Add(NewYear)
            ' Setting the text to a list item fires comboYear_SelectedIndexChanged, which loads
            ' that year's tree, empty for a new year.
            Me.comboYear.Text = NewYear
        End If
        ' With a year chosen, only category creation and removal are offered; entry buttons wait
        ' until a node is selected.
        cmnuRemoveEntry.Visible = True
        btAddCategory.Enabled = True
        btRemoveEntry.Enabled = True
        btAddMovieTitle.Enabled = False
        cmnuAddMovieTitle.Visible = False
        btAddPerson.Enabled = False
        cmnuAddPerson.Visible = False
        btAddSongTitle.Enabled = False
        cmnuAddSong.Visible = False
        cmnuAddFunction.Visible = False
        cmnuDash.Visible = True
        treeAwards.Focus()
    End Sub

    Private Sub btClose_Click(sender As Object, e As EventArgs) Handles btClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Remove current award from database
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btRemoveAward_Click(sender As Object, e As EventArgs) Handles btRemoveAward.Click
        If Me.comboAwards.Text = "" Then Exit Sub
        ' OkOnly is zero, so the dialog shows Yes and No. The delete runs on the database at once,
        ' independent of Save.
        If MsgBox(Me.mDB.GetString("Do you really want to delete all entries for this award?"), MsgBoxStyle.OkOnly Or MsgBoxStyle.YesNo, mDB.GetString("Delete Award")) = MsgBoxResult.No Then Exit Sub
        Me.mDB.ExecuteSQL("DELETE FROM Awards WHERE Award = '" & Me.comboAwards.Text.Replace("'", "''") & "'")

        Dim i As Integer = comboAwards.SelectedIndex
        ' When awards remain, selecting the first one reloads its years and tree through
        ' comboAwards_SelectedIndexChanged; otherwise the editor is emptied and entry buttons are
        ' switched off.
        Me.comboAwards.Items.RemoveAt(i)
        If Me.comboAwards.Items.Count = 0 Then
            cmnuDash.Visible = True
            cmnuRemoveEntry.Visible = False
            btRemoveEntry.Enabled = False
            btAddCategory.Enabled = False
            btAddMovieTitle.Enabled = False
            cmnuAddMovieTitle.Visible = False
            btAddPerson.Enabled = False
            cmnuAddPerson.Visible = False
            btAddSongTitle.Enabled = False
            cmnuAddSong.Visible = False
            cmnuAddFunction.Visible = False

            Me.treeAwards.Nodes.Clear()
            Me.comboYear.Items.Clear()
        Else
            Me.comboAwards.SelectedIndex = 0
        End If
        Me.treeAwards.Focus()
    End Sub

    ''' <summary>
    ''' Remove selected entry from the tree
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btRemoveEntry_Click(sender As Object, e As EventArgs) Handles btRemoveEntry.Click
        RemoveNode()
        treeAwards.Focus()
    End Sub

    Private Sub RemoveNode()
        Dim tNode As TreeNode

        If Me.treeAwards.Nodes.Count = 0 Then Exit Sub
        tNode = Me.treeAwards.SelectedNode
        If tNode Is Nothing Then Exit Sub
        If MsgBox(Me.mDB.GetString("Do you really want to remove selected data with all its subentries?"), MsgBoxStyle.OkOnly Or MsgBoxStyle.YesNo, mDB.GetString("Remove Entry")) = MsgBoxResult.Yes Then
            ' Removing a node drops its whole subtree; the change reaches the database only with
            ' the next Save. The TreeView may then select another node, whose buttons are
            ' refreshed.
            tNode.Remove()
            mSaved = False
            If Me.treeAwards.SelectedNode IsNot Nothing Then UpdateButtons(Me.treeAwards.SelectedNode)
        End If
    End Sub

    Private Sub btRemoveYear_Click(sender As Object, e As EventArgs) Handles btRemoveYear.Click
        If Me.comboYear.Text = "" Then Exit Sub
        If MsgBox(Me.mDB.GetString("Do you really want to delete all entries for this award of this year?"), MsgBoxStyle.OkOnly Or MsgBoxStyle.YesNo, mDB.GetString("Delete Year")) = MsgBoxResult.No Then Exit Sub
        ' Deletes all stored records of this award and year immediately, independent of the tree.
        Me.mDB.ExecuteSQL("DELETE FROM Awards WHERE Award = '" & Me.comboAwards.Text.Replace("'", "''") & "' AND Year = " & Me.comboYear.Text)
        Dim i As Integer = Me.comboYear.SelectedIndex
        ' When years remain, selecting the first one reloads the tree; otherwise the tree is
        ' cleared and entry buttons are turned off.
        Me.comboYear.Items.RemoveAt(i)
        If Me.comboYear.Items.Count = 0 Then
            cmnuDash.Visible = True
            cmnuRemoveEntry.Visible = False
            btRemoveEntry.Enabled = False
            btAddCategory.Enabled = False
            btAddMovieTitle.Enabled = False
            cmnuAddMovieTitle.Visible = False
            btAddPerson.Enabled = False
            cmnuAddPerson.Visible = False
            btAddSongTitle.Enabled = False
            cmnuAddSong.Visible = False
            btAddCategory.Enabled = False
            cmnuAddFunction.Visible = False

            Me.treeAwards.Nodes.Clear()
        Else
            Me.comboYear.SelectedIndex = 0
        End If
        Me.treeAwards.Focus()
    End Sub

    Private Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        Save()
        treeAwards.Focus()
    End Sub


    Private Sub cmnuAddFunction_Click(sender As Object, e As EventArgs) Handles cmnuAddFunction.Click
        Dim sNode As String
        Dim sFunction As String
        Dim Match As Match
        ' Splits a label of the form "name (role)", e.g. "Name (Writer)" gives "Name" and
        ' "Writer"; a label without a role keeps its full text as the name.
        Dim regEx As New Regex("(.*?)\s+\((.*)\)")
        sNode = treeAwards.SelectedNode.Text
        sFunction = ""
        If regEx.IsMatch(sNode) Then
            Match = regEx.Match(sNode)
            sNode = Match.Groups(1).Value
            sFunction = Match.Groups(2).Value
        End If
        ' The dialog is prefilled with the current role. Nothing means the dialog was cancelled
        ' and the label stays untouched, while an empty role strips the parenthesis.
        sFunction = mCCVTools.InputText(Me.mDB.GetString("Enter the role the person occupied (e.g. Writer/Lyrics/Director)"), Me.mDB.GetString("Enter Function/Role"), sFunction, Me)
        If sFunction Is Nothing Then Exit Sub
        If sFunction <> "" Then
            ' Commas become slashes: "Writer, Director" turns into "Writer,Director" and then
            ' "Writer/Director", giving "Name (Writer/Director)".
            sFunction = Replace(Replace(sFunction, ", ", ","), ",", "/")
            treeAwards.SelectedNode.Text = sNode & " (" & sFunction & ")"
        Else
            treeAwards.SelectedNode.Text = sNode
        End If
        mSaved = False
    End Sub

    Private Sub cmnuAddMovieTitle_Click(sender As Object, e As EventArgs) Handles cmnuAddMovieTitle.Click
        AddMovie()
    End Sub

    Private Sub cmnuAddPerson_Click(sender As Object, e As EventArgs) Handles cmnuAddPerson.Click
        AddPerson()
    End Sub

    Private Sub cmnuAddSong_Click(sender As Object, e As EventArgs) Handles cmnuAddSong.Click
        AddSong()
    End Sub

    Private Sub cmnuRemoveEntry_Click(sender As Object, e As EventArgs) Handles cmnuRemoveEntry.Click
        ' The removal is skipped while the node's label is being edited.
        If treeAwards.SelectedNode IsNot Nothing AndAlso Not treeAwards.SelectedNode.IsEditing Then
            RemoveNode()
        End If
    End Sub

    ''' <summary>
    ''' Test if new node name is valid before ending edit mode
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub treeAwards_AfterLabelEdit(sender As Object, e As System.Windows.Forms.NodeLabelEditEventArgs) Handles treeAwards.AfterLabelEdit
        ' e.Label is Nothing when the edit ended without a new text, so nothing is marked unsaved.
        If e.Label Is Nothing Then
            e.CancelEdit = True
            Exit Sub
        End If

        If e.Node.Text <> e.Label Then
            mSaved = False
            e.Node.Text = e.Label.Trim()
        End If
    End Sub

    Private Sub treeAwards_BeforeLabelEdit(sender As Object, e As System.Windows.Forms.NodeLabelEditEventArgs) Handles treeAwards.BeforeLabelEdit
        If Me.treeAwards.Nodes.Count = 0 Then Exit Sub
        ' The Won and Nominated groups keep their fixed translated labels, since the handlers tell
        ' them apart by tag, not text.
        If e.Node.Tag = "Won" Or e.Node.Tag = "Lost" Then e.CancelEdit = True
    End Sub

    Private Sub treeAwards_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles treeAwards.NodeMouseClick
        UpdateButtons(e.Node)
    End Sub

    ''' <summary>
    ''' Switches off every entry action; btAddCategory is left as the combo handlers set it.
    ''' </summary>
    Private Sub DisableAllButtons()
        cmnuDash.Visible = True
        cmnuRemoveEntry.Visible = False
        btRemoveEntry.Enabled = False
        btAddMovieTitle.Enabled = False
        cmnuAddMovieTitle.Visible = False
        btAddPerson.Enabled = False
        cmnuAddPerson.Visible = False
        btAddSongTitle.Enabled = False
        cmnuAddSong.Visible = False
        cmnuAddFunction.Visible = False
        ' The year box is reset to 0 with the flag cleared, so the reset writes no year into a
        ' movie's tag.
        mnumMovieYearChangedByUser = False
        numMovieYear.Value = 0
        mnumMovieYearChangedByUser = True
        numMovieYear.Enabled = False
    End Sub

    ''' <summary>
    ''' Starts from DisableAllButtons and re-enables actions by the first three characters of the
    ''' Tag, so "Movie|1999" matches "Mov" and "Lost" matches "Los".
    ''' </summary>
    Private Sub UpdateButtons(Node As TreeNode)
        Dim sMovieYear() As String
        DisableAllButtons()

        ' A node without a tag gets no actions at all.
        If Node.Tag Is Nothing Then Exit Sub 'Root

        'enable tree control buttons (apart from Add-buttons)
        cmnuRemoveEntry.Visible = True
        btRemoveEntry.Enabled = True
        Select Case Node.Tag.ToString.Substring(0, 3)
            Case "Cat"
                'Category
                cmnuDash.Visible = False
                Exit Sub
            ' On a Won or Nominated group, removal is turned off, so both groups stay with their
            ' category; movies and people can be added there.
            Case "Won", "Los"
                'Awards won/lost
                btAddMovieTitle.Enabled = True
                cmnuAddMovieTitle.Visible = True
                btAddPerson.Enabled = True
                cmnuAddPerson.Visible = True
                cmnuDash.Visible = False
                cmnuRemoveEntry.Visible = False
                btRemoveEntry.Enabled = False

            Case "Mov"
                'MovieTitle (+year)
                btAddPerson.Enabled = True
                cmnuAddPerson.Visible = True
                btAddSongTitle.Enabled = True
                cmnuAddSong.Visible = True
                btAddMovieTitle.Enabled = True
                ' Once a movie has any child, it takes no song, since Save reads a song only in
                ' first position; if that first child is a song, people belong under the song
                ' instead.
                If Node.Nodes.Count > 0 Then
                    'Already song entered -> deactivate song
                    cmnuAddSong.Visible = False
                    btAddSongTitle.Enabled = False
                    If Node.FirstNode.Tag = "Song" Then
                        'Already song entered -> deactivate nominated persons
                        cmnuAddPerson.Visible = False
                        btAddPerson.Enabled = False
                    End If
                End If
                numMovieYear.Enabled = True
                ' The year after "|" is shown in numMovieYear, e.g. "Movie|1999" splits into
                ' "Movie" and "1999"; the cleared flag keeps this display from counting as a user
                ' change.
                sMovieYear = Split(Node.Tag, "|")
                mnumMovieYearChangedByUser = False
                numMovieYear.Value = Integer.Parse(sMovieYear(1))
                mnumMovieYearChangedByUser = True
            Case "Son"
                'song title
                btAddPerson.Enabled = True
                cmnuAddPerson.Visible = True
                btAddMovieTitle.Enabled = True
                cmnuAddMovieTitle.Visible = True
            ' For a nominee, the context menu offers editing the role through cmnuAddFunction.
            Case "Nom"
                'nominated person
                cmnuDash.Visible = True
                cmnuAddFunction.Visible = True
                btAddMovieTitle.Enabled = True
        End Select

    End Sub
    ''' <summary>
    ''' Check if award selected has changes, reload awards list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub comboAwards_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboAwards.SelectedIndexChanged
        Dim SQL As String
        Dim dtYear As DataTable

        ' Ignores the change this handler makes itself when restoring CurrentAward.
        If mAutoChange Then
            Exit Sub
        End If

        ' On Cancel, the previous award is put back and the tree stays as it is; otherwise years
        ' and tree are rebuilt for the new award.
        If Not IsSaved() Then
            mAutoChange = True
            Me.comboAwards.Text = CurrentAward
            mAutoChange = False
        Else
            Me.comboYear.Items.Clear()
            Me.treeAwards.BeginUpdate()
            Me.treeAwards.Nodes.Clear()
            Me.treeAwards.EndUpdate()

            SQL = "SELECT DISTINCT Year FROM Awards WHERE Award = '" & Me.comboAwards.Text.Replace("'", "''") & "'"
            dtYear = Me.mDB.OpenRecordSet(SQL)
            For Each drYear As DataRow In dtYear.Rows
                Me.comboYear.Items.Add(drYear.Item("Year").ToString)
            Next
            If Me.comboYear.Items.Count > 0 Then
                ' Selecting the first year fires comboYear_SelectedIndexChanged, which loads the
                ' tree through UpdateAwardsList; with no stored years, the tree stays empty until
                ' a year is added.
                Me.comboYear.SelectedIndex = 0
                Me.btAddCategory.Enabled = True
            End If
            mSaved = True
        End If
    End Sub


    ''' <summary>
    ''' Check if selected year are saved, if not, change back to current and update awards list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub comboYear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboYear.SelectedIndexChanged
        If mAutoChange Then Exit Sub
        If IsSaved() = False Then
            mAutoChange = True
            ' On Cancel, the year that was loaded is put back, so the combo keeps matching the
            ' tree and CurrentYear.
            Me.comboYear.Text = CurrentYear
            mAutoChange = False
        Else
            UpdateAwardsList()
        End If
    End Sub

    Private Sub treeAwards_ItemDrag(sender As Object, e As System.Windows.Forms.ItemDragEventArgs) Handles treeAwards.ItemDrag
        Dim tNode As TreeNode = e.Item

        ' Categories and the Won and Nominated groups cannot be dragged; only movies, nominees and
        ' songs move.
        If tNode.Tag.ToString.StartsWith("Movie") Or tNode.Tag = "Nominee" Or tNode.Tag = "Song" Then
            DoDragDrop(e.Item, DragDropEffects.Move)
        End If
    End Sub

    ''' <summary>
    ''' DragDrop follows only a DragOver that set Move, so the target has already passed the tag
    ''' rules there.
    ''' </summary>
    Private Sub treeAwards_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles treeAwards.DragDrop
        ' Check that there is a TreeNode being dragged 
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            ' The node being dropped
            Dim oNode, targetNode As TreeNode
            Dim oPoint As Point

            ' The screen coordinates are translated to the coordinates relative to the TreeView (treeNodes)
            oPoint = CType(sender, System.Windows.Forms.TreeView).PointToClient(New System.Drawing.Point(e.X, e.Y))
            oNode = e.Data.GetData("System.Windows.Forms.TreeNode")
            targetNode = Me.treeAwards.GetNodeAt(oPoint)

            ' The node is detached and appended as the target's last child with its tag unchanged,
            ' so a movie keeps its year and its song and nominees travel with it.
            oNode.Remove()
            targetNode.Nodes.Add(oNode)
            oNode.EnsureVisible() 'Scrollt den Baum, so dass er sichbar ist! Sehr wichtig!
            Me.treeAwards.SelectedNode = oNode
            mSaved = False
        End If
    End Sub

    Private Sub treeAwards_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles treeAwards.DragOver
        ' Check that there is a TreeNode being dragged over the target
        If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then Exit Sub
        Dim oNode As TreeNode = e.Data.GetData("System.Windows.Forms.TreeNode")
        Dim oPoint As Point
        Dim targetNode As TreeNode
        ' The screen coordinates are translated to the coordinates relative to the TreeView (treeNodes)
        oPoint = CType(sender, System.Windows.Forms.TreeView).PointToClient(New System.Drawing.Point(e.X, e.Y))
        targetNode = Me.treeAwards.GetNodeAt(oPoint)
        If targetNode Is Nothing Then Exit Sub
        If oNode.Tag.ToString.StartsWith("Movie") AndAlso (targetNode.Tag = "Won" Or targetNode.Tag = "Lost") Then
            'MovieTitle can be added to Won or Lost
            e.Effect = DragDropEffects.Move
        ElseIf oNode.Tag = "Nominee" AndAlso (targetNode.Tag = "Won" Or targetNode.Tag = "Lost" Or targetNode.Tag.ToString.StartsWith("Movie") Or targetNode.Tag = "Song") Then
            'nominee can be added to Won/Lost, MovieTitle or Song

            'Nomiee cannot be added under won/lost if won/lost have movies
            For Each Movie As TreeNode In targetNode.Nodes
                ' Every child of the target is checked, so a movie holding a song also refuses a
                ' nominee, matching Save, which reads nominees from under the song.
                If Movie.Tag <> "Nominee" Then
                    ' Won/Lost have MovieTitle under -> can not insert nominee
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If
            Next
            ' Won/Lost have only Nominee or nothing under -> can insert nominee
            e.Effect = DragDropEffects.Move
        ElseIf oNode.Tag = "Song" Then
            'Song can be added to MovieTitle that holds nothing yet, as AddSong
            If targetNode.Tag.ToString.StartsWith("Movie") AndAlso targetNode.Nodes.Count = 0 Then e.Effect = DragDropEffects.Move Else e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' The same clsCCVDB instance is given to clsCCVTools, so tree display and input dialogs work
    ''' against the form's database.
    ''' </summary>
    Sub New(ByRef CCVDB As clsCCVDB)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        mDB = CCVDB
        mCCVTools.CCVDB = CCVDB
    End Sub

    ''' <summary>
    ''' Export reads stored data, so unsaved edits must be saved or discarded first; Cancel aborts.
    ''' </summary>
    Private Sub btSaveToFile_Click(sender As Object, e As EventArgs) Handles btSaveToFile.Click
        If comboAwards.Text = "" Then Exit Sub
        If Not IsSaved() Then Exit Sub
        Dim Filename As String = comboAwards.Text
        Dim sfd As New SaveFileDialog

        sfd.Title = mDB.GetString("Export Awards")
        ' The default file name is the award name with spaces turned into underscores, e.g. "Best
        ' Film" becomes "Best_Film"; the chosen path, with the picked filter's extension, goes to
        ' ExportAwards together with the award name.
        sfd.FileName = Filename.Replace(" ", "_")
        sfd.Filter = mDB.GetString("Compressed Awards XML File") & "|*.7z|" & mDB.GetString("Awards XML File") & "|*.xml|" & mDB.GetString("Awards Text File") & "|*.txt|" & mDB.GetString("Zipped Awards XML File") & "|*.zip"
        If sfd.ShowDialog = DialogResult.OK Then
            mDB.ExportAwards(sfd.FileName, Filename)
        End If

    End Sub

    Private Sub treeAwards_MouseEnter(sender As Object, e As EventArgs) Handles treeAwards.MouseEnter
        ' fool around so we can click without focus and SPACE also works
        If treeAwards.Focused = False And Form.ActiveForm Is Me Then
            If treeAwards.SelectedNode Is Nothing OrElse treeAwards.SelectedNode.IsEditing = False Then treeAwards.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Exports the stored award to a .7z file in the temp folder, then opens a mailto link with the
    ''' default mail program.
    ''' </summary>
    Private Sub btSendMail_Click(sender As Object, e As EventArgs) Handles btSendMail.Click
        If comboAwards.Text = "" Then Exit Sub
        If Not IsSaved() Then Exit Sub
        Dim Filename As String = comboAwards.Text
        Dim File As String = Globals.TempFolder & Filename.Replace(" ", "_") & ".7z"

        mDB.ExportAwards(File, Filename)
        ' "&" in names and paths is encoded as %26 so it does not split the mailto query into
        ' extra parameters; %0D%0A is a line break in the body.
        Dim Body As String = "&body=If you do not see an attachment, please attach the following file manually:%0D%0A" & File.Replace("&", "%26")
        Try
            Process.Start("mailto:awards@mail.example?Subject=Award: " & Filename.Replace("&", "%26") & Body & "&attachment=" & File.Replace("&", "%26"))
        Catch ex As Exception
            ' A failure to start the mail program shows as an error box instead of an unhandled
            ' exception.
            MessageBox.Show(ex.Message, "Error opening email", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' UpdateButtons and DisableAllButtons clear mnumMovieYearChangedByUser around their own
    ''' updates, so only the user's edits pass this check.
    ''' </summary>
    Private Sub numMovieYear_ValueChanged(sender As Object, e As EventArgs) Handles numMovieYear.ValueChanged
        ' change need to be saved
        If mnumMovieYearChangedByUser AndAlso treeAwards.SelectedNode IsNot Nothing AndAlso treeAwards.SelectedNode.Tag.ToString.StartsWith("Movie") Then
            ' The chosen year is written back into the selected movie's tag, never another node's. The tag is where Save reads it
            ' from, so the tag must keep the "Movie|<year>" form.
            treeAwards.SelectedNode.Tag = "Movie|" & numMovieYear.Value
            mSaved = False
        End If
    End Sub

End Class
