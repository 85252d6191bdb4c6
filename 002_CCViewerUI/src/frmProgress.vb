Imports CCViewerDb 
Imports Microsoft.WindowsAPICodePack.Taskbar
''' <summary>
''' Form with progress bar (behind the same is a TaskBar progress bar)
''' For visualization of the progress of the program. 
''' Consists of:
''' - Progress bar
''' - TextLabel with count and maximum (3 of 5)
''' - TextBox with informative messages
''' - Cancel button (or when computation is ready: OK button)
''' 
''' The program creates a new progress form, set progress and information from other threads 
''' By registering event handlers to the progress bar, the information is retrieved with a percentage 
''' and message text, information to the progressbar that is written to the status screen / window
''' 
''' The amounts given depend on the computation, to be calculated in database CCViewerDb
''' </summary>
''' <remarks>Kind of decoupling from between GUI and database.</remarks>
Public Class frmProgress
    ''' <summary>Indicates that the cancel button is pressed</summary>
    ''' <remarks>Facilitator for a database function, that in turn checks all stages of the computation</remarks>
    Private mCancelReceived As Boolean = False

    ''' <summary>
    ''' Indicates that the cancel button is pressed
    ''' </summary>
    ''' <value>Read only property</value>
    ''' <returns>Boolean which indicates that the 'Cancel' button is pressed</returns>
    ''' <remarks>Facilitator to the innocent database by means of a loop that regularly checks whether a cancel
    ''' has been received</remarks>
    Public ReadOnly Property CancelReceived() As Boolean
        Get
            ' Set only by a button click. It is cleared by ProgressSetMaxValue and by any
            ' percentage below 100.
            CancelReceived = mCancelReceived
        End Get
    End Property

    ''' <summary>
    ''' Event handler for setting the number/maximum of a progress of clsCCVDB. Calls: ProgressSetMaxValue(Integer)
    ''' the invoked method sets the value of the Progress Bar and set value and sets the MaxValue
    ''' </summary>
    ''' <param name="sender">Object: (CCViewerDb.clsCCVDB) The class in which the method is performed</param>
    ''' <param name="e">ProgressEventargs: Numbers and maximum (MaxValue)</param>
    ''' <remarks></remarks>
    Public Sub ProgressSetMaxValue(ByVal sender As Object, ByVal e As ProgressEventArgs)
        Call ProgressSetMaxValue(e.MaxValue)
    End Sub

    ''' <summary>
    ''' Sets the value of the Progress Bar and set value and sets the MaxValue
    ''' </summary>
    ''' <param name="MaxValue">Maximum value</param>
    ''' <remarks></remarks>
    Public Sub ProgressSetMaxValue(ByVal MaxValue As Integer)
        ''We are ready with setting progress value, start with progress
        mCancelReceived = False
        ' Not yet possible to check if cancel button has been pressed, 
        ' but leaving this form cancels the process. Therefore leaving this form is not allowed, when cancel is allowed. 
        btOK.Enabled = False

        ' Value goes back to 0 first so the bar restarts empty. The button stays disabled until
        ' the count reaches Maximum.
        progressBar.Value = 0
        ' With a MaxValue of zero or less, the previous Maximum and label text are kept.
        If MaxValue > 0 Then
            progressBar.Maximum = MaxValue
            labelProgress.Text = "0/" & progressBar.Maximum
        End If
        progressBar.Refresh()
    End Sub

    ''' <summary>
    ''' Event handler for percentage count of a progress. Calls: ProgressPercentage(Integer)
    ''' The Percentage is forwarded to the ProgressBar of this form.
    ''' </summary>
    ''' <param name="sender">Object: (CCViewerDb.clsCCVDB) The class in which the method is performed</param>
    ''' <param name="e">ProgressEventargs; indicating the number of percent of loading conducted.</param>
    ''' <remarks></remarks>
    Public Sub ProgressPercentage(ByVal sender As Object, ByVal e As ProgressEventArgs)
        ' The percentage travels in the MaxValue field of the event arguments.
        Call ProgressPercentage(e.MaxValue)
    End Sub

    ''' <summary>
    ''' The Percentage is forwarded to the ProgressBar of this form.
    ''' </summary>
    ''' <param name="Percentage">Integer; The percentage of the operation</param>
    ''' <remarks>Improved Progressbar for percentage (so no updating of labels)</remarks>
    Public Sub ProgressPercentage(ByVal Percentage As Integer)
        ' A repeated positive percentage is skipped, avoiding a redundant repaint and message
        ' pump, unless the bar still has a count maximum. A percentage of 0 always passes, so a
        ' reset to zero is redrawn.
        If Not (progressBar.Value = Percentage And Percentage > 0 And progressBar.Maximum = 100) Then
            ' Maximum is set to 100 before Value, so a percentage above an earlier count maximum
            ' is accepted. For example, after ProgressSetMaxValue(5), a Value of 50 would
            ' otherwise be out of range. Percentage must lie within 0 to 100, or the Value setter
            ' throws.
            progressBar.Maximum = 100
            progressBar.Value = Percentage
            If TaskbarManager.IsPlatformSupported Then
                TaskbarManager.Instance.SetProgressValue(progressBar.Value, progressBar.Maximum)
            End If
            progressBar.Refresh()
            ' At 100 the button turns to OK and is enabled, which allows closing. AcceptButton
            ' lets Enter press it.
            If progressBar.Value = 100 Then
                btOK.Text = "OK"
                btOK.Enabled = True
                Me.AcceptButton = btOK
                If TaskbarManager.IsPlatformSupported Then
                    TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.NoProgress)
                End If
            Else
                ' Below 100 the cancel flag is cleared and closing is blocked again. This also
                ' undoes a completion reached earlier.
                mCancelReceived = False
                btOK.Enabled = False
            End If
            ' DoEvents handles pending paint and input messages while the caller keeps the UI
            ' thread busy.
            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Event handler that makes a message str. capable of the Tuple StrID. Calls ProgressIncrease(String)
    ''' increases the value of the progress bar with 1 and puts a description in ISAddInfo
    ''' </summary>
    ''' <param name="sender">Object: (CCViewerDb.clsCCVDB) The class in which the method is performed</param>
    ''' <param name="e">ProgressEventargs with an ID to message str. and the corresponding filename</param>
    ''' <remarks></remarks>
    Public Sub ProgressIncrease(ByVal sender As Object, ByVal e As ProgressEventArgs)
        Call ProgressIncrease(e.ItemName)
    End Sub

    ''' <summary>
    ''' Increases the value of the progress bar with 1 and puts a description of the InfoString
    ''' </summary>
    ''' <remarks>Overloading for sending empty text, instead of referring to an empty constant.
    ''' Remember: an empty constant gives an (arbitrary) Address of data-constants, empty text
    ''' is not the same as nothing.</remarks>
    Public Sub ProgressIncrease()
        ' Passing "" advances the count without adding a log line.
        Call ProgressIncrease("")
    End Sub

    ''' <summary>
    ''' Increases the value of the progress bar with 1 and puts a description of the InfoString
    ''' </summary>
    ''' <param name="ItemName">Name of item that has been processed.</param>
    ''' <remarks></remarks>
    Public Sub ProgressIncrease(ByVal ItemName As String)
        ' Increment stops at Maximum, so surplus calls keep Value at Maximum and repeat the
        ' completion block below. The label then reads like "3/5".
        progressBar.Increment(1)
        labelProgress.Text = progressBar.Value & "/" & progressBar.Maximum
        labelProgress.Refresh()
        If TaskbarManager.IsPlatformSupported Then
            TaskbarManager.Instance.SetProgressValue(progressBar.Value, progressBar.Maximum)
        End If

        ' In Visual Basic a Nothing string compares equal to "", so both add no log line.
        If ItemName <> "" Then
            Call AddInfo(ItemName)
        End If
        progressBar.Refresh()

        ' Completion is reached only when Value equals Maximum. If Maximum is still 100 from
        ' percentage mode, it takes 100 increments.
        If progressBar.Value = progressBar.Maximum Then
            btOK.Text = "OK"
            btOK.Enabled = True
            Me.AcceptButton = btOK
            If TaskbarManager.IsPlatformSupported Then
                TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.NoProgress)
            End If
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Event handler that makes an informative str. and possible arguments of the Tuple StrID. Calls AddInfo(String)
    ''' puts a description of the InfoString in ISAddInfo
    ''' </summary>
    ''' <param name="sender">Object: (CCViewerDb.clsCCVDB) The class in which the method is performed</param>
    ''' <param name="e">ProgressEventargs with an ID and arguments to informative str.</param>
    ''' <remarks></remarks>
    Public Sub AddInfo(ByVal sender As Object, ByVal e As ProgressEventArgs)
        ' Without arguments, ItemName becomes the log line and Message is ignored.
        If e.MessageArguments Is Nothing Then
            Call AddInfo(e.ItemName)
        Else
            ' Message is the format string. It must not refer to more placeholders than
            ' MessageArguments holds, or String.Format throws.
            Call AddInfo(String.Format(e.Message, e.MessageArguments))
        End If
    End Sub

    ''' <summary>
    ''' Event handler that writes a sub string to the information str. Calls AddSubInfo(String)
    ''' </summary>
    ''' <param name="sender">Object: (CCViewerDb.clsCCVDB) The class in which the method is performed</param>
    ''' <param name="e">ProgressEventargs with an informative sub str.</param>
    ''' <remarks></remarks>
    Public Sub AddSubInfo(ByVal sender As Object, ByVal e As ProgressEventArgs)
        Call AddSubInfo(e.ItemName)
    End Sub

    ''' <summary>
    ''' Enter the InfoString in ISAddInfo to provide information to either the window or the status window
    ''' </summary>
    ''' <param name="Info">The informative sentence (does not need to end with a newline).</param>
    ''' <remarks></remarks>
    Public Sub AddInfo(ByVal Info As String)

        treeInfo.BeginUpdate()
        ' Earlier entries are collapsed, so only the newest top-level entry can show its
        ' sub-lines.
        treeInfo.CollapseAll()
        Dim x As TreeNode = treeInfo.Nodes.Add(Info)
        treeInfo.EndUpdate()
        If Me.Visible Then
            x.EnsureVisible()
        End If

        treeInfo.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Makes a subbing to the Info string and gives back the message to the status screen
    ''' </summary>
    ''' <param name="Info">The Informative Sentence (does not need to end with a newline, but must be part of a
    ''' longer sentence and ends with a point)</param>
    ''' <remarks></remarks>
    Public Sub AddSubInfo(ByVal Info As String)
        ' A sub-line with no top-level entry yet is dropped without notice.
        If treeInfo.Nodes.Count = 0 Then Exit Sub

        treeInfo.BeginUpdate()
        ' Sub-lines always attach to the most recent top-level entry.
        Dim x As TreeNode = treeInfo.Nodes(treeInfo.Nodes.Count - 1)
        x.Expand()
        x = x.Nodes.Add(Info)
        treeInfo.EndUpdate()
        If Me.Visible Then
            x.EnsureVisible()
        End If

        treeInfo.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Marks that the button was pressed and closes the form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' The flag is set on any click, also when the button reads OK after completion.
        ' CancelReceived is therefore True after a normal close as well.
        mCancelReceived = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Determines whether the cancel button is active or not
    ''' </summary>
    ''' <param name="sender">Default: Form1</param>
    ''' <param name="e">Default: FormClosingEventArgs</param>
    ''' <remarks></remarks>
    Private Sub frmProgress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' While the button is disabled, every close is refused, including the window's close box
        ' and Alt+F4. Only completion re-enables it.
        If btOK.Enabled = False Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Reset text in the status box if the form is loaded / started.
    ''' </summary>
    ''' <param name="sender">Object: Form1</param>
    ''' <param name="e">EventArgs; information is ignored</param>
    ''' <remarks></remarks>
    Private Sub frmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clears the designer placeholder text until a count is known.
        labelProgress.Text = ""
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Makes the bottom stage of the bar equal to the value of the Progress Bar
    ''' </summary>
    ''' <value>Integer; Progress value</value>
    ''' <remarks></remarks>
    Public Property ProgressValue() As Integer
        Set(ByVal UPV As Integer)
            ' A value outside 0 to Maximum makes the progress bar throw.
            progressBar.Value = UPV
        End Set
        Get
            ProgressValue = progressBar.Value
        End Get
    End Property

    ''' <summary>
    ''' Makes the most bottom grade of the bar is the Maximum Value of the Progress Bar
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property ProgressMaxValue() As Integer
        Set(ByVal MaxValue As Integer)
            ' Lowering Maximum below the current Value pulls Value down to the new Maximum.
            progressBar.Maximum = MaxValue
        End Set

        Get
            ProgressMaxValue = progressBar.Maximum
        End Get
    End Property

    ''' <summary>
    ''' Makes the contents of the text in labelProgress equal to the value of the label text
    ''' </summary>
    ''' <value>String: Text in the label</value>
    ''' <remarks></remarks>
    Public Property LabelText() As String
        Set(ByVal LT As String)
            labelProgress.Text = LT
        End Set
        Get
            LabelText = labelProgress.Text
        End Get
    End Property


End Class
