''' <summary>
''' Reads an MPEG transport stream from a file or from a UDP multicast group, which may carry raw
''' packets or packets wrapped in RTP. Each 188-byte packet goes to an AnalyzeTS instance, and the
''' packets can also be written to rolling dump files. Start builds a fresh analyzer and launches
''' bwReader; its DoWork loop raises the counters held in the shared fields at the bottom. The
''' UpdateStats timer reads those same fields on the UI thread and redraws the statistics, the PID
''' grid and the message boxes. Stop cancels the worker and, for UDP, closes the socket;
''' RunWorkerCompleted then restores the controls and draws one last refresh, and the dump files are
''' opened, rolled over and closed only from the worker through DumpStart, DumpSave and DumpStop.
''' </summary>
Public Class Main

#Region " TS Reader "

    ''' <summary>
    ''' Each tick redraws everything from the counters the worker has reached so far, so the display
    ''' trails the reader by at most one timer interval.
    ''' </summary>
    Private Sub UpdateStats_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateStats.Tick
        UpdateStatsNow()
    End Sub

    ''' <summary>
    ''' Rebuilds all four text boxes from scratch on every call, and rebuilds the PID grid too
    ''' unless Pause is checked. The worker keeps running while this reads its fields, so the
    ''' figures on one refresh can come from slightly different moments.
    ''' </summary>
    Private Sub UpdateStatsNow()

        Dim DataReceived As DataTable
        Dim DataRowReceived As DataRow
        Dim PIDKey As Integer
        Dim i As Integer

        ' Analyzer stays Nothing until Start is pressed for the first time, so before any run
        ' every box shows the placeholder text instead.
        If Not IsNothing(Analyzer) Then

            ' Stats TS
            tbTSStats.Text = ""
            tbTSStats.Text = tbTSStats.Text & "Number of PIDs      : " & Analyzer.TSPIDS.Count.ToString & vbCrLf
            tbTSStats.Text = tbTSStats.Text & "Received packets    : " & Analyzer.TSReceived.ToString & vbCrLf
            tbTSStats.Text = tbTSStats.Text & "Unscrambled packets : " & Analyzer.TSUnscrambled.ToString & vbCrLf
            tbTSStats.Text = tbTSStats.Text & "Scrambled packets   : " & Analyzer.TSScrambled.ToString & vbCrLf
            tbTSStats.Text = tbTSStats.Text & "Error packets       : " & Analyzer.TSError.ToString & vbCrLf

            ' Stats Input stream
            tbRTPStats.Text = ""
            ' StreamInput is 0 for a file and 1 for UDP multicast, as set by btStartStop_Click;
            ' the two branches show different counters.
            If StreamInput = 0 Then '---- FILE
                ' The estimate is the file length divided by 188. It can differ from the packets
                ' actually read, because resynchronisation skips bytes and a short trailing block
                ' is never counted.
                tbRTPStats.Text = tbRTPStats.Text & "TS estimated packets : " & Input_TSEstimatedSize.ToString & vbCrLf
                tbRTPStats.Text = tbRTPStats.Text & "TS read packets      : " & Input_TSPacketsReceived.ToString & vbCrLf
                tbRTPStats.Text = tbRTPStats.Text & "TS resynchronization : " & Input_BadLength.ToString & vbCrLf
            End If
            If StreamInput = 1 Then '---- UDP
                tbRTPStats.Text = tbRTPStats.Text & "UDP source       : " & Input_Source & vbCrLf
                tbRTPStats.Text = tbRTPStats.Text & "UDP read packets : " & Input_PacketsReceived.ToString & vbCrLf
                tbRTPStats.Text = tbRTPStats.Text & "UDP bad length   : " & Input_BadLength.ToString & vbCrLf
                ' Bandwidth is the number of TS packets since the previous refresh times 188 bytes
                ' times 8 bits, shown in millions of bits. For example, 1000 new packets give
                ' 1,504,000 bits, shown as "1.504", so the figure matches a per-second rate only
                ' if the timer ticks once a second.
                tbRTPStats.Text = tbRTPStats.Text & "TS bandwidth     : " & (((Input_TSPacketsReceived - Previous_Input_TSPacketsReceived) * 188 * 8) / 1000000).ToString("0.000") & " mbps" & vbCrLf
                ' The average number of TS packets carried by each datagram. For example, 7000 TS
                ' packets in 1000 datagrams gives "7.0".
                tbRTPStats.Text = tbRTPStats.Text & "TS per UDP ratio : " & (Input_TSPacketsReceived / Input_PacketsReceived).ToString("0.0") & vbCrLf
                If StreamType = 1 Then '---- RTP MODE
                    tbRTPStats.Text = tbRTPStats.Text & "RTP out of order : " & RTP_OutOfOrder.ToString & vbCrLf
                    tbRTPStats.Text = tbRTPStats.Text & "RTP bad header   : " & RTP_BadHeader.ToString & vbCrLf
                End If
            End If
            ' This must come after the bandwidth line, so that the next refresh measures only the
            ' packets that arrive from now on.
            Previous_Input_TSPacketsReceived = Input_TSPacketsReceived

            ' Stats Dump
            If DumpMode = 0 Then
                tbDumpStats.Text = "No dumping setup..."
            Else
                tbDumpStats.Text = ""
                tbDumpStats.Text = tbDumpStats.Text & "Files written : " & DumpFileNumber.ToString & vbCrLf
                ' Bytes in the current dump file shown in mebibytes. For example, 5,242,756 bytes
                ' divided by 1,048,576 gives "5.00".
                tbDumpStats.Text = tbDumpStats.Text & "File size     : " & (DumpSize / (1024 * 1024)).ToString("0.00") & " MB" & vbCrLf
                If Not IsNothing(DumpTime) Then tbDumpStats.Text = tbDumpStats.Text & "Time ellapsed : " & DateTime.Now.Subtract(DumpTime).TotalSeconds.ToString("0") & " s" & vbCrLf
                tbDumpStats.Text = tbDumpStats.Text & "Actual file : " & vbCrLf & DumpActualFile & vbCrLf
            End If

            ' Datagrid
            If cbPause.Checked = False Then

                ' A new table is built on every refresh. The Frequency column exists only for UDP
                ' input, so the writes to it at the row loop and the colouring after binding carry
                ' the same StreamInput = 1 guard.
                DataReceived = New DataTable
                DataReceived.Columns.Add("PID", GetType(String))
                DataReceived.Columns.Add("Received", GetType(String))
                If StreamInput = 1 Then DataReceived.Columns.Add("Frequency", GetType(String))
                DataReceived.Columns.Add("ContinuityError", GetType(Integer))
                DataReceived.Columns.Add("Type", GetType(String))
                DataReceived.Columns.Add("Description", GetType(String))
                DataReceived.Columns.Add("Optional", GetType(String))
                DataReceived.Columns.Add("Scrambled", GetType(Integer))
                DataReceived.Columns.Add("Unscrambled", GetType(Integer))
                DataReceived.Columns.Add("AdaptationField", GetType(Integer))
                DataReceived.Columns.Add("Payload", GetType(Integer))
                DataReceived.Columns.Add("StreamPriority", GetType(Integer))
                DataReceived.Columns.Add("StreamError", GetType(Integer))

                ' The worker keeps adding PIDs while this runs, so the keys are read from a copy.
                For Each PIDKey In CType(Analyzer.TSPIDS.Clone, Hashtable).Keys

                    DataRowReceived = DataReceived.NewRow
                    ' The fixed four-digit hex prefix means that sorting the text column also
                    ' sorts by PID number. For example, PID 256 becomes "0x0100 - 256".
                    DataRowReceived("PID") = "0x" & PIDKey.ToString("X4") & " - " & PIDKey.ToString
                    ' Shows this PID's share of all received packets as a percentage, followed by
                    ' its raw count. For example, 50 of 200 gives "25.0% - 50", and a share under
                    ' ten percent gets a leading zero, such as "05.0%".
                    DataRowReceived("Received") = (100 * CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Received / Analyzer.TSReceived).ToString("00.0") & "% - " & CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Received.ToString

                    If StreamInput = 1 Then
                        If Not IsNothing(PreviousPIDs) Then
                            If PreviousPIDs.Contains(PIDKey) Then
                                ' Frequency is the rise in this PID's count since the previous
                                ' refresh. A PID first seen in this refresh gets "-" because it
                                ' has no stored count yet.
                                DataRowReceived("Frequency") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Received - CDbl(PreviousPIDs.Item(PIDKey))
                            Else
                                DataRowReceived("Frequency") = "-"
                            End If
                            ' Stores the current count so the next refresh can take the
                            ' difference. PreviousPIDs is emptied at each Start, so every PID
                            ' shows "-" on its first refresh.
                            PreviousPIDs.Item(PIDKey) = CDbl(CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Received)
                        Else
                            DataRowReceived("Frequency") = "-"
                        End If
                    End If

                    DataRowReceived("ContinuityError") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).ContinuityError
                    DataRowReceived("Type") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Type
                    DataRowReceived("Description") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Description
                    DataRowReceived("Optional") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Optional
                    DataRowReceived("Scrambled") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Scrambled
                    DataRowReceived("Unscrambled") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).Unscrambled
                    DataRowReceived("AdaptationField") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).HasAdaptationFields
                    DataRowReceived("Payload") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).HasPayload
                    DataRowReceived("StreamPriority") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).StreamPriority
                    DataRowReceived("StreamError") = CType(Analyzer.TSPIDS(PIDKey), AnalyzeTS.InfoPID).StreamError

                    DataReceived.Rows.Add(DataRowReceived)

                Next

                ' Set datagrid
                DataReceived.DefaultView.Sort = "PID ASC"
                ' Binding a DataTable shows its DefaultView, so the sort set just above applies to
                ' the grid. The colouring loop runs after binding because it reads the grid's own
                ' rows.
                dgvPIDS.DataSource = DataReceived
                If StreamInput = 1 Then '---- UDP
                    For i = 0 To dgvPIDS.Rows.Count - 1
                        ' Rows whose count did not move since the last refresh are tinted one
                        ' colour, and rows with no earlier count are tinted another.
                        If CStr(dgvPIDS.Rows(i).Cells("Frequency").Value) = "0" Then
                            dgvPIDS.Rows(i).DefaultCellStyle.BackColor = Color.MistyRose
                        ElseIf CStr(dgvPIDS.Rows(i).Cells("Frequency").Value) = "-" Then
                            dgvPIDS.Rows(i).DefaultCellStyle.BackColor = Color.MintCream
                        End If
                    Next
                End If

                ' Set messages
                tbMessagesTS.Text = MessageTS
                ' The message strings only grow during a run, so each refresh copies the whole log
                ' into the box again.
                tbMessagesPAT.Text = MessagePAT
                tbMessagesPMT.Text = MessagePMT

            End If

        Else

            ' No reader
            tbTSStats.Text = "Nothing to display..."
            tbMessagesTS.Text = "Nothing to display..."
            tbRTPStats.Text = "Nothing to display..."
            tbDumpStats.Text = "Nothing to display..."

        End If

    End Sub

    Private Sub btStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btStartStop.Click

        ' The button caption doubles as the run state: "Start" means idle, and any other caption
        ' means a worker is running.
        If btStartStop.Text = "Start" Then

            ' Verification des parametres
            If rbInputFile.Checked Then
                ' A missing file stops the start before any control is disabled or any state is
                ' touched.
                If Not System.IO.File.Exists(tbFileName.Text) Then
                    MessageBox.Show("File " & tbFileName.Text & " doesn't exist!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Else
                    StreamInput = 0
                    StreamLocation = tbFileName.Text
                End If
            End If
            If rbInputMulticast.Checked Then
                Try
                    Dim MyAddress As System.Net.IPAddress
                    Dim MyPort As Integer
                    ' A bad address or a non-numeric or out-of-range port throws here, and the
                    ' catch shows one message and leaves without starting.
                    MyAddress = Net.IPAddress.Parse(tbAddress.Text)
                    MyPort = Integer.Parse(tbPort.Text)
                    StreamAddress = New Net.IPEndPoint(MyAddress, MyPort)
                Catch ex As Exception
                    MessageBox.Show("Address " & tbAddress.Text & ":" & tbPort.Text & " isn't correct!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try
                ' StreamInput is set only after both the address and the port have parsed.
                StreamInput = 1
            End If

            ' Liste PIDs
            PreviousPIDs = New Hashtable
            ' Resets the bandwidth baseline so the first refresh of a new run does not subtract a
            ' count left over from an earlier run.
            Previous_Input_TSPacketsReceived = 0

            ' Disabling of commands
            rbRAW.Enabled = False
            ' These inputs stay locked until bwReader_RunWorkerCompleted re-enables them, so the
            ' settings cannot change while the worker reads them.
            rbRTP.Enabled = False
            rbInputFile.Enabled = False
            rbInputMulticast.Enabled = False
            tbAddress.Enabled = False
            tbPort.Enabled = False
            tbFileName.Enabled = False
            tbDumpFilename.Enabled = False
            cbDumpSetting.Enabled = False
            btBrowseInput.Enabled = False
            btBrowseDump.Enabled = False

            ' Setting values
            If rbRAW.Checked Then StreamType = 0
            If rbRTP.Checked Then StreamType = 1
            DumpMode = cbDumpSetting.SelectedIndex
            DumpMaxSize = 0
            DumpMaxTime = 0
            ' The index of the dump combo picks the limit. Index 0 means no dump, 1 means one file
            ' with no limit (both limits stay 0), 2 to 5 are time limits in seconds (300 s is five
            ' minutes), and 6 to 9 are size limits in bytes (5*1024*1024 is 5,242,880).
            Select Case DumpMode
                Case 2 : DumpMaxTime = 300
                Case 3 : DumpMaxTime = 900
                Case 4 : DumpMaxTime = 1800
                Case 5 : DumpMaxTime = 3600
                Case 6 : DumpMaxSize = 5 * 1024 * 1024
                Case 7 : DumpMaxSize = 10 * 1024 * 1024
                Case 8 : DumpMaxSize = 100 * 1024 * 1024
                Case 9 : DumpMaxSize = 500 * 1024 * 1024
            End Select
            ' Builds the base name that DumpStart and DumpSave extend. Every ".ts" is removed
            ' after lower-casing the whole text, so "Capture.TS" becomes "capture".
            DumpFile = tbDumpFilename.Text.Trim.ToLower.Replace(".ts", "")

            ' Buttons
            btStartStop.Text = "Stop"
            btStartStop.ForeColor = Color.DarkRed

            ' Clearing messages
            MessageTS = ""
            MessagePAT = ""
            MessagePMT = ""

            ' Building reader
            If Not IsNothing(Analyzer) Then
                ' Detaches the old analyzer from the message handlers before dropping it, so it
                ' cannot keep appending to the new run's logs.
                RemoveHandler Analyzer.OnNewTSMessage, AddressOf ShowTSMessage
                RemoveHandler Analyzer.OnNewPATMessage, AddressOf ShowPATMessage
                RemoveHandler Analyzer.OnNewPMTMessage, AddressOf ShowPMTMessage
                Analyzer = Nothing
            End If
            ' A new analyzer is created for every run, so its PID table and its counters start
            ' empty.
            Analyzer = New AnalyzeTS
            AddHandler Analyzer.OnNewTSMessage, AddressOf ShowTSMessage
            AddHandler Analyzer.OnNewPATMessage, AddressOf ShowPATMessage
            AddHandler Analyzer.OnNewPMTMessage, AddressOf ShowPMTMessage

            ' Launching reader
            bwReader.RunWorkerAsync()

            ' Start Timers
            UpdateStats.Enabled = True

        Else
            ' Closing the socket makes a pending Receive in the worker throw; the worker catches
            ' that, loops back, and sees the cancellation flag. File input only needs the flag,
            ' which is checked before each packet.
            If StreamInput = 1 Then
                If Not IsNothing(ListenUdp) Then
                    ListenUdp.DropMulticastGroup(StreamAddress.Address)
                    ListenUdp.Close()
                End If
            End If
            ' The button stays disabled until RunWorkerCompleted, which prevents a second start
            ' while the worker is still finishing.
            btStartStop.Enabled = False
            bwReader.CancelAsync()
        End If

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It reads packets from whichever source StreamInput chose and
    ''' passes each aligned 188-byte packet first to the analyzer and then to the dump, counting
    ''' good and bad input on the way.
    ''' </summary>
    Private Sub bwReader_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwReader.DoWork

        Dim i As Integer

        Dim NextPacket As Integer
        Dim TempBuffer() As Byte

        Dim FileFinished As Boolean
        Dim MyStream As System.IO.FileStream

