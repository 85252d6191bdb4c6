' A user control for viewing and editing a list of additional infos, each shown as a row of name,
' type and category. The setter fills the rows from a clsCCVInfos and stores each clsCCVInfo in
' its row's Tag. Edits to type and category go through a floating combo box, and edits to the
' value go through a text box; both write straight into the tagged objects, and the getter
' collects those objects again. mDB must be set before infos are assigned or cells are clicked,
' because it translates every displayed string and supplies the choice lists.
Imports System.ComponentModel
Imports CCViewerDb

Public Class ctlEditInfos
    Private mAdditionalInfos As clsCCVInfos = New clsCCVInfos()
    Private mDB As clsCCVDB = Nothing
    ''' <summary>
    ''' Holds "InfoType", "InfoCategory" or "". An empty value means that changes in the combo box
    ''' are not written back to any row.
    ''' </summary>
    Private mCurrentCellType As String = ""

    Public Property AdditionalInfos() As clsCCVInfos
        Get
            ' Rebuilt from the row tags on every read. The instance is the one last passed to the
            ' setter, so that caller's collection is emptied and refilled in list order; after
            ' Nothing was passed, a new one.
            If mAdditionalInfos Is Nothing Then mAdditionalInfos = New clsCCVInfos
            mAdditionalInfos.Clear()
            Dim lItem As ListViewItem

            For Each lItem In listInfoNames.Items
                mAdditionalInfos.AddInfo(lItem.Tag)
            Next

            Return mAdditionalInfos
        End Get
        Set(infos As clsCCVInfos)
            Dim Info As clsCCVInfo

            mAdditionalInfos = infos
            ' Passing Nothing leaves the current rows in place; the next getter read then builds a
            ' new collection from them.
            If mAdditionalInfos Is Nothing Then
                Exit Property
            End If

            listInfoNames.Items.Clear()
            For Each Info In mAdditionalInfos
                ' The name is both the key and the text, and btAddInfo_Click relies on the key for
                ' its duplicate check. Type and category are shown translated through GetString,
                ' while the tag keeps the stored values.
                With listInfoNames.Items.Add(Info.Name, Info.Name, "")
                    .SubItems.Add(mDB.GetString(Info.Type))
                    .SubItems.Add(mDB.GetString(Info.Category))
                    .Tag = Info
                End With
            Next
        End Set
    End Property

    ''' <summary>
    ''' With the parameterless constructor mDB starts as Nothing, so this must be set before
    ''' AdditionalInfos is assigned.
    ''' </summary>
    Public WriteOnly Property CCVDB() As clsCCVDB
        Set(db As clsCCVDB)
            mDB = db
        End Set
    End Property

    Private Sub listInfoNames_MouseDown(sender As Object, e As MouseEventArgs) Handles listInfoNames.MouseDown
        Dim lItem As ListViewItem
        Dim lSubItem As ListViewItem.ListViewSubItem
        Dim lInfo As clsCCVInfo

        lItem = listInfoNames.GetItemAt(e.X, e.Y)
        If lItem Is Nothing Then
            Exit Sub
        End If

        lSubItem = lItem.GetSubItemAt(e.X, e.Y)
        If lSubItem Is Nothing Then
            Exit Sub
        End If

        If lItem.SubItems.IndexOf(lSubItem) = 0 Then    'Name Item can not be changed
            Exit Sub
        End If

        lInfo = lItem.Tag
        ' An edit left without Enter or Escape ends here, so filling the combo box below writes
        ' nothing back into any row.
        mCurrentCellType = ""

        ' Places the combo box over the clicked cell, shifted 5 pixels right and down. For
        ' example, a cell at (120, 40) sized 80x17 puts the box at (125, 45) with the same size.
        cbox.SetBounds(lSubItem.Bounds.X + 5, lSubItem.Bounds.Y + 5, lSubItem.Bounds.Width, lSubItem.Bounds.Height)
        cbox.Items.Clear()
        ' The blank first entry lets the user clear the type or category.
        cbox.Items.Add("")

        If lItem.SubItems.IndexOf(lSubItem) = 1 Then    'Value is Type
            ' The type choices are "Link" plus every distinct non-empty stored InfoType, all
            ' translated. Contains skips a stored value whose translation is already listed.
            cbox.Items.Add(mDB.GetString("Link"))

            Dim dt As DataTable
            dt = mDB.OpenRecordSet("SELECT DISTINCT InfoType FROM AdditionalInfo ORDER BY 1")

            For Each row As DataRow In dt.Rows
                If row("InfoType").ToString() <> "" Then
                    If Not cbox.Items.Contains(mDB.GetString(row("InfoType").ToString())) Then
                        cbox.Items.Add(mDB.GetString(row("InfoType").ToString()))
                    End If
                End If
            Next

            ' mCurrentCellType is still "" here, so any SelectedIndexChanged raised by setting
            ' Text writes nothing back.
            cbox.Text = mDB.GetString(lInfo.Type)
            mCurrentCellType = "InfoType"
        ElseIf lItem.SubItems.IndexOf(lSubItem) = 2 Then
            ' A fixed set of categories comes first, followed by the categories already stored in
            ' the table.
            cbox.Items.Add(mDB.GetString("Official Websites"))
            cbox.Items.Add(mDB.GetString("Fan Sites"))
            cbox.Items.Add(mDB.GetString("Trailers and Clips"))
            cbox.Items.Add(mDB.GetString("Reviews"))
            cbox.Items.Add(mDB.GetString("Ratings"))
            cbox.Items.Add(mDB.GetString("General Information"))
            cbox.Items.Add(mDB.GetString("Games"))

            Dim dt As DataTable
            dt = mDB.OpenRecordSet("SELECT DISTINCT InfoCategory FROM AdditionalInfo ORDER BY 1")

            For Each row As DataRow In dt.Rows
                If row("InfoCategory").ToString() <> "" Then
                    If Not cbox.Items.Contains(mDB.GetString(row("InfoCategory").ToString())) Then
                        cbox.Items.Add(mDB.GetString(row("InfoCategory").ToString()))
                    End If
                End If
            Next

            cbox.Text = mDB.GetString(lInfo.Category)
            mCurrentCellType = "InfoCategory"
        End If

        cbox.Focus()
        cbox.Show()
    End Sub

    Private Sub cbox_KeyDown(sender As Object, e As KeyEventArgs) Handles cbox.KeyDown
        If e.KeyCode = Keys.Enter Then
            Dim Info As clsCCVInfo
            ' The edit is written to the list's FocusedItem, not to the row found in the
            ' mouse-down handler.
            Info = listInfoNames.FocusedItem.Tag

            If Me.mCurrentCellType = "InfoType" Then
                listInfoNames.FocusedItem.SubItems(1).Text = cbox.Text
                ' GetRevString turns the displayed text back into the stored form that the setter
                ' had translated with GetString.
                Info.Type = mDB.GetRevString(cbox.Text)
            ElseIf Me.mCurrentCellType = "InfoCategory" Then
                listInfoNames.FocusedItem.SubItems(2).Text = cbox.Text
                Info.Category = mDB.GetRevString(cbox.Text)
            End If

            cbox.Hide()
            Me.mCurrentCellType = ""
        ElseIf e.KeyCode = Keys.Escape Then
            cbox.Hide()
            Me.mCurrentCellType = ""
        End If
    End Sub

    Private Sub cbox_LostFocus(sender As Object, e As EventArgs) Handles cbox.LostFocus
        ' This only hides the combo box; mCurrentCellType is reset by the next mouse-down.
        cbox.Hide()
    End Sub

    ''' <summary>
    ''' Choosing an entry from the list commits it at once, just as Enter does.
    ''' </summary>
    Private Sub cbox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbox.SelectedIndexChanged
        Dim Info As clsCCVInfo
        Info = listInfoNames.FocusedItem.Tag

        If Me.mCurrentCellType = "InfoType" Then
            listInfoNames.FocusedItem.SubItems(1).Text = cbox.Text
            Info.Type = mDB.GetRevString(cbox.Text)
        ElseIf Me.mCurrentCellType = "InfoCategory" Then
            listInfoNames.FocusedItem.SubItems(2).Text = cbox.Text
            Info.Category = mDB.GetRevString(cbox.Text)
        End If

        cbox.Hide()
        Me.mCurrentCellType = ""
    End Sub

    Private Sub ctlEditInfos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cbox.Hide()
        ' Shows the value of the focused row, or an empty text box if no row is focused.
        DisplayItem(listInfoNames.FocusedItem)
    End Sub

    Private Sub listInfoNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listInfoNames.SelectedIndexChanged
        DisplayItem(listInfoNames.FocusedItem)
    End Sub

    ''' <summary>
    ''' Setting textValue.Text raises textValue_TextChanged, which writes the same value back into
    ''' the focused row's info.
    ''' </summary>
    Private Sub DisplayItem(ByRef lItem As ListViewItem)
        Dim lInfo As clsCCVInfo

        If lItem Is Nothing Then
            textValue.Text = ""
            Exit Sub
        End If

        lInfo = lItem.Tag
        textValue.Text = lInfo.Value
    End Sub

    Private Sub textValue_TextChanged(sender As Object, e As EventArgs) Handles textValue.TextChanged
        If listInfoNames.FocusedItem IsNot Nothing Then
            Dim lInfo As clsCCVInfo
            lInfo = listInfoNames.FocusedItem.Tag
            ' Each keystroke updates the tagged info directly, and the getter picks it up; there
            ' is no separate save step.
            lInfo.Value = textValue.Text
        End If
    End Sub

    Private Sub btAddInfo_Click(sender As Object, e As EventArgs) Handles btAddInfo.Click
        Dim Tools As clsCCVTools = New clsCCVTools()
        Dim dbInfoNames As DataTable
        ' Existing names are offered as suggestions, and the DropDown style still allows typing a
        ' new name.
        dbInfoNames = mDB.OpenRecordSet("SELECT DISTINCT InfoName FROM AdditionalInfo WHERE InfoName <> '' ORDER BY 1")

        Dim NewInfoName As String
        NewInfoName = Tools.InputCombo(mDB.GetString("Please enter name of new info"), _
                                   ComboBoxStyle.DropDown, _
                                   dbInfoNames, _
                                   mDB.GetString("New Info"), _
                                   Nothing, _
                                   "")

        ' Nothing or an empty name adds no row.
        If NewInfoName Is Nothing OrElse NewInfoName = "" Then
            Exit Sub
        ElseIf listInfoNames.Items.ContainsKey(NewInfoName) Then
            MessageBox.Show(mDB.GetString("Info with this name already exists!"))
            Exit Sub
        End If

        Dim lItem As ListViewItem = listInfoNames.Items.Add(NewInfoName, NewInfoName, "")
        ' Empty type and category cells keep the row's column count the same as rows built by the
        ' setter.
        lItem.SubItems.Add("")
        lItem.SubItems.Add("")
        lItem.Tag = New clsCCVInfo(NewInfoName, "")

        lItem.Selected = True
        listInfoNames.FocusedItem = lItem

        DisplayItem(listInfoNames.FocusedItem)
        textValue.Focus()
    End Sub

    Private Sub btRemoveInfo_Click(sender As Object, e As EventArgs) Handles btRemoveInfo.Click
        If listInfoNames.FocusedItem IsNot Nothing Then
            listInfoNames.Items.Remove(listInfoNames.FocusedItem)
            ' DisplayItem clears the text box if no row is focused after the removal.
            DisplayItem(listInfoNames.FocusedItem)
        End If
    End Sub

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A Nothing argument is replaced by a new clsCCVDB, so with this constructor mDB is never
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByRef CCVDB As clsCCVDB)
        ' Fügen Sie Initialisierungen hinzu.
        If CCVDB Is Nothing Then
            mDB = New clsCCVDB()
        Else
            mDB = CCVDB
        End If

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub
End Class
