<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
    Inherits System.Windows.Forms.Form

    'Form Overrides Dispose to clean up the component list.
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
        Me.progressBar = New System.Windows.Forms.ProgressBar()
        Me.labelProgress = New System.Windows.Forms.Label()
        Me.treeInfo = New System.Windows.Forms.TreeView()
        Me.btOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'progressBar
        '
        Me.progressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.progressBar.Location = New System.Drawing.Point(9, 25)
        Me.progressBar.Name = "progressBar"
        Me.progressBar.Size = New System.Drawing.Size(512, 26)
        Me.progressBar.TabIndex = 0
        '
        'labelProgress
        '
        Me.labelProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelProgress.AutoSize = True
        Me.labelProgress.Location = New System.Drawing.Point(447, 6)
        Me.labelProgress.Name = "labelProgress"
        Me.labelProgress.Size = New System.Drawing.Size(70, 13)
        Me.labelProgress.TabIndex = 1
        Me.labelProgress.Text = "labelProgress"
        Me.labelProgress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'treeInfo
        '
        Me.treeInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeInfo.Location = New System.Drawing.Point(9, 61)
        Me.treeInfo.Name = "treeInfo"
        Me.treeInfo.ShowNodeToolTips = True
        Me.treeInfo.ShowPlusMinus = False
        Me.treeInfo.ShowRootLines = False
        Me.treeInfo.Size = New System.Drawing.Size(511, 198)
        Me.treeInfo.TabIndex = 2
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btOK.Location = New System.Drawing.Point(406, 267)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(113, 23)
        Me.btOK.TabIndex = 3
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'frmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btOK
        Me.ClientSize = New System.Drawing.Size(532, 300)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.treeInfo)
        Me.Controls.Add(Me.labelProgress)
        Me.Controls.Add(Me.progressBar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgress"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents progressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents labelProgress As System.Windows.Forms.Label
    Friend WithEvents treeInfo As System.Windows.Forms.TreeView
    Friend WithEvents btOK As System.Windows.Forms.Button
End Class
