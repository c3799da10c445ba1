' Stand-in for the Impinj Octane SDK and for the RFID reader, a device: only the members that
' GateReader calls. It talks plain text lines over one TCP connection to the reader's port 5084;
' any line-based peer there (such as nc -lk 127.0.0.1 5084) plays the reader. Each line the peer
' sends while reading is started is one tag report of space-separated hex EPCs.

Public Enum ReaderMode
    AutoSetDenseReader
End Enum

Public Enum SearchMode
    DualTarget
End Enum

Public Class ReportConfig
    Public Property IncludeAntennaPortNumber As Boolean
    Public Property IncludeLastSeenTime As Boolean
End Class

Public Class AntennaConfig
    Friend PortNumber As Integer
    Friend IsEnabled As Boolean
    Public Property MaxRxSensitivity As Boolean
    Public Property TxPowerInDbm As Double
End Class

Public Class AntennaConfigGroup
    Friend ReadOnly Items As New List(Of AntennaConfig)

    Public Sub EnableAll()
        For Each antenna As AntennaConfig In Items
            antenna.IsEnabled = True
        Next
    End Sub

    Public Function GetAntenna(ByVal port As Integer) As AntennaConfig
        Return Items.Find(Function(a) a.PortNumber = port)
    End Function
End Class

Public Class KeepaliveConfig
    Public Property Enabled As Boolean
    Public Property PeriodInMs As Integer
    Public Property EnableLinkMonitorMode As Boolean
    Public Property LinkDownThreshold As Integer
End Class

Public Class Settings
    Public ReadOnly Property Report As New ReportConfig
    Public Property ReaderMode As ReaderMode
    Public Property SearchMode As SearchMode
    Public Property Session As Integer
    Public ReadOnly Property Antennas As New AntennaConfigGroup
    Public ReadOnly Property Keepalives As New KeepaliveConfig
End Class

Public Class TagData
    Private ReadOnly hex As String

    Friend Sub New(ByVal hex As String)
        Me.hex = hex.ToUpperInvariant()
    End Sub

    Public Function ToHexString() As String
        Return hex
    End Function
End Class

Public Class Tag
    Public Property Epc As TagData
End Class

Public Class TagReport
    Private ReadOnly tags As New List(Of Tag)

    Friend Sub New(ByVal line As String)
        For Each epc As String In line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            tags.Add(New Tag With {.Epc = New TagData(epc)})
        Next
    End Sub

    Public Function GetEnumerator() As List(Of Tag).Enumerator
        Return tags.GetEnumerator()
    End Function
End Class

Public Class ImpinjReader
    Private Const Port As Integer = 5084

    Public Event TagsReported(ByVal sender As ImpinjReader, ByVal report As TagReport)
    Public Event ConnectionLost(ByVal reader As ImpinjReader)

    Public Property ConnectTimeout As Integer = 5000
    ''' <summary>
    ''' IsConnected only checks that this field is set, so it stays True until Disconnect or the
    ''' listen thread clears it, even before any report arrives; the real SDK's flag tracks the LLRP
    ''' session with the reader.
    ''' </summary>
    Private client As TcpClient
    Private writer As StreamWriter
    Private reporting As Boolean

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return client IsNot Nothing
        End Get
    End Property

    Public Sub Connect(ByVal address As String)
        Disconnect()
        Dim link As New TcpClient()
        Try
            If Not link.ConnectAsync(address, Port).Wait(ConnectTimeout) Then
                Throw New TimeoutException("No answer from the reader at " & address)
            End If
        Catch
            link.Close()
            Throw
        End Try
        writer = New StreamWriter(link.GetStream()) With {.AutoFlush = True, .NewLine = vbLf}
        reporting = False
        client = link
        Dim lines As New StreamReader(link.GetStream())
        Dim listen As New Thread(Sub() ReadReports(link, lines)) With {.IsBackground = True}
        listen.Start()
    End Sub

    Private Sub ReadReports(ByVal link As TcpClient, ByVal lines As StreamReader)
        Try
            Dim line As String = lines.ReadLine()
            While line IsNot Nothing
                If reporting Then RaiseEvent TagsReported(Me, New TagReport(line))
                line = lines.ReadLine()
            End While
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        End Try
        ' Only a link that Disconnect did not close is lost.
        If Interlocked.CompareExchange(client, Nothing, link) Is link Then
            link.Close()
            RaiseEvent ConnectionLost(Me)
        End If
    End Sub

    ''' <summary>
    ''' Builds four antenna entries, ports 1 to 4, disabled and at 0 dBm, without talking to the
    ''' peer; the real SDK queries the connected reader for its default settings.
    ''' </summary>
    Public Function QueryDefaultSettings() As Settings
        Dim defaults As New Settings
        For port As Integer = 1 To 4
            defaults.Antennas.Items.Add(New AntennaConfig With {.PortNumber = port})
        Next
        Return defaults
    End Function

    Public Sub ApplySettings(ByVal settings As Settings)
        Dim line As String = String.Format("settings mode {0} search {1} session {2}", settings.ReaderMode, settings.SearchMode, settings.Session)
        For Each antenna As AntennaConfig In settings.Antennas.Items
            If antenna.IsEnabled Then
                ' Like the device, refuse a transmit power outside 10 to 32.5 dBm.
                If antenna.TxPowerInDbm < 10 OrElse antenna.TxPowerInDbm > 32.5 Then Throw New ArgumentOutOfRangeException("TxPowerInDbm")
                line &= String.Format(" antenna {0} {1} dBm", antenna.PortNumber, antenna.TxPowerInDbm)
            End If
        Next
        Send(line)
    End Sub

    Public Sub Start()
        Send("start")
        reporting = True
    End Sub

    Public Sub [Stop]()
        If Not IsConnected Then Return
        reporting = False
        Send("stop")
    End Sub

    Public Sub SetGpo(ByVal port As Integer, ByVal state As Boolean)
        Send(String.Format("gpo {0} {1}", port, If(state, "on", "off")))
    End Sub

    Public Sub Disconnect()
        Dim link As TcpClient = Interlocked.Exchange(client, Nothing)
        If link IsNot Nothing Then link.Close()
    End Sub

    Private Sub Send(ByVal line As String)
        If Not IsConnected Then Throw New InvalidOperationException("The reader is not connected.")
        writer.WriteLine(line)
    End Sub
End Class
