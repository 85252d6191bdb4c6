<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlAssignEpisodes
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.clnTVShow = New System.Windows.Forms.ColumnHeader()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.listTVShows = New System.Windows.Forms.ListView()
        Me.clnSortTitle = New System.Windows.Forms.ColumnHeader()
        Me.splitEpisodeLists = New System.Windows.Forms.SplitContainer()
        Me.listAvailableEpisodes = New System.Windows.Forms.ListView()
        Me.listAssignedEpisodes = New System.Windows.Forms.ListView()
        Me.clnSeriesName = New System.Windows.Forms.ColumnHeader()
        Me.clnSeason = New System.Windows.Forms.ColumnHeader()
        Me.clnEpisodeNo = New System.Windows.Forms.ColumnHeader()
        Me.clnEpisodeTitle = New System.Windows.Forms.ColumnHeader()
        Me.clnAvailableEpisodes = New System.Windows.Forms.ColumnHeader()
        Me.btAssign = New System.Windows.Forms.Button()
        Me.btRemove = New System.Windows.Forms.Button()
        Me.clnSeriesSortTitle = New System.Windows.Forms.ColumnHeader()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me.splitEpisodeLists, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitEpisodeLists.Panel1.SuspendLayout()
        Me.splitEpisodeLists.Panel2.SuspendLayout()
        Me.splitEpisodeLists.SuspendLayout()
        Me.SuspendLayout()
        '
        'clnTVShow
        '
        Me.clnTVShow.Text = "TV Series"
        Me.clnTVShow.Width = 190
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 0)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.listTVShows)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.splitEpisodeLists)
        Me.splitMain.Size = New System.Drawing.Size(784, 518)
        Me.splitMain.SplitterDistance = 189
        Me.splitMain.TabIndex = 1
        '
        'listTVShows
        '
        Me.listTVShows.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clnTVShow, Me.clnSortTitle})
        Me.listTVShows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listTVShows.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listTVShows.FullRowSelect = True
        Me.listTVShows.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listTVShows.HideSelection = False
        Me.listTVShows.Location = New System.Drawing.Point(0, 0)
        Me.listTVShows.Name = "listTVShows"
        Me.listTVShows.Size = New System.Drawing.Size(189, 518)
        Me.listTVShows.TabIndex = 0
        Me.listTVShows.UseCompatibleStateImageBehavior = False
        Me.listTVShows.View = System.Windows.Forms.View.Details
        '
        'clnSortTitle
        '
        Me.clnSortTitle.Text = "Sort Title"
        Me.clnSortTitle.Width = 0
        '
        'splitEpisodeLists
        '
        Me.splitEpisodeLists.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitEpisodeLists.Location = New System.Drawing.Point(0, 0)
        Me.splitEpisodeLists.Name = "splitEpisodeLists"
        Me.splitEpisodeLists.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitEpisodeLists.Panel1
        '
        Me.splitEpisodeLists.Panel1.Controls.Add(Me.btRemove)
        Me.splitEpisodeLists.Panel1.Controls.Add(Me.btAssign)
        Me.splitEpisodeLists.Panel1.Controls.Add(Me.listAvailableEpisodes)
        '
        'splitEpisodeLists.Panel2
        '
        Me.splitEpisodeLists.Panel2.Controls.Add(Me.listAssignedEpisodes)
        Me.splitEpisodeLists.Size = New System.Drawing.Size(591, 518)
        Me.splitEpisodeLists.SplitterDistance = 302
        Me.splitEpisodeLists.TabIndex = 0
        '
        'listAvailableEpisodes
        '
        Me.listAvailableEpisodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listAvailableEpisodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clnAvailableEpisodes})
        Me.listAvailableEpisodes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listAvailableEpisodes.FullRowSelect = True
        Me.listAvailableEpisodes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listAvailableEpisodes.Location = New System.Drawing.Point(0, 0)
        Me.listAvailableEpisodes.Name = "listAvailableEpisodes"
        Me.listAvailableEpisodes.Size = New System.Drawing.Size(591, 268)
        Me.listAvailableEpisodes.TabIndex = 0
        Me.listAvailableEpisodes.UseCompatibleStateImageBehavior = False
        Me.listAvailableEpisodes.View = System.Windows.Forms.View.Details
        '
        'listAssignedEpisodes
        '
        Me.listAssignedEpisodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clnSeriesName, Me.clnSeason, Me.clnEpisodeNo, Me.clnEpisodeTitle, Me.clnSeriesSortTitle})
        Me.listAssignedEpisodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listAssignedEpisodes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listAssignedEpisodes.FullRowSelect = True
        Me.listAssignedEpisodes.GridLines = True
        Me.listAssignedEpisodes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listAssignedEpisodes.Location = New System.Drawing.Point(0, 0)
        Me.listAssignedEpisodes.Name = "listAssignedEpisodes"
        Me.listAssignedEpisodes.Size = New System.Drawing.Size(591, 212)
        Me.listAssignedEpisodes.TabIndex = 0
        Me.listAssignedEpisodes.UseCompatibleStateImageBehavior = False
        Me.listAssignedEpisodes.View = System.Windows.Forms.View.Details
        '
        'clnSeriesName
        '
        Me.clnSeriesName.Text = "TV Series"
        Me.clnSeriesName.Width = 174
        '
        'clnSeason
        '
        Me.clnSeason.Text = "Season"
        Me.clnSeason.Width = 89
        '
        'clnEpisodeNo
        '
        Me.clnEpisodeNo.Text = "#"
        Me.clnEpisodeNo.Width = 41
        '
        'clnEpisodeTitle
        '
        Me.clnEpisodeTitle.Text = "Episode Title"
        Me.clnEpisodeTitle.Width = 274
        '
        'clnAvailableEpisodes
        '
        Me.clnAvailableEpisodes.Text = "Available Episodes"
        Me.clnAvailableEpisodes.Width = 550
        '
        'btAssign
        '
        Me.btAssign.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btAssign.Location = New System.Drawing.Point(162, 274)
        Me.btAssign.Name = "btAssign"
        Me.btAssign.Size = New System.Drawing.Size(104, 23)
        Me.btAssign.TabIndex = 1
        Me.btAssign.Text = "Assign"
        Me.btAssign.UseVisualStyleBackColor = True
        '
        'btRemove
        '
        Me.btRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btRemove.Location = New System.Drawing.Point(302, 274)
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Size = New System.Drawing.Size(110, 23)
        Me.btRemove.TabIndex = 2
        Me.btRemove.Text = "Remove"
        Me.btRemove.UseVisualStyleBackColor = True
        '
        'clnSeriesSortTitle
        '
        Me.clnSeriesSortTitle.Text = "Sort Title"
        Me.clnSeriesSortTitle.Width = 0
        '
        'ctlAssignEpisodes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splitMain)
        Me.Name = "ctlAssignEpisodes"
        Me.Size = New System.Drawing.Size(784, 518)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.splitEpisodeLists.Panel1.ResumeLayout(False)
        Me.splitEpisodeLists.Panel2.ResumeLayout(False)
        CType(Me.splitEpisodeLists, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitEpisodeLists.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents clnTVShow As ColumnHeader
    Friend WithEvents splitMain As SplitContainer
    Friend WithEvents listTVShows As ListView
    Friend WithEvents clnSortTitle As ColumnHeader
    Friend WithEvents splitEpisodeLists As SplitContainer
    Friend WithEvents listAvailableEpisodes As ListView
    Friend WithEvents listAssignedEpisodes As ListView
    Friend WithEvents clnSeriesName As ColumnHeader
    Friend WithEvents clnSeason As ColumnHeader
    Friend WithEvents clnEpisodeNo As ColumnHeader
    Friend WithEvents clnEpisodeTitle As ColumnHeader
    Friend WithEvents clnAvailableEpisodes As ColumnHeader
    Friend WithEvents btRemove As Button
    Friend WithEvents btAssign As Button
    Friend WithEvents clnSeriesSortTitle As ColumnHeader
End Class
