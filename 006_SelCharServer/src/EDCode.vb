Imports Microsoft.VisualBasic
Module EDCode

    Enum BitShiftDir
        Left = 1
        Right = 2
    End Enum
    Structure Header
        Dim nRecog As Long
        Dim wIdent As Integer
        Dim wParam As Integer
        Dim wTag As Integer
        Dim wSeries As Integer
    End Structure

    ' ---- Custom Code
    Public Function EncodeString(ByVal Str As String)
        ' The 512 passed as the length has no effect, because Encode6BitBuf never reads it, so the
        ' output length depends only on the input: every 3 characters become 4.
        EncodeString = Encode6BitBuf(Str, 512)
    End Function

    ''' <summary>
    ''' Each 4-character group of Encode6BitBuf output holds exactly 3 whole bytes, so the groups
    ''' can be decoded one at a time and joined. The call after the loop picks up a shorter group
    ''' left at the end.
    ''' </summary>
    Public Function DecodeString(ByVal Str As String)
        Dim PartCounter As Integer
        Dim Result As String
        Dim I As Integer
        PartCounter = Len(Str) / 4
        For I = 1 To PartCounter
            Result = Result & Decode6BitBuf(Mid(Str, I * 4 - 4 + 1, 4))
        Next I
        Result = Result & Decode6BitBuf(Mid(Str, I * 4 - 4 + 1, 4))
        DecodeString = Result
    End Function

    ''' <summary>
    ''' The five fields are joined with ")" as plain decimal text and then 6-bit encoded.
    ''' DecodeHeader splits on that same separator, so the field order here must match the token
    ''' indexes there.
    ''' </summary>
    Public Function EncodeHeader(ByVal Header As Header) As String
        Dim Result As String
        Result = Header.nRecog & ")" & _
        Header.wIdent & ")" & _
        Header.wParam & ")" & _
        Header.wTag & ")" & _
        Header.wSeries
        EncodeHeader = EncodeString(Result)
    End Function
    Public Function DecodeHeader(ByVal Header As String) As Header
        ' If a field is missing, GetTok returns "failure", which cannot be converted to a number.
        ' Resume Next then skips that assignment and the field stays 0 instead of raising an
        ' error.
        On Error Resume Next

        Dim DecodedHeader As String
        DecodedHeader = DecodeString(Header)

        DecodeHeader.nRecog = GetTok(DecodedHeader, 0, ")")
        DecodeHeader.wIdent = GetTok(DecodedHeader, 1, ")")
        DecodeHeader.wParam = GetTok(DecodedHeader, 2, ")")
        DecodeHeader.wTag = GetTok(DecodedHeader, 3, ")")
        DecodeHeader.wSeries = GetTok(DecodedHeader, 4, ")")
    End Function

    Public Function MakeHeader(ByVal wIdent As Short, Optional ByVal nRecog As Long = 0, Optional ByVal wParam As Integer = 0, Optional ByVal wTag As Integer = 0, Optional ByVal wSeries As Integer = 0) As String
        Dim Result As Header
        Result.wIdent = wIdent
        Result.nRecog = nRecog
        Result.wParam = wParam
        Result.wTag = wTag
        Result.wSeries = wSeries
        MakeHeader = EncodeHeader(Result)
    End Function

    ''' <summary>
    ''' The header is expected to be encoded already, as MakeHeader returns it, so the header ends
    ''' up encoded twice. Chr(30) marks the end of the packet and is stripped again by the decode
    ''' functions.
    ''' </summary>
    Public Function MakeOutPacket(ByVal Header As String, Optional ByVal Body As String = "") As String
        Dim Result As String
        Result = Header & "^j^" & Body
        Result = EncodeString(Result)
        Result = Result & Chr(30)
        MakeOutPacket = Result
    End Function

    Public Function DecodePacketHeader(ByVal Packet As String) As Header
        Dim Header As String

        Packet = Packet.TrimEnd(Chr(30))
        Packet = DecodeString(Packet)
        Header = GetTok(Packet, 0, "^j^")

        Dim DecodeHeaderT As Header
        ' The outer decode only gives back the header that MakeHeader encoded, so DecodeHeader has
        ' to decode it a second time.
        DecodeHeaderT = DecodeHeader(Header)

        DecodePacketHeader = DecodeHeaderT
    End Function

    Public Function DecodePacketBody(ByVal Packet As String) As String
        Dim Body As String

        Packet = Packet.TrimEnd(Chr(30))
        Packet = DecodeString(Packet)
        Body = GetTok(Packet, 1, "^j^")

        ' The body is decoded twice: once as part of the whole packet and once on its own. This
        ' matches a body that was encoded before MakeOutPacket wrapped it.
        DecodePacketBody = DecodeString(Body)
    End Function
    Public Function Encode6BitBuf(ByVal Src As String, ByVal DestLen As Integer)
        Dim X As Byte
        Dim nLen As Integer
        Dim nIdx As Integer
        Dim nCh As Byte
        Dim nBuf As Byte
        Dim nBitPos As Integer
        Dim DestPos As Integer

        Dim Result As String

        nLen = Len(Src)
        nBitPos = 0
        nBuf = 0
        DestPos = 0

        ' Three input bytes give four 6-bit values, each offset by 40 to make a printable
        ' character. For "A" (65), nCh is 65>>2 = 16 and the low two bits give nBuf = 1*16 = 16,
        ' so the result is "88".
        For nIdx = 0 To nLen - 1
            X = Asc((Mid(Src, nIdx + 1, 1)))
            nCh = (nBuf Or ((RShift(X, (2 + nBitPos)) And 63)))
            nBuf = RShift(LShift(X, (8 - (2 + nBitPos))), 2) And 63
            nBitPos = nBitPos + 2

            If nBitPos < 6 Then
                Result = Result + Chr(nCh + 40)
                DestPos = DestPos + 1
            Else
                Result = Result + Chr(nCh + 40)
                Result = Result + Chr(nBuf + 40)
                DestPos = DestPos + 1

                nBitPos = 0
                nBuf = 0
            End If
        Next nIdx


        ' A trailing group of one or two bytes still leaves bits in nBuf, and they are written out
        ' as one final character.
        If nBitPos > 0 Then
            Result = Result + Chr(nBuf + 40)
            DestPos = DestPos + 1
        End If
        Encode6BitBuf = Result
    End Function
    Public Function Decode6BitBuf(ByVal Data As String)
        Dim cMask As Byte()
        Dim nBitPos As Integer
        Dim nIdx As Integer
        Dim CurrentByte As Byte
        Dim nOffset As Integer
        Dim cBuf As Byte

        Dim Result As String

        ' Only index nBitPos-2 is used, with nBitPos 2, 4 or 6, so the masks that apply are 252,
        ' 240 and 192.
        cMask = New Byte() {252, 248, 240, 224, 192}
        nBitPos = 2
        nOffset = 0
        nIdx = 0
        cBuf = 0
        For Counter = 1 To Len(Data)
            Dim DecodedByte As Byte
            ' Characters below code 40 cannot come from the encoder and are skipped.
            If Asc(Mid(Data, Counter, 1)) - 40 >= 0 Then
                CurrentByte = Asc(Mid(Data, Counter, 1)) - 40
                If nOffset + 6 >= 8 Then
                    ' Tracing "88": the first 16 stores cBuf = (16<<2) And 252 = 64. The second 16
                    ' gives 64 Or (16>>4) = 65, which is "A".
                    DecodedByte = (cBuf Or RShift((CurrentByte And 63), (6 - nBitPos)))
                    Result = Result + Chr(DecodedByte)
                    nOffset = 0
                    If nBitPos < 6 Then
                        nBitPos = nBitPos + 2
                    Else
                        nBitPos = 2
                        Continue For
                    End If
                End If
                cBuf = (LShift(CurrentByte, nBitPos) And cMask(nBitPos - 2))
                nOffset = (8 - nBitPos)
            End If
        Next


        Decode6BitBuf = Result
    End Function
    ''' <summary>
    ''' The shifts are done with multiplication and with integer division by powers of two. The
    ''' right shift uses "\", so it truncates rather than rounding.
    ''' </summary>
    Public Function Shift(ByVal lvalue As Long, ByVal lbits As Long, ByVal ldir As BitShiftDir)

        If (ldir = BitShiftDir.Left) Then
            Shift = lvalue * (2 ^ lbits)
        End If
        If (ldir = BitShiftDir.Right) Then
            Shift = (lvalue \ (2 ^ lbits))
        End If
    End Function
    Public Function LShift(ByVal lvalue As Long, ByVal lbits As Long) As Long
        LShift = Shift(lvalue, lbits, BitShiftDir.Left)
    End Function
    Public Function RShift(ByVal lvalue As Long, ByVal lbits As Long) As Long
        RShift = Shift(lvalue, lbits, BitShiftDir.Right)
    End Function

End Module
