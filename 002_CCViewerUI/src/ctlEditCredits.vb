' Edits a list of cast or crew credits shown in gridCredits and bound through gridSource, whose
' DataSource carries an IsCast flag. SetCrewTypes or SetCast must run first: each removes the grid
' columns of the other mode and fills the divider picker. Rows are added, inserted and moved
' through gridSource, not through grid rows. Divider rows are marked by bracketed tokens in cell 1
' and colored by ColorDividerRow after binding, adding and validation. The series credit list
' needs mDB from a constructor or SetCCVDB and a series ID from SetSeriesID.
Imports CCViewerDb

Public Class ctlEditCredits
    Private mDB As clsCCVDB = Nothing
    Private mSeriesID As String = ""
    Private mTools As New clsCCVTools()

    ''' <summary>
    ''' Prepares crew mode by dropping the cast-only columns and loading the role combo with the
    ''' database's crew types. The four divider tokens are added only if missing, so every divider
    ''' row's cell value stays a valid combo item.
    ''' </summary>
    Public Sub SetCrewTypes(ByRef CCVDB As clsCCVDB)
        gridCredits.Columns.Remove("clnRoleCast")
        gridCredits.Columns.Remove("clnDubbingArtist")

        Dim RoleColumn As DataGridViewComboBoxColumn = gridCredits.Columns("clnRoleCrew")

        For Each CrewType In CCVDB.GetCrewTypes()
            RoleColumn.Items.Add(CrewType)
        Next

        If Not RoleColumn.Items.Contains("[Divider]") Then RoleColumn.Items.Add("[Divider]")
        If Not RoleColumn.Items.Contains("[DivEpisode]") Then RoleColumn.Items.Add("[DivEpisode]")
        If Not RoleColumn.Items.Contains("[DivGroup]") Then RoleColumn.Items.Add("[DivGroup]")
        If Not RoleColumn.Items.Contains("[DivEnd]") Then RoleColumn.Items.Add("[DivEnd]")

        ' The order here must match AddDivider's indexes: 0 Episode, 1 Group, 2 End, as with F6 to
        ' F8.
        comboDivider.Items.Add(CCVDB.GetString("Episode [F6]"))
        comboDivider.Items.Add(CCVDB.GetString("Group [F7]"))
        comboDivider.Items.Add(CCVDB.GetString("End [F8]"))
        comboDivider.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' Prepares cast mode. Removing clnRoleCrew is also how btListSeriesCredits later tells cast
    ''' from crew.
    ''' </summary>
    Public Sub SetCast(ByRef CCVDB As clsCCVDB)
        gridCredits.Columns.Remove("clnRoleCrew")

        comboDivider.Items.Add(CCVDB.GetString("Episode [F6]"))
        comboDivider.Items.Add(CCVDB.GetString("Group [F7]"))
        comboDivider.Items.Add(CCVDB.GetString("End [F8]"))
        comboDivider.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' Setting a series ID is what reveals the series credit list button and the regular flag
    ''' column.
    ''' </summary>
    Public Sub SetSeriesID(SeriesID As String)
        mSeriesID = SeriesID
        btListSeriesCredits.Visible = True
        clnIsRegular.Visible = True
    End Sub
    Private Sub btAdd_Click(sender As Object, e As EventArgs) Handles btAdd.Click
        AddEntry()
    End Sub
    ''' <summary>
    ''' Adds one row and makes it current. DividerType is a divider token, or "" for a normal entry.
    ''' </summary>
    Private Sub AddEntry(DividerType As String)

        ' With no current row, AddNew appends, so the new row is the last grid row.
        If gridCredits.CurrentRow Is Nothing Then
            'Add to empty list
            gridSource.AddNew()
            Dim curRow As DataGridViewRow = gridCredits.Rows(gridCredits.Rows.Count - 1)

            If DividerType <> "" Then curRow.Cells(1).Value = DividerType
            ColorDividerRow(curRow)

            curRow.Cells(0).Selected = True
            gridCredits.CurrentCell = curRow.Cells(0)
        Else
            'Insert after selected row

            gridSource.Insert(gridCredits.CurrentRow.Index + 1, New clsCCVCredit)
            ' Insert put the new credit right after the current row, so its grid row is at index +
            ' 1.
            Dim curRow As DataGridViewRow = gridCredits.Rows(gridCredits.CurrentRow.Index + 1)

            'Copy type from previous row
            If Not gridSource.DataSource.IsCast Then
                ' In crew mode the new row inherits the role of the row it follows, so several
                ' members of one crew type can be entered in a row.
                curRow.Cells(1).Value = gridCredits.Rows(gridCredits.CurrentRow.Index).Cells(1).Value
            End If

            If DividerType <> "" Then curRow.Cells(1).Value = DividerType
            ColorDividerRow(curRow)
            curRow.Cells(0).Selected = True
            gridCredits.CurrentCell = curRow.Cells(0)
        End If

        ' End dividers carry nothing to type, so no edit is started for them.
        If DividerType <> "[DivEnd]" Then
            gridCredits.BeginEdit(False)
        End If

    End Sub
    ''' <summary>
    ''' Chooses the back color from the token in cell 1. Any other value resets the row to white,
    ''' which clears the color of a row that stopped being a divider.
    ''' </summary>
    Private Sub ColorDividerRow(ByRef row As DataGridViewRow)

        Select Case row.Cells(1).Value
            Case "[DivEpisode]" : row.DefaultCellStyle.BackColor = Color.LightGreen
            Case "[DivGroup]" : row.DefaultCellStyle.BackColor = Color.LightSkyBlue
            Case "[DivEnd]" : row.DefaultCellStyle.BackColor = Color.LightBlue
            Case Else : row.DefaultCellStyle.BackColor = Color.White
        End Select

    End Sub
    Private Sub AddEntry()
        AddEntry("")
    End Sub
    Private Sub btRemove_Click(sender As Object, e As EventArgs) Handles btRemove.Click
        RemoveEntry()
    End Sub
    Private Sub RemoveEntry()
        For Each gridRow As DataGridViewRow In gridCredits.SelectedRows
            gridCredits.Rows.Remove(gridRow)
        Next
    End Sub
    Private Sub btMoveUp_Click(sender As Object, e As EventArgs) Handles btMoveUp.Click
        MoveUp()
    End Sub
    ''' <summary>
    ''' Moves each selected row up one place. Indexes are sorted so higher rows shift only after the
    ''' rows above them. If row 0 is selected it comes first in the sorted list and the method
    ''' returns before anything moves.
    ''' </summary>
    Private Sub MoveUp()

        'Put selected indexes in list
        Dim selIndex As New List(Of Integer)
        For Each selRow As DataGridViewRow In gridCredits.SelectedRows
            selIndex.Add(selRow.Index)
        Next

        'Sort list of selected indexes
        selIndex.Sort()

        'Can't move up if list is already at top
        For Each selIdx In selIndex
            If selIdx = 0 Then Return
            ' Each step copies the item to the slot above and removes the original, now one
            ' further down. Example: A,B,C,D,E with rows 2 and 4 selected gives A,C,B,C,D,E, then
            ' A,C,B,D,E, then A,C,B,E,D.
            gridSource.Insert(selIdx - 1, gridSource.Item(selIdx))
            gridSource.RemoveAt(selIdx + 1)
        Next

        'Remove highlight from selected rows
        For Each selRow As DataGridViewRow In gridCredits.SelectedRows
            selRow.Selected = False
        Next

        'Reselect rows (moved one up)
        For Each selIdx In selIndex
            If selIdx <> 0 Then
                gridCredits.Rows(selIdx - 1).Selected = True
            End If
        Next

    End Sub
    Private Sub btMoveDown_Click(sender As Object, e As EventArgs) Handles btMoveDown.Click
        MoveDown()
    End Sub
    Private Sub MoveDown()
        'Put selected indexes in list
        Dim selIndex As New List(Of Integer)
        For Each selRow As DataGridViewRow In gridCredits.SelectedRows
            selIndex.Add(selRow.Index)
        Next

        'Nothing to move if no row is selected
        If selIndex.Count = 0 Then Return

        'Sort list of selected indexes
        selIndex.Sort()

        'Can't move down if last row of list is selected
        If selIndex(selIndex.Count - 1) <> (gridCredits.Rows.Count - 1) Then

            ' Runs from the highest index down so that moving a lower row never shifts a row still
            ' waiting to move. Insert at selIdx + 2 puts the copy below the next row, then
            ' RemoveAt drops the original. Example: A,B,C,D with row 1 selected gives A,B,C,B,D,
            ' then A,C,B,D.
            For i = selIndex.Count - 1 To 0 Step -1
                Dim selIdx As Integer = selIndex(i)
                gridSource.Insert(selIdx + 2, gridSource.Item(selIdx))
                gridSource.RemoveAt(selIdx)
            Next

            'Remove highlight from selected rows
            For Each selRow As DataGridViewRow In gridCredits.SelectedRows
                selRow.Selected = False
            Next

            'Reselect rows (moved one down)
            For Each selIdx In selIndex
                If selIdx <= gridCredits.Rows.Count Then
                    gridCredits.Rows(selIdx + 1).Selected = True
                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Rejects non-numeric birth years, which keeps the user in the cell. In crew mode it also
    ''' accepts typed roles that are not yet in the combo list.
    ''' </summary>
    Private Sub gridCredits_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles gridCredits.CellValidating

        Dim CurrentCell As DataGridViewCell = gridCredits.Rows(e.RowIndex).Cells(e.ColumnIndex)

        'Ensure Birth Year is a numeric value
        If Not CurrentCell.OwningColumn Is Nothing Then
            If CurrentCell.OwningColumn.Name = "clnBirthYear" Then
                If e.FormattedValue Is Nothing Then
                    e.Cancel = True
                ElseIf Not IsNumeric(e.FormattedValue) Then
                    e.Cancel = True
                End If
            End If
        End If

        'If for crew, add new Role to combobox
        If Not CBool(gridSource.DataSource.IsCast) Then
            Dim RoleColumn As DataGridViewComboBoxColumn = gridCredits.Columns("clnRoleCrew")
            If e.ColumnIndex = RoleColumn.DisplayIndex Then
                Dim RoleAdd As String = e.FormattedValue
                ' Upper-cases the first letter, so "director" becomes "Director". A one-letter
                ' entry is kept as typed.
                If RoleAdd.Length > 1 Then
                    RoleAdd = RoleAdd.Substring(0, 1).ToUpper() & RoleAdd.Substring(1, RoleAdd.Length - 1)
                End If
                ' The role goes into Items before the cell value is set, because a combo column
                ' raises DataError for values not in its Items.
                If Not RoleColumn.Items.Contains(RoleAdd) Then
                    RoleColumn.Items.Add(RoleAdd)
                    gridCredits.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = RoleAdd
                End If
            End If
        End If

    End Sub
    Private Sub gridCredits_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles gridCredits.DataBindingComplete

        ' Group roles are cleared first and rows colored after, so the colors match the final cell
        ' values.
        RemoveGroupRoles()

        For Each curRow As DataGridViewRow In gridCredits.Rows
            ColorDividerRow(curRow)
        Next

        gridCredits.AutoResizeColumns()

    End Sub
    Private Sub gridCredits_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles gridCredits.DataError
        MessageBox.Show(e.Exception.Message)
        ' The rejected value is dropped: the cell gets back its last valid value and can be left.
        gridCredits.CancelEdit()
    End Sub
    ''' <summary>
    ''' A DropDown style lets the user type a crew role that is not in the list. CellValidating then
    ''' adds that role to the list.
    ''' </summary>
    Private Sub gridCredits_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles gridCredits.EditingControlShowing
        If Not CBool(gridSource.DataSource.IsCast) Then
            If gridCredits.CurrentCellAddress.X = gridCredits.Columns("clnRoleCrew").DisplayIndex Then
                Dim comboCrew As ComboBox = e.Control
                If Not comboCrew Is Nothing Then
                    comboCrew.DropDownStyle = ComboBoxStyle.DropDown
                    comboCrew.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Within a group, meaning rows after a [DivGroup] row up to the next divider, clears any role
    ''' equal to the group's name in cell 0. Example: in a group named "Stunts", a member row with
    ''' role "Stunts" gets an empty role. Any divider row resets the current group, and a [DivGroup]
    ''' row then starts a new one.
    ''' </summary>
    Private Sub RemoveGroupRoles()

        Dim GroupName As String = ""

        For Each curRow As DataGridViewRow In gridCredits.Rows
            'If not a crewmember
            If curRow.Cells(1).Value.ToString.StartsWith("[Div") Then
                GroupName = ""
            End If

            If curRow.Cells(1).Value = "[DivGroup]" Then
                GroupName = curRow.Cells(0).Value
            End If

            If GroupName <> "" And curRow.Cells(1).Value = GroupName Then
                curRow.Cells(1).Value = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' A Nothing database is replaced by a new clsCCVDB. The parameterless constructor leaves mDB
    ''' empty until SetCCVDB is called.
    ''' </summary>
    Public Sub New(ByRef CCVDB As clsCCVDB)
        mDB = If(CCVDB Is Nothing, New clsCCVDB(), CCVDB)
        InitializeComponent()
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub SetCCVDB(ByRef CCVDB As clsCCVDB)
        mDB = CCVDB
    End Sub

    Private Sub btAddDivider_Click(sender As Object, e As EventArgs) Handles btAddDivider.Click
        AddDivider(comboDivider.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Maps a divider picker index to its token. Index -1, meaning no selection, and other indexes
    ''' add nothing.
    ''' </summary>
    Private Sub AddDivider(index As Integer)
        Select Case index
            Case 0 : AddEntry("[DivEpisode]")
            Case 1 : AddEntry("[DivGroup]")
            Case 2 : AddEntry("[DivEnd]")
            Case Else : Return
        End Select
    End Sub

    Private Sub gridCredits_KeyDown(sender As Object, e As KeyEventArgs) Handles gridCredits.KeyDown
        Select Case e.KeyCode
            ' Enter on the last row, or in an empty grid, adds a new entry. On any other row it
            ' only selects the row's first cell.
            Case Keys.Enter
                If gridCredits.CurrentRow Is Nothing Then
                    AddEntry()
                ElseIf gridCredits.CurrentRow.Index = (gridCredits.Rows.Count - 1) Then
                    AddEntry()
                Else
                    gridCredits.CurrentRow.Cells(0).Selected = True
                End If
            Case Keys.F5 : AddEntry()
            Case Keys.Delete : RemoveEntry()
            Case Keys.F6 : AddDivider(0)
            Case Keys.F7 : AddDivider(1)
            Case Keys.F8 : AddDivider(2)
            Case Keys.Up
                If e.Control Then
                    MoveUp()
                    ' Suppressing the key press stops the grid from also moving the current cell
                    ' after a Ctrl+arrow move.
                    e.SuppressKeyPress = True
                End If
            Case Keys.Down
                If e.Control Then
                    MoveDown()
                    e.SuppressKeyPress = True
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Gives the control the same add, delete and divider shortcuts as the grid, without the move
    ''' shortcuts.
    ''' </summary>
    Private Sub ctlEditCredits_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If gridCredits.CurrentRow Is Nothing Then
                    AddEntry()
                ElseIf gridCredits.CurrentRow.Index = (gridCredits.Rows.Count - 1) Then
                    AddEntry()
                Else
                    gridCredits.CurrentRow.Cells(0).Selected = True
                End If
            Case Keys.F5 : AddEntry()
            Case Keys.Delete : RemoveEntry()
            Case Keys.F6 : AddDivider(0)
            Case Keys.F7 : AddDivider(1)
            Case Keys.F8 : AddDivider(2)
        End Select

    End Sub
    ''' <summary>
    ''' Recolors after validation so that typing a divider token into a row's role updates its
    ''' color.
    ''' </summary>
    Private Sub gridCredits_Validated(sender As Object, e As EventArgs) Handles gridCredits.Validated
        If Not gridCredits.CurrentRow Is Nothing Then
            ColorDividerRow(gridCredits.CurrentRow)
        End If
    End Sub
    Private Sub cmnuClearList_Click(sender As Object, e As EventArgs) Handles cmnuClearList.Click
        gridCredits.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Lists the distinct name and role pairs already stored for this series' episodes. The IsCast
    ''' filter follows whether the crew column still exists. Single quotes in the series ID are
    ''' doubled to stay inside the SQL literal.
    ''' </summary>
    Private Sub btListSeriesCredits_Click(sender As Object, e As EventArgs) Handles btListSeriesCredits.Click
        Dim sel As String = "SELECT DISTINCT Name, Role FROM TVCastCrew c INNER JOIN Episodes e ON e.EpisodeID = c.EpisodeID WHERE e.SeriesID = '" & mSeriesID.Replace("'", "''") & "' AND IsCast = true ORDER BY Name, Role"

        If gridCredits.Columns.Contains("clnRoleCrew") Then
            sel = "SELECT DISTINCT Name, Role FROM TVCastCrew c INNER JOIN Episodes e ON e.EpisodeID = c.EpisodeID WHERE e.SeriesID = '" & mSeriesID.Replace("'", "''") & "' AND IsCast = false ORDER BY Name, Role"
        End If

        Dim dt As DataTable = mDB.OpenRecordSet(sel)

        Dim frmList As New Form
        Dim viewList As New ListView
        viewList.Parent = frmList
        viewList.Dock = DockStyle.Fill
        viewList.FullRowSelect = True
        viewList.View = View.Details
        viewList.GridLines = True
        frmList.Size = New Drawing.Size(300, 300)

        ' Each column gets half the list's client width.
        viewList.Columns.Add(mDB.GetString("Name"), Convert.ToInt32(viewList.ClientSize.Width / 2))
        viewList.Columns.Add(mDB.GetString("Role"), Convert.ToInt32(viewList.ClientSize.Width / 2))

        For Each row As DataRow In dt.Rows
            viewList.Items.Add(row("Name").ToString).SubItems.Add(row("Role").ToString)
        Next

        frmList.ShowInTaskbar = False
        frmList.StartPosition = FormStartPosition.CenterParent
        frmList.FormBorderStyle = FormBorderStyle.SizableToolWindow
        AddHandler viewList.ItemSelectionChanged, AddressOf SeriesCreditSelected
        ' The list opens without blocking, so the user can keep picking entries while it stays
        ' open.
        frmList.Show(Me)
    End Sub
    ''' <summary>
    ''' ItemSelectionChanged also fires when an item is deselected, so only selections add a row.
    ''' Each selection appends a new entry and fills in its name and role.
    ''' </summary>
    Private Sub SeriesCreditSelected(sender As Object, e As ListViewItemSelectionChangedEventArgs)
        If e.IsSelected Then
            AddEntry()
            gridCredits.CurrentRow.Cells(0).Value = e.Item.Text
            gridCredits.CurrentRow.Cells(1).Value = e.Item.SubItems(1).Text
        End If
    End Sub
    Private Sub ctlEditCredits_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Fills the special character picker with codes 33 to 255. Chr maps codes above 127
        ' through the current ANSI code page.
        For c As Integer = 33 To 255
            listChars.Items.Add(Chr(c))
        Next
    End Sub
    Private Sub listChars_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listChars.SelectedIndexChanged
        If Not gridCredits.CurrentCell Is Nothing Then
            If gridCredits.CurrentCell.OwningColumn.Name = "clnFullName" Or gridCredits.CurrentCell.OwningColumn.Name = "clnRoleCast" Or gridCredits.CurrentCell.OwningColumn.Name = "clnDubbingArtist" Then
                ' Appends the picked character to the current cell's text. Only the name, cast
                ' role and dubbing artist columns accept it.
                gridCredits.CurrentCell.Value &= listChars.SelectedItem
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the bound credit items of the selected rows, in grid order and not in selection
    ''' order, into a new collection with the same IsCast flag, then sends it to the clipboard.
    ''' </summary>
    Private Sub cmnuCopySelectedCredits_Click(sender As Object, e As EventArgs) Handles cmnuCopySelectedCredits.Click
        Dim tmpCredits As New clsCCVCredits
        tmpCredits.IsCast = gridSource.DataSource.IsCast

        For Each curRow As DataGridViewRow In gridCredits.Rows
            If curRow.Selected Then
                tmpCredits.AddCredit(curRow.DataBoundItem)
            End If
        Next

        mTools.CopyCreditsToClipboard(tmpCredits, "Selected credits")
    End Sub
End Class
