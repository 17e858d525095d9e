' Reads and writes the server list as INI-style text, with a bracketed header for each server
' followed by Name=Value lines. In memory this is a FileStructure of FileItem sections. Save
' builds that structure from a ListView and writes it out, and Load parses the file back into the
' same shape. Import builds the same shape from a connection file that has one XML-style tag per
' line, turning host, port and connection type into IP and Port entries. File errors come out as
' FileFormatexception.
Imports System.IO
Imports System.Runtime.CompilerServices
Namespace File
#Region "File Control Class"
Public Class SaveLoad
    ''' <summary>
    ''' Every path is built as sDirectory &amp; "\" &amp; sFileName. New sets them to the startup
    ''' folder and servers.ini.
    ''' </summary>
    Private sDirectory As String
    Private sFileName As String
    ''' <summary>
    ''' Pairs of (encoded, decoded) text that GetInnerTag replaces in tag values.
    ''' </summary>
    Private Shared EncChar(,) As String = {{"&amp;", "&"}}
    Public Property SaveLocation As String
        Get
            Return sDirectory
        End Get
        Set(value As String)
            ' A folder that does not exist throws ArgumentException and keeps the old value.
            ' FileName has no such check.
            If Not New IO.DirectoryInfo(value).Exists Then
                Throw New ArgumentException("Directory Doesn't exisit")
            End If
            sDirectory = value
        End Set
    End Property
    Public Property FileName As String
        Get
            Return sFileName
        End Get
        Set(value As String)
            sFileName = value
        End Set
    End Property
    Public ReadOnly Property ConfigFileValid As Boolean
        Get
            ' Checks only that the file exists, not what it contains.
            Return IO.File.Exists(sDirectory & "\" & sFileName)
        End Get
    End Property
    Public Sub New()
        sDirectory = Application.StartupPath
        sFileName = "servers.ini"
    End Sub
    ''' <summary>
    ''' Generates and saves Config file using ListView
    ''' </summary>
    ''' <param name="Display">Collection of servers</param>
    Public Sub Save(ByVal Display As ListView)
        Dim NewStructure As New FileStructure
        For Each item As ListViewItem In Display.Items
            Dim i As New FileItem
            i.Header = item.Text
            i.Items.Add(New Item("Enabled", CStr(item.Checked)))
            ' SubItems includes the item's own text as its first entry, so the header text is also
            ' written out as an entry.
            For Each sub_item In item.SubItems
                Dim j As New Item
                j.Name = sub_item.Name
                j.Value = sub_item.Text
                i.Items.Add(j)
            Next
            NewStructure.Items.Add(i)
        Next
        Dim Out As StreamWriter = Nothing
        Try
            ' This StreamWriter constructor creates the file or overwrites an existing one.
            Out = New StreamWriter(sDirectory & "\" & sFileName)
            Out.Write(NewStructure.toString)
        Catch serr As IOException
            ' Only IOException is wrapped. Other exceptions pass up unchanged.
            Throw New FileFormatexception("Failed saving config file; error: """ & serr.Message & """")
        Finally
            If Not Out Is Nothing Then
                Out.Close()
                Out.Dispose()
            End If
            Out = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Load config file
    ''' </summary>
    ''' <returns>File Structure</returns>
    ''' <remarks>Reads the config file into a file structure</remarks>
    Public Function Load() As FileStructure
        Dim In_file As StreamReader = Nothing
        Dim NewStructure As New FileStructure
        Try
            In_file = New StreamReader(sDirectory & "\" & sFileName)
            Dim Line As String
            Dim CurrentItem As FileItem = Nothing
            While Not In_file.EndOfStream
                ' Lines are trimmed, so indented headers and entries are accepted and trailing
                ' spaces never reach a value.
                Line = In_file.ReadLine.Trim
                Select Case Line
                    Case ""
                        ' Blank lines
                    Case Else
                        If Line.StartsWith("#") Then
                            ' Comment lines, "#" alone or "# note"
                        ElseIf Line.StartsWith("[") And Line.EndsWith("]") Then
                            ' The header is the text between the brackets, so "[Web]" gives "Web"
                            ' and "[]" gives an empty header.
                            CurrentItem = New FileItem(Line.Substring(1, Line.Length - 2))
                            NewStructure.Items.Add(CurrentItem)
                        Else
                            ' An entry line before any header is rejected.
                            If CurrentItem Is Nothing Then
                                Throw New FileFormatexception("Item before header at """ & Line & """")
                            End If
                            ' "Port=80" gives Port and 80, with no trimming around "=". Only the
                            ' first "=" splits, so "Group=a=b" gives Group and a=b.
                            Dim parts() As String = Line.Split("=".ToCharArray, 2)
                            ' A line with no "=", such as "Port80", splits into a single part and
                            ' is rejected.
                            If parts.Length <> 2 Then
                                Throw New FileFormatexception("Invalid line """ & Line & """")
                            End If
                            CurrentItem.Items.Add(New Item(parts(0), parts(1)))
                        End If
                End Select
            End While
        Catch serr As IOException
            ' A missing file or folder throws an IOException subtype and is wrapped here. The
            ' FileFormatexceptions thrown above are not IOExceptions, so they pass through
            ' unchanged.
            Throw New FileFormatexception("Failed loading config file; error: """ & serr.Message & """")
        Finally
            If Not In_file Is Nothing Then
                In_file.Close()
                In_file.Dispose()
            End If
            In_file = Nothing
        End Try
        Return NewStructure
    End Function
    ''' <summary>
    ''' Expects each tag on its own line. GetTag reads the tag name and GetInnerTag reads the value.
    ''' </summary>
    Public Function Import(ByVal Filename As String) As FileStructure
        Dim In_file As StreamReader = Nothing
        Dim NewStructure As New FileStructure
        Dim CurrentItem As FileItem = Nothing
        Try
            In_file = New StreamReader(Filename)
            Dim Line As String = ""
            Dim sFullhost As String
            Dim sTesthost() As String
            Dim sTag As String
            Dim sValue As String
            While Not In_file.EndOfStream
                Line = In_file.ReadLine
                sTag = GetTag(Line)
                ' Each Connection starts a new item with Enabled=True. The item joins the result
                ' only at /Connection, so a final connection that is never closed is dropped.
                If sTag = "Connection" Then
                    CurrentItem = New FileItem
                    CurrentItem.Items.Add(New Item("Enabled", CStr(True)))
                ElseIf sTag = "/Connection" Then
                    NewStructure.Items.Add(CurrentItem)
                ElseIf sTag = "Name" Then
                    ' A value tag before any Connection tag finds CurrentItem set to Nothing. The
                    ' resulting exception ends up in the Catch below.
                    CurrentItem.Header = GetInnerTag(Line)
                ElseIf sTag = "Group" Then
                    CurrentItem.Items.Add(New Item("Group", GetInnerTag(Line)))
                ElseIf sTag = "Url" Or sTag = "Host" Then
                    sValue = GetInnerTag(Line)
                    If Net.PortCheck.IsNumericIP(sValue) Then
                        CurrentItem.Items.Add(New Item("IP", sValue))
                    ElseIf Net.PortCheck.IsNumericIPwithPort(sValue) Then
                        ' Add IP
                        sTesthost = sValue.Split(":")
                        CurrentItem.Items.Add(New Item("IP", sTesthost(0)))
                        ' Add Port
                        FindOrAddPort(CurrentItem, sTesthost(1), True)
                    Else
                        CurrentItem.Items.Add(New Item("IP", "0.0.0.0"))
                    End If
                ElseIf sTag = "ConnectionType" Then ' Default ports
                    sValue = GetInnerTag(Line)
                    ' Default ports only fill in a missing Port, because overwrite is False. A
                    ' port from Host, Url or WebBrowserUrl therefore wins whichever order the tags
                    ' come in. Any other connection type adds no port.
                    Select Case sValue
                        Case "RDPConfigured"
                            FindOrAddPort(CurrentItem, "3389", False)
                        Case "WebBrowser"
                            FindOrAddPort(CurrentItem, "80", False)
                        Case "vnc"
                            FindOrAddPort(CurrentItem, "5900", False)
                    End Select
                ElseIf sTag = "WebBrowserUrl" Then
                    sFullhost = Net.PortCheck.StripHttp(GetInnerTag(Line))
                    sTesthost = sFullhost.Split(":")
                    ' After StripHttp, "host:8443" splits into two parts and sets Port to 8443. A
                    ' value with no colon leaves Port unchanged.
                    If sTesthost.Length = 2 Then
                        FindOrAddPort(CurrentItem, sTesthost(1), True)
                    End If
                End If
            End While
        Catch ex As Exception
            ' Every failure, whether file, null or parse, is rethrown with the same text, and the
            ' original exception is not attached.
            Throw New FileFormatexception("Unable to import this file")
        Finally
            If Not In_file Is Nothing Then
                In_file.Close()
                In_file.Dispose()
                In_file = Nothing
            End If
        End Try
        Return NewStructure
    End Function
    Private Sub FindOrAddPort(ByVal header As FileItem, ByVal port As String, ByVal overwrite As Boolean)
        ' Only the first Port entry is considered. With overwrite False, an existing value is
        ' kept.
        Dim tmp As ServerUp.File.Item = header.Items.Find(Function(x) x.Name = "Port")
        If tmp Is Nothing Then
            header.Items.Add(New Item("Port", port))
        ElseIf overwrite Then
            tmp.Value = port
        End If
    End Sub
    ''' <summary>
    ''' Returns the text between the first "&lt;" and the first "&gt;". For example, "
    ''' &lt;Name&gt;srv&lt;/Name&gt;" gives "Name" and "&lt;/Connection&gt;" gives "/Connection".
    ''' </summary>
    Public Shared Function GetTag(ByVal line As String) As String
        Dim iStart As Integer = line.IndexOf("<") + 1
        Dim iEnd As Integer = line.IndexOf(">")
        If iStart > -1 And iEnd > -1 Then
            Return line.Substring(iStart, iEnd - iStart)
        Else
            Return Nothing
        End If
    End Function
    Public Shared Function GetInnerTag(ByVal line As String) As String
        ' Takes the text between the first ">" and the next "<", then decodes it using EncChar.
        ' For example, "<Group>A &amp; B</Group>" gives "A & B".
        Dim iStart As Integer = line.IndexOf(">") + 1
        Dim iEnd As Integer = line.IndexOf("<", iStart)
        If iStart > -1 And iEnd > -1 Then
            Dim sText As String = line.Substring(iStart, iEnd - iStart)
            For i As Integer = 0 To EncChar.GetLength(0) - 1
                sText = sText.Replace(EncChar(i, 0), EncChar(i, 1))
            Next
            Return sText
        Else
            Return Nothing
        End If
    End Function
End Class
#End Region
#Region "Exceptions"
Public Class FileFormatexception
    Inherits Exception
    Dim sMessage As String
    ''' <summary>
    ''' Overrides Exception.Message, so the text passed in is seen through any Exception reference.
    ''' </summary>
    Public Overrides ReadOnly Property Message As String
        Get
            Return sMessage
        End Get
    End Property
    ''' <summary>
    ''' The text is kept only in sMessage, not passed to the base constructor.
    ''' </summary>
    Public Sub New(ByVal Message As String)
        sMessage = Message
    End Sub
End Class
#End Region
End Namespace
