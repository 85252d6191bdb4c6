<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInputCombo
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
		Me.comboInput = New System.Windows.Forms.ComboBox()
		Me.btCancel = New System.Windows.Forms.Button()
		Me.btOK = New System.Windows.Forms.Button()
		Me.lblText = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'comboInput
		'
		Me.comboInput.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
		Me.comboInput.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
		Me.comboInput.FormattingEnabled = true
		Me.comboInput.Location = New System.Drawing.Point(11, 49)
		Me.comboInput.Name = "comboInput"
		Me.comboInput.Size = New System.Drawing.Size(332, 21)
		Me.comboInput.TabIndex = 0
		'
		'btCancel
		'
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.Location = New System.Drawing.Point(255, 76)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(88, 23)
		Me.btCancel.TabIndex = 1
		Me.btCancel.Text = "Cancel"
		Me.btCancel.UseVisualStyleBackColor = true
		'
		'btOK
		'
		Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btOK.Location = New System.Drawing.Point(157, 76)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(92, 23)
		Me.btOK.TabIndex = 2
		Me.btOK.Text = "OK"
		Me.btOK.UseVisualStyleBackColor = true
		'
		'lblText
		'
		Me.lblText.AutoSize = true
		Me.lblText.Location = New System.Drawing.Point(11, 11)
		Me.lblText.Name = "lblText"
		Me.lblText.Size = New System.Drawing.Size(29, 13)
		Me.lblText.TabIndex = 3
		Me.lblText.Text = "label"
		'
		'frmInputCombo
		'
		Me.AcceptButton = Me.btOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.btCancel
		Me.ClientSize = New System.Drawing.Size(356, 106)
		Me.Controls.Add(Me.lblText)
		Me.Controls.Add(Me.btOK)
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.comboInput)
		Me.KeyPreview = true
		Me.Name = "frmInputCombo"
		Me.ShowIcon = false
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.ResumeLayout(false)
		Me.PerformLayout

End Sub
	Friend WithEvents comboInput As System.Windows.Forms.ComboBox
	Friend WithEvents btCancel As System.Windows.Forms.Button
	Friend WithEvents btOK As System.Windows.Forms.Button
	Friend WithEvents lblText As System.Windows.Forms.Label
End Class
