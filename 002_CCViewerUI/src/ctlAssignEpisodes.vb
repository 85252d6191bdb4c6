' Implements a user control that lets the user pick TV shows and move their episodes between an
' available list and an assigned list. The caller supplies the database and title preference
' through the constructor or SetCCVDB, which fills the show list. The caller then hands over an
' episode collection with DisplayEpisodes and later calls UpdateEpisodes to write the assigned
' list back into that same collection. Selecting a show rebuilds the available episodes and leaves
' out any episode already in the assigned list, so each episode can sit in only one of the two
' lists.
Imports CCViewerDb

Public Class ctlAssignEpisodes

    ''' <summary>
    ''' Holds the caller's collection passed to DisplayEpisodes; UpdateEpisodes clears and refills
    ''' this same object, so the caller sees the edits without a return value.
    ''' </summary>
    Private mCCVEpisodes As clsCCVEpisodes
    Private mTools As New clsCCVTools
    ''' <summary>
    ''' Stays Nothing under the designer constructor until SetCCVDB is called, which is why
    ''' LoadAvailableTVShows checks it before use.
    ''' </summary>
    Private mDB As clsCCVDB = Nothing
    Private mUseOriginalTitle As Boolean = False

    Public Sub New(ByRef CCVDB As clsCCVDB,
                   ByVal UseOriginalTitle As Boolean)

        ' A missing database is replaced by a fresh clsCCVDB, so the show list can still be
        ' loaded.
        If CCVDB Is Nothing Then
            mDB = New clsCCVDB
        Else
            mDB = CCVDB
        End If

        mUseOriginalTitle = UseOriginalTitle

        InitializeComponent()

        'populate list with recorded TV shows
        LoadAvailableTVShows()

    End Sub

    ''' <summary>
    ''' Used by the designer, so no database is set and no shows are loaded; SetCCVDB must be called
    ''' before the control is usable.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Sub SetCCVDB(ByRef CCVDB As clsCCVDB,
                        ByVal UseOriginalTitle As Boolean)

        mDB = CCVDB
        mUseOriginalTitle = UseOriginalTitle

        'populate list with recorded TV shows
        LoadAvailableTVShows()

    End Sub

    Public Sub DisplayEpisodes(ByRef CCVEpisodes As clsCCVEpisodes)

        Dim objEpisode As clsCCVEpisode

        ' The reference is kept for UpdateEpisodes, which fails if it runs before this method has
        ' set it.
        mCCVEpisodes = CCVEpisodes

        ' BeginUpdate/EndUpdate stops the list redrawing after each added item.
        listAssignedEpisodes.BeginUpdate()

        listAssignedEpisodes.Items.Clear()

        For Each objEpisode In mCCVEpisodes

            AddAssignedEpisodeToList(objEpisode)

        Next

        listAssignedEpisodes.EndUpdate()

    End Sub


    Public Sub AddAssignedEpisodeToList(ByRef CCVEpisode As clsCCVEpisode)

        Dim objLIEpisode As ListViewItem
        ' The show is built from the episode's SeriesID only to get its display and sort titles.
        Dim objCCVTVShow As New clsCCVTVShow(CCVEpisode.SeriesID)

        objLIEpisode = New ListViewItem(mTools.GetTitle(objCCVTVShow,
                                                        mUseOriginalTitle))

        ' Sub-item order gives columns 0 show title, 1 season, 2 episode number, 3 episode title,
        ' 4 show sort title; the sort calls in ctlAssignEpisodes_Load rely on these indices.
        ' Replacing the word localises the label, so "Season 2" becomes the translated word
        ' followed by " 2".
        objLIEpisode.SubItems.Add(CCVEpisode.Season.Replace("Season", mDB.GetString("Season")))
        ' Pads to two digits, so episode 3 shows as "03".
        objLIEpisode.SubItems.Add(CCVEpisode.EpisodeNumber.ToString("00"))
        objLIEpisode.SubItems.Add(mTools.GetTitle(CCVEpisode,
                                                  mUseOriginalTitle))
        objLIEpisode.SubItems.Add(mTools.GetSortTitle(objCCVTVShow,
                                                      mUseOriginalTitle))
        ' The Tag carries the episode object, which UpdateEpisodes and the duplicate check in
        ' UpdateAvailableEpisodes read back.
        objLIEpisode.Tag = CCVEpisode
        listAssignedEpisodes.Items.Add(objLIEpisode)

    End Sub

    Public Sub UpdateEpisodes()

        Dim objLIEpisode As ListViewItem

        ' Rebuilds the caller's collection from the assigned list in its current on-screen order.
        mCCVEpisodes.Clear()

        For Each objLIEpisode In listAssignedEpisodes.Items

            mCCVEpisodes.AddEpisode(objLIEpisode.Tag)

        Next

    End Sub

    Private Sub listTVShows_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles listTVShows.ItemSelectionChanged

        ' The event fires for deselection as well, so acting only on selection avoids rebuilding
        ' the list twice.
        If e.IsSelected Then

            UpdateAvailableEpisodes()

        End If

    End Sub

    Private Sub UpdateAvailableEpisodes()

        Dim objEpisodes As clsCCVEpisodes
        Dim objEpisode As clsCCVEpisode
        Dim objAssignedEpisode As clsCCVEpisode
        Dim objLIEpisode As ListViewItem
        Dim objGRPSeason As ListViewGroup
        Dim strCurrentSeason As String = ""
        Dim strSeason As String
        Dim blnUnassigned As Boolean
        Dim strEpisodeTitle As String

        If listTVShows.FocusedItem Is Nothing = False Then

            ' Uses the focused show rather than the event's item, and the Tag holds the
            ' clsCCVTVShow set in LoadAvailableTVShows.
            objEpisodes = listTVShows.FocusedItem.Tag.Episodes

            listAvailableEpisodes.BeginUpdate()

            listAvailableEpisodes.Items.Clear()
            listAvailableEpisodes.Groups.Clear()

            For Each objEpisode In objEpisodes

                'this little ditty is to try and ensure that the episode is not already assigned to another capture - hopefully, if it is, it won't be added to the available list, so can then only be assigned to one capture at a time.
                blnUnassigned = True
                For Each objLIEpisode In listAssignedEpisodes.Items

                    objAssignedEpisode = objLIEpisode.Tag

                    If objAssignedEpisode.EpisodeID = objEpisode.EpisodeID Then

                        blnUnassigned = False
                        Exit For

                    End If

                Next

                If blnUnassigned Then

                    ' A new group starts each time the season text differs from the previous
                    ' episode's, so the grouping depends on the show's episodes arriving in season
                    ' order.
                    strSeason = objEpisode.Season.Replace("Season", mDB.GetString("Season"))

                    If strSeason <> strCurrentSeason Then

                        strCurrentSeason = strSeason

                        objGRPSeason = New ListViewGroup(strSeason,
                                                         strSeason)

                        listAvailableEpisodes.Groups.Add(objGRPSeason)

                    End If

                    strEpisodeTitle = objEpisode.EpisodeNumber.ToString("00")

                    If strEpisodeTitle <> "" Then

                        strEpisodeTitle += ". "

                    End If

                    strEpisodeTitle = strEpisodeTitle + mTools.GetTitle(objEpisode,
                                                                        mUseOriginalTitle)

                    objLIEpisode = listAvailableEpisodes.Items.Add(strEpisodeTitle)
                    ' The group is looked up by its key, which is the localised season text used
                    ' when it was created.
                    objLIEpisode.Group = listAvailableEpisodes.Groups(strCurrentSeason)
                    objLIEpisode.Tag = objEpisode

                End If

            Next

            ' Colouring runs after all items are added, so it sees the final list.
            mTools.ColorList(listAvailableEpisodes)
            listAvailableEpisodes.EndUpdate()

        End If

    End Sub

    Private Sub listTVShows_MouseEnter(sender As Object, e As EventArgs) Handles listTVShows.MouseEnter

        ' Focus moves on hover only while this control's form is the active window, so hovering
        ' does not pull focus from another window.
        If Form.ActiveForm Is Me.ParentForm Then

            listTVShows.Focus()

        End If

    End Sub

    Private Sub listAvailableEpisodes_MouseEnter(sender As Object, e As EventArgs) Handles listAvailableEpisodes.MouseEnter

        If Form.ActiveForm Is Me.ParentForm Then

            listAvailableEpisodes.Focus()

        End If

    End Sub

    Private Sub listAssignedEpisodes_MouseEnter(sender As Object, e As EventArgs) Handles listAssignedEpisodes.MouseEnter

        If Form.ActiveForm Is Me.ParentForm Then

            listAssignedEpisodes.Focus()

        End If

    End Sub

    Private Sub btAssign_Click(sender As Object, e As EventArgs) Handles btAssign.Click

        For Each objLIEpisode As ListViewItem In
            listAvailableEpisodes.SelectedItems

            listAvailableEpisodes.Items.Remove(objLIEpisode)

            ' The Tag still holds the episode, so the same object moves into the assigned list.
            AddAssignedEpisodeToList(objLIEpisode.Tag)

        Next

        ' The rebuild hides the newly assigned episodes and regroups what remains.
        UpdateAvailableEpisodes()

    End Sub

    Private Sub btRemove_Click(sender As Object, e As EventArgs) Handles btRemove.Click

        For Each objLIEpisode As ListViewItem In
            listAssignedEpisodes.SelectedItems

            listAssignedEpisodes.Items.Remove(objLIEpisode)

        Next

        ' Removed episodes reappear as available only if they belong to the currently focused
        ' show.
        UpdateAvailableEpisodes()

    End Sub

    Private Sub listAvailableEpisodes_DoubleClick(sender As Object, e As EventArgs) Handles listAvailableEpisodes.DoubleClick

        If listAvailableEpisodes.FocusedItem Is Nothing = False Then

            Dim objLIEpisode As ListViewItem = listAvailableEpisodes.FocusedItem

            listAvailableEpisodes.Items.Remove(objLIEpisode)

            AddAssignedEpisodeToList(objLIEpisode.Tag)

            ' Rebuilding after the move keeps the season groups and colouring consistent with a
            ' button-driven assign.
            UpdateAvailableEpisodes()

        End If

    End Sub

    Private Sub ctlAssignEpisodes_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'we do this here so that we don't sort whilst adding items, which slows down the process immeasurably
        listAssignedEpisodes.ListViewItemSorter = New ListViewColumnSorter

        'set the initial sort order
        mTools.ListViewColumnSort(listAssignedEpisodes,
                                  2,
                                  SortOrder.Ascending)
        ' Sorts run on episode number, then season, then show sort title, in that order.
        mTools.ListViewColumnSort(listAssignedEpisodes,
                                  1,
                                  SortOrder.Ascending)
        mTools.ListViewColumnSort(listAssignedEpisodes,
                                  4,
                                  SortOrder.Ascending)

    End Sub

    Private Sub LoadAvailableTVShows()

        Dim objCCVTVShow As clsCCVTVShow
        Dim objLITVShow As ListViewItem

        listTVShows.BeginUpdate()
        listTVShows.Items.Clear()

        ' With no database, the show list is left empty, but the sorter is still installed.
        If mDB IsNot Nothing Then

            For Each objCCVTVShow In mDB.GetTVShows

                objLITVShow = listTVShows.Items.Add(mTools.GetTitle(objCCVTVShow,
                                                               mUseOriginalTitle))
                objLITVShow.SubItems.Add(mTools.GetSortTitle(objCCVTVShow,
                                                        mUseOriginalTitle))
                objLITVShow.Tag = objCCVTVShow

            Next

        End If

        'now sort out the columns of the capture view;
        'first set the sorter object - must do this here so's not sorting continually as items added
        listTVShows.ListViewItemSorter = New ListViewColumnSorter

        'set the initial sort order
        mTools.ListViewColumnSort(listTVShows,
                                  1,
                                  SortOrder.Ascending)

        ' Column 1 is the sort title, so shows are ordered by it rather than by the displayed
        ' title.
        listTVShows.EndUpdate()

    End Sub

End Class
