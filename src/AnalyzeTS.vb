Public Class AnalyzeTS

    ''' <summary>
    ''' Statistics for one PID, kept as a single instance per PID in TSPIDS and created the first
    ''' time that PID passes the size and sync checks.
    ''' </summary>
    Public Class InfoPID
        ' record the number of packet for each PID
        Public Received As Integer = 0
        Public Unscrambled As Integer = 0
        Public Scrambled As Integer = 0
        ' Reccord the transport stream transport_error_indicator, transport_priority, and transport_scrambling_control .
        Public HasAdaptationFields As Integer = 0       ' adaptation_field_control | 0x2
        Public HasPayload As Integer = 0                ' adaptation_field_control | 0x1
        Public StreamPriority As Integer = 0
        Public StreamError As Integer = 0
        ' Store the PID properties
        Public ContinuityError As Integer = 0
        ''' <summary>
        ''' Stays -1 until the first packet of this PID reaches PayloadAnalysis, so that packet is
        ''' never counted as a continuity error.
        ''' </summary>
        Public ContinuityCounter As Integer = -1
        Public Type As String = "Unknown"
        Public Description As String = "Unknown"
        ''' <summary>
        ''' Holds "None" until the first optional DVB table tag is added; after that it is a
        ''' space-separated list of tags, each present once.
        ''' </summary>
        Public [Optional] As String = "None"
        ''' <summary>
        ''' 0 = no section decoding, 1 = decode as PAT, 2 = decode as PMT; set when a unit start
        ''' packet carries a matching table_id on an allowed PID.
        ''' </summary>
        Public Analysis As Integer = 0
    End Class

    ' Define Events Handlers
    Public Delegate Sub NewTSMEssageHandler(ByVal Message As String)
    Public Delegate Sub NewPATMEssageHandler(ByVal Message As String)
    Public Delegate Sub NewPMTMEssageHandler(ByVal Message As String)


    ' Define Events
    Public Event OnNewTSMessage As NewTSMEssageHandler
    Public Event OnNewPATMessage As NewPATMEssageHandler
    Public Event OnNewPMTMessage As NewPMTMEssageHandler

    ' Transport Stream Global Properties
    Public TSSynchro As Byte = &H47
    ''' <summary>
    ''' The header and payload arithmetic below uses the literals 184 and 188, so changing this
    ''' value alone does not move those offsets.
    ''' </summary>
    Public TSPacketSize As Integer = 188

    ' Counters for statistics
    Public TSReceived As Integer = 0
    Public TSScrambled As Integer = 0
    Public TSUnscrambled As Integer = 0
    Public TSError As Integer = 0
    ''' <summary>
    ''' Keys are Integer PIDs and values are InfoPID objects.
    ''' </summary>
    Public TSPIDS As New Hashtable

    ' Define PSI (PAT, PMT...) Variables
    Public PATVersion As Integer = -1 ' -1 = PAT not still found, next PAT must be version 0
    ''' <summary>
    ''' Maps each PMT PID to the last version_number seen on it, stored as a Byte.
    ''' </summary>
    Public PMTVersion As New Hashtable


    ''' <summary>
    ''' Handles one packet. TSReceived counts every call, including packets rejected for size or
    ''' sync, which only raise TSError and never reach TSPIDS.
    ''' </summary>
    Public Sub NewPacket(ByVal Packet() As Byte)
        'Increment the counter for TS packet received
        TSReceived += 1

        ' Verify the packet size
        If Packet.Length <> TSPacketSize Then
            TSError += 1
            SendTSMessage("ERROR: Receive a " + Packet.Length.ToString + " bytes size packet (expected size is " + TSPacketSize.ToString + " bytes)")
            ' Leaving here before any header byte is read means a short packet cannot index past
            ' the end of the array.
            Exit Sub
        End If


        ' Verify the packet Synchro
        If Packet(0) <> TSSynchro Then
            TSError += 1
            SendTSMessage("ERROR: Missing the synchro byte 0x" + TSSynchro.ToString("X2") + " (found 0x" + Packet(0).ToString("X2") + ")")
            ' Packets with a bad sync byte are not parsed, so they create no PID entry and change
            ' no per-PID counter.
            Exit Sub
        End If

        ' *** Analysing the transport stream paquet ***
        ' Start analysing the packet, read Header
        Dim TSTError As Boolean = False
        If (Packet(1) And &H80) = &H80 Then TSTError = True
        Dim TSStartIndicator As Boolean = False
        If (Packet(1) And &H40) = &H40 Then TSStartIndicator = True
        Dim TSTPriority As Boolean = False
        If (Packet(1) And &H20) = &H20 Then TSTPriority = True
        Dim PID As Integer = ((Packet(1) And &H1F) << 8) + Packet(2)
        Dim TSSControl As Integer = (Packet(3) And &HC0) >> 6
        Dim AdaptationFieldControl As Integer = (Packet(3) And &H30) >> 4
        Dim ContinuityCounter As Integer = Packet(3) And &HF

        ' Verify if the PID is allready known
        If TSPIDS.ContainsKey(PID) = False Then
            ' The entry must exist before PayloadAnalysis and the casts below, which all read
            ' TSPIDS(PID) without checking for it.
            Dim NewPID As New InfoPID
            TSPIDS.Add(PID, NewPID)
            SendTSMessage("INFO: Adding new PID=" + PID.ToString)
        End If


        ' Prepare to parse AdaptationField and Payload
        ' Reset to false variables
        Dim HasAdaptationField As Boolean = False
        ' adaptation_field_control 1 = payload only, 2 = adaptation field only, 3 = both, 0 =
        ' neither flag set.
        Dim HasPayload As Boolean = False

        ' Set to true HasAdaption 
        If AdaptationFieldControl = &H2 Or AdaptationFieldControl = &H3 Then HasAdaptationField = True

        ' Set to true HasPayload (expect the Nul packet that only have AdaptationFieldControl = &H1)
        If AdaptationFieldControl = &H1 Or AdaptationFieldControl = &H3 Then HasPayload = True


        ' Get the AdaptationField information
        Dim AdaptationFieldSize As Integer = 0
        Dim AdaptationFieldLength As Integer = 0
        ' Byte 4 holds adaptation_field_length, which does not count itself, so the field uses one
        ' more byte than the value. For example, a length of 7 occupies 8 bytes.
        If HasAdaptationField = True Then

            ' Slot 1 = Adaptation Field Length
            AdaptationFieldLength = Packet(4)

            ' Get the total size of Adaptation field, including the size of AdaptationFieldLength
            AdaptationFieldSize = AdaptationFieldLength + 1

        End If

        ' Get the Payload Information
        Dim PayloadLength As Integer = 0
        Dim PayloadPointer As Integer = 0

        ' The payload fills whatever the 4-byte header and the adaptation field leave. For
        ' example, an adaptation_field_length of 7 gives a payload of 184 - 8 = 176 bytes starting
        ' at offset 12.
        If HasPayload = True Then

            ' Verify if Payload is present if the AdaptationField data size let room for payload
            PayloadLength = 184 - AdaptationFieldSize
            PayloadPointer = 4 + AdaptationFieldSize

            ' Check what is in the payload
            If (PayloadLength > 0 And PayloadPointer + PayloadLength = 188 And PID <> &H1FFF) Then
                ' Null packets on PID 0x1FFF are never passed on, so they get no continuity check
                ' and no type detection there.
                PayloadAnalysis(PID, TSStartIndicator, ContinuityCounter, PayloadPointer, PayloadLength, Packet)
            End If
        End If


        ' *** START Verifying the Packet integrity ***
        If PID = &H1FFF Then
            ' The null PID is labelled here because the payload path above skips it.
            CType(TSPIDS(PID), InfoPID).Type = "NUL"
            CType(TSPIDS(PID), InfoPID).Description = "Nul packet"
        End If

        ' Should be no Error Indicator found in the tranport stream
        If TSTError = True Then SendTSMessage("WARNING: TS Transport Error Indicator is set for packet PID=" + PID.ToString)

        ' Warn that a transport priority was found
        If TSTPriority = True Then SendTSMessage("INFO: TS Transport Priority is set for packet PID=" + PID.ToString)

        ' Adaption control field must be different then &H0
        If AdaptationFieldControl = &H0 Then SendTSMessage("WARNING: TS Adaptation Field Control is set to 0 for packet PID=" + PID.ToString)

        ' Verify if Adaptation frame is too big
        If AdaptationFieldControl = &H2 And AdaptationFieldLength > 183 Then
            ' With an adaptation field only, it may use at most the 183 bytes after its length
            ' byte. When a payload follows, 182 leaves room for at least one payload byte.
            SendTSMessage("ERROR: TS Adaptation Field Control is set to 0x2 and Adaptation Filed size is over 183 bytes (" + AdaptationFieldSize.ToString + " bytes) for packet PID=" + PID.ToString)
        End If
        If AdaptationFieldControl = &H3 And AdaptationFieldLength > 182 Then
            SendTSMessage("ERROR: TS Adaptation Field Control is set to 0x3 and Adaptation Filed size is over 182 bytes (" + AdaptationFieldSize.ToString + " bytes) for packet PID=" + PID.ToString)
        End If

        ' Verify if Payload size is negative
        If PayloadLength < 0 Then
            ' The payload length goes negative only when adaptation_field_length is above 183,
            ' which the checks above also report.
            SendTSMessage("ERROR: Payload size is negative (" + PayloadLength.ToString + ") for packet PID=" + PID.ToString)
        End If

        ' Check if the payload pointer variable PayloadPtr is concidente with prévision
        If HasPayload = True And Not PayloadPointer + PayloadLength = 188 Then
            SendTSMessage("ERROR: Payload size is not coherent with its pointeur (Pointeur=" + PayloadPointer.ToString + " Payload=" + PayloadLength.ToString + " bytes) for packet PID=" + PID.ToString)
        End If

        ' The nul packets transport_scrambling_control must be 0x0 (00)
        If PID = &H1FFF And TSSControl <> &H0 Then SendTSMessage("WARNING: Transport Srambling Control must be 0 (null packet) for packet PID=" + PID.ToString)

        ' The nul packets adaptation_field_control must be 0x1 (should be black on the screen)
        If PID = &H1FFF And AdaptationFieldControl <> &H1 Then SendTSMessage("WARNING: Adaptation Field Control must be 0x1 for null packet (0x" + AdaptationFieldControl.ToString + " received) for packet PID=" + PID.ToString)
        ' *** STOP Verifying the Packet integrity ***

        ' Incrémenter le compteur pour Descrambled / Scrambled
        If TSSControl = &H0 Then
            ' Each packet that passes the size and sync checks lands in exactly one of these two
            ' counters, and any nonzero scrambling control counts as scrambled. TSScrambled +
            ' TSUnscrambled therefore equals TSReceived - TSError.
            TSUnscrambled += 1
            Dim PIDTemp As InfoPID = TSPIDS(PID)
            PIDTemp.Unscrambled += 1

        Else
            TSScrambled += 1
            Dim PIDTemp As InfoPID = TSPIDS(PID)
            PIDTemp.Scrambled += 1
        End If


        ' Per-PID Received counts only packets that passed the size and sync checks.
        Dim PIDT As InfoPID = TSPIDS(PID)
        PIDT.Received += 1

        If HasAdaptationField Then
            Dim PIDTemp As InfoPID = TSPIDS(PID)
            PIDTemp.HasAdaptationFields += 1
        End If
        If HasPayload Then
            Dim PIDTemp As InfoPID = TSPIDS(PID)
            PIDTemp.HasPayload += 1
        End If
        If TSTError Then
            Dim PIDTemp As InfoPID = TSPIDS(PID)
            PIDTemp.StreamError += 1
        End If
        If TSTPriority Then
            Dim PIDTemp As InfoPID = TSPIDS(PID)
            PIDTemp.StreamPriority += 1
        End If


    End Sub

    ' Send new PSI event to the main program if the Event was declared on the main program
    Public Sub SendTSMessage(ByVal Message As String)
        ' RaiseEvent does nothing when no handler is attached, and attached handlers run on the
        ' calling thread before this returns.
        RaiseEvent OnNewTSMessage(Message)
    End Sub
    Public Sub SendPATMessage(ByVal Message As String)
        RaiseEvent OnNewPATMessage(Message)
    End Sub
    Public Sub SendPMTMessage(ByVal Message As String)
        RaiseEvent OnNewPMTMessage(Message)
    End Sub

    ' Analyse the Payload Data
    Public Sub PayloadAnalysis(ByVal MPEG_PID As Integer, ByVal MPEG_payload_unit_start_indicator As Boolean, ByVal MPEG_continuity_counter As Integer, ByVal PayloadPointer As Integer, ByVal PayloadLength As Integer, ByVal Packet() As Byte)


        ' Analyse ContinuityCounter // continuity_counter  4 bits
        Dim PIDS As InfoPID = TSPIDS(MPEG_PID)
        ' The continuity counter is checked only for packets that reach this method: they carry a
        ' payload and are not on the null PID.
        If PIDS.ContinuityCounter <> -1 Then

            ' The 4-bit counter must rise by one and wrap from 15 to 0. For example, 14→15 and
            ' 15→0 pass, while 3→5 fails and so does a repeated value.
            If (MPEG_continuity_counter >= &H1 And MPEG_continuity_counter <= &HF And MPEG_continuity_counter = PIDS.ContinuityCounter + 1) _
            Or (MPEG_continuity_counter = &H0 And PIDS.ContinuityCounter = &HF) Then
                ' continuity_counger OK
            Else
                ' continuity_counter NOK
                PIDS.ContinuityError += 1

                ' Reset the Analysis Mode
                PIDS.Analysis = 0

                ' TS Packet Corrupted or Dropped
            End If
        End If
        ' The received value is stored even after an error, so one gap counts once and the next
        ' packet is compared against the new value.
        PIDS.ContinuityCounter = MPEG_continuity_counter


        ' Should start analysing payload
        If MPEG_payload_unit_start_indicator = True Then
            ' Check if the payload is a PSI packet
            ' Each Payload start with a pointer called "Pointer Field" (variable length)
            ' If payload is a PSI Packet, pointer_field=&H00 and "table_id" comes after
            ' Get the pointer_field value
            Dim pointer_field As Byte = Packet(PayloadPointer + 0)


            ' ***************************
            ' *** Is PES Start code? ("00 00 01 ??"     - 4 bytes)
            If (PayloadLength > 4 AndAlso Packet(PayloadPointer + 0) = &H0 AndAlso Packet(PayloadPointer + 1) = &H0 AndAlso Packet(PayloadPointer + 2) = &H1) Then

                PIDS.Type = "PES"
                PIDS.Description = StreamDescription(Packet(PayloadPointer + 3))

                ' ******************************
                ' *** Check if the payload have a PSI packet found ("01 02 FF"         - 3 bytes)
            ElseIf pointer_field + 2 <= PayloadLength Then

                ' Get the table_id value
                Dim table_id As Byte = Packet(PayloadPointer + 1 + pointer_field)

                ' Reset Analysis mode
                PIDS.Analysis = 0


                ' *** TABLE_ID analysing
                ' Program Association Table (PAT)
                If table_id = &H0 Then
                    ' A table_id that appears on a PID other than the expected one only raises a
                    ' message, and the PID's Type and Description stay as they were.
                    If MPEG_PID = &H0 Then
                        PIDS.Type = "PSI"
                        PIDS.Description = "Program Association Table (PAT)"
                        PIDS.Analysis = 1
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (PAT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' Program Conditional Association Table (CAT)
                If table_id = &H1 Then
                    If MPEG_PID = &H1 Then
                        PIDS.Type = "PSI"
                        PIDS.Description = "Conditional Association Table (CAT)"
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (CAT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' Program Map Table (PMT)
                If table_id = &H2 Then
                    ' A PMT is accepted on any PID from 0x10 to 0x1FFE, so a PMT is also
                    ' recognised on the PIDs that carry the DVB tables.
                    If MPEG_PID >= &H10 And MPEG_PID <= &H1FFE Then
                        PIDS.Type = "PSI"
                        PIDS.Description = "Program Map Table (PMT)"
                        PIDS.Analysis = 2
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (PMT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' Transport Stream Description Table (TSDT)
                If table_id = &H3 Then
                    If MPEG_PID = &H2 Then
                        PIDS.Type = "PSI"
                        PIDS.Description = "Transport Stream Description Table (TSDT)"
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (TSDT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' ******************************
                ' ******************************
                ' *** DVB / ETSI

                ' Network Information Table (NIT)
                If table_id = &H40 Then
                    If MPEG_PID = &H10 Then
                        PIDS.Type = "DVB"
                        PIDS.Description = "Network Information Table (NIT)"
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (NIT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' Service Description Table (SDT)
                If table_id = &H42 Then
                    If MPEG_PID = &H11 Then
                        PIDS.Type = "DVB"
                        PIDS.Description = "Service Description Table (SDT)"
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (SDT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' Event Information Table (EIT)
                If table_id = &H4E Then
                    If MPEG_PID = &H12 Then
                        PIDS.Type = "DVB"
                        PIDS.Description = "Event Information Table (EIT)"
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (EIT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' Time Date Table (TDT)
                If table_id = &H70 Then
                    If MPEG_PID = &H14 Then
                        PIDS.Type = "DVB"
                        PIDS.Description = "Time Date Table (TDT)"
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (TDT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If


                ' ******************************
                ' ******************************
                ' *** OPTIONAL ETSI TABLES

                ' DVB-Optional-Network Information Table (NIT): Other transport stream
                If table_id = &H41 Then
                    If MPEG_PID = &H10 Then
                        ' The "None" placeholder is cleared first so that the first tag is not
                        ' joined to it. The IndexOf check keeps repeated tables from adding the
                        ' same tag twice.
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        If PIDS.Optional.IndexOf("DVB-Optional-NIT-OtherTransportStream") < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-NIT-OtherTransportStream"
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-NIT-OtherTransportStream) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' DVB-Optional-Bouquet Association Table (BAT)
                If table_id = &H4A Then
                    If MPEG_PID = &H11 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        If PIDS.Optional.IndexOf("DVB-Optional-BAT") < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-BAT"
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-BAT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' DVB-Optional-Service Description Table: Other transport stream
                If table_id = &H46 Then
                    If MPEG_PID = &H11 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        If PIDS.Optional.IndexOf("DVB-Optional-SDT-OtherTransportStream") < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-SDT-OtherTransportStream"
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-SDT-OtherTransportStream) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' DVB-Optional-Event Information Table (EIT): Actual transport stream, event schedule
                If (table_id >= &H50 And table_id <= &H5F) Then
                    If MPEG_PID = &H12 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        ' The hex table_id is part of the tag, so every schedule sub-table from
                        ' 0x50 to 0x5F is listed separately.
                        If PIDS.Optional.IndexOf("DVB-Optional-EIT-ActualTransportStreamSchedule-" + table_id.ToString("X2")) < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-EIT-ActualTransportStreamSchedule-" + table_id.ToString("X2")
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-EIT-ActualTransportStreamSchedule-" + table_id.ToString("X2") + ") found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' DVB-Optional-Event Information Table (EIT): Other transport stream, present or following event
                If table_id = &H4F Then
                    If MPEG_PID = &H12 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        If PIDS.Optional.IndexOf("DVB-Optional-EIT-OtherTransportStreamPresentFollowing") < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-EIT-OtherTransportStreamPresentFollowing"
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-EIT-OtherTransportStreamPresentFollowing) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' DVB-Optional-Event Information Table (EIT): Other transport streams, event schedule
                If (table_id >= &H60 And table_id <= &H6F) Then
                    If MPEG_PID = &H12 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        If PIDS.Optional.IndexOf("DVB-Optional-EIT-OtherTransportStreamSchedule-" + table_id.ToString("X2")) < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-EIT-OtherTransportStreamSchedule-" + table_id.ToString("X2")
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-EIT-OtherTransportStreamSchedule-" + table_id.ToString("X2") + ") found for PID=" + MPEG_PID.ToString)
                    End If
                End If


                ' DVB-Optional-Running Status Table (RST)
                If table_id = &H71 Then
                    If MPEG_PID = &H13 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        If PIDS.Optional.IndexOf("DVB-Optional-RST") < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-RST"
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-RST) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' DVB-Optional-Time Offset Tale (TOT)
                If table_id = &H73 Then
                    If MPEG_PID = &H14 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        If PIDS.Optional.IndexOf("DVB-Optional-TOT") < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-TOT"
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-TOT) found for PID=" + MPEG_PID.ToString)
                    End If
                End If

                ' DVB-Optional-Stuffing Table (ST)
                If table_id = &H72 Then
                    If MPEG_PID >= &H10 And MPEG_PID <= &H14 Then
                        If PIDS.Optional = "None" Then PIDS.Optional = ""
                        ' The tag includes the PID in hex. For example, stuffing on PID 0x11 adds
                        ' "DVB-Optional-ST-11".
                        If PIDS.Optional.IndexOf("DVB-Optional-ST-" + MPEG_PID.ToString("X2")) < 0 Then
                            If PIDS.Optional <> "" Then PIDS.Optional += " "
                            PIDS.Optional += "DVB-Optional-ST-" + MPEG_PID.ToString("X2")
                        End If
                    Else
                        SendTSMessage("ERROR: table_id=" + table_id.ToString + " (DVB-Optional-ST-" + MPEG_PID.ToString("X2") + " found for PID=" + MPEG_PID.ToString)
                    End If
                End If


            Else
                ' Pointer_field is over Payload
                SendTSMessage("ERROR: pointer_field is over payload data for packet PID=" + MPEG_PID.ToString)
            End If


            ' Analyse PSI Packet
            If PIDS.Analysis = 1 Then AnalyzePAT(MPEG_payload_unit_start_indicator, PayloadPointer, PayloadLength, Packet)
            ' Decoding runs only on unit start packets, so only the first packet of a section is
            ' ever read.
            If PIDS.Analysis = 2 Then AnalyzePMT(MPEG_PID, MPEG_payload_unit_start_indicator, PayloadPointer, PayloadLength, Packet)

        End If


    End Sub

    ' Analyse Pat Message
    Public Sub AnalyzePAT(ByVal MPEG_payload_unit_start_indicator As Boolean, ByVal PayloadPointer As Integer, ByVal PayloadLength As Integer, ByVal Packet() As Byte)

        ' Verify section_syntax_indicator = 1
        If PayloadLength > 2 AndAlso (Packet(PayloadPointer + 2) And &HC0) <> &H80 Then SendPATMessage("ERROR: Invalid section_syntax_indicator")
        ' The offsets here assume pointer_field is 0, so table_id is at +1 and section_length at
        ' +2/+3. Only sections with current_next_indicator set, bit 0 of byte 6, are decoded, and
        ' only when the payload holds the header up to last_section_number at +8.
        If MPEG_payload_unit_start_indicator = True AndAlso PayloadLength > 8 AndAlso (Packet(PayloadPointer + 6) And &H1) = &H1 Then

            ' Analyse version_number // version_number - 5 bits
            Dim PAT_version_number As Byte = (Packet(PayloadPointer + 6) And &H3E) >> 1

            ' Verify if new PAT version is found
            If PATVersion <> PAT_version_number Then
                ' PATVersion is -1 only before the first decoded PAT, so that section is reported
                ' as the first one rather than compared.
                If PATVersion = -1 Then
                    ' First PAT version found
                    SendPATMessage("INFO: First PAT found with version " + PAT_version_number.ToString)
                Else
                    ' New PAT version found
                    SendPATMessage("INFO: Found new PAT version " + PAT_version_number.ToString + ", last PAT version was " + PATVersion.ToString)

                    ' Verify if the PAT version is consecutive to last PAT version
                    If PAT_version_number = PATVersion + 1 Or PATVersion = 31 And PAT_version_number = 0 Then
                        SendPATMessage("INFO: New version is consecutive to previous version")
                    Else
                        SendPATMessage("ERROR: New version isn't consecutive to previous version")
                    End If
                End If

                ' Assign the new PAT version
                PATVersion = PAT_version_number

                ' Analyse the PAT with corresponding version number
                ' Get the transport_stream_id
                SendPATMessage("INFO:  * transport_stream_id = " + (Packet(PayloadPointer + 4) * &H100 + Packet(PayloadPointer + 5)).ToString)

                SendPATMessage("INFO:  * section_number      = " + Packet(PayloadPointer + 7).ToString)
                SendPATMessage("INFO:  * last_section_number = " + Packet(PayloadPointer + 8).ToString)

                ' Slot 2 & 3 = SectionLength
                Dim SectionLength As Integer = (Packet(PayloadPointer + 2) And &HF) * &H100 + Packet(PayloadPointer + 3)

                ' Display section length and verify if not over max size
                SendPATMessage("INFO:  * section_length      = " + SectionLength.ToString)
                If SectionLength > 1021 Then SendPATMessage("ERROR: section_length shall not exceed 1021")


                ' Variable Slot 9 to Slot End
                SendPATMessage("INFO:  * associations        = " + CInt((SectionLength - 9) / 4).ToString)

                ' Start analysing payload
                Dim i As Integer = PayloadPointer + 9
                Dim p As Integer = 0

                ' Analyse associations
                While (p * 4 + 9 < SectionLength And i + 3 < 188)

                    ' Verify if it's a Network PID
                    If Packet(i) = &H0 And Packet(i + 1) = &H0 Then
                        ' An entry whose program_number is 0 carries the network PID instead of a
                        ' program_map_PID.
                        SendPATMessage("INFO:    o network_PID=" + ((Packet(i + 2) And &H1F) * &H100 + Packet(i + 3)).ToString)
                        ' Verify if it's a Program Map PID
                    Else
                        SendPATMessage("INFO:    o program_number=" + (Packet(i) * &H100 + Packet(i + 1)).ToString + " for program_map_PID=" + ((Packet(i + 2) And &H1F) * &H100 + Packet(i + 3)).ToString)
                    End If

                    ' Adjust for next loop
                    i += 4
                    p += 1
                End While

                ' If not all associations are listed, display a warning message
                If p * 4 + 9 <> SectionLength Then SendPATMessage("WARNING: Not all the associations were listed (only the ones from the first TS PAT packet)")

            End If


        End If

    End Sub

    ' Analyse Pmt Message
    Public Sub AnalyzePMT(ByVal MPEG_PID As Integer, ByVal MPEG_payload_unit_start_indicator As Boolean, ByVal PayloadPointer As Integer, ByVal PayloadLength As Integer, ByVal Packet() As Byte)

        ' Verify section_syntax_indicator = 1
        If PayloadLength > 2 AndAlso (Packet(PayloadPointer + 2) And &HC0) <> &H80 Then SendPMTMessage("ERROR: Invalid section_syntax_indicator for PID=" + MPEG_PID.ToString)
        ' Same offset assumption, current_next_indicator filter and header length check as
        ' AnalyzePAT, with the version tracked per PMT PID.
        If MPEG_payload_unit_start_indicator = True AndAlso PayloadLength > 8 AndAlso (Packet(PayloadPointer + 6) And &H1) = &H1 Then

            ' Analyse version_number // version_number - 5 bits
            Dim PMT_version_number As Byte = (Packet(PayloadPointer + 6) And &H3E) >> 1

            ' Verify if new PMT version is found
            Dim DisplayPMT As Boolean = False
            If PMTVersion.ContainsKey(MPEG_PID) = False Then
                SendPMTMessage("INFO: New PMT PID=" + MPEG_PID.ToString + " found with version " + PMT_version_number.ToString)
                ' Add new Version Entry
                PMTVersion.Add(MPEG_PID, PMT_version_number)

                ' Display PMT Packet
                DisplayPMT = True

            Else
                ' This holds the version last stored for this PID; a change triggers the
                ' consecutive-version check and a fresh display.
                Dim PMTLastVersion As Byte = PMTVersion(MPEG_PID)
                If PMT_version_number <> PMTLastVersion Then
                    SendPMTMessage("INFO: Found new PMT version " + PMT_version_number.ToString + " for PID=" + MPEG_PID.ToString + ", last PAT version was " + PMTLastVersion.ToString)

                    ' Verify if the PMT version is consecutive to last PAT version
                    If PMT_version_number = PMTLastVersion + 1 Or PMTLastVersion = 31 And PMT_version_number = 0 Then
                        SendPMTMessage("INFO: New version is consecutive to previous version")
                    Else
                        SendPMTMessage("ERROR: New version isn't consecutive to previous version")
                    End If

                    ' Assign the new PMT version
                    PMTVersion(MPEG_PID) = PMT_version_number

                    ' Display PMT Packet
                    DisplayPMT = True
                End If

            End If

            ' Should display the PMT packet
            If DisplayPMT = True Then

                ' Analyse the PMT with corresponding version number
                ' Get the program_number
                SendPMTMessage("INFO:  * program_number      = " + (Packet(PayloadPointer + 4) * &H100 + Packet(PayloadPointer + 5)).ToString)

                SendPMTMessage("INFO:  * section_number      = " + Packet(PayloadPointer + 7).ToString)
                SendPMTMessage("INFO:  * last_section_number = " + Packet(PayloadPointer + 8).ToString)

                ' Slot  0 to 2 & 3
                Dim SectionLength As Integer = (Packet(PayloadPointer + 2) And &HF) * &H100 + Packet(PayloadPointer + 3)

                ' Display section length and verify if not over max size
                SendPMTMessage("INFO:  * section_length      = " + SectionLength.ToString)
                If SectionLength > 1021 Then SendPMTMessage("ERROR: section_length shall not exceed 1021")

                ' Slot 9 & 10
                If PayloadLength > 10 Then SendPMTMessage("INFO:  * PCR_PID             = " + ((Packet(PayloadPointer + 9) And &H1F) * &H100 + Packet(PayloadPointer + 10)).ToString)


            End If

        End If

    End Sub

    ''' <summary>
    ''' Labels a PES stream_id. For example, 0xE0 gives "Stream ID=0xE0 (Video stream number #0)"
    ''' and 0xC1 gives "... (Audio stream number #1)". An id that matches no rule, such as 0xB9,
    ''' returns only "Stream ID=0xB9".
    ''' </summary>
    Public Function StreamDescription(ByVal StreamID As Integer) As String
        Dim Description As String = "Stream ID=0x" + StreamID.ToString("X2")
        If StreamID = &HBC Then Description += " (program_stream_map)"
        If StreamID = &HBD Then Description += " (private_stream_1)"
        If StreamID = &HBE Then Description += " (padding_stream)"
        If StreamID = &HBF Then Description += " (private_stream_2)"
        If StreamID = &HF0 Then Description += " (ECM_stream)"
        If StreamID = &HF1 Then Description += " (EMM_stream)"
        If StreamID = &HF2 Then Description += " (DSMCC_stream)"
        If StreamID = &HF3 Then Description += " (ISO/IEC_13522_stream)"
        If StreamID = &HF4 Then Description += " (ITU_H.222.1_TypeA)"
        If StreamID = &HF5 Then Description += " (ITU_H.222.1_TypeB)"
        If StreamID = &HF6 Then Description += " (ITU_H.222.1_TypeC)"
        If StreamID = &HF7 Then Description += " (ITU_H.222.1_TypeD)"
        If StreamID = &HF8 Then Description += " (ITU_H.222.1_TypeE)"
        If StreamID = &HF9 Then Description += " (ancillary_stream)"
        If StreamID = &HFA Then Description += " (SL-Packetized_stream)"
        If StreamID = &HFB Then Description += " (FlexMux_stream)"
        If StreamID = &HFF Then Description += " (program_stream_directory)"

        ' stream_id=110xxxxx controls the stream number of audio
        If StreamID >= &HC0 And StreamID <= &HDF Then Description += " (Audio stream number #" + (StreamID And &H1F).ToString + ")"

        ' stream_id=1110yyyy controls the stream number of video
        If StreamID >= &HE0 And StreamID <= &HEF Then Description += " (Video stream number #" + (StreamID And &HF).ToString + ")"

        ' Reserved data stream
        If StreamID >= &HFC And StreamID <= &HFE Then Description += " (reserved data stream)"


        Return Description

    End Function
End Class
