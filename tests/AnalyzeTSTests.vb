''' <summary>
''' Unit tests that feed hand-built packets from the Packets module into a fresh AnalyzeTS and check
''' three things: its global counters, the per-PID InfoPID records in TSPIDS, and the text of its
''' PAT, PMT and TS message events. Packet order matters, because continuity and version checks
''' compare each packet with the previous one on its PID.
''' </summary>
Public Class AnalyzeTSTests

    Private Function Info(ByVal Analyzer As AnalyzeTS, ByVal PID As Integer) As AnalyzeTS.InfoPID
        Return CType(Analyzer.TSPIDS(PID), AnalyzeTS.InfoPID)
    End Function

    <Fact>
    Public Sub WrongSizeAndMissingSyncAreErrorsWithoutPID()
        Dim Analyzer As New AnalyzeTS
        Dim NoSync() As Byte = NullPacket()
        ' Keeps the 188-byte size but removes the 0x47 sync byte, so each of the two packets fails
        ' a different check.
        NoSync(0) = 0
        Analyzer.NewPacket(New Byte(99) {})
        Analyzer.NewPacket(NoSync)
        Assert.Equal(2, Analyzer.TSReceived)
        Assert.Equal(2, Analyzer.TSError)
        Assert.Equal(0, Analyzer.TSPIDS.Count)
    End Sub

    <Fact>
    Public Sub ContinuityCounterWrapsCountsGapsOnceAndSkipsFirstAndNullPackets()
        Dim Analyzer As New AnalyzeTS
        ' 15 to 0 is the normal modulo-16 wrap, and the first packet has nothing to compare with,
        ' so only the step from 1 to 3 counts as a gap.
        For Each CC As Integer In {14, 15, 0, 1, 3, 4}
            Analyzer.NewPacket(Pkt(&H101, CC))
            ' Null packets get CCs 6, 11, 0, 5, 15 and 4, yet PID 0x1FFF must report no continuity
            ' error.
            Analyzer.NewPacket(NullPacket(CC * 5 Mod 16))
        Next
        Assert.Equal(1, Info(Analyzer, &H101).ContinuityError)
        Assert.Equal(0, Info(Analyzer, &H1FFF).ContinuityError)
        Assert.Equal("NUL", Info(Analyzer, &H1FFF).Type)
    End Sub

    <Fact>
    Public Sub ScrambledAndUnscrambledAreCountedApart()
        Dim Analyzer As New AnalyzeTS
        ' Scrambling values 2 and 3 both count as scrambled, and 0 counts as unscrambled.
        Analyzer.NewPacket(Pkt(&H101, 0, Scrambling:=2))
        Analyzer.NewPacket(Pkt(&H101, 1, Scrambling:=3))
        Analyzer.NewPacket(Pkt(&H101, 2))
        Assert.Equal(2, Analyzer.TSScrambled)
        Assert.Equal(1, Analyzer.TSUnscrambled)
        Assert.Equal(2, Info(Analyzer, &H101).Scrambled)
        Assert.Equal(1, Info(Analyzer, &H101).Unscrambled)
    End Sub

    <Fact>
    Public Sub PATAndPMTVersionChangesAreReported()
        Dim Analyzer As New AnalyzeTS
        Dim Messages As New List(Of String)
        AddHandler Analyzer.OnNewPATMessage, Sub(M) Messages.Add("PAT " & M)
        AddHandler Analyzer.OnNewPMTMessage, Sub(M) Messages.Add("PMT " & M)
        ' Versions 0, 1 and 5 in turn: 1 follows 0, but 5 does not follow 1.
        Analyzer.NewPacket(PAT(0))
        Analyzer.NewPacket(PAT(1, 1))
        Analyzer.NewPacket(PAT(5, 2))
        ' The repeated version 3 must neither re-announce PID 256 nor dump the table again, so
        ' PCR_PID appears only for versions 3 and 4.
        Analyzer.NewPacket(PMT(3, 0))
        Analyzer.NewPacket(PMT(3, 1))
        Analyzer.NewPacket(PMT(4, 2))
        Dim Text As String = String.Join(vbLf, Messages)
        Assert.Contains("PAT INFO: First PAT found with version 0", Text)
        Assert.Contains("PAT INFO: Found new PAT version 1, last PAT version was 0" & vbLf & "PAT INFO: New version is consecutive", Text)
        Assert.Contains("PAT INFO: Found new PAT version 5, last PAT version was 1" & vbLf & "PAT ERROR: New version isn't consecutive", Text)
        Assert.Equal(1, Messages.Where(Function(M) M.StartsWith("PMT INFO: New PMT PID=256")).Count)
        Assert.Contains("PMT INFO: Found new PMT version 4 for PID=256", Text)
        Assert.Equal(2, Messages.Where(Function(M) M.Contains("PCR_PID             = 257")).Count)
    End Sub

    <Fact>
    Public Sub TableOnWrongPIDIsAnErrorAndOptionalTablesAreListedOnce()
        Dim Analyzer As New AnalyzeTS
        Dim Messages As New List(Of String)
        AddHandler Analyzer.OnNewTSMessage, Sub(M) Messages.Add(M)
        ' A PAT section (table_id 0) outside PID 0 raises an error.
        Analyzer.NewPacket(Pkt(&H100, 0, True, Section(0, 0, 0, 1, &HE1, 0)))
        Analyzer.NewPacket(Pkt(&H11, 0, True, Section(&H4A, 0)))
        ' The second BAT on PID 0x11 must not append the name again.
        Analyzer.NewPacket(Pkt(&H11, 1, True, Section(&H4A, 0)))
        Assert.Contains("ERROR: table_id=0 (PAT) found for PID=256", Messages)
        Assert.Equal("Unknown", Info(Analyzer, &H100).Type)
        Assert.Equal("DVB-Optional-BAT", Info(Analyzer, &H11).Optional)
    End Sub

    <Fact>
    Public Sub SectionsCutShortByTheAdaptationFieldAreNotReadPastThePacket()
        Dim Analyzer As New AnalyzeTS
        Dim Messages As New List(Of String)
        AddHandler Analyzer.OnNewPMTMessage, Sub(M) Messages.Add(M)
        ' PAT and PMT starts that stop after table_id, after one more byte, and (PMT) before
        ' PCR_PID, each at the end of a packet filled by its adaptation field.
        Dim CC As Integer = 0
        For Each Payload As Byte() In {New Byte() {0, 0}, New Byte() {0, 0, &HB0}, New Byte() {0, 2}, New Byte() {0, 2, &HB0}, New Byte() {0, 2, &HB0, &H12, 0, 1, &HC1, 0, 0}}
            Dim P() As Byte = Pkt(If(Payload(1) = 0, 0, &H100), CC Mod 16, True)
            ' Sets adaptation_field_control to 3, so an adaptation field comes before the payload.
            P(3) = P(3) Or &H20
            ' 4 header bytes + 1 length byte + (183 - n) + n = 188, so the section start ends at
            ' byte 187; the 9-byte PMT start gives 174.
            P(4) = CByte(183 - Payload.Length)
            Array.Copy(Payload, 0, P, 188 - Payload.Length, Payload.Length)
            Analyzer.NewPacket(P)
            CC += 1
        Next
        ' The test passes only if NewPacket returned for every truncated section.
        Assert.Equal(2, Info(Analyzer, 0).Received)
        Assert.Equal(3, Info(Analyzer, &H100).Received)
        ' Only the last PMT start holds a full header, and its 0xC1 byte gives version 0.
        Assert.Contains("INFO: New PMT PID=256 found with version 0", Messages)
    End Sub

    <Fact>
    Public Sub StreamDescriptionNamesAudioAndVideoIds()
        Dim Analyzer As New AnalyzeTS
        ' The low five bits of 0xD1 give 17, and 0xB9 is neither an audio nor a video id.
        Assert.Equal("Stream ID=0xD1 (Audio stream number #17)", Analyzer.StreamDescription(&HD1))
        Assert.Equal("Stream ID=0xE0 (Video stream number #0)", Analyzer.StreamDescription(&HE0))
        Assert.Equal("Stream ID=0xB9", Analyzer.StreamDescription(&HB9))
    End Sub

End Class
