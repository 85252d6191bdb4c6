<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctlEditCredits
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gridCredits = New System.Windows.Forms.DataGridView()
        Me.clnFullName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clnRoleCast = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clnRoleCrew = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.clnBirthYear = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clnIsVoice = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.clnIsUncredited = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.clnIsCreditOnly = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.clnIsRegular = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.clnDubbingArtist = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clnFirstName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clnMiddleName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clnLastName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.contextGridCredits = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnuClearList = New System.Windows.Forms.ToolStripMenuItem()
        Me.gridSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btRemove = New System.Windows.Forms.Button()
        Me.btAdd = New System.Windows.Forms.Button()
        Me.btMoveUp = New System.Windows.Forms.Button()
        Me.btMoveDown = New System.Windows.Forms.Button()
        Me.comboDivider = New System.Windows.Forms.ComboBox()
        Me.btAddDivider = New System.Windows.Forms.Button()
        Me.lblDivider = New System.Windows.Forms.Label()
        Me.btListSeriesCredits = New System.Windows.Forms.Button()
        Me.listChars = New System.Windows.Forms.ListBox()
        Me.cmnuCopySelectedCredits = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.gridCredits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.contextGridCredits.SuspendLayout()
        CType(Me.gridSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridCredits
        '
        Me.gridCredits.AllowUserToAddRows = False
        Me.gridCredits.AllowUserToDeleteRows = False
        Me.gridCredits.AllowUserToOrderColumns = True
        Me.gridCredits.AllowUserToResizeRows = False
        Me.gridCredits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridCredits.AutoGenerateColumns = False
        Me.gridCredits.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.gridCredits.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.gridCredits.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clnFullName, Me.clnRoleCast, Me.clnRoleCrew, Me.clnBirthYear, Me.clnIsVoice, Me.clnIsUncredited, Me.clnIsCreditOnly, Me.clnIsRegular, Me.clnDubbingArtist, Me.clnFirstName, Me.clnMiddleName, Me.clnLastName})
        Me.gridCredits.ContextMenuStrip = Me.contextGridCredits
        Me.gridCredits.DataSource = Me.gridSource
        Me.gridCredits.Location = New System.Drawing.Point(0, 0)
        Me.gridCredits.Name = "gridCredits"
        Me.gridCredits.RowHeadersVisible = False
        Me.gridCredits.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridCredits.ShowCellErrors = False
        Me.gridCredits.ShowRowErrors = False
        Me.gridCredits.Size = New System.Drawing.Size(390, 358)
        Me.gridCredits.TabIndex = 1
        '
        'clnFullName
        '
        Me.clnFullName.DataPropertyName = "FullName"
        Me.clnFullName.HeaderText = "Name"
        Me.clnFullName.Name = "clnFullName"
        Me.clnFullName.Width = 60
        '
        'clnRoleCast
        '
        Me.clnRoleCast.DataPropertyName = "Role"
        Me.clnRoleCast.HeaderText = "Role"
        Me.clnRoleCast.Name = "clnRoleCast"
        Me.clnRoleCast.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.clnRoleCast.Width = 54
        '
        'clnRoleCrew
        '
        Me.clnRoleCrew.DataPropertyName = "Role"
        Me.clnRoleCrew.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.clnRoleCrew.HeaderText = "Role"
        Me.clnRoleCrew.Name = "clnRoleCrew"
        Me.clnRoleCrew.Sorted = True
        Me.clnRoleCrew.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.clnRoleCrew.Width = 54
        '
        'clnBirthYear
        '
        Me.clnBirthYear.DataPropertyName = "BirthYear"
        Me.clnBirthYear.HeaderText = "Birth Year"
        Me.clnBirthYear.MaxInputLength = 4
        Me.clnBirthYear.Name = "clnBirthYear"
        Me.clnBirthYear.Width = 78
        '
        'clnIsVoice
        '
        Me.clnIsVoice.DataPropertyName = "IsVoice"
        Me.clnIsVoice.HeaderText = "Voice"
        Me.clnIsVoice.Name = "clnIsVoice"
        Me.clnIsVoice.Width = 40
        '
        'clnIsUncredited
        '
        Me.clnIsUncredited.DataPropertyName = "IsUncredited"
        Me.clnIsUncredited.HeaderText = "Uncredited"
        Me.clnIsUncredited.Name = "clnIsUncredited"
        Me.clnIsUncredited.Width = 65
        '
        'clnIsCreditOnly
        '
        Me.clnIsCreditOnly.DataPropertyName = "IsCreditOnly"
        Me.clnIsCreditOnly.HeaderText = "Credit only"
        Me.clnIsCreditOnly.Name = "clnIsCreditOnly"
        Me.clnIsCreditOnly.Width = 62
        '
        'clnIsRegular
        '
        Me.clnIsRegular.DataPropertyName = "IsRegular"
        Me.clnIsRegular.HeaderText = "Regular"
        Me.clnIsRegular.Name = "clnIsRegular"
        Me.clnIsRegular.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.clnIsRegular.Visible = False
        Me.clnIsRegular.Width = 69
        '
        'clnDubbingArtist
        '
        Me.clnDubbingArtist.DataPropertyName = "DubbingArtist"
        Me.clnDubbingArtist.HeaderText = "Dubbing Artist"
        Me.clnDubbingArtist.Name = "clnDubbingArtist"
        Me.clnDubbingArtist.Width = 98
        '
        'clnFirstName
        '
        Me.clnFirstName.DataPropertyName = "FirstName"
        Me.clnFirstName.HeaderText = "FirstName"
        Me.clnFirstName.Name = "clnFirstName"
        Me.clnFirstName.ReadOnly = True
        Me.clnFirstName.Visible = False
        Me.clnFirstName.Width = 79
        '
        'clnMiddleName
        '
        Me.clnMiddleName.DataPropertyName = "MiddleName"
        Me.clnMiddleName.HeaderText = "MiddleName"
        Me.clnMiddleName.Name = "clnMiddleName"
        Me.clnMiddleName.ReadOnly = True
        Me.clnMiddleName.Visible = False
        Me.clnMiddleName.Width = 91
        '
        'clnLastName
        '
        Me.clnLastName.DataPropertyName = "LastName"
        Me.clnLastName.HeaderText = "LastName"
        Me.clnLastName.Name = "clnLastName"
        Me.clnLastName.ReadOnly = True
        Me.clnLastName.Visible = False
        Me.clnLastName.Width = 80
        '
        'contextGridCredits
        '
        Me.contextGridCredits.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuCopySelectedCredits, Me.cmnuClearList})
        Me.contextGridCredits.Name = "contextGridCredits"
        Me.contextGridCredits.Size = New System.Drawing.Size(153, 70)
        '
        'cmnuClearList
        '
        Me.cmnuClearList.Name = "cmnuClearList"
        Me.cmnuClearList.Size = New System.Drawing.Size(152, 22)
        Me.cmnuClearList.Text = "Clear list"
        '
        'gridSource
        '
        Me.gridSource.AllowNew = True
        Me.gridSource.DataSource = GetType(CCViewerDb.clsCCVCredits)
        '
        'btRemove
        '
        Me.btRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRemove.Location = New System.Drawing.Point(443, 56)
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Size = New System.Drawing.Size(112, 23)
        Me.btRemove.TabIndex = 4
        Me.btRemove.Text = "Remove [Del]"
        Me.btRemove.UseVisualStyleBackColor = True
        '
        'btAdd
        '
        Me.btAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAdd.Location = New System.Drawing.Point(443, 22)
        Me.btAdd.Name = "btAdd"
        Me.btAdd.Size = New System.Drawing.Size(112, 23)
        Me.btAdd.TabIndex = 3
        Me.btAdd.Text = "Add [F5]"
        Me.btAdd.UseVisualStyleBackColor = True
        '
        'btMoveUp
        '
        Me.btMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btMoveUp.Location = New System.Drawing.Point(443, 114)
        Me.btMoveUp.Name = "btMoveUp"
        Me.btMoveUp.Size = New System.Drawing.Size(112, 23)
        Me.btMoveUp.TabIndex = 5
        Me.btMoveUp.Text = "Up [Ctrl+Up]"
        Me.btMoveUp.UseVisualStyleBackColor = True
        '
        'btMoveDown
        '
        Me.btMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btMoveDown.Location = New System.Drawing.Point(443, 149)
        Me.btMoveDown.Name = "btMoveDown"
        Me.btMoveDown.Size = New System.Drawing.Size(112, 23)
        Me.btMoveDown.TabIndex = 6
        Me.btMoveDown.Text = "Down [Ctrl+Down]"
        Me.btMoveDown.UseVisualStyleBackColor = True
        '
        'comboDivider
        '
        Me.comboDivider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboDivider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDivider.FormattingEnabled = True
        Me.comboDivider.Location = New System.Drawing.Point(443, 221)
        Me.comboDivider.Name = "comboDivider"
        Me.comboDivider.Size = New System.Drawing.Size(112, 21)
        Me.comboDivider.TabIndex = 7
        '
        'btAddDivider
        '
        Me.btAddDivider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAddDivider.Location = New System.Drawing.Point(443, 248)
        Me.btAddDivider.Name = "btAddDivider"
        Me.btAddDivider.Size = New System.Drawing.Size(112, 23)
        Me.btAddDivider.TabIndex = 8
        Me.btAddDivider.Text = "Add"
        Me.btAddDivider.UseVisualStyleBackColor = True
        '
        'lblDivider
        '
        Me.lblDivider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDivider.AutoSize = True
        Me.lblDivider.Location = New System.Drawing.Point(444, 205)
        Me.lblDivider.Name = "lblDivider"
        Me.lblDivider.Size = New System.Drawing.Size(40, 13)
        Me.lblDivider.TabIndex = 9
        Me.lblDivider.Text = "Divider"
        '
        'btListSeriesCredits
        '
        Me.btListSeriesCredits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btListSeriesCredits.Location = New System.Drawing.Point(443, 304)
        Me.btListSeriesCredits.Name = "btListSeriesCredits"
        Me.btListSeriesCredits.Size = New System.Drawing.Size(111, 23)
        Me.btListSeriesCredits.TabIndex = 10
        Me.btListSeriesCredits.Text = "List Series Credits"
        Me.btListSeriesCredits.UseVisualStyleBackColor = True
        Me.btListSeriesCredits.Visible = False
        '
        'listChars
        '
        Me.listChars.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listChars.FormattingEnabled = True
        Me.listChars.Location = New System.Drawing.Point(396, 0)
        Me.listChars.Name = "listChars"
        Me.listChars.ScrollAlwaysVisible = True
        Me.listChars.Size = New System.Drawing.Size(41, 355)
        Me.listChars.TabIndex = 11
        '
        'cmnuCopySelectedCredits
        '
        Me.cmnuCopySelectedCredits.Name = "cmnuCopySelectedCredits"
        Me.cmnuCopySelectedCredits.Size = New System.Drawing.Size(152, 22)
        Me.cmnuCopySelectedCredits.Text = "Copy selected"
        '
        'ctlEditCredits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.listChars)
        Me.Controls.Add(Me.btListSeriesCredits)
        Me.Controls.Add(Me.lblDivider)
        Me.Controls.Add(Me.btAddDivider)
        Me.Controls.Add(Me.comboDivider)
        Me.Controls.Add(Me.btMoveDown)
        Me.Controls.Add(Me.btMoveUp)
        Me.Controls.Add(Me.btRemove)
        Me.Controls.Add(Me.btAdd)
        Me.Controls.Add(Me.gridCredits)
        Me.Name = "ctlEditCredits"
        Me.Size = New System.Drawing.Size(561, 358)
        CType(Me.gridCredits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.contextGridCredits.ResumeLayout(False)
        CType(Me.gridSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btRemove As Button
    Friend WithEvents btAdd As Button
    Friend WithEvents btMoveUp As Button
    Friend WithEvents btMoveDown As Button
    Friend WithEvents comboDivider As ComboBox
    Friend WithEvents btAddDivider As Button
    Friend WithEvents lblDivider As Label
    Public WithEvents gridSource As BindingSource
    Public WithEvents gridCredits As DataGridView
    Friend WithEvents clnFullName As DataGridViewTextBoxColumn
    Friend WithEvents clnRoleCast As DataGridViewTextBoxColumn
    Friend WithEvents clnRoleCrew As DataGridViewComboBoxColumn
    Friend WithEvents clnBirthYear As DataGridViewTextBoxColumn
    Friend WithEvents clnIsVoice As DataGridViewCheckBoxColumn
    Friend WithEvents clnIsUncredited As DataGridViewCheckBoxColumn
    Friend WithEvents clnIsCreditOnly As DataGridViewCheckBoxColumn
    Friend WithEvents clnIsRegular As DataGridViewCheckBoxColumn
    Friend WithEvents clnDubbingArtist As DataGridViewTextBoxColumn
    Friend WithEvents clnFirstName As DataGridViewTextBoxColumn
    Friend WithEvents clnMiddleName As DataGridViewTextBoxColumn
    Friend WithEvents clnLastName As DataGridViewTextBoxColumn
    Friend WithEvents contextGridCredits As ContextMenuStrip
    Friend WithEvents cmnuClearList As ToolStripMenuItem
    Friend WithEvents btListSeriesCredits As Button
    Friend WithEvents listChars As ListBox
    Friend WithEvents cmnuCopySelectedCredits As ToolStripMenuItem
End Class
