<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelection
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.listSelection = New System.Windows.Forms.ListView()
        Me.clnName = New System.Windows.Forms.ColumnHeader()
        Me.contextList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.checkBox = New System.Windows.Forms.CheckBox()
        Me.clnSort = New System.Windows.Forms.ColumnHeader()
        Me.contextList.SuspendLayout()
        Me.SuspendLayout()
        '
        'listSelection
        '
        Me.listSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listSelection.CheckBoxes = True
        Me.listSelection.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clnName, Me.clnSort})
        Me.listSelection.ContextMenuStrip = Me.contextList
        Me.listSelection.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.listSelection.Location = New System.Drawing.Point(6, 6)
        Me.listSelection.Name = "listSelection"
        Me.listSelection.Size = New System.Drawing.Size(433, 437)
        Me.listSelection.TabIndex = 0
        Me.listSelection.UseCompatibleStateImageBehavior = False
        Me.listSelection.View = System.Windows.Forms.View.Details
        '
        'contextList
        '
        Me.contextList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCheckAll})
        Me.contextList.Name = "contextList"
        Me.contextList.Size = New System.Drawing.Size(123, 26)
        '
        'mnuCheckAll
        '
        Me.mnuCheckAll.Name = "mnuCheckAll"
        Me.mnuCheckAll.Size = New System.Drawing.Size(122, 22)
        Me.mnuCheckAll.Text = "Check all"
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(315, 449)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(123, 38)
        Me.btCancel.TabIndex = 1
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(188, 449)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(121, 38)
        Me.btOK.TabIndex = 2
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'checkBox
        '
        Me.checkBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkBox.Location = New System.Drawing.Point(6, 449)
        Me.checkBox.Name = "checkBox"
        Me.checkBox.Size = New System.Drawing.Size(176, 38)
        Me.checkBox.TabIndex = 3
        Me.checkBox.UseVisualStyleBackColor = True
        Me.checkBox.Visible = False
        '
        'clnSort
        '
        Me.clnSort.Text = "Sort"
        Me.clnSort.Width = 0
        '
        'frmSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(451, 491)
        Me.Controls.Add(Me.checkBox)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.listSelection)
        Me.Name = "frmSelection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.contextList.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents listSelection As System.Windows.Forms.ListView
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents contextList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents checkBox As System.Windows.Forms.CheckBox
    Friend WithEvents clnSort As System.Windows.Forms.ColumnHeader
End Class
