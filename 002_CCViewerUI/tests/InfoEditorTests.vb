''' <summary>
''' Drives ctlEditInfos by invoking its protected event methods, then checks two things: an edit
''' started in one row leaves another row's Type alone, and setting AdditionalInfos to Nothing still
''' gives one entry per list row.
''' </summary>
Public Class InfoEditorTests

    Private Shared Sub Raise(ByVal Target As Control, ByVal Method As String, ByVal Args As EventArgs)
        ' Events can't be raised from outside a control, so the protected instance method is
        ' looked up by name and invoked directly.
        Target.GetType().GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {Args})
    End Sub

    ''' <summary>A mouse press in the middle of that cell, as a click there starts it.</summary>
    Private Shared Sub PressCell(ByVal List As ListView, ByVal Row As String, ByVal Column As Integer)
        Dim cell As Drawing.Rectangle = List.Items(Row).SubItems(Column).Bounds
        ' Integer division places the press at the cell's centre.
        List.FocusedItem = List.Items(Row)
        Raise(List, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0))
    End Sub

    <Fact>
    Public Sub EditsStayInTheirRowAndNothingGivenKeepsTheRows()
        Dim db = DisplayTests.NewDatabaseWithAwards()
        Dim infos As New clsCCVInfos
        infos.AddOrUpdateInfo("Site", "http://moon.example", "Link")
        infos.AddOrUpdateInfo("Clip", "Trailer", "Video")
        infos.InfoByName("Clip").Category = "Fan Sites"
        Using form As New Form()
            Dim editor As New ctlEditInfos() With {.CCVDB = db, .Dock = DockStyle.Fill}
            form.Controls.Add(editor)
            ' Showing the form creates the handles, so the cell bounds read by PressCell are real.
            form.Show()
            editor.AdditionalInfos = infos
            Dim list As ListView = editor.Controls.Find("listInfoNames", True).Single()
            Dim combo As ComboBox = editor.Controls.Find("cbox", True).Single()

            PressCell(list, "Site", 1)
            ' Losing focus ends the Site edit before the Clip cell is pressed, and Clip must keep
            ' its Video type.
            Raise(combo, "OnLostFocus", EventArgs.Empty)
            PressCell(list, "Clip", 2)
            Assert.Equal("Video", infos.InfoByName("Clip").Type)

            editor.AdditionalInfos = Nothing
            Assert.Equal(list.Items.Count, editor.AdditionalInfos.Count)
        End Using
    End Sub

End Class
