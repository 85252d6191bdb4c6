''' <summary>
''' Form to display a list of information, including a checklist to allow users to select information.
''' </summary>
''' <remarks>When pressing OK, all checked information is stored in the list ListIDs, which can be
''' queried by ListIDs. The 'ID' actually refers to the tag field of items in the list, which may not
''' be the items actual ID.</remarks>
Public Class frmSelection
    Inherits System.Windows.Forms.Form

    ''' <summary>List where the Tags of selected items are listed (IDs).</summary>
    Private mListIDs As List(Of String)
    Private mTools As New clsCCVTools

    ''' <summary>
    ''' Returns the list of checked items, represented by their Tag fields.
    ''' </summary>
    ''' <value>(ReadOnly) List(Of String): List of selected items.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property ListIDs() As List(Of String)
        Get
            ' This stays Nothing until OK has been clicked. Cancel leaves it as it was.
            ListIDs = mListIDs
        End Get
    End Property

    ''' <summary>
    ''' Stores the associated IDs of the checked items into a List(Of String), called mListIDs.
    ''' Closes the form.
    ''' </summary>
    ''' <param name="sender">Object: Form1 (Form)</param>
    ''' <param name="e">EventArgs; Not used in code (Empty Eventargs)</param>
    ''' <remarks></remarks>
    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' Process clicking OK
        mListIDs = New List(Of String)

        For Each item As ListViewItem In listSelection.CheckedItems
            mListIDs.Add(CType(item.Tag, String)) 'Tag may be any object type. In this case we will always use strings
        Next
        Me.Close()
    End Sub

    ''' <summary>
    ''' Adds an item to the list, with an empty sort value.
    ''' It is thus adding the selection to itself, and also acts as a function that returns the added ListViewItem. 
    ''' </summary>
    ''' <param name="ItemName">String containing the name of the item</param>
    ''' <returns>ListViewItem; added <paramref name="ItemName">ItemName</paramref></returns>
    ''' <remarks>See <see cref="AddItem(String, String, String)">AddItem(String, String, String)</see> for overload</remarks>
    Public Function AddItem(ByVal ItemName As String, ByVal ItemID As String) As ListViewItem
        ' Items added without a sort key get an empty sort value.
        Return AddItem(ItemName, ItemID, "")
    End Function
    ''' <summary>
    ''' Adds an item to the list. Returns the associated ListViewItem.
    ''' </summary>
    ''' <param name="ItemName">String containing the name of the item</param>
    ''' <param name="ItemID">String with the ID of the item</param>
    ''' <returns>ListViewItem; added <paramref name="ItemName">ItemName</paramref> and <paramref name="ItemID">ItemID</paramref></returns>
    ''' <remarks>See <see cref="AddItem(String, String)">AddItem(String, String)</see> for an empty sort value.</remarks>
    Public Function AddItem(ByVal ItemName As String, ByVal ItemID As String, ByVal ItemSort As String) As ListViewItem
        Dim x As ListViewItem = listSelection.Items.Add(ItemName)

        ' The sort key goes into the second column, which has zero width and is the column passed
        ' for sorting in the constructor.
        x.SubItems.Add(ItemSort)
        ' Items start checked, so the default selection is everything.
        x.Checked = True
        x.Tag = ItemID

        Return x
    End Function

    ''' <summary>
    ''' Cancel button was clicked. Closes the Form.
    ''' </summary>
    ''' <param name="sender">Object: Form1 (Form)</param>
    ''' <param name="e">EventArgs; Not used in code (Empty Eventargs)</param>
    ''' <remarks></remarks>
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        ' Process clicking Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets the check mark of the 'Check All' submenu of the selection list.
    ''' </summary>
    ''' <param name="sender">Object: contextList (ContextMenuStrip)</param>
    ''' <param name="e">CancelEventargs; Not used in code (CancelEventargs)</param>
    ''' <remarks></remarks>
    Private Sub contextList_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles contextList.Opening
        ' An empty list counts as all checked, since both counts are 0.
        If listSelection.Items.Count = listSelection.CheckedItems.Count Then
            mnuCheckAll.Checked = True
        Else
            mnuCheckAll.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Checks or unchecks all items of the list
    ''' </summary>
    ''' <param name="sender">Default: mnuCheckAll</param>
    ''' <param name="e">Default: EventArgs</param>
    ''' <remarks></remarks>
    Private Sub mnuCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCheckAll.Click
        ' Check/Uncheck all items

        For Each item As ListViewItem In listSelection.Items
            ' The menu mark has not flipped yet at this point, so items take the opposite of the
            ' current mark. The mark is then flipped by hand.
            item.Checked = Not mnuCheckAll.Checked
        Next
        mnuCheckAll.Checked = Not mnuCheckAll.Checked
    End Sub

    Private Sub frmSelection_SizeChanged(sender As Object, e As EventArgs) Handles MyBase.SizeChanged
        ' The name column fills the visible width. The sort column stays hidden at zero width.
        clnName.Width = listSelection.ClientSize.Width

    End Sub

    ''' <summary>Creates a form with a list in which a user can select objects as well as 'Check All' 
    ''' submenu and OK and Cancel buttons.</summary>
    ''' <remarks>Actually, the selected instance are 'Checked'. OK creates a list with ID (tag) of checked
    ''' items.</remarks>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' The sorter is attached before any item is added, with column 1 being the hidden sort
        ' column.
        listSelection.ListViewItemSorter = New ListViewColumnSorter()
        mTools.ListViewColumnSort(listSelection, 1, SortOrder.Ascending)

    End Sub

    ''' <summary>
    ''' The checkbox is hidden by the designer and only appears once a text is given.
    ''' </summary>
    Public Sub SetCheckboxText(ByVal Text As String)
        checkBox.Text = Text
        checkBox.Visible = True
    End Sub

    Public Property CheckBoxChecked As Boolean
        Get
            CheckBoxChecked = checkBox.Checked
        End Get
        Set(value As Boolean)
            checkBox.Checked = value
        End Set
    End Property

End Class
