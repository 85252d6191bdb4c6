<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctlEditInfos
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
        Me.listInfoNames = New System.Windows.Forms.ListView()
        Me.clnName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clnType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clnCategory = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.textValue = New System.Windows.Forms.TextBox()
        Me.cbox = New System.Windows.Forms.ComboBox()
        Me.btAddInfo = New System.Windows.Forms.Button()
        Me.btRemoveInfo = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'listInfoNames
        '
        Me.listInfoNames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.listInfoNames.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clnName, Me.clnType, Me.clnCategory})
        Me.listInfoNames.FullRowSelect = True
        Me.listInfoNames.GridLines = True
        Me.listInfoNames.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listInfoNames.HideSelection = False
        Me.listInfoNames.Location = New System.Drawing.Point(1, 3)
        Me.listInfoNames.MultiSelect = False
        Me.listInfoNames.Name = "listInfoNames"
        Me.listInfoNames.Size = New System.Drawing.Size(287, 426)
        Me.listInfoNames.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.listInfoNames.TabIndex = 0
        Me.listInfoNames.UseCompatibleStateImageBehavior = False
        Me.listInfoNames.View = System.Windows.Forms.View.Details
        '
        'clnName
        '
        Me.clnName.Text = "Name"
        Me.clnName.Width = 112
        '
        'clnType
        '
        Me.clnType.Text = "Type"
        Me.clnType.Width = 75
        '
        'clnCategory
        '
        Me.clnCategory.Text = "Category"
        Me.clnCategory.Width = 92
        '
        'textValue
        '
        Me.textValue.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textValue.Location = New System.Drawing.Point(294, 4)
        Me.textValue.MaxLength = 2147483647
        Me.textValue.Multiline = True
        Me.textValue.Name = "textValue"
        Me.textValue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textValue.Size = New System.Drawing.Size(447, 466)
        Me.textValue.TabIndex = 1
        '
        'cbox
        '
        Me.cbox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbox.FormattingEnabled = True
        Me.cbox.Location = New System.Drawing.Point(161, 364)
        Me.cbox.Name = "cbox"
        Me.cbox.Size = New System.Drawing.Size(121, 21)
        Me.cbox.Sorted = True
        Me.cbox.TabIndex = 2
        '
        'btAddInfo
        '
        Me.btAddInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btAddInfo.Location = New System.Drawing.Point(19, 439)
        Me.btAddInfo.Name = "btAddInfo"
        Me.btAddInfo.Size = New System.Drawing.Size(93, 23)
        Me.btAddInfo.TabIndex = 3
        Me.btAddInfo.Text = "Add"
        Me.btAddInfo.UseVisualStyleBackColor = True
        '
        'btRemoveInfo
        '
        Me.btRemoveInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btRemoveInfo.Location = New System.Drawing.Point(135, 439)
        Me.btRemoveInfo.Name = "btRemoveInfo"
        Me.btRemoveInfo.Size = New System.Drawing.Size(92, 22)
        Me.btRemoveInfo.TabIndex = 4
        Me.btRemoveInfo.Text = "Remove"
        Me.btRemoveInfo.UseVisualStyleBackColor = True
        '
        'ctlEditInfos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btRemoveInfo)
        Me.Controls.Add(Me.btAddInfo)
        Me.Controls.Add(Me.cbox)
        Me.Controls.Add(Me.textValue)
        Me.Controls.Add(Me.listInfoNames)
        Me.Name = "ctlEditInfos"
        Me.Size = New System.Drawing.Size(742, 473)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents listInfoNames As ListView
    Friend WithEvents clnName As ColumnHeader
    Friend WithEvents clnType As ColumnHeader
    Friend WithEvents textValue As TextBox
    Friend WithEvents cbox As ComboBox
    Friend WithEvents btAddInfo As Button
    Friend WithEvents btRemoveInfo As Button
    Friend WithEvents clnCategory As ColumnHeader
End Class
