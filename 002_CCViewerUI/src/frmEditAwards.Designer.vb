<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditAwards
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditAwards))
        Me.comboAwards = New System.Windows.Forms.ComboBox()
        Me.comboYear = New System.Windows.Forms.ComboBox()
        Me.treeAwards = New System.Windows.Forms.TreeView()
        Me.contextTreeAwards = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnuAddMovieTitle = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuAddPerson = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuAddFunction = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuAddSong = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDash = New System.Windows.Forms.ToolStripSeparator()
        Me.cmnuRemoveEntry = New System.Windows.Forms.ToolStripMenuItem()
        Me.frameEditAward = New System.Windows.Forms.GroupBox()
        Me.btRemoveEntry = New System.Windows.Forms.Button()
        Me.btAddSongTitle = New System.Windows.Forms.Button()
        Me.btAddPerson = New System.Windows.Forms.Button()
        Me.btAddMovieTitle = New System.Windows.Forms.Button()
        Me.btAddCategory = New System.Windows.Forms.Button()
        Me.btClose = New System.Windows.Forms.Button()
        Me.btSave = New System.Windows.Forms.Button()
        Me.chkAlwaysOnTop = New System.Windows.Forms.CheckBox()
        Me.btAddAward = New System.Windows.Forms.Button()
        Me.btAddYear = New System.Windows.Forms.Button()
        Me.btRemoveAward = New System.Windows.Forms.Button()
        Me.btRemoveYear = New System.Windows.Forms.Button()
        Me.frameAwardsAdd = New System.Windows.Forms.GroupBox()
        Me.frameMovieYear = New System.Windows.Forms.GroupBox()
        Me.numMovieYear = New System.Windows.Forms.NumericUpDown()
        Me.btSaveToFile = New System.Windows.Forms.Button()
        Me.btSendMail = New System.Windows.Forms.Button()
        Me.contextTreeAwards.SuspendLayout()
        Me.frameEditAward.SuspendLayout()
        Me.frameAwardsAdd.SuspendLayout()
        Me.frameMovieYear.SuspendLayout()
        CType(Me.numMovieYear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'comboAwards
        '
        Me.comboAwards.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboAwards.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAwards.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.comboAwards.FormattingEnabled = True
        Me.comboAwards.Location = New System.Drawing.Point(10, 7)
        Me.comboAwards.Name = "comboAwards"
        Me.comboAwards.Size = New System.Drawing.Size(275, 21)
        Me.comboAwards.TabIndex = 0
        '
        'comboYear
        '
        Me.comboYear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboYear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.comboYear.FormattingEnabled = True
        Me.comboYear.Location = New System.Drawing.Point(291, 7)
        Me.comboYear.Name = "comboYear"
        Me.comboYear.Size = New System.Drawing.Size(85, 21)
        Me.comboYear.TabIndex = 1
        '
        'treeAwards
        '
        Me.treeAwards.AllowDrop = True
        Me.treeAwards.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeAwards.ContextMenuStrip = Me.contextTreeAwards
        Me.treeAwards.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeAwards.FullRowSelect = True
        Me.treeAwards.HideSelection = False
        Me.treeAwards.Indent = 10
        Me.treeAwards.LabelEdit = True
        Me.treeAwards.Location = New System.Drawing.Point(10, 37)
        Me.treeAwards.Name = "treeAwards"
        Me.treeAwards.ShowPlusMinus = False
        Me.treeAwards.ShowRootLines = False
        Me.treeAwards.Size = New System.Drawing.Size(344, 547)
        Me.treeAwards.TabIndex = 2
        '
        'contextTreeAwards
        '
        Me.contextTreeAwards.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuAddMovieTitle, Me.cmnuAddPerson, Me.cmnuAddFunction, Me.cmnuAddSong, Me.cmnuDash, Me.cmnuRemoveEntry})
        Me.contextTreeAwards.Name = "contextTreeAwards"
        Me.contextTreeAwards.Size = New System.Drawing.Size(178, 120)
        '
        'cmnuAddMovieTitle
        '
        Me.cmnuAddMovieTitle.Name = "cmnuAddMovieTitle"
        Me.cmnuAddMovieTitle.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.cmnuAddMovieTitle.Size = New System.Drawing.Size(177, 22)
        Me.cmnuAddMovieTitle.Text = "Add Movie Title"
        '
        'cmnuAddPerson
        '
        Me.cmnuAddPerson.Name = "cmnuAddPerson"
        Me.cmnuAddPerson.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.cmnuAddPerson.Size = New System.Drawing.Size(177, 22)
        Me.cmnuAddPerson.Text = "Add Person"
        '
        'cmnuAddFunction
        '
        Me.cmnuAddFunction.Name = "cmnuAddFunction"
        Me.cmnuAddFunction.Size = New System.Drawing.Size(177, 22)
        Me.cmnuAddFunction.Text = "Add Function"
        '
        'cmnuAddSong
        '
        Me.cmnuAddSong.Name = "cmnuAddSong"
        Me.cmnuAddSong.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.cmnuAddSong.Size = New System.Drawing.Size(177, 22)
        Me.cmnuAddSong.Text = "Add Song"
        '
        'cmnuDash
        '
        Me.cmnuDash.Name = "cmnuDash"
        Me.cmnuDash.Size = New System.Drawing.Size(174, 6)
        '
        'cmnuRemoveEntry
        '
        Me.cmnuRemoveEntry.Name = "cmnuRemoveEntry"
        Me.cmnuRemoveEntry.Size = New System.Drawing.Size(177, 22)
        Me.cmnuRemoveEntry.Text = "Remove Entry"
        '
        'frameEditAward
        '
        Me.frameEditAward.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frameEditAward.Controls.Add(Me.btRemoveEntry)
        Me.frameEditAward.Controls.Add(Me.btAddSongTitle)
        Me.frameEditAward.Controls.Add(Me.btAddPerson)
        Me.frameEditAward.Controls.Add(Me.btAddMovieTitle)
        Me.frameEditAward.Controls.Add(Me.btAddCategory)
        Me.frameEditAward.Location = New System.Drawing.Point(360, 248)
        Me.frameEditAward.Name = "frameEditAward"
        Me.frameEditAward.Size = New System.Drawing.Size(190, 193)
        Me.frameEditAward.TabIndex = 3
        Me.frameEditAward.TabStop = False
        '
        'btRemoveEntry
        '
        Me.btRemoveEntry.Location = New System.Drawing.Point(6, 155)
        Me.btRemoveEntry.Name = "btRemoveEntry"
        Me.btRemoveEntry.Size = New System.Drawing.Size(177, 28)
        Me.btRemoveEntry.TabIndex = 4
        Me.btRemoveEntry.Text = "Remove Entry [Del]"
        Me.btRemoveEntry.UseVisualStyleBackColor = True
        '
        'btAddSongTitle
        '
        Me.btAddSongTitle.Location = New System.Drawing.Point(6, 121)
        Me.btAddSongTitle.Name = "btAddSongTitle"
        Me.btAddSongTitle.Size = New System.Drawing.Size(177, 28)
        Me.btAddSongTitle.TabIndex = 3
        Me.btAddSongTitle.Text = "Add Song/Episode Title [F7]"
        Me.btAddSongTitle.UseVisualStyleBackColor = True
        '
        'btAddPerson
        '
        Me.btAddPerson.Location = New System.Drawing.Point(6, 87)
        Me.btAddPerson.Name = "btAddPerson"
        Me.btAddPerson.Size = New System.Drawing.Size(177, 28)
        Me.btAddPerson.TabIndex = 2
        Me.btAddPerson.Text = "Add Person [F6]"
        Me.btAddPerson.UseVisualStyleBackColor = True
        '
        'btAddMovieTitle
        '
        Me.btAddMovieTitle.Location = New System.Drawing.Point(6, 53)
        Me.btAddMovieTitle.Name = "btAddMovieTitle"
        Me.btAddMovieTitle.Size = New System.Drawing.Size(177, 28)
        Me.btAddMovieTitle.TabIndex = 1
        Me.btAddMovieTitle.Text = "Add Movie Title [F5]"
        Me.btAddMovieTitle.UseVisualStyleBackColor = True
        '
        'btAddCategory
        '
        Me.btAddCategory.Enabled = False
        Me.btAddCategory.Location = New System.Drawing.Point(6, 19)
        Me.btAddCategory.Name = "btAddCategory"
        Me.btAddCategory.Size = New System.Drawing.Size(177, 28)
        Me.btAddCategory.TabIndex = 0
        Me.btAddCategory.Text = "Add Category [F4]"
        Me.btAddCategory.UseVisualStyleBackColor = True
        '
        'btClose
        '
        Me.btClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btClose.Location = New System.Drawing.Point(413, 554)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(131, 29)
        Me.btClose.TabIndex = 4
        Me.btClose.Text = "Close"
        Me.btClose.UseVisualStyleBackColor = True
        '
        'btSave
        '
        Me.btSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSave.Location = New System.Drawing.Point(413, 520)
        Me.btSave.Name = "btSave"
        Me.btSave.Size = New System.Drawing.Size(130, 28)
        Me.btSave.TabIndex = 5
        Me.btSave.Text = "Save"
        Me.btSave.UseVisualStyleBackColor = True
        '
        'chkAlwaysOnTop
        '
        Me.chkAlwaysOnTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAlwaysOnTop.AutoSize = True
        Me.chkAlwaysOnTop.Location = New System.Drawing.Point(436, 7)
        Me.chkAlwaysOnTop.Name = "chkAlwaysOnTop"
        Me.chkAlwaysOnTop.Size = New System.Drawing.Size(96, 17)
        Me.chkAlwaysOnTop.TabIndex = 6
        Me.chkAlwaysOnTop.Text = "Always on Top"
        Me.chkAlwaysOnTop.UseVisualStyleBackColor = True
        '
        'btAddAward
        '
        Me.btAddAward.Location = New System.Drawing.Point(6, 19)
        Me.btAddAward.Name = "btAddAward"
        Me.btAddAward.Size = New System.Drawing.Size(177, 28)
        Me.btAddAward.TabIndex = 0
        Me.btAddAward.Text = "Add Award"
        Me.btAddAward.UseVisualStyleBackColor = True
        '
        'btAddYear
        '
        Me.btAddYear.Location = New System.Drawing.Point(6, 53)
        Me.btAddYear.Name = "btAddYear"
        Me.btAddYear.Size = New System.Drawing.Size(177, 28)
        Me.btAddYear.TabIndex = 1
        Me.btAddYear.Text = "Add Year"
        Me.btAddYear.UseVisualStyleBackColor = True
        '
        'btRemoveAward
        '
        Me.btRemoveAward.Location = New System.Drawing.Point(6, 87)
        Me.btRemoveAward.Name = "btRemoveAward"
        Me.btRemoveAward.Size = New System.Drawing.Size(177, 28)
        Me.btRemoveAward.TabIndex = 2
        Me.btRemoveAward.Text = "Remove Award"
        Me.btRemoveAward.UseVisualStyleBackColor = True
        '
        'btRemoveYear
        '
        Me.btRemoveYear.Location = New System.Drawing.Point(6, 121)
        Me.btRemoveYear.Name = "btRemoveYear"
        Me.btRemoveYear.Size = New System.Drawing.Size(177, 28)
        Me.btRemoveYear.TabIndex = 3
        Me.btRemoveYear.Text = "Remove Year"
        Me.btRemoveYear.UseVisualStyleBackColor = True
        '
        'frameAwardsAdd
        '
        Me.frameAwardsAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frameAwardsAdd.Controls.Add(Me.btRemoveYear)
        Me.frameAwardsAdd.Controls.Add(Me.btAddAward)
        Me.frameAwardsAdd.Controls.Add(Me.btRemoveAward)
        Me.frameAwardsAdd.Controls.Add(Me.btAddYear)
        Me.frameAwardsAdd.Location = New System.Drawing.Point(360, 30)
        Me.frameAwardsAdd.Name = "frameAwardsAdd"
        Me.frameAwardsAdd.Size = New System.Drawing.Size(190, 158)
        Me.frameAwardsAdd.TabIndex = 9
        Me.frameAwardsAdd.TabStop = False
        '
        'frameMovieYear
        '
        Me.frameMovieYear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frameMovieYear.Controls.Add(Me.numMovieYear)
        Me.frameMovieYear.Location = New System.Drawing.Point(360, 195)
        Me.frameMovieYear.Name = "frameMovieYear"
        Me.frameMovieYear.Size = New System.Drawing.Size(191, 47)
        Me.frameMovieYear.TabIndex = 10
        Me.frameMovieYear.TabStop = False
        Me.frameMovieYear.Text = "Movie Year"
        '
        'numMovieYear
        '
        Me.numMovieYear.Location = New System.Drawing.Point(19, 18)
        Me.numMovieYear.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numMovieYear.Name = "numMovieYear"
        Me.numMovieYear.Size = New System.Drawing.Size(89, 20)
        Me.numMovieYear.TabIndex = 0
        '
        'btSaveToFile
        '
        Me.btSaveToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSaveToFile.Location = New System.Drawing.Point(413, 447)
        Me.btSaveToFile.Name = "btSaveToFile"
        Me.btSaveToFile.Size = New System.Drawing.Size(130, 28)
        Me.btSaveToFile.TabIndex = 11
        Me.btSaveToFile.Text = "Save to file..."
        Me.btSaveToFile.UseVisualStyleBackColor = True
        '
        'btSendMail
        '
        Me.btSendMail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSendMail.Location = New System.Drawing.Point(413, 481)
        Me.btSendMail.Name = "btSendMail"
        Me.btSendMail.Size = New System.Drawing.Size(130, 33)
        Me.btSendMail.TabIndex = 12
        Me.btSendMail.Text = "Send as email..."
        Me.btSendMail.UseVisualStyleBackColor = True
        '
        'frmEditAwards
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(563, 591)
        Me.Controls.Add(Me.btSendMail)
        Me.Controls.Add(Me.frameMovieYear)
        Me.Controls.Add(Me.btSaveToFile)
        Me.Controls.Add(Me.frameAwardsAdd)
        Me.Controls.Add(Me.chkAlwaysOnTop)
        Me.Controls.Add(Me.btSave)
        Me.Controls.Add(Me.btClose)
        Me.Controls.Add(Me.frameEditAward)
        Me.Controls.Add(Me.treeAwards)
        Me.Controls.Add(Me.comboYear)
        Me.Controls.Add(Me.comboAwards)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(552, 559)
        Me.Name = "frmEditAwards"
        Me.Text = "Awards Editor"
        Me.contextTreeAwards.ResumeLayout(False)
        Me.frameEditAward.ResumeLayout(False)
        Me.frameAwardsAdd.ResumeLayout(False)
        Me.frameMovieYear.ResumeLayout(False)
        CType(Me.numMovieYear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comboAwards As System.Windows.Forms.ComboBox
    Friend WithEvents comboYear As System.Windows.Forms.ComboBox
    Friend WithEvents treeAwards As System.Windows.Forms.TreeView
    Friend WithEvents frameEditAward As System.Windows.Forms.GroupBox
    Friend WithEvents btAddCategory As System.Windows.Forms.Button
    Friend WithEvents btRemoveEntry As System.Windows.Forms.Button
    Friend WithEvents btAddSongTitle As System.Windows.Forms.Button
    Friend WithEvents btAddPerson As System.Windows.Forms.Button
    Friend WithEvents btAddMovieTitle As System.Windows.Forms.Button
    Friend WithEvents btClose As System.Windows.Forms.Button
    Friend WithEvents btSave As System.Windows.Forms.Button
    Friend WithEvents chkAlwaysOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents btRemoveYear As System.Windows.Forms.Button
    Friend WithEvents btRemoveAward As System.Windows.Forms.Button
    Friend WithEvents btAddYear As System.Windows.Forms.Button
    Friend WithEvents btAddAward As System.Windows.Forms.Button
    Friend WithEvents frameAwardsAdd As System.Windows.Forms.GroupBox
    Friend WithEvents frameMovieYear As System.Windows.Forms.GroupBox
    Friend WithEvents numMovieYear As System.Windows.Forms.NumericUpDown
    Friend WithEvents contextTreeAwards As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuAddMovieTitle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuAddPerson As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuAddFunction As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuAddSong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDash As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmnuRemoveEntry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btSaveToFile As Button
    Friend WithEvents btSendMail As Button
End Class
