<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditDatatable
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
		Me.dataGrid = New System.Windows.Forms.DataGridView()
		Me.btCancel = New System.Windows.Forms.Button()
		Me.btOK = New System.Windows.Forms.Button()
		CType(Me.dataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'dataGrid
		'
		Me.dataGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dataGrid.Location = New System.Drawing.Point(4, 12)
		Me.dataGrid.Name = "dataGrid"
		Me.dataGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
		Me.dataGrid.Size = New System.Drawing.Size(532, 364)
		Me.dataGrid.TabIndex = 0
		'
		'btCancel
		'
		Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.Location = New System.Drawing.Point(423, 385)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(112, 32)
		Me.btCancel.TabIndex = 1
		Me.btCancel.Text = "Cancel"
		Me.btCancel.UseVisualStyleBackColor = true
		'
		'btOK
		'
		Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btOK.Location = New System.Drawing.Point(316, 385)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(101, 32)
		Me.btOK.TabIndex = 2
		Me.btOK.Text = "OK"
		Me.btOK.UseVisualStyleBackColor = true
		'
		'frmEditDatatable
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(548, 421)
		Me.Controls.Add(Me.btOK)
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.dataGrid)
		Me.Name = "frmEditDatatable"
		Me.ShowIcon = false
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		CType(Me.dataGrid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(false)

End Sub
	Friend WithEvents dataGrid As System.Windows.Forms.DataGridView
	Friend WithEvents btCancel As System.Windows.Forms.Button
	Friend WithEvents btOK As System.Windows.Forms.Button
End Class
