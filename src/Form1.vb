Imports Impinj.OctaneSdk
Imports System.IO
Public Class Form1
    Public Delegate Sub UpdateGridCallback(ByVal [text] As String)
    Private reader As New ImpinjReader()
    Public readerip As String
    Public TxPower As Integer
    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        StopRead()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Using ipset As StreamReader = New StreamReader("Reader.ini")
            Me.readerip = ipset.ReadLine()
            Me.TxPower = Convert.ToInt32(ipset.ReadLine())
        End Using
        Me.Timer1.Enabled = True
        StartRead()
        If reader.IsConnected Then
            Me.Panel1.BackColor = Color.Green
        Else
            Me.Panel1.BackColor = Color.Red
        End If
    End Sub
    Private Sub StartRead()
        Try
            reader.ConnectTimeout = 1000
            reader.Connect(readerip)
            Dim settings As Settings = reader.QueryDefaultSettings()
            'Tell the reader to include the antenna number and timestamp in each tag report
            settings.Report.IncludeAntennaPortNumber = True
            settings.Report.IncludeLastSeenTime = True
            settings.ReaderMode = ReaderMode.AutoSetDenseReader
            settings.SearchMode = SearchMode.DualTarget
            settings.Session = 2
            'Enable all four antennas
            settings.Antennas.EnableAll()
            'Set the RF transmit power and high sensitivity
            settings.Antennas.GetAntenna(1).MaxRxSensitivity = True
            settings.Antennas.GetAntenna(1).TxPowerInDbm = Me.TxPower
            settings.Antennas.GetAntenna(2).TxPowerInDbm = Me.TxPower
            settings.Antennas.GetAntenna(3).TxPowerInDbm = Me.TxPower
            settings.Antennas.GetAntenna(4).TxPowerInDbm = Me.TxPower

            'Enable keepalives
            settings.Keepalives.Enabled = True
            ' With reports every 3000 ms and a threshold of 5, the link is reported down after
            ' about 15 seconds of silence.
            settings.Keepalives.PeriodInMs = 3000
            'Tell the reader to enter link monitor mode
            'if it doesn't hear five keepalives in a row.
            settings.Keepalives.EnableLinkMonitorMode = True
            settings.Keepalives.LinkDownThreshold = 5
            ' Specify a handler to receive the link down notification
            AddHandler reader.ConnectionLost, AddressOf ConnectionLost

            'apply the new settings to the reader
            reader.ApplySettings(settings)
            AddHandler reader.TagsReported, AddressOf OnTagsReported
            reader.Start()
        Catch ex As Exception
            ' A red panel is what makes Timer1 retry the connection, so a link whose settings or
            ' start failed is dropped to keep it red.
            Me.Panel1.BackColor = Color.Red
            reader.Disconnect()
        End Try
    End Sub
    Private Sub OnTagsReported(ByVal sender As ImpinjReader, ByVal report As TagReport)
        ' This event handler is called asynchronously 
        ' when tag reports are available. 
        ' Loop through each tag in the report 
        ' and show the data.  
        For Each tag As Tag In report
            Dim id As String = tag.Epc.ToHexString()
            AppendToGrid(id)

        Next
    End Sub
    Private Sub AppendToGrid(ByVal msg As String)
        ' If this call came from a thread other than the one used to
        ' create the control, the InvokeRequired property will return
        ' true. In this case, BeginInvoke() a delegate to make the call
        ' on the control's thread.

        If Me.InvokeRequired Then
            ' Tag reports arrive off the UI thread, so the grid update is queued to the thread
            ' that owns the grid.
            grid.BeginInvoke(New UpdateGridCallback(AddressOf OnUpdateGrid), msg)
        Else
            OnUpdateGrid(msg)
        End If
    End Sub
    Private Sub OnUpdateGrid(ByVal msg As String)
        msg = ToChar(msg)
        Dim IsExist As Boolean = False
        If grid.Rows.Count > 1 Then
            ' The grid's last row is the empty new-row line, so only rows 0 to Count - 2 hold
            ' reads.
            For i As Integer = 0 To grid.Rows.Count - 2
                If msg = grid.Rows(i).Cells(0).Value Then
                    ' Cell 1 holds the text written below and is parsed back here. If a row was
                    ' stamped 10:00:00, a read at 10:00:03 gives 3 and is ignored, and a read at
                    ' 10:00:05 gives 5 and is listed.
                    Dim diff As Long = DateDiff(DateInterval.Second, Convert.ToDateTime(grid.Rows(i).Cells(1).Value), Date.Now)
                    If diff < 5 Then
                        IsExist = True
                    End If
                End If
            Next
        End If
        If IsExist = True Then
            Exit Sub
        End If

        If IsIssued(msg) = False Then
            ' The GPO stays on until Timer2 fires 2000 ms later. A dropped link still lists the read.
            Try
                reader.SetGpo(1, True)
            Catch ex As Exception
            End Try

            Me.Timer2.Enabled = True
            grid.Rows.Insert(0)
            grid.Rows(0).Cells(0).Value = msg
            grid.Rows(0).Cells(1).Value = Date.Now.ToString("yyyy/MM/dd HH:mm:ss")
            ' This keeps at most 50 reads. After the 51st insert, the oldest row sits at Count -
            ' 2, just above the new-row line.
            If grid.Rows.Count - 1 > 50 Then
                grid.Rows.RemoveAt(grid.Rows.Count - 2)
            End If
        End If

    End Sub
    Private Sub StopRead()
        reader.Stop()
        reader.Disconnect()
    End Sub
    Private Sub ConnectionLost(ByVal reader As ImpinjReader)
        ' The reader raises this on its own thread, so the panel is changed on the form's thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of ImpinjReader)(AddressOf ConnectionLost), reader)
        Else
            Me.Panel1.BackColor = Color.Red
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Every 2000 ms, reconnection is tried only while the panel is red.
        If Me.Panel1.BackColor = Color.Red Then
            StartRead()
            If reader.IsConnected Then
                Me.Panel1.BackColor = Color.Green
            Else
                Me.Panel1.BackColor = Color.Red
            End If
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Disabling the timer first makes each alarm pulse fire only once.
        Me.Timer2.Enabled = False

        ' Errors are swallowed so that a dropped link does not stop the tick.
        Try
            reader.SetGpo(1, False)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub notifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles notifyIcon1.MouseDoubleClick
        If Me.WindowState = FormWindowState.Normal Then
            Me.WindowState = FormWindowState.Minimized
        End If
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        MessageBox.Show(Chr(Convert.ToInt32("31", 16)))
    End Sub
    ''' <summary>
    ''' Takes the first 24 hex digits as 12 byte pairs, skips "00" pairs and puts each character in
    ''' front of the previous ones, so the byte order is reversed. For example, "4142" followed by
    ''' zeros gives "BA". An id shorter than 24 characters makes Substring throw.
    ''' </summary>
    Private Function ToChar(ByRef id As String) As String
        Dim tid As String = ""
        Dim charid As String
        For i As Integer = 0 To 23 Step 2
            charid = id.Substring(i, 2)
            If charid <> "00" Then
                tid = Chr(Convert.ToInt32(charid, 16)) & tid
            End If
        Next
        Return tid
    End Function
    Private Function IsIssued(ByRef AccnNo As String) As Boolean
        Return False
    End Function
End Class
