''' <summary>
''' Asks the user for one value through a combo box whose drop-down style is set by the constructor.
''' Items come from AddItem, AddItems or AddBySQL, which adds column 0 of each row and reports any
''' exception in a message box, keeping the rows added before it. Setting InputText puts a non-empty
''' value into the combo, but an empty one only in DropDown style. OK stores the combo's text in
''' InputText before closing; Cancel leaves InputText at its earlier value.
''' </summary>
Public Class frmInputCombo

	Private mInputText As String = ""

	Public Property InputText() As String
		Get
			Return mInputText
		End Get
		Set(ByVal value As String)
			mInputText = value
			If InputText <> "" Then
				comboInput.Text = mInputText
			Else
				If comboInput.DropDownStyle = ComboBoxStyle.DropDown Then
					comboInput.Text = mInputText
				End If
			End If
		End Set
	End Property

	Public Property LabelText As String
		Get
			Return lblText.Text
		End Get
		Set(value As String)
			lblText.Text = value
		End Set
	End Property

	Public Property SelectedIndex As Integer
		Get
			Return comboInput.SelectedIndex
		End Get
		Set(value As Integer)
			comboInput.SelectedIndex = value
		End Set
	End Property

	Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
		Me.Close()
	End Sub

	Public Sub New(ComboStyle As ComboBoxStyle)
		InitializeComponent()
		comboInput.DropDownStyle = ComboStyle

		If mInputText <> "" Then comboInput.Text = mInputText
		comboInput.Focus()
	End Sub

	Public Sub AddItem(ByVal Value As String)
		comboInput.Items.Add(Value)
	End Sub

	Public Sub AddItems(ByVal Values As List(Of String))
		For Each Value As String In Values
			comboInput.Items.Add(Value)
		Next
	End Sub

	Public Sub AddBySQL(Table As DataTable)
		Try
			For Each row As DataRow In Table.Rows
				AddItem(row(0).ToString)
			Next
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub

	Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
		mInputText = comboInput.Text
		Me.Close()
	End Sub
End Class
