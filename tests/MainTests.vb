''' <summary>
''' Drives the real main window: settings typed in, Start clicked, messages pumped until the
''' reading ends. Needs an X display, and the UDP tests a network namespace of their own: both
''' come from tests/run.sh.
''' </summary>
Public Class MainTests

    ''' <summary>
    ''' Searches the whole control tree, nested containers included, and casts the first match; a
    ''' wrong name fails with an index error.
    ''' </summary>
    Private Function Ctl(Of T As Control)(ByVal Form As Main, ByVal Name As String) As T
        Return CType(Form.Controls.Find(Name, True)(0), T)
    End Function

    Private Function Text(ByVal Form As Main, ByVal Name As String) As String
        Return Ctl(Of Control)(Form, Name).Text
    End Function

    Private Function Row(ByVal Form As Main, ByVal PID As String) As DataGridViewRow
        ' PID cells hold text such as "0x0101 - 257"; Single fails the test if that PID has no row
        ' or has more than one.
        Return Ctl(Of DataGridView)(Form, "dgvPIDS").Rows.Cast(Of DataGridViewRow).Single(Function(R) CStr(R.Cells("PID").Value) = PID)
    End Function

    ''' <summary>
    ''' The test thread never calls Application.Run, so timers and posted updates only run inside
    ''' this DoEvents loop. Done is checked before the deadline.
    ''' </summary>
    Private Sub Pump(ByVal Done As Func(Of Boolean), Optional ByVal Seconds As Integer = 60)
        Dim Limit As DateTime = DateTime.Now.AddSeconds(Seconds)
        Do Until Done()
            Assert.True(DateTime.Now < Limit, "timed out")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Private Sub Click(ByVal Form As Main)
        Ctl(Of Button)(Form, "btStartStop").PerformClick()
    End Sub

    Private Sub WaitStopped(ByVal Form As Main)
        Pump(Function() Text(Form, "btStartStop") = "Start")
    End Sub

    ''' <summary>
    ''' Shows Main, lets Setup fill its controls, and clicks Start.
    ''' </summary>
    Private Function Start(ByVal Setup As Action(Of Main)) As Main
        ' Installed before Main exists, so that whatever the form posts through the current
        ' SynchronizationContext runs on this thread's message loop, which Pump drives.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Dim Form As New Main
        Form.Show()
        ' Setup runs after Show, on controls that already exist, and before the click that reads
        ' them.
        Setup(Form)
        Click(Form)
        Return Form
    End Function

    Private Function RunFile(ByVal Path As String, Optional ByVal Setup As Action(Of Main) = Nothing) As Main
        Dim Form As Main = Start(Sub(F)
                                     Ctl(Of RadioButton)(F, "rbInputFile").Checked = True
                                     Ctl(Of TextBox)(F, "tbFileName").Text = Path
                                     If Setup IsNot Nothing Then Setup(F)
                                 End Sub)
        ' A file reading stops on its own at the end of the file, so the run is complete when this
        ' returns.
        WaitStopped(Form)
        Return Form
    End Function

    Private Function TempFolder() As String
        ' The GUID gives each call its own empty folder, so dump files from one run never mix with
        ' another's.
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "mpegts-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' PAT, five stray bytes, PMT, a video PES start and a null packet.
    ''' </summary>
    Private Function SmallFile() As String
        Dim Path As String = IO.Path.Combine(TempFolder, "in.ts")
        ' The five zero bytes between PAT and PMT force one resynchronization; the file is 4 × 188
        ' + 5 = 757 bytes.
        IO.File.WriteAllBytes(Path, PAT.Concat(New Byte(4) {}).Concat(PMT).Concat(PES).Concat(NullPacket).ToArray)
        Return Path
    End Function

    <Fact>
    Public Sub FileRunFillsStatisticsPIDsAndPSI()
        Using Form As Main = RunFile(SmallFile)
            Assert.Contains("TS read packets      : 4", Text(Form, "tbRTPStats"))
            Assert.Contains("TS resynchronization : 1", Text(Form, "tbRTPStats"))
            Assert.Contains("Number of PIDs      : 4", Text(Form, "tbTSStats"))
            Assert.Contains("Unscrambled packets : 4", Text(Form, "tbTSStats"))
            Assert.Contains("INFO: Adding new PID=8191", Text(Form, "tbMessagesTS"))
            For Each Expected As String() In {({"0x0000 - 0", "PSI", "Program Association Table (PAT)"}),
                                              ({"0x0100 - 256", "PSI", "Program Map Table (PMT)"}),
                                              ({"0x0101 - 257", "PES", "Stream ID=0xE0 (Video stream number #0)"}),
                                              ({"0x1FFF - 8191", "NUL", "Nul packet"})}
                ' Each triple is the PID cell text, the Type and the Description; 0x101 is
                ' described from the stream_id E0 in its PES start.
                Assert.Equal(Expected(1), Row(Form, Expected(0)).Cells("Type").Value)
                Assert.Equal(Expected(2), Row(Form, Expected(0)).Cells("Description").Value)
            Next
            Assert.Contains("program_number=1 for program_map_PID=256", Text(Form, "tbMessagesPAT"))
            Assert.Contains("PCR_PID             = 257", Text(Form, "tbMessagesPMT"))
        End Using
    End Sub

    <Fact>
    Public Sub FileRunRefreshesWhileNewPIDsArrive()
        ' 8144 PIDs appear one by one, 10 null packets apart, so the timer refreshes the PIDs
        ' table while the reader is still adding to it.
        Dim Path As String = IO.Path.Combine(TempFolder, "pids.ts")
        Using Stream As New IO.FileStream(Path, IO.FileMode.Create)
            ' 0x20 to 0x1FEF is 8144 PIDs, and the null PID brings the total to 8145; the file is
            ' 8144 × 11 × 188 = 16,841,792 bytes.
            For PID As Integer = &H20 To &H1FEF
                Stream.Write(Pkt(PID, 0), 0, 188)
                For i As Integer = 1 To 10 : Stream.Write(NullPacket, 0, 188) : Next
            Next
        End Using
        Using Form As Main = RunFile(Path)
            Assert.Contains("Number of PIDs      : 8145", Text(Form, "tbTSStats"))
        End Using
    End Sub

    <Fact>
    Public Sub PauseKeepsPIDsAndMessagesButUpdatesStatistics()
        Using Form As Main = RunFile(SmallFile, Sub(F) Ctl(Of CheckBox)(F, "cbPause").Checked = True)
            Assert.Contains("Received packets    : 4", Text(Form, "tbTSStats"))
            Assert.Equal(0, Ctl(Of DataGridView)(Form, "dgvPIDS").Rows.Count)
            Assert.Equal("", Text(Form, "tbMessagesTS"))
        End Using
    End Sub

    <Fact>
    Public Sub DumpWritesOneFileOrRotatesEvery5Mo()
        Dim Input As String = IO.Path.Combine(TempFolder, "big.ts")
        Using Stream As New IO.FileStream(Input, IO.FileMode.Create)
            ' 60000 × 188 = 11,280,000 bytes, which is enough for three parts when rotating every
            ' 5 Mo.
            For i As Integer = 0 To 59999
                Stream.Write(Pkt(&H101, i Mod 16), 0, 188)
            Next
        End Using
        ' Each pair holds a dump-setting index and the number of files it must produce.
        For Each Setting As Integer() In {({1, 1}), ({6, 3})}
            Dim Folder As String = TempFolder()
            Using Form As Main = RunFile(Input, Sub(F)
                                                    Ctl(Of ComboBox)(F, "cbDumpSetting").SelectedIndex = Setting(0)
                                                    Ctl(Of TextBox)(F, "tbDumpFilename").Text = IO.Path.Combine(Folder, "Capture.TS")
                                                End Sub)
                Assert.Contains("Files written : " & Setting(1), Text(Form, "tbDumpStats"))
            End Using
            ' The pattern is matched as written, so on the case-sensitive Linux file system the
            ' parts must be named in this lower-case form, not as Capture.TS.
            Dim Files() As String = IO.Directory.GetFiles(Folder, "capture-*.ts")
            Assert.Equal(Setting(1), Files.Length)
            ' The parts together hold every input byte, so rotation neither drops nor repeats
            ' data.
            Assert.Equal(New IO.FileInfo(Input).Length, Files.Sum(Function(F) New IO.FileInfo(F).Length))
        Next
    End Sub

    ''' <summary>
    ''' Starts a UDP reading of Group:Port, sends the datagrams once the socket is bound, waits
    ''' until all are counted and clicks Stop.
    ''' </summary>
    Private Function RunUDP(ByVal RTP As Boolean, ByVal Port As Integer, ByVal Datagrams As List(Of Byte())) As Main
        ' /proc/net/dev has two header lines plus one line per interface, so three lines mean
        ' loopback alone, as in a fresh network namespace.
        Assert.True(IO.File.ReadAllLines("/proc/net/dev").Length = 3, "Multicast is sent only inside the test network namespace: run tests/run.sh")
        Dim Form As Main = Start(Sub(F)
                                     Ctl(Of RadioButton)(F, "rbInputMulticast").Checked = True
                                     Ctl(Of RadioButton)(F, If(RTP, "rbRTP", "rbRAW")).Checked = True
                                     Ctl(Of TextBox)(F, "tbAddress").Text = "239.255.0.1"
                                     Ctl(Of TextBox)(F, "tbPort").Text = Port.ToString
                                 End Sub)
        ' The one-second wait lets the reader bind and join the group first; multicast sent before
        ' that would not be delivered.
        Dim Limit As DateTime = DateTime.Now.AddSeconds(1)
        Pump(Function() DateTime.Now > Limit)
        Using Sender As New Sockets.UdpClient
            For Each Datagram As Byte() In Datagrams
                Sender.Send(Datagram, Datagram.Length, New IPEndPoint(IPAddress.Parse("239.255.0.1"), Port))
            Next
        End Using
        ' The UDP count includes bad datagrams, so Stop is clicked only once all of them have
        ' arrived.
        Pump(Function() Text(Form, "tbRTPStats").Contains("UDP read packets : " & Datagrams.Count))
        Click(Form)
        WaitStopped(Form)
        Return Form
    End Function

    <Fact>
    Public Sub UDPRawCountsDatagramsBadLengthAndFrequency()
        Dim Datagrams As New List(Of Byte())
        For d As Integer = 0 To 2
            ' Three datagrams of 7 packets (1316 bytes each); CC runs 0 to 20 mod 16 across them,
            ' so continuity holds.
            Datagrams.Add(Enumerable.Range(d * 7, 7).SelectMany(Function(i) Pkt(&H101, i Mod 16)).ToArray)
        Next
        ' 100 bytes is not a multiple of 188, which makes this the bad-length case.
        Datagrams.Add(New Byte(99) {})
        Using Form As Main = RunUDP(False, 5000, Datagrams)
            Assert.Contains("UDP bad length   : 1", Text(Form, "tbRTPStats"))
            Assert.Contains("Received packets    : 21", Text(Form, "tbTSStats"))
            ' No packet came since the previous refresh: the PID went silent.
            Assert.Equal("0", Row(Form, "0x0101 - 257").Cells("Frequency").Value)
            Assert.Equal(Color.MistyRose, Row(Form, "0x0101 - 257").DefaultCellStyle.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub UDPRTPCountsSequenceGapsAndBadHeaders()
        Dim Datagrams As New List(Of Byte())
        Dim CC As Integer = 0
        ' 65535 to 0 is the wrap and not a gap, 1 to 3 is the one out-of-order step, and 4 follows
        ' 3 across the foreign datagram.
        For Each Sequence As Integer In {65534, 65535, 0, 1, 3, -1, 4}
            ' -1 is a foreign datagram with payload type 96, outside the stream's sequence.
            Dim Header() As Byte = {&H80, CByte(If(Sequence < 0, 96, 33)), CByte((Sequence And &HFFFF) >> 8), CByte(Sequence And &HFF), 0, 0, 0, 0, 0, 0, 0, 0}
            Datagrams.Add(Header.Concat(Pkt(&H101, CC)).ToArray)
            CC += 1
        Next
        Using Form As Main = RunUDP(True, 5002, Datagrams)
            Assert.Contains("RTP out of order : 1", Text(Form, "tbRTPStats"))
            Assert.Contains("RTP bad header   : 1", Text(Form, "tbRTPStats"))
            ' All seven packets reach the analyzer, including the foreign datagram's, and CC 0 to
            ' 6 keeps continuity.
            Assert.Contains("Received packets    : 7", Text(Form, "tbTSStats"))
        End Using
    End Sub

End Class
