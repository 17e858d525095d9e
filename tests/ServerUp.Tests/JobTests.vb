Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports ServerUp.Core

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a job of shared/JOBS.md, through the default MainForm that My.Forms creates.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Default file name that SaveLoad's constructor also uses. WithForm writes it into
    ''' Application.StartupPath, the folder that constructor points at, so the form reads the test's
    ''' text.
    ''' </summary>
    Private Const ServersIni As String = "servers.ini"

    ''' <summary>
    ''' Writes servers.ini beside the running program (Nothing keeps the one there), starts the
    ''' default MainForm, runs the test on it, then disposes it and stops its Worker thread.
    ''' </summary>
    Private Shared Sub WithForm(ByVal ini As String, ByVal test As Action(Of MainForm))
        ' An empty string writes an empty file, which Load turns into a structure with no items.
        ' Nothing leaves the file from the previous call in place, and the second half of
        ' SavedListComesBackAtNextStart relies on that to read what its first half saved.
        If ini IsNot Nothing Then IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, ServersIni), ini)
        ' Reset here because the previous test's Finally left this Shared flag True.
        Worker.Exiting = False
        ' The My.Forms default instance is recreated once the previous one has been disposed, so
        ' each call gets a fresh form instead of the one the last test disposed.
        Dim f As MainForm = Global.ServerUp.My.MyProject.Forms.MainForm
        Try
            f.Show()
            ' Processes the messages queued by Show before the test touches any control.
            Application.DoEvents()
            test(f)
        Finally
            f.Dispose()
            ' Worker.Exiting is Shared: the form's Worker thread ends within a poll or two.
            Worker.Exiting = True
            ' Gives the old Worker thread time to see Exiting before the next WithForm sets it
            ' back to False.
            Threading.Thread.Sleep(100)
        End Try
    End Sub

    ''' <summary>Pumps the form's messages until done gives True, for ten seconds at most.</summary>
    Private Shared Sub Pump(ByVal done As Func(Of Boolean))
        ' A deadline instead of a loop count. If done never turns True, the loop simply stops, and
        ' the test's following assertions report the failure.
        Dim limit As Date = Now.AddSeconds(10)
        Do Until done() OrElse Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' One more pass, so updates posted just as done turned True are handled before the
        ' assertions read the controls.
        Application.DoEvents()
    End Sub

    Private Shared Function Entry(ByVal name As String, ByVal port As Integer) As String
        Return "[" & name & "]" & vbCrLf & "Enabled=True" & vbCrLf & "IP=127.0.0.1" & vbCrLf & "Port=" & port & vbCrLf & "Group=g" & vbCrLf
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system choose an unused port. After Stop nothing listens there, so tests
        ' expect a connection to it to be refused and the row to show Fail.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>Calls a handler of MainForm that no click can reach here (column header, tray icon).</summary>
    Private Shared Sub Handler(ByVal f As MainForm, ByVal name As String, ByVal e As EventArgs)
        ' Form event handlers take (sender, e), so the form is passed as the sender. The name must
        ' match a private instance method exactly, or GetMethod returns Nothing and the call
        ' throws.
        GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, e})
    End Sub

    ''' <summary>
    ''' Fills only the four edit boxes. Callers decide whether to click New or Save around it.
    ''' </summary>
    Private Shared Sub TypeServer(ByVal f As MainForm, ByVal name As String, ByVal ip As String, ByVal port As String, ByVal group As String)
        f.TB_Name.Text = name
        f.TB_IP.Text = ip
        f.TB_Port.Text = port
        f.TB_Group.Text = group
    End Sub

    <Fact>
    Public Sub StartLoadsTheShippedList()
        ' Copies the servers.ini found in the test's base directory into StartupPath, so the form
        ' starts from the list as shipped, which the assertions expect to have no rows.
        Dim shipped As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ServersIni)
        WithForm(IO.File.ReadAllText(shipped),
            Sub(f)
                Assert.Equal("Server Up", f.Text)
                ' Column order also fixes the SubItems indexes that later tests read by number: 2
                ' Port, 3 Group, 4 Status, 5 Open, 6 Close.
                Assert.Equal({"Name", "IP", "Port", "Group", "Status", "Open", "Close"},
                             f.LV_WorkList.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
                Assert.Equal(0, f.LV_WorkList.Items.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub AddServer()
        WithForm("",
            Sub(f)
                f.B_New.PerformClick()
                TypeServer(f, "alpha", "127.0.0.1", "18080", "web")
                f.B_Save.PerformClick()
                ' Second server has an empty IP. The count of 1 below shows that Save is expected
                ' to add nothing for it.
                TypeServer(f, "beta", "", "80", "web")
                f.B_Save.PerformClick()
                Assert.Equal(1, f.LV_WorkList.Items.Count)
                Dim row As ListViewItem = f.LV_WorkList.Items(0)
                Assert.True(row.Checked)
                ' A new row is expected to be checked, with status "?" and "-" in both the Open
                ' and Close columns.
                Assert.Equal({"alpha", "127.0.0.1", "18080", "web", "?", "-", "-"},
                             row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub EditServer()
        WithForm(Entry("web", 80),
            Sub(f)
                Dim row As ListViewItem = f.LV_WorkList.Items(0)
                ' Status is set to Ok first, so the "?" checked below shows that saving an edit
                ' resets it.
                row.SubItems(4).Text = "Ok"
                row.Selected = True
                ' Lets the selection event run, which is expected to copy the row into the edit
                ' boxes.
                Application.DoEvents()
                Assert.Equal("web", f.TB_Name.Text)
                f.TB_Port.Text = "8080"
                f.B_Save.PerformClick()
                ' Still one row: saving with a row selected edits it instead of adding a new one.
                Assert.Equal(1, f.LV_WorkList.Items.Count)
                Assert.Equal("8080", row.SubItems(2).Text)
                Assert.Equal("?", row.SubItems(4).Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub DeleteServer()
        WithForm(Entry("one", 80) & Entry("two", 81),
            Sub(f)
                f.LV_WorkList.Items(0).Selected = True
                Application.DoEvents()
                Assert.Equal("one", f.TB_Name.Text)
                f.B_Delete.PerformClick()
                Assert.Equal({"two"}, f.LV_WorkList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                ' Deleting is expected to clear the edit boxes as well as remove the selected row.
                Assert.Equal("", f.TB_Name.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SavedListComesBackAtNextStart()
        WithForm("",
            Sub(f)
                TypeServer(f, "alpha", "127.0.0.1", "18080", "web")
                f.B_Save.PerformClick()
                ' Group "a=b" checks the round trip. Load splits only at the first "=", so the
                ' value comes back whole.
                TypeServer(f, "beta", "127.0.0.1", "18081", "a=b")
                f.B_Save.PerformClick()
                ' Unchecking checks that the row is written as Enabled=False and restored
                ' unchecked.
                f.LV_WorkList.Items(0).Checked = False
                f.B_SaveConfig.PerformClick()
            End Sub)
        WithForm(Nothing,
            Sub(f)
                Assert.Equal(2, f.LV_WorkList.Items.Count)
                Assert.Equal("a=b", f.LV_WorkList.Items(1).SubItems(3).Text)
                Dim row As ListViewItem = f.LV_WorkList.Items(0)
                Assert.False(row.Checked)
                Assert.Equal({"alpha", "127.0.0.1", "18080", "web"},
                             row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(4).Select(Function(s) s.Text).ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub ImportIntoALoadedList()
        ' Rdm has five Connection blocks. Added to the one Entry row, the expected six rows show
        ' that Import appends to the list instead of replacing it.
        Dim rdm As String = RuleTests.Temp(RuleTests.Rdm)
        WithForm(Entry("web", 80),
            Sub(f)
                ' As B_Import_Click does once the file is chosen.
                Load.ListView(f.LV_WorkList, New ServerUp.File.SaveLoad().Import(rdm))
                ' Importing must not add or drop columns.
                Assert.Equal(7, f.LV_WorkList.Columns.Count)
                Assert.Equal(6, f.LV_WorkList.Items.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ScanAllCheckedServers()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        ' Kept listening through the scan, so the connection to the "up" row succeeds.
        listener.Start()
        Dim open As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Try
            ' Replace disables only the third section, which the scan is expected to skip, leaving
            ' its status at "?".
            WithForm(Entry("up", open) & Entry("down", FreePort()) & Entry("off", FreePort()).Replace("Enabled=True", "Enabled=False"),
                Sub(f)
                    f.B_ScanNow.PerformClick()
                    ' The button is expected to stay disabled while the scan runs.
                    Assert.False(f.B_ScanNow.Enabled)
                    ' Waits for both the button to come back and row 1's status to change, so the
                    ' check does not pass before the scan starts.
                    Pump(Function() f.B_ScanNow.Enabled AndAlso f.LV_WorkList.Items(1).SubItems(4).Text <> "?")
                    Dim rows = f.LV_WorkList.Items
                    Assert.Equal({"Ok", "Fail", "?"}, rows.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text).ToArray())
                    Assert.NotEqual("-", rows(0).SubItems(5).Text)
                    Assert.NotEqual("-", rows(1).SubItems(6).Text)
                    ' Only the failed server is listed, each name followed by CRLF. The disabled
                    ' row is not.
                    Assert.Equal("down" & vbCrLf, f.NI_Icon.BalloonTipText)
                    Assert.Equal(100, f.TSPB_Progress.Value)
                    Assert.Equal("Complete", f.TSSL_Label.Text)
                End Sub)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TestTheSelectedServer()
        ' The third section has no Port or Group line.
        WithForm(Entry("one", FreePort()) & Entry("two", FreePort()) & "[no port]" & vbCrLf & "IP=127.0.0.1" & vbCrLf,
            Sub(f)
                f.LV_WorkList.Items(1).Selected = True
                f.B_TestServer.PerformClick()
                Pump(Function() f.B_TestServer.Enabled)
                ' Only the selected row is expected to be tested. Row 0 keeps "?".
                Assert.Equal("?", f.LV_WorkList.Items(0).SubItems(4).Text)
                Assert.Equal("Fail", f.LV_WorkList.Items(1).SubItems(4).Text)
                ' A row with no port, as an imported connection of another type gives, fails too.
                f.LV_WorkList.Items(1).Selected = False
                f.LV_WorkList.Items(2).Selected = True
                f.B_TestServer.PerformClick()
                Pump(Function() f.B_TestServer.Enabled)
                Assert.Equal("Fail", f.LV_WorkList.Items(2).SubItems(4).Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelAScan()
        ' A listener with a full backlog that accepts nothing holds a connection attempt open.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start(1)
        Dim held As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim fillers As New List(Of TcpClient)
        For i As Integer = 1 To 2
            ' Opened before the form starts, so the backlog is already full when the scan reaches
            ' the "held" row.
            fillers.Add(New TcpClient("127.0.0.1", held))
        Next
        Try
            WithForm(Entry("held", held) & Entry("down", FreePort()),
                Sub(f)
                    f.B_ScanNow.PerformClick()
                    ' The free-port row fails quickly while "held" is still pending. That leaves
                    ' exactly one thread running for the next assertion.
                    Pump(Function() f.LV_WorkList.Items(1).SubItems(4).Text = "Fail")
                    Assert.Equal(1, Worker.CurrentThreads)
                    f.B_Cancel.PerformClick()
                    Assert.Equal("Cancelling", f.TSSL_Label.Text)
                    Assert.True(Worker.Cancel)
                    ' Ends the pending attempt so the scan can finish after the cancel. The held
                    ' row is then expected to show Fail, and Cancel to be cleared.
                    listener.Stop()
                    Pump(Function() f.B_ScanNow.Enabled)
                    Assert.Equal("Fail", f.LV_WorkList.Items(0).SubItems(4).Text)
                    Assert.False(Worker.Cancel)
                End Sub)
        Finally
            ' Runs even when an assertion fails before the Stop inside the test.
            listener.Stop()
            fillers.ForEach(Sub(c) c.Close())
        End Try
    End Sub

    <Fact>
    Public Sub AutoScan()
        WithForm(Entry("down", FreePort()),
            Sub(f)
                f.CB_AutoScan.Checked = True
                Assert.True(f.T_AutoScan.Enabled)
                Pump(Function() f.B_ScanNow.Enabled)
                ' Expects a scan to have run from the auto-scan setting alone, without B_ScanNow
                ' being clicked.
                Assert.Equal("Fail", f.LV_WorkList.Items(0).SubItems(4).Text)
                f.CB_AutoScan.Checked = False
                Assert.False(f.T_AutoScan.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub SortByAColumn()
        ' Ports 443, 80 and 8080 sort differently as numbers and as text.
        WithForm(Entry("a", 443) & Entry("b", 80) & Entry("c", 8080),
            Sub(f)
                Dim names As Func(Of String) = Function() String.Concat(f.LV_WorkList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                Handler(f, "LV_WorkList_ColumnClick", New ColumnClickEventArgs(2))
                ' Column 2 is Port. Sorted by number this gives 80, 443, 8080, so "bac". Text
                ' order would put "443" first.
                Assert.Equal("bac", names())
                Handler(f, "LV_WorkList_ColumnClick", New ColumnClickEventArgs(2))
                ' A second click on the same column reverses the order, giving 8080, 443, 80.
                Assert.Equal("cab", names())
            End Sub)
    End Sub

    <Fact>
    Public Sub TrayIconShowsTheFailuresOnceOnHover()
        WithForm("",
            Sub(f)
                Dim shown As Integer = 0
                AddHandler f.NI_Icon.BalloonTipShown, Sub() shown += 1
                Dim hover As New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0)
                ' With empty balloon text, hovering is expected to show nothing.
                Handler(f, "NI_Icon_MouseMove", hover)
                Assert.Equal(0, shown)
                f.NI_Icon.BalloonTipText = "down" & vbCrLf
                Handler(f, "NI_Icon_MouseMove", hover)
                Handler(f, "NI_Icon_MouseMove", hover)
                ' Two hovers with the same text are expected to show the balloon once.
                Assert.Equal(1, shown)
            End Sub)
    End Sub
End Class
