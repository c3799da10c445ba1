' Each test plays the reader on 127.0.0.1:5084 and drives the real Form1 through the reader stand-in.
' They share that port, so they stand in one class and run one at a time.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 5084)
    Private ReadOnly form As Form1
    Private link As TcpClient
    Private lines As StreamReader
    Private writer As StreamWriter

    Public Sub New()
        ' Written before Form1 is built, as a path relative to the working directory: the address
        ' to dial, then the power that reappears as "25 dBm" per antenna in the settings line.
        File.WriteAllLines("Reader.ini", {"127.0.0.1", "25"})
        form = New Form1()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        If link IsNot Nothing Then link.Close()
        listener.Stop()
    End Sub

    ' Pumps the form's messages until the condition holds, for five seconds at most.
    Private Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' DoEvents runs the form's queued messages on this test thread, so Invoke-marshalled work
        ' and form timers can progress while waiting; the condition is checked once more
        ' afterwards for the assert.
        While Not condition() AndAlso watch.ElapsedMilliseconds < 5000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(condition(), "timed out")
    End Sub

    Private Sub Accept()
        ' Accepting asynchronously lets WaitFor keep pumping the form's messages until the
        ' program's connection is taken.
        Dim pending As Task(Of TcpClient) = listener.AcceptTcpClientAsync()
        WaitFor(Function() pending.IsCompleted)
        link = pending.Result
        lines = New StreamReader(link.GetStream())
        writer = New StreamWriter(link.GetStream()) With {.AutoFlush = True}
    End Sub

    ' The next line that the program sent, or Nothing once it has closed the connection.
    Private Function NextLine() As String
        ' ReadLineAsync yields Nothing at end of stream, which CloseStopsAndDisconnects uses to
        ' see the socket closed.
        Dim pending As Task(Of String) = lines.ReadLineAsync()
        WaitFor(Function() pending.IsCompleted)
        Return pending.Result
    End Function

    Private Sub SkipTo(ByVal expected As String)
        Dim line As String = NextLine()
        ' Skips the settings line and anything else sent first; if the connection ends before
        ' expected arrives, line is Nothing and the assert fails.
        While line IsNot Nothing AndAlso line <> expected
            line = NextLine()
        End While
        Assert.Equal(expected, line)
    End Sub

    Private Sub StartConnected()
        listener.Start()
        form.Show()
        Accept()
        SkipTo("start")
    End Sub

    ' The EPC whose decoded accession number is accn: its characters reversed, padded with "00" pairs.
    Private Shared Function Epc(ByVal accn As String) As String
        ' Each character's code is prepended, so "142" gives bytes 31 34 32 as "323431",
        ' left-padded to "000000000000000000323431", the literal used below.
        Dim hex As String = ""
        For Each c As Char In accn
            hex = Convert.ToByte(c).ToString("X2") & hex
        Next
        Return hex.PadLeft(24, "0"c)
    End Function

    Private Function ListedAccns() As List(Of String)
        Dim listed As New List(Of String)
        ' Leaves out the grid's last row; a DataGridView that allows adding rows keeps its empty
        ' entry row last.
        For i As Integer = 0 To form.grid.Rows.Count - 2
            listed.Add(form.grid.Rows(i).Cells(0).Value)
        Next
        Return listed
    End Function

    <Fact>
    Public Sub StartConnectsAndAppliesReaderIniPower()
        listener.Start()
        form.Show()
        Assert.Equal(Color.Green, form.Panel1.BackColor)
        Accept()
        Assert.Equal("settings mode AutoSetDenseReader search DualTarget session 2 antenna 1 25 dBm antenna 2 25 dBm antenna 3 25 dBm antenna 4 25 dBm", NextLine())
    End Sub

    <Fact>
    Public Sub UnreachableReaderShowsRedUntilTimer1Reconnects()
        form.Show()
        Assert.Equal(Color.Red, form.Panel1.BackColor)
        listener.Start()
        WaitFor(Function() form.Panel1.BackColor = Color.Green)
    End Sub

    <Fact>
    Public Sub RefusedSettingsShowRedUntilTimer1Retries()
        File.WriteAllLines("Reader.ini", {"127.0.0.1", "40"})
        listener.Start()
        form.Show()
        Assert.Equal(Color.Red, form.Panel1.BackColor)
        Accept()
        Accept()
    End Sub

    <Fact>
    Public Sub LostLinkShowsRedThenReconnects()
        StartConnected()
        Dim offUiThread As Boolean = False
        AddHandler form.Panel1.BackColorChanged, Sub() offUiThread = offUiThread OrElse form.InvokeRequired
        link.Close()
        WaitFor(Function() form.Panel1.BackColor = Color.Red)
        Assert.False(offUiThread, "the panel was changed off the form's thread")
        Accept()
        WaitFor(Function() form.Panel1.BackColor = Color.Green)
    End Sub

    <Fact>
    Public Sub TagReadsAreListedNewestFirstOnceInFiveSeconds()
        StartConnected()
        ' One line is one report holding two EPCs, decoding to 142 and then 143; newest first puts
        ' 143 on top.
        writer.WriteLine("000000000000000000323431 000000000000000000333431")
        WaitFor(Function() ListedAccns().Count = 2)
        Assert.Equal({"143", "142"}, ListedAccns())
        Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d$", form.grid.Rows(0).Cells(1).Value)
        ' A repeat of 142 within five seconds must not be listed; 144 follows on the same
        ' connection, so once it shows, the repeat has been processed too.
        writer.WriteLine("000000000000000000323431")
        writer.WriteLine(Epc("144"))
        WaitFor(Function() ListedAccns().Count >= 3)
        Assert.Equal({"144", "143", "142"}, ListedAccns())
    End Sub

    <Fact>
    Public Sub ListedTagSwitchesTheAlarmOnForTwoSeconds()
        StartConnected()
        writer.WriteLine(Epc("142"))
        Assert.Equal("gpo 1 on", NextLine())
        ' Timed from reading "on", so the range allows slack around a two-second alarm.
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Assert.Equal("gpo 1 off", NextLine())
        Assert.InRange(watch.ElapsedMilliseconds, 1500, 3000)
    End Sub

    <Fact>
    Public Sub AtMostFiftyReadsStay()
        StartConnected()
        Dim epcs As New List(Of String)
        ' One report with 51 tags, "1" to "51"; with at most 50 kept, "1" drops out and "2" is
        ' oldest.
        For n As Integer = 1 To 51
            epcs.Add(Epc(n.ToString()))
        Next
        writer.WriteLine(String.Join(" ", epcs))
        WaitFor(Function() ListedAccns().Contains("51"))
        Assert.Equal(50, ListedAccns().Count)
        Assert.Equal("2", ListedAccns().Last())
    End Sub

    <Fact>
    Public Sub TrayIconDoubleClickRestoresTheWindow()
        form.Show()
        form.WindowState = FormWindowState.Minimized
        WaitFor(Function() form.WindowState = FormWindowState.Minimized)
        ' The handler is private, so it is called by reflection with a two-click left-button event
        ' instead of a real tray double-click.
        Dim handler As Reflection.MethodInfo = GetType(Form1).GetMethod("notifyIcon1_MouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        handler.Invoke(form, {form, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
        WaitFor(Function() form.WindowState = FormWindowState.Normal)
    End Sub

    <Fact>
    Public Sub CloseStopsAndDisconnects()
        StartConnected()
        form.Close()
        ' Closing sends "stop" before the socket closes, after which the next read gives Nothing.
        Assert.Equal("stop", NextLine())
        Assert.Null(NextLine())
    End Sub
End Class
