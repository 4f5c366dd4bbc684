''' <summary>
''' Builds TS packets and PSI sections for the tests.
''' </summary>
Public Module Packets

    ''' <summary>
    ''' One 188-byte packet: payload only (adaptation_field_control 1), the rest stuffed with 0xFF.
    ''' </summary>
    Public Function Pkt(ByVal PID As Integer, ByVal CC As Integer, Optional ByVal Start As Boolean = False, Optional ByVal Payload() As Byte = Nothing, Optional ByVal Scrambling As Integer = 0) As Byte()
        Dim P(187) As Byte
        For i As Integer = 4 To 187 : P(i) = &HFF : Next
        P(0) = &H47
        P(1) = CByte(If(Start, &H40, 0) Or (PID >> 8))
        P(2) = CByte(PID And &HFF)
        P(3) = CByte((Scrambling << 6) Or &H10 Or CC)
        If Payload IsNot Nothing Then Array.Copy(Payload, 0, P, 4, Payload.Length)
        Return P
    End Function

    ''' <summary>
    ''' A section after a zero pointer_field: table_id, section_length, id, version with
    ''' current_next_indicator set, section numbers, body and a 4-byte CRC left at zero.
    ''' </summary>
    Public Function Section(ByVal TableID As Integer, ByVal Version As Integer, ByVal ParamArray Body() As Byte) As Byte()
        Dim Length As Integer = 5 + Body.Length + 4
        Dim Head() As Byte = {0, CByte(TableID), CByte(&HB0 Or (Length >> 8)), CByte(Length And &HFF), 0, 1, CByte(&HC1 Or (Version << 1)), 0, 0}
        Return Head.Concat(Body).Concat(New Byte(3) {}).ToArray
    End Function

    ''' <summary>
    ''' PAT naming program 1 on the PMT PID 0x100.
    ''' </summary>
    Public Function PAT(Optional ByVal Version As Integer = 0, Optional ByVal CC As Integer = 0) As Byte()
        Return Pkt(0, CC, True, Section(0, Version, 0, 1, &HE1, 0))
    End Function

    ''' <summary>
    ''' PMT on PID 0x100 with PCR_PID 0x101 and one video stream on 0x101.
    ''' </summary>
    Public Function PMT(Optional ByVal Version As Integer = 0, Optional ByVal CC As Integer = 0) As Byte()
        Return Pkt(&H100, CC, True, Section(2, Version, &HE1, 1, &HF0, 0, 2, &HE1, 1, &HF0, 0))
    End Function

    Public Function PES(Optional ByVal CC As Integer = 0) As Byte()
        Return Pkt(&H101, CC, True, {0, 0, 1, &HE0, 0, 0})
    End Function

    Public Function NullPacket(Optional ByVal CC As Integer = 0) As Byte()
        Return Pkt(&H1FFF, CC)
    End Function

End Module
