Imports ServerUp.Core
Imports ServerUp.File
Imports ServerUp.Net

''' <summary>
''' The rules and error paths that the jobs rest on, where the error is raised.
''' </summary>
Public Class RuleTests

    ''' <summary>Five Connection blocks: one for each default port, an "ip:port" Url and a WebBrowserUrl port.</summary>
    Friend Const Rdm As String =
        "<?xml version=""1.0""?>" & vbCrLf & "<ArrayOfConnection>" & vbCrLf &
        "<Connection>" & vbCrLf & "<ConnectionType>RDPConfigured</ConnectionType>" & vbCrLf & "<Group>Web &amp; DB</Group>" & vbCrLf &
        "<Name>rdp</Name>" & vbCrLf & "<Url>127.0.0.1</Url>" & vbCrLf & "</Connection>" & vbCrLf &
        "<Connection>" & vbCrLf & "<ConnectionType>WebBrowser</ConnectionType>" & vbCrLf & "<Name>web</Name>" & vbCrLf &
        "<Group>g</Group>" & vbCrLf & "<WebBrowserUrl>http://127.0.0.2:8443/login</WebBrowserUrl>" & vbCrLf & "<Url>127.0.0.2</Url>" & vbCrLf & "</Connection>" & vbCrLf &
        "<Connection>" & vbCrLf & "<ConnectionType>vnc</ConnectionType>" & vbCrLf & "<Name>vnc</Name>" & vbCrLf & "<Group>g</Group>" & vbCrLf & "<Host>127.0.0.3</Host>" & vbCrLf & "</Connection>" & vbCrLf &
        "<Connection>" & vbCrLf & "<ConnectionType>RDPConfigured</ConnectionType>" & vbCrLf & "<Name>rdp2</Name>" & vbCrLf & "<Group>g</Group>" & vbCrLf & "<Url>127.0.0.4:3390</Url>" & vbCrLf & "</Connection>" & vbCrLf &
        "<Connection>" & vbCrLf & "<ConnectionType>WebBrowser</ConnectionType>" & vbCrLf & "<Name>web2</Name>" & vbCrLf & "<Group>g</Group>" & vbCrLf & "<Url>127.0.0.5</Url>" & vbCrLf & "</Connection>" & vbCrLf &
        "</ArrayOfConnection>"

    Friend Shared Function Temp(ByVal text As String) As String
        ' Creates an empty file with a unique name. The file is left behind after the test.
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, text)
        Return path
    End Function

    Private Shared Function LoadText(ByVal text As String) As FileStructure
        Dim path As String = Temp(text)
        ' Load always reads SaveLocation & "\" & FileName, so the temp path is split into those
        ' two parts. The temp folder exists, so the SaveLocation setter does not throw.
        Dim sl As New SaveLoad With {.SaveLocation = IO.Path.GetDirectoryName(path), .FileName = IO.Path.GetFileName(path)}
        Return sl.Load()
    End Function

    <Fact>
    Public Sub LoadSkipsBlankAndHashLinesAndRefusesBadLines()
        ' "#" and the empty line are skipped. "  " trims to empty and is skipped too. So the only
        ' item is a single entry under header a.
        Dim loaded As FileStructure = LoadText("#" & vbCrLf & vbCrLf & "[a]" & vbCrLf & "  " & vbCrLf & "IP=1.2.3.4" & vbCrLf)
        Assert.Equal("a", loaded.Items.Single().Header)
        ' Expects an Item to turn back into its Name=Value line.
        Assert.Equal("IP=1.2.3.4", loaded.Items.Single().Items.Single().toString())
        ' A Name=Value line before any [header] fails, and the message quotes the line.
        Dim before As Exception = Assert.ThrowsAny(Of Exception)(Function() LoadText("IP=1.2.3.4"))
        Assert.Equal("Item before header at ""IP=1.2.3.4""", before.Message)
        ' "IP" has no "=", so Split gives one part and Load refuses the line.
        Dim noEquals As Exception = Assert.ThrowsAny(Of Exception)(Function() LoadText("[a]" & vbCrLf & "IP"))
        Assert.Equal("Invalid line ""IP""", noEquals.Message)
    End Sub

    <Fact>
    Public Sub ImportReadsPortsAndRefusesATagOutsideAConnection()
        ' Traces each block. In "rdp", "&amp;" is decoded to "&". In "web", the WebBrowserUrl port
        ' 8443 overwrites the default 80. In "rdp2", the "ip:port" Url overwrites 3389 with 3390.
        ' "web2" keeps its default 80.
        Dim imported As FileStructure = New SaveLoad().Import(Temp(Rdm))
        ' Enabled is dropped and the entries are sorted by Name, so the order they were added in
        ' does not matter.
        Dim found = imported.Items.Select(Function(i) i.Header & " " &
            String.Join(" ", i.Items.Where(Function(x) x.Name <> "Enabled").OrderBy(Function(x) x.Name).Select(Function(x) x.toString())))
        Assert.Equal({"rdp Group=Web & DB IP=127.0.0.1 Port=3389",
                      "web Group=g IP=127.0.0.2 Port=8443",
                      "vnc Group=g IP=127.0.0.3 Port=5900",
                      "rdp2 Group=g IP=127.0.0.4 Port=3390",
                      "web2 Group=g IP=127.0.0.5 Port=80"}, found.ToArray())
        ' A Name tag outside a Connection block finds no current item. Import replaces the
        ' resulting error with its own general message.
        Dim broken As Exception = Assert.ThrowsAny(Of Exception)(Function() New SaveLoad().Import(Temp("<Name>x</Name>")))
        Assert.Equal("Unable to import this file", broken.Message)
    End Sub

    <Fact>
    Public Sub PortCheckRefusesBadInput()
        Dim pc As New PortCheck
        ' Each value below is expected to be refused by its setter with ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() pc.IPString = "1.2.3.256")
        Assert.Throws(Of ArgumentException)(Sub() pc.IPString = "1.2.3.4.5")
        Assert.Throws(Of ArgumentException)(Sub() pc.Port = 0)
        Assert.Throws(Of ArgumentException)(Sub() pc.Port = 65536)
        Assert.Throws(Of ArgumentException)(Sub() pc.Name = New String("n"c, 256))
        Assert.Throws(Of ArgumentException)(Sub() pc.Group = New String("g"c, 51))
    End Sub

    <Fact>
    Public Sub SorterComparesNumbersDatesAndText()
        ' Column 0 is left empty, so each comparison can only depend on column 1.
        Dim cell As Func(Of String, ListViewItem) = Function(text) New ListViewItem({"", text})
        Dim up As New ListViewSorter(1, MainForm.MySortOrder.Ascending)
        ' As numbers 80 comes before 443, although as text "80" sorts after "443".
        Assert.True(up.Compare(cell("80"), cell("443")) < 0)
        ' Both dates are formatted with the current culture. The earlier date is expected first.
        Assert.True(up.Compare(cell(New Date(2025, 12, 31).ToString()), cell(New Date(2026, 1, 1).ToString())) < 0)
        ' Plain text falls back to alphabetical order.
        Assert.True(up.Compare(cell("beta"), cell("alpha")) > 0)
        ' Descending reverses the sign of the same comparison.
        Assert.True(New ListViewSorter(1, MainForm.MySortOrder.Descending).Compare(cell("80"), cell("443")) > 0)
    End Sub
End Class
