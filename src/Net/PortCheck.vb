' Holds one host and TCP port to probe, checks each value as it is set, and tests reachability
' with a blocking connect. The IP and Port setters each rebuild the endpoint when the other value
' is already present, so they can be set in either order. The endpoint exists only once both are
' set. TestSync uses that endpoint, stores the result that Success returns, and raises Completed.
Imports System.Net.Sockets
Imports System.Net
Imports System.Text.RegularExpressions

Namespace Net
Public Class PortCheck
    Private sName As String
    Private oIP As IPAddress
    Private iPort As Integer
    Private oTarget As IPEndPoint
    Private sGroup As String
    Private bOpen As Boolean

    Public ReadOnly Property Success() As Boolean
        Get
            Return bOpen
        End Get
    End Property

    Public Property Name() As String
        Get
            Return sName
        End Get
        Set(value As String)
            If value.Length > 255 Then Throw New ArgumentException("Name must be less than 255 chars")
            sName = value
        End Set
    End Property

    Public Property IP() As IPAddress
        Get
            Return oIP
        End Get
        Set(value As IPAddress)
            If iPort > 0 Then
                oTarget = New IPEndPoint(value, iPort)
            End If
            oIP = value
        End Set
    End Property

    Public Property IPString() As String
        Get
            If oIP Is Nothing Then Return Nothing
            Return oIP.ToString
        End Get
        Set(value As String)
            If IsNumericIP(value) = False Then Throw New ArgumentException("Invalid IP address")
            Dim sArr As String() = value.Split("."c)
            Dim btArr(3) As Byte
            For idx As Integer = 0 To btArr.Length - 1
                If CInt(sArr(idx)) > 255 Then Throw New ArgumentException("Invalid IP Address")
                btArr(idx) = Byte.Parse(sArr(idx))
            Next
            Me.IP = New IPAddress(btArr)
        End Set
    End Property

    Public Property Port() As Integer
        Get
            Return iPort
        End Get
        Set(value As Integer)
            ' Accepted range is 1 to 65535.
            If value < 1 Or value > 65535 Then Throw New ArgumentException("Invalid Port")
            iPort = value
            If Not oIP Is Nothing Then
                oTarget = New IPEndPoint(oIP, value)
            End If
        End Set
    End Property

    Public Property Group() As String
        Get
            Return sGroup
        End Get
        Set(value As String)
            If value.Length > 50 Then Throw New ArgumentException("Group length must be shorter than 17 chars")
            sGroup = value
        End Set
    End Property

    Public Property Tested() As Boolean

    Public Property Enabled() As Boolean

    Public Sub TestSync()
        ' Tested is set before connecting. Any failure to connect, a missing address or port
        ' included, reports the port as closed.
        Tested = True
        Dim cli As New TcpClient
        Try
            ' Connect blocks the calling thread until it succeeds or fails. Completed is then
            ' raised on that same thread, and Finally closes the client in both cases.
            cli.Connect(oTarget)
            bOpen = True
        Catch ex As Exception
            bOpen = False
        Finally
            cli.Close()
            cli = Nothing
        End Try
        RaiseEvent Completed(Me, bOpen)
    End Sub

    Public Event Completed(sender As PortCheck, result As Boolean)

    Public Shared Function IsNumericIP(ByVal text As String) As Boolean
        Dim rx As New System.Text.RegularExpressions.Regex("^\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}$")
        Return rx.IsMatch(text)
    End Function

    ''' <summary>
    ''' The port part is checked only for one to five digits, not for its range.
    ''' </summary>
    Public Shared Function IsNumericIPwithPort(ByVal text As String) As Boolean
        Dim rx As New System.Text.RegularExpressions.Regex("^\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}:\d{1,5}$")
        Return rx.IsMatch(text)
    End Function

    Public Shared Function StripHttp(ByVal text As String) As String
        Dim txt As String = text
        txt = txt.Replace("https://", "")
        txt = txt.Replace("http://", "")
        Dim ix As Integer = txt.IndexOf("/")
        If ix > -1 Then
            txt = txt.Substring(0, ix)
        End If
        Return txt
    End Function
End Class
End Namespace