#Region " Start dump "

        ' The dump file is opened before any packet can reach DumpSave, and DumpStop at the end
        ' closes it after either source loop ends.
        DumpStart()

#End Region

#Region " File stream "

        If StreamInput = 0 Then '---- FILE

            Dim SourceInfos As System.IO.FileInfo = New System.IO.FileInfo(StreamLocation)
            ' Dividing gives a Double, which is rounded when stored in a Long. For example, a
            ' 1,880,000-byte file estimates 10,000 packets.
            Input_TSEstimatedSize = SourceInfos.Length / 188
            Input_TSPacketsReceived = 0
            Input_BadLength = 0

            ' Create Stream
            Dim BytesRead As Integer = 0
            FileFinished = False
            ' A 188-byte buffer and sequential-scan mode suit reading one packet at a time from
            ' start to end.
            MyStream = New System.IO.FileStream(StreamLocation, System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 188, IO.FileOptions.SequentialScan)
            MyStream.Position = 0
            ' The buffer holds exactly one 188-byte packet and is reused for every read, so the
            ' analyzer and the dump must finish with it before the next read.
            ReDim TempBuffer(187)

            ' Reading
            Do While (bwReader.CancellationPending = False) And (FileFinished = False)

                ' Reading a paquet
                BytesRead = MyStream.Read(TempBuffer, 0, 188)

                ' Verifier que le flux existe toujours
                If BytesRead <> 188 Then
                    ' A short read ends the loop, so a trailing partial packet is dropped without
                    ' being counted.
                    FileFinished = True

                Else

                    ' Sync byte check
                    If TempBuffer(0) <> Analyzer.TSSynchro Then

                        ' StreamResynchronization
                        Input_BadLength += 1
                        ' 200 is larger than any offset the scan can find (1 to 187), so it means
                        ' "no sync byte found". Because the test is i < NextPacket, the first
                        ' match wins.
                        NextPacket = 200
                        For i = 1 To 187
                            If (TempBuffer(i) = Analyzer.TSSynchro) AndAlso (i < NextPacket) Then NextPacket = i
                        Next
                        If NextPacket < 200 Then
                            ' Seeks back to the start of the block just read and then forward to
                            ' the sync byte. For example, a sync byte at offset 5 makes the next
                            ' read begin 5 bytes into this block; if none is found the whole
                            ' 188-byte block is skipped.
                            MyStream.Position = MyStream.Position - 188 + NextPacket
                        End If

                    Else

                        ' Ajout occurence
                        Input_TSPacketsReceived += 1

                        ' TS Analyze
                        Analyzer.NewPacket(TempBuffer)

                        ' TS Dumping
                        DumpSave(TempBuffer)

                    End If

                End If

            Loop

            ' Close Stream
            MyStream.Close()

        End If

