Imports ServerUp.Net
Imports ServerUp.File
Imports ServerUp.Core

Public Class MainForm

  'Used for column sorting.
  Public Enum MySortOrder
    ''' <summary>
    ''' The values are -1 and 1 so that multiplying by -1 flips the order.
    ''' </summary>
    Descending = -1
    None
    Ascending = 1
  End Enum

  ''' <summary>
  ''' Wrapper for worker communication
  ''' </summary>
  Private WithEvents oWorker As New Core.Worker

  ''' <summary>
  ''' Starting at Now means a non-instant update in the first 5 seconds after start is dropped.
  ''' </summary>
  Private LastStatusStripUpdate As Date = Now

  Private bBalloonShowing As Boolean

  'For column sorting
  Private iCurrentColumn As Integer
  Private oOrder As MySortOrder = MySortOrder.None

  'Handles loading of app and config file
  Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    Try
      Dim oSaveLoad As New ServerUp.File.SaveLoad

      If oSaveLoad.ConfigFileValid = False Then
        'No config file, display error
        Exit Sub
      End If

      'Load config file
      Dim oFileContents As ServerUp.File.FileStructure = oSaveLoad.Load

      'Fill listview
      ServerUp.Core.Load.ListView(LV_WorkList, oFileContents)

    Catch ex As Exception
      MsgBox("Error in configuration file """ & ex.Message & """", MsgBoxStyle.Exclamation, "Error")
    End Try
  End Sub

  Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    'Confirm exit
    Dim vAnswer As MsgBoxResult = MsgBox("Confirm Exit", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question)

    If vAnswer = MsgBoxResult.Cancel Then
      ' Cancelling keeps the form open and leaves the workers running.
      e.Cancel = True
    Else
      'Kill any extra threads
      Worker.Exiting = True
    End If
  End Sub

  Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    ' A minimized window leaves the taskbar. A tray click or double click restores it.
    Me.ShowInTaskbar = Not (Me.WindowState = FormWindowState.Minimized)
  End Sub

  Private Sub T_AutoScan_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T_AutoScan.Tick
    'Fire auto scan even
    If Worker.CurrentThreads = 0 Then
      B_ScanNow_Click(Nothing, Nothing)
    End If
  End Sub

  Private Sub T_ResetProgress_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T_ResetProgress.Tick

    'Reset progress bar
    T_ResetProgress.Stop()

    UpdateStatus("Ready", True)
    UpdateProgressBar(0)

  End Sub

  Private Sub B_TestServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_TestServer.Click

    'Check something is selected
    If LV_WorkList.SelectedItems.Count = 0 Then
      Exit Sub
    End If

    SetTestButtons(False)

    Dim oTesters As Generic.List(Of PortCheck) = New Generic.List(Of PortCheck)

    'Get port checker from tag property of selected item
    oTesters.Add(LV_WorkList.SelectedItems(0).Tag)

    'Let worker thread know we have work
    oWorker.Test(oTesters)

  End Sub

  Private Sub B_ScanNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_ScanNow.Click
    Dim oItem As ListViewItem
    Dim oTesters As Generic.List(Of PortCheck) = New Generic.List(Of PortCheck)

    'Clear any previous messages
    NI_Icon.BalloonTipText = ""

    'Get all work checked items
    For Each oItem In LV_WorkList.CheckedItems
      oTesters.Add(oItem.Tag)
    Next

    ' With nothing checked, no work is sent and the buttons stay enabled. They are re-enabled only
    ' when the last thread reports.
    If oTesters.Count > 0 Then
      SetTestButtons(False)
      UpdateProgressBar(0)

      'Send the work
      oWorker.Test(oTesters)
    End If

  End Sub

  Private Sub B_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Cancel.Click
    'Tell workers to stop
    Worker.Cancel = True
    UpdateStatus("Cancelling", True)
  End Sub

  Private Sub CB_AutoScan_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_AutoScan.CheckedChanged
    If CB_AutoScan.Checked = True Then
      'Start timer
      T_AutoScan.Start()

      'Start tests now if not scanning
      If Worker.CurrentThreads = 0 Then
        B_ScanNow_Click(Nothing, Nothing)
      End If

    Else
      T_AutoScan.Stop()
    End If
  End Sub

  Private Sub B_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_New.Click
    ClearEditBoxes()
  End Sub

  Private Sub B_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Save.Click
    Dim oTester As ServerUp.Net.PortCheck

    'Check all fields filled in
    If TB_Group.Text = "" Or TB_IP.Text = "" Or TB_Name.Text = "" Or TB_Port.Text = "" Then
      Exit Sub
    End If

    Try

      'Get port checker from new box, if it exists
      oTester = GB_New.Tag

      ' GB_New.Tag holds the checker being edited. Nothing means Save creates a new entry.
      If oTester Is Nothing Then
        'Make a new one
        ServerUp.Core.Load.NewListViewItemFromTextBoxes()
      Else
        'Add edits from textbox
        ServerUp.Core.Load.EditsFromTextBoxesToPortCheck(oTester)
      End If

      ' This also clears GB_New.Tag, so the next Save adds a new entry unless an item is selected
      ' again.
      ClearEditBoxes()
      TB_Name.Focus()
    Catch ex As Exception
      MsgBox("Invalid input """ & ex.Message & """", MsgBoxStyle.Exclamation, "Error")
    End Try
  End Sub

  Private Sub B_SaveConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_SaveConfig.Click
    'Save current list
    Try
      Dim oSaveLoad As New ServerUp.File.SaveLoad
      oSaveLoad.Save(LV_WorkList)
    Catch ex As Exception
      MsgBox("Error saving file """ & ex.Message & """", MsgBoxStyle.Exclamation, "Error")
    End Try
  End Sub

  Private Sub B_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Delete.Click
    Dim oItem As ListViewItem
    Dim oTester As PortCheck

    'Check something is selected
    If LV_WorkList.SelectedItems.Count = 0 Then
      Exit Sub
    End If

    'Get selected item
    oItem = LV_WorkList.SelectedItems(0)

    'Get port checker from list item
    oTester = oItem.Tag

    'If deleted port checker is in the edit boxes, clear them.
    If GB_New.Tag Is oTester Then
      GB_New.Tag = Nothing
      ClearEditBoxes()
    End If
    'Remove reference to port checker from list item
    oItem.Tag = Nothing

    'Remove from list view
    LV_WorkList.Items.Remove(oItem)
  End Sub

  Private Sub B_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Import.Click

    OFP_Import.InitialDirectory = Application.StartupPath

    If OFP_Import.ShowDialog <> Windows.Forms.DialogResult.OK Then
      Exit Sub
    End If

    Try
      Dim oSaveLoad As New ServerUp.File.SaveLoad
      Dim oFileContents As ServerUp.File.FileStructure = oSaveLoad.Import(OFP_Import.FileName)

      ServerUp.Core.Load.ListView(LV_WorkList, oFileContents)

    Catch ex As Exception
      MsgBox("Error importing file """ & ex.Message & """", MsgBoxStyle.Critical, "Error")
    End Try
  End Sub

  Private Sub LV_WorkList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LV_WorkList.SelectedIndexChanged
    'Fill info box with items from port checker
    If LV_WorkList.SelectedItems.Count = 0 Then
      ClearEditBoxes()
    Else
      ServerUp.Core.Load.FillEditBoxes(LV_WorkList.SelectedItems(0).Tag)
    End If
  End Sub

  Private Sub NI_Icon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NI_Icon.DoubleClick
    If NI_Icon.BalloonTipText.Length > 0 Then
      NI_Icon.ShowBalloonTip(30000)
    End If

    NI_Icon_MouseClick(Nothing, Nothing)
  End Sub

  Private Sub NI_Icon_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NI_Icon.MouseClick
    Me.WindowState = FormWindowState.Normal
  End Sub

  Private Sub NI_Icon_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NI_Icon.MouseMove

    ' Without the flag, every mouse move over the icon would show the balloon again. The shown and
    ' closed events keep the flag current.
    If NI_Icon.BalloonTipText.Length > 0 And Not bBalloonShowing Then
      NI_Icon.ShowBalloonTip(30000)
    End If

  End Sub

  Private Sub NI_Icon_BalloonTipClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles NI_Icon.BalloonTipClosed
    bBalloonShowing = False
  End Sub

  Private Sub NI_Icon_BalloonTipShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles NI_Icon.BalloonTipShown
    bBalloonShowing = True
  End Sub

  Private Sub NI_Icon_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles NI_Icon.BalloonTipClicked
    NI_Icon_MouseClick(Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Delegate to call when worker thread finished checking a port
  ''' </summary>
  Private Sub PortCheckComplete(ByVal sender As ServerUp.Net.PortCheck, ByVal result As Boolean) Handles oWorker.TestUpdate

    ' Checks can still report after the form has closed. Calling BeginInvoke on a disposed control
    ' throws, so late results are dropped.
    If Me.IsDisposed Then
      Exit Sub
    End If

    ' Controls may only be touched on the thread that created them. BeginInvoke queues the update
    ' there and returns without waiting, so every list view, tray and status change happens in
    ' UpdateListView.
    Me.LV_WorkList.BeginInvoke(New UpdateListViewDelegate(AddressOf UpdateListView), New Object() {sender})

  End Sub

  Private Delegate Sub UpdateListViewDelegate(ByVal PortChecker As PortCheck)

  Private Sub UpdateListView(ByVal PortChecker As PortCheck)
    'Update status on list view
    Dim oItem As ListViewItem

    'Fetch corresponding item
    oItem = ServerUp.Core.Load.ListViewItemFromPortCheck(PortChecker, LV_WorkList)

    If oItem Is Nothing Then
      MsgBox("Can't find list view item")
    ElseIf PortChecker.Success = True Then
      'Port is open
      oItem.SubItems("Status").Text = "Ok"
      ' The sub items are looked up by the names "Status", "Open" and "Close", so those names must
      ' exist on every item.
      oItem.SubItems("Open").Text = Now.ToString

    Else
      'Port is closed
      oItem.SubItems("Status").Text = "Fail"
      oItem.SubItems("Close").Text = Now.ToString

      'Make sure failing items get displayed
      With Me.NI_Icon
        .BalloonTipText &= PortChecker.Name + vbCrLf
      End With

    End If

    UpdateStatus(Worker.CurrentThreads.ToString & " threads active", True)
    UpdateProgressBar(Worker.Progress)


    ' Each finished check lands here. The wrap-up below runs only once no worker threads remain,
    ' so a cancel stays in force until the last check reports.
    If Worker.CurrentThreads > 0 Then
      'Still waiting for some port check to time out
      Exit Sub
    End If

    'Display any failures
    If NI_Icon.BalloonTipText.Length > 0 Then
      NI_Icon.ShowBalloonTip(30000)
    End If

    'We're done, reset everything
    Core.Worker.Cancel = False

    SetTestButtons(True)
    UpdateStatus("Complete", True)
    T_ResetProgress.Start()

  End Sub

  ''' <summary>
  ''' Set state of controls based on whether work is being done
  ''' </summary>
  Private Sub SetTestButtons(ByVal value As Boolean)
    B_TestServer.Enabled = value
    B_ScanNow.Enabled = value
    B_Delete.Enabled = value
    B_New.Enabled = value
    B_Import.Enabled = value
    GB_New.Enabled = value

    ' Cancel is enabled exactly while the other controls are disabled.
    B_Cancel.Enabled = Not value
  End Sub

  ''' <summary>
  ''' Reset edit boxes back to start values
  ''' </summary>
  Private Sub ClearEditBoxes()
    'Clear all entrys and disassociate port checker tag from edit box (used to store which port checker we're editing).
    TB_Group.Text = ""
    TB_IP.Text = ""
    TB_Name.Text = ""
    TB_Port.Text = ""
    GB_New.Tag = Nothing
  End Sub

  Public Sub UpdateStatus(ByVal Text As String, ByVal Instant As Boolean)

    ' A non-instant text appears only if more than 5 seconds have passed since the last text
    ' shown. Otherwise it is dropped, not queued. For example, text set at 10:00:00 blocks
    ' non-instant text until after 10:00:05.
    If Instant = True Or (Now - LastStatusStripUpdate).TotalSeconds > 5 Then
      Me.TSSL_Label.Text = Text
      LastStatusStripUpdate = Now

    End If

  End Sub

  Private Sub UpdateProgressBar(ByVal value As Integer)
    ' Only the top is capped, at the bar's default maximum of 100. ProgressBar throws on a value
    ' outside its range.
    If value > 100 Then value = 100

    Me.TSPB_Progress.Value = value
  End Sub

  ''' <summary>
  ''' iCurrentColumn starts at 0 with oOrder None. A first click on column 0 therefore gives
  ''' Descending, while a first click on any other column gives Ascending.
  ''' </summary>
  Private Sub LV_WorkList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LV_WorkList.ColumnClick
    'Sort column when clicked

    If iCurrentColumn <> e.Column Then
      ' new column
      oOrder = MySortOrder.Ascending
    Else
      ' previous column
      If oOrder = MySortOrder.None Then
        ' start with descending order
        oOrder = MySortOrder.Descending
      Else
        ' convert order (-1 : desc, 1 : asc)
        oOrder = CType(oOrder * -1, MySortOrder)
      End If
    End If

    ' Set the ListViewItemSorter property to a new ListViewItemSorter object.
    LV_WorkList.ListViewItemSorter = New ServerUp.Core.ListViewSorter(e.Column, oOrder)
    iCurrentColumn = e.Column
  End Sub


End Class
