' Turns saved configuration entries and form text box input into PortCheck objects and shows each
' one as a row of a list view. Every row keeps its PortCheck in Tag, and the lookup functions
' match that Tag by reference, so a check can be traced back to its row. A row is built by adding
' blank sub-items, naming them, and then filling them by name. The naming must come before any
' fill. The edit helpers share state through MainForm, whose GB_New.Tag holds the PortCheck that
' was last loaded or created.
Imports ServerUp.Net
Namespace Core
Public Class Load
    'Load saved file into listview

    Public Const ListViewColumns As Integer = 6

#Region "File Strings"
    Public Const NAME As String = "Name"
    Public Const IP As String = "IP"
    Public Const PORT As String = "Port"
    Public Const GROUP As String = "Group"
    Public Const STATUS As String = "Status"
    Public Const OPEN As String = "Open"
    Public Const CLOSED As String = "Close"
    Public Const ENABLED As String = "Enabled"
#End Region

    ''' <summary>
    ''' Replaces the columns with seven, then adds one row per saved entry. Item names other than
    ''' the four handled here are ignored.
    ''' </summary>
    Public Shared Sub ListView(ByVal ListView As ListView, ByVal Load As File.FileStructure)
        ListView.Columns.Clear()
        ListView.Columns.Add(NAME, 200, HorizontalAlignment.Left)
        ListView.Columns.Add(IP, 80, HorizontalAlignment.Left)
        ListView.Columns.Add(PORT, 40, HorizontalAlignment.Left)
        ListView.Columns.Add(GROUP, 60, HorizontalAlignment.Left)
        ListView.Columns.Add(STATUS, 50, HorizontalAlignment.Center)
        ListView.Columns.Add(OPEN, 60, HorizontalAlignment.Left)
        ListView.Columns.Add(CLOSED, 60, HorizontalAlignment.Left)

        For Each i As File.FileItem In Load.Items
            ' Each entry is parsed in its own Try. A bad value, such as a failed CInt or CBool or
            ' a PortCheck setter rejecting it, drops only that entry and reports it, and the loop
            ' goes on to the next entry.
            Try
                Dim pc As New Net.PortCheck
                pc.Name = i.Header
                For Each j As File.Item In i.Items
                    Select Case j.Name
                        Case IP
                            pc.IPString = j.Value
                        Case PORT
                            pc.Port = CInt(j.Value)
                        Case GROUP
                            pc.Group = j.Value
                        Case ENABLED
                            pc.Enabled = CBool(j.Value)
                    End Select
                Next
                AddListViewItemFromPortChecker(ListView, pc)
            Catch ex As Exception
                MainForm.UpdateStatus("Invalid Items in config file", True)
            End Try
        Next
    End Sub

    Public Shared Sub AddListViewItemFromPortChecker(ByVal lv As ListView, ByVal prtck As PortCheck)
        Dim lvi As ListViewItem = lv.Items.Add(prtck.Name)
        lvi.Name = Load.NAME
        lvi.Tag = prtck
        lvi.Checked = prtck.Enabled
        ' The loop adds six blank sub-items: pos runs from 0 to 5 and stops at 6. With the item
        ' text as sub-item 0, each row has seven cells, one for each column added above.
        Dim pos As Integer = 0
        'add sub items to represent info
        Do
            lvi.SubItems.Add("")
            pos += 1
        Loop While pos <= Load.ListViewColumns - 1
        ' Names are set here so that UpdateListViewItemFromPortChecker can reach each cell by key
        ' instead of by position.
        lvi.SubItems(ListViewColumnHeaders.IP).Name = Load.IP
        lvi.SubItems(ListViewColumnHeaders.Port).Name = Load.PORT
        lvi.SubItems(ListViewColumnHeaders.Group).Name = Load.GROUP
        lvi.SubItems(ListViewColumnHeaders.Open).Name = Load.OPEN
        lvi.SubItems(ListViewColumnHeaders.Closed).Name = Load.CLOSED
        lvi.SubItems(ListViewColumnHeaders.Status).Name = Load.STATUS
        UpdateListViewItemFromPortChecker(lvi, prtck)
    End Sub

    Public Shared Sub UpdateListViewItemFromPortChecker(ByVal lvi As ListViewItem, ByVal prtck As PortCheck)
        lvi.Text = prtck.Name
        lvi.SubItems(Load.IP).Text = prtck.IPString
        lvi.SubItems(Load.PORT).Text = CStr(prtck.Port)
        lvi.SubItems(Load.GROUP).Text = prtck.Group
        ' Status and result cells go back to placeholders each time a row is filled, which clears
        ' any earlier test outcome.
        lvi.SubItems(Load.STATUS).Text = "?"
        lvi.SubItems(Load.OPEN).Text = "-"
        lvi.SubItems(Load.CLOSED).Text = "-"
    End Sub


    ''' <summary>
    ''' Returns the row whose Tag is this same PortCheck instance, not merely an equal one, or
    ''' Nothing when no row holds it.
    ''' </summary>
    Public Shared Function ListViewItemFromPortCheck(ByVal PortChecker As PortCheck, ByVal ListView As ListView) As Object
        For Each lvi As ListViewItem In ListView.Items
            If lvi.Tag Is PortChecker Then
                Return lvi
            End If
        Next
        Return Nothing
    End Function


    Public Shared Sub FillEditBoxes(ByVal prtc As PortCheck)
        With MainForm
            .TB_Group.Text = prtc.Group
            .TB_IP.Text = prtc.IPString
            .TB_Name.Text = prtc.Name
            .TB_Port.Text = CStr(prtc.Port)
            .GB_New.Tag = prtc
        End With
    End Sub


    ''' <summary>
    ''' Enabled is set first so the new row is added already checked. A rejected or non-numeric
    ''' value throws before any row is added.
    ''' </summary>
    Public Shared Sub NewListViewItemFromTextBoxes()
        Dim Pc As New PortCheck
        Pc.Enabled = True
        Pc.Name = MainForm.TB_Name.Text
        Pc.Group = MainForm.TB_Group.Text
        Pc.IPString = MainForm.TB_IP.Text
        Pc.Port = CInt(MainForm.TB_Port.Text)
        MainForm.GB_New.Tag = Pc
        AddListViewItemFromPortChecker(MainForm.LV_WorkList, Pc)
    End Sub


    ''' <summary>
    ''' The setters run one at a time, so if a later value is rejected, the earlier fields have
    ''' already changed and the row is not refreshed. A PortCheck with no row in the work list shows
    ''' a message and ends the application.
    ''' </summary>
    Public Shared Sub EditsFromTextBoxesToPortCheck(ByVal pc As PortCheck)
        'set values from textboxes
        pc.Group = MainForm.TB_Group.Text
        pc.IPString = MainForm.TB_IP.Text
        pc.Name = MainForm.TB_Name.Text
        pc.Port = CInt(MainForm.TB_Port.Text)
        'update listview
        Dim lvi As ListViewItem = FindListViewItemFromPortChecker(pc)
        If lvi Is Nothing Then
            MsgBox("Fault")
            End
        End If
        UpdateListViewItemFromPortChecker(lvi, pc)
    End Sub


    Public Shared Function FindListViewItemFromPortChecker(ByVal prtchk As PortCheck) As ListViewItem
        For Each item As ListViewItem In MainForm.LV_WorkList.Items
            If item.Tag Is prtchk Then
                Return item
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