#End Region

#Region " UDP stream "

        ' For UDP, every counter is reset at the start of the run, while the file branch keeps its
        ' own counters.
        If StreamInput = 1 Then '---- UDP

            Input_TSPacketsReceived = 0
            Input_PacketsReceived = 0
            Input_BadLength = 0
            RTP_OutOfOrder = 0
            RTP_BadHeader = 0

            Dim TempPacket() As Byte
            Dim PacketBuffer(187) As Byte
            Dim RemoteEndPoint As System.Net.IPEndPoint

            ' Infos UDP
            Dim FirstConnection As Boolean = True
            ' Per RTP, a datagram must be the 12-byte header plus whole packets. The header is
            ' accepted when byte 0 is 128 (version 2, with no padding, extension or CSRC) and byte
            ' 1 is 33 (payload type 33 with the marker bit clear); bytes 2 and 3 hold the
            ' big-endian sequence number. The payload is passed on even when the header check
            ' fails.
            Dim RTP_PreviousSequence As Integer = 0
            Dim RTP_Sequence As Integer = 0

            ' Ouverture de la connexion UDP
            ListenUdp = New System.Net.Sockets.UdpClient()
            ' ReuseAddress lets other programs listen on the same multicast port. The socket is
            ' bound to every local address on that port before joining the group.
            ListenUdp.Client.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.ReuseAddress, True)
            ListenUdp.ExclusiveAddressUse = False
            ListenUdp.Client.Bind(New Net.IPEndPoint(Net.IPAddress.Any, StreamAddress.Port))
            ListenUdp.JoinMulticastGroup(StreamAddress.Address)

            ' UDP routine
            RemoteEndPoint = Nothing
            Input_Source = "Unknown"

            Do While (bwReader.CancellationPending = False)

                ' Reception RTP
                Try
                    ' Receive blocks until a datagram arrives and fills RemoteEndPoint with its
                    ' sender. When Stop closes the socket, Receive throws instead.
                    TempPacket = ListenUdp.Receive(RemoteEndPoint)
                    Input_Source = RemoteEndPoint.Address.ToString & ":" & RemoteEndPoint.Port.ToString
                    Input_PacketsReceived += 1
                Catch ex As Exception
                    ' A failed receive leaves TempPacket empty, so the rest of this pass is
                    ' skipped and the loop goes back to the cancellation check.
                    TempPacket = Nothing
                End Try

                ' Verifier que le packet existe toujours
                If Not IsNothing(TempPacket) Then

                    ' Envoi du paquet dans le service RAW
                    If StreamType = 0 Then

                        ' A raw datagram must hold only whole packets. For example, 1316 bytes
                        ' gives 7 packets, while 1320 bytes is counted as bad length and dropped.
                        If (TempPacket.Length > 0) AndAlso (TempPacket.Length Mod 188 = 0) Then

                            ' RAW Packet dispatching
                            For i = 0 To (TempPacket.Length / 188) - 1

                                ' Copy RaW Packet
                                Array.Copy(TempPacket, i * 188, PacketBuffer, 0, 188)

                                ' Analyze
                                Analyzer.NewPacket(PacketBuffer)

                                ' TS Dumping
                                DumpSave(PacketBuffer)

                                ' Update UDP infos
                                Input_TSPacketsReceived += 1

                            Next i

                        Else

                            ' Malformed paquet
                            Input_BadLength += 1

                        End If

                    End If

                    ' Envoi des paquets RTP dans le service RAW
                    If StreamType = 1 Then

                        ' RTP Packet
                        If (TempPacket.Length >= 12) AndAlso ((TempPacket.Length - 12) Mod 188 = 0) Then

                            ' RTP header analysis
                            If (TempPacket(0)) = 128 And (TempPacket(1) = 33) Then

                                ' Check sequence ID
                                RTP_Sequence = TempPacket(2) * 256 + TempPacket(3)
                                ' The first accepted header only sets the baseline, because there
                                ' is no earlier number to compare it with.
                                If (FirstConnection = False) Then
                                    ' The next number must be the previous one plus 1, or 0 after
                                    ' 65535. For example, 10 followed by 12 counts as one
                                    ' out-of-order datagram, however many were lost in between.
                                    If ((RTP_PreviousSequence + 1 = RTP_Sequence) Or ((RTP_PreviousSequence = 65535) And (RTP_Sequence = 0))) = False Then
                                        RTP_OutOfOrder += 1
                                    End If
                                End If
                                ' The baseline moves to every accepted number, so after one gap
                                ' the counting continues from the new position.
                                RTP_PreviousSequence = RTP_Sequence
                                FirstConnection = False

                            Else

                                ' Bad RTP header
                                RTP_BadHeader += 1

                            End If

                            ' RTP packet dispatching
                            For i = 0 To ((TempPacket.Length - 12) / 188) - 1

                                ' Copy RaW Packet
                                Array.Copy(TempPacket, 12 + i * 188, PacketBuffer, 0, 188)

                                ' Analyze flux
                                Analyzer.NewPacket(PacketBuffer)

                                ' TS Dumping
                                DumpSave(PacketBuffer)

                                ' Update UDP infos
                                Input_TSPacketsReceived += 1

                            Next i

                        Else

                            ' Malformed paquet
                            Input_BadLength += 1

                        End If

                    End If

                End If

            Loop

        End If

