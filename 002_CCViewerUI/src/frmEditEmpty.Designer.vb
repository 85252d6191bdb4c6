<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditEmpty
	Inherits System.Windows.Forms.Form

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

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.panel = New System.Windows.Forms.Panel()
		Me.panelButtons = New System.Windows.Forms.Panel()
		Me.btOK = New System.Windows.Forms.Button()
		Me.btCancel = New System.Windows.Forms.Button()
		Me.panelButtons.SuspendLayout()
		Me.SuspendLayout()
		'
		'panel
		'
		Me.panel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.panel.Name = "panel"
		Me.panel.TabIndex = 0
		'
		'panelButtons
		'
		Me.panelButtons.Controls.Add(Me.btOK)
		Me.panelButtons.Controls.Add(Me.btCancel)
		Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.panelButtons.Name = "panelButtons"
		Me.panelButtons.Size = New System.Drawing.Size(584, 35)
		Me.panelButtons.TabIndex = 1
		'
		'btOK
		'
		Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btOK.Location = New System.Drawing.Point(392, 6)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(88, 23)
		Me.btOK.TabIndex = 0
		Me.btOK.Text = "OK"
		Me.btOK.UseVisualStyleBackColor = true
		'
		'btCancel
		'
		Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.Location = New System.Drawing.Point(486, 6)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(88, 23)
		Me.btCancel.TabIndex = 1
		Me.btCancel.Text = "Cancel"
		Me.btCancel.UseVisualStyleBackColor = true
		'
		'frmEditEmpty
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(584, 361)
		Me.Controls.Add(Me.panel)
		Me.Controls.Add(Me.panelButtons)
		Me.Name = "frmEditEmpty"
		Me.ShowIcon = false
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.panelButtons.ResumeLayout(false)
		Me.ResumeLayout(false)

	End Sub
	Friend WithEvents panel As System.Windows.Forms.Panel
	Friend WithEvents panelButtons As System.Windows.Forms.Panel
	Friend WithEvents btOK As System.Windows.Forms.Button
	Friend WithEvents btCancel As System.Windows.Forms.Button
End Class