#End Region

#Region " Stop dump "

        ' DumpStop runs after either source loop ends, whether it was cancelled or reached the end
        ' of the file.
        DumpStop()

#End Region

    End Sub

    ''' <summary>
    ''' This runs on the UI thread once DoWork has returned, whether it finished normally or failed.
    ''' </summary>
    Private Sub bwReader_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwReader.RunWorkerCompleted

        ' Restore buttons
        btStartStop.Enabled = True
        btStartStop.Text = "Start"
        btStartStop.ForeColor = Color.DarkGreen
        rbInputFile.Enabled = True
        rbInputMulticast.Enabled = True
        ' RAW and RTP are unlocked only for multicast input; file input keeps them locked, as
        ' rbInputFile_CheckedChanged does.
        If rbInputMulticast.Checked Then
            rbRAW.Enabled = True
            rbRTP.Enabled = True
        End If
        tbAddress.Enabled = True
        tbPort.Enabled = True
        tbFileName.Enabled = True
        tbDumpFilename.Enabled = True
        cbDumpSetting.Enabled = True
        btBrowseInput.Enabled = True
        btBrowseDump.Enabled = True

        ' Stop Timer
        UpdateStats.Enabled = False

        ' The timer is now off, so this one refresh makes sure the final counts stay on screen.
        UpdateStatsNow()

        ' A worker that failed also ends here, so its error is shown once the window is restored.
        If Not IsNothing(e.Error) Then MessageBox.Show(e.Error.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

    ' Gestion des messages internes

    Public Sub ShowTSMessage(ByVal Message As String)
        ' Each message is added as one line starting with a timestamp in day/month/year, 24-hour
        ' format; the timer copies the log into its text box.
        MessageTS = MessageTS & DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " - " & Message & vbCrLf
    End Sub
    Public Sub ShowPATMessage(ByVal Message As String)
        MessagePAT = MessagePAT & DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " - " & Message & vbCrLf
    End Sub
    Public Sub ShowPMTMessage(ByVal Message As String)
        MessagePMT = MessagePMT & DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " - " & Message & vbCrLf
    End Sub

#End Region

#Region " Gui processing "

    Private Sub btBrowseInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btBrowseInput.Click
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tbFileName.Text = ofd.FileName
        End If
    End Sub

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Index 0 means no dump, so a first Start writes nothing unless the user picks another
        ' option.
        cbDumpSetting.SelectedIndex = 0
    End Sub

    Private Sub btBrowseDump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btBrowseDump.Click
        ' The same open dialog is used for the dump name, so the user must pick a file that
        ' already exists, which is then overwritten under a timestamped name.
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tbDumpFilename.Text = ofd.FileName
        End If
    End Sub

    Private Sub rbInputFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbInputFile.CheckedChanged
        rbRAW.Enabled = False
        rbRTP.Enabled = False
        ' File input is always treated as raw packets, so RTP is forced off and locked.
        rbRAW.Checked = True
        rbRTP.Checked = False
    End Sub

    Private Sub rbInputMulticast_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbInputMulticast.CheckedChanged
        rbRAW.Enabled = True
        rbRTP.Enabled = True
    End Sub

#End Region

#Region " Dump "

    ''' <summary>
    ''' Opens the first dump file, named base-name, then a timestamp to the millisecond, then ".ts".
    ''' FileMode.Create overwrites any file with that name.
    ''' </summary>
    Private Sub DumpStart()

        ' Dump activation
        If DumpMode > 0 Then

            ' Init
            DumpSize = 0
            DumpTime = DateTime.Now
            DumpActualFile = DumpFile & "-" & DateTime.Now.ToString("yyyy-MM-dd-HH-mm-ss-fff") & ".ts"
            DumpFileNumber = 1

            ' Create Stream
            DumpHandle = New System.IO.FileStream(DumpActualFile, System.IO.FileMode.Create)

        End If

    End Sub

    ''' <summary>
    ''' Counts the packet first and rolls over before writing, so the packet that crosses the limit
    ''' becomes the first packet of the new file.
    ''' </summary>
    Private Sub DumpSave(ByVal buffer() As Byte)

        ' Dump activation
        If DumpMode > 0 Then

            ' New dump ?
            DumpSize += buffer.Length

            Dim DumpSizeReached As Integer = 0
            ' For example, with the 5,242,880-byte limit, 27,888 packets of 188 bytes make
            ' 5,242,944 bytes, so that packet opens a new file and the old file keeps 27,887
            ' packets.
            If (DumpMaxSize > 0) AndAlso (DumpSize > DumpMaxSize) Then DumpSizeReached = 1

            Dim DumpTimeReached As Integer = 0
            ' The time limit is checked only when a packet arrives, so a file can stay open past
            ' its limit while the input is silent.
            If (DumpMaxTime > 0) AndAlso DateTime.Now.Subtract(DumpTime).TotalSeconds > DumpMaxTime Then DumpTimeReached = 1

            ' Both flags are 0 or 1, so the Or is non-zero, and the test true, when either limit
            ' was passed.
            If (DumpSizeReached Or DumpTimeReached) Then

                ' Stop previous stream
                DumpHandle.Flush()
                DumpHandle.Close()

                ' Start new session
                DumpSize = 0
                ' The new file gets a fresh timestamp, so its name differs from the previous one
                ' unless two rollovers fall within the same millisecond.
                DumpTime = DateTime.Now
                DumpActualFile = DumpFile & "-" & DateTime.Now.ToString("yyyy-MM-dd-HH-mm-ss-fff") & ".ts"
                DumpFileNumber += 1

                ' Open stream
                DumpHandle = New System.IO.FileStream(DumpActualFile, System.IO.FileMode.Create)

            End If

            ' Saving TS buffer
            DumpHandle.Write(buffer, 0, buffer.Length)

        End If

    End Sub

    ''' <summary>
    ''' Flushes and closes the last dump file. It is never reopened, so DumpStart must run again
    ''' before the next DumpSave.
    ''' </summary>
    Private Sub DumpStop()

        ' Dump activation
        If DumpMode > 0 Then
            DumpHandle.Flush()
            DumpHandle.Close()
        End If

    End Sub

#End Region

#Region " Variables partagées "

    ' Variables partagées

    ' TS Analyzes
    Private Analyzer As AnalyzeTS = Nothing
    ''' <summary>
    ''' Written by the Show*Message handlers and read by the timer; they are cleared at each Start.
    ''' </summary>
    Private MessageTS As String = ""
    Private MessagePAT As String = ""
    Private MessagePMT As String = ""

    ' TS Reader Params
    Private StreamInput As Integer = 0
    ''' <summary>
    ''' 0 means raw TS in UDP and 1 means RTP-wrapped TS; it is only read for UDP input.
    ''' </summary>
    Private StreamType As Integer = 0
    Private StreamLocation As String = ""
    Private StreamAddress As System.Net.IPEndPoint = Nothing

    ' Dump Params
    Private DumpMode As Integer = 0
    Private DumpFile As String = ""
    ''' <summary>
    ''' A size limit in bytes; 0 means no size limit.
    ''' </summary>
    Private DumpMaxSize As Long = 0
    ''' <summary>
    ''' A time limit in seconds; 0 means no time limit.
    ''' </summary>
    Private DumpMaxTime As Long = 0
    Private DumpActualFile As String = ""
    Private DumpTime As DateTime
    Private DumpSize As Long = 0
    Private DumpFileNumber As Long = 0
    ''' <summary>
    ''' The open dump file. DumpSave replaces it on rollover, and it is valid only between DumpStart
    ''' and DumpStop.
    ''' </summary>
    Private DumpHandle As System.IO.FileStream = Nothing

    ' UDP Variables
    Private ListenUdp As System.Net.Sockets.UdpClient = Nothing

    ' RAW Params
    Private Input_Source As String = ""
    Private Input_TSEstimatedSize As Long = 0
    Private Input_PacketsReceived As Long = 0
    Private Input_TSPacketsReceived As Long = 0
    ''' <summary>
    ''' For a file this counts resynchronisations, and for UDP it counts datagrams whose length is
    ''' not made of whole packets.
    ''' </summary>
    Private Input_BadLength As Long = 0

    ' RTP Params
    Private RTP_OutOfOrder As Long = 0
    Private RTP_BadHeader As Long = 0
    ''' <summary>
    ''' The TS packet count at the previous refresh; the bandwidth line subtracts it.
    ''' </summary>
    Private Previous_Input_TSPacketsReceived As Long = 0

    ' TS Stats
    Private PreviousPIDs As Hashtable = Nothing

#End Region

End Class
