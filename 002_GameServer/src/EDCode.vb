''' <summary>
''' Turns text into printable characters and back, and builds and reads the packets exchanged with
''' the client. Encode6BitBuf spreads every 3 bytes over 4 characters of 6 bits each, offset by 40,
''' and Decode6BitBuf reverses it. A packet is the encoded header, the separator ^j^ and the body,
''' all encoded again and ended with Chr(30). Readers strip that terminator, decode, split, and
''' decode each part once more. Header fields travel as decimal text joined by ')'.
''' </summary>
Module EDCode

    Enum BitShiftDir As Integer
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

    Public Function EncodeString(ByVal Str As String)
        Return Encode6BitBuf(Str, 512)
    End Function

    Public Function DecodeString(ByVal Str As String)
        Dim i, n As Integer
        Dim Result As String
        ' The division is rounded to an Integer, so the loop may stop short of a 1 or 2 character
        ' tail. The call after the loop decodes that tail, or gets an empty piece from Mid when
        ' the loop already covered it. Groups of 4 decode independently because the encoder
        ' restarts every 3 bytes.
        n = (Len(Str) / 4)
        For i = 1 To n
            Result = Result & Decode6BitBuf(Mid$(Str, (i * 4) - 3, 4))
        Next i
        Result = Result & Decode6BitBuf(Mid$(Str, (i * 4) - 3, 4))
        Return Result
    End Function

    Public Function EncodeHeader(ByVal Header As Header) As String
        Dim HeaderStr As String
        ' Example: nRecog 5, wIdent 10 and zeros elsewhere give "5)10)0)0)0" before encoding.
        HeaderStr = (Header.nRecog & ")" & Header.wIdent & ")" & Header.wParam & ")" & Header.wTag & ")" & Header.wSeries)
        Return EncodeString(HeaderStr)
    End Function

    Public Function DecodeHeader(ByVal Header As String) As Header
        Dim Str As String

        Dim Result As Header
        ' A missing token comes back as "failure", whose conversion fails. Resume Next then skips
        ' that assignment and leaves the field at 0.
        On Error Resume Next
        Str = DecodeString(Header)
        Result.nRecog = GetTok(Str, 0, ")")
        Result.wIdent = GetTok(Str, 1, ")")
        Result.wParam = GetTok(Str, 2, ")")
        Result.wTag = GetTok(Str, 3, ")")
        Result.wSeries = GetTok(Str, 4, ")")

        Return Result
    End Function

    Public Function MakeHeader(ByVal wIdent As Short, Optional ByVal nRecog As Long = 0, Optional ByVal wParam As Integer = 0, Optional ByVal wTag As Integer = 0, Optional ByVal wSeries As Integer = 0) As String
        Dim Header As Header
        Header.wIdent = wIdent
        Header.nRecog = nRecog
        Header.wParam = wParam
        Header.wTag = wTag
        Header.wSeries = wSeries

        Return EncodeHeader(Header)
    End Function

    Public Function MakeOutPacket(ByVal Header As String, Optional ByVal Body As String = "") As String
        Dim Str As String
        ' Encoded characters run from Chr(40) to Chr(103), so neither the j of the separator nor
        ' Chr(30) can occur inside an encoded part.
        Str = Header & "^j^" & Body
        Str = EncodeString(Str)
        Str = Str & Chr(30)
        Return Str
    End Function

    Public Function DecodePacketHeader(ByVal Packet As String) As Header
        Dim HeaderStr As String
        Dim Header As Header
        Packet = Packet.TrimEnd(Chr(30))
        Packet = DecodeString(Packet)
        HeaderStr = GetTok(Packet, 0, "^j^")
        Header = DecodeHeader(HeaderStr)
        Return Header
    End Function

    Public Function DecodePacketBody(ByVal Packet As String) As String
        Dim Body As String
        Dim BodyStr As String
        Packet = Packet.TrimEnd(Chr(30))
        Packet = DecodeString(Packet)
        BodyStr = GetTok(Packet, 1, "^j^")
        ' The body goes through two decodes, so it must have been passed through EncodeString
        ' before MakeOutPacket.
        Body = DecodeString(BodyStr)
        Return Body
    End Function


    Public Function Encode6BitBuf(ByVal Src As String, ByVal DestLen As Integer)
        Dim nSrcLen, y, nDestPos, nLeft As Integer
        Dim cData, cBits, cRest As Byte
        Dim Result As String
        nSrcLen = Len(Src)
        nLeft = 0
        cRest = 0
        nDestPos = 0
        For y = 0 To nSrcLen - 1
            cData = Asc(Mid$(Src, y + 1, 1))
            ' cBits joins the carried bits with the top 6 - nLeft bits of this byte, and cRest
            ' keeps the low 2 + nLeft bits at the top of a 6-bit value. For byte 65 both are 16,
            ' so "A" encodes as "88".
            cBits = cRest Or (RShift(cData, 2 + nLeft) And 63)
            cRest = RShift(LShift(cData, 8 - (2 + nLeft)), 2) And 63
            nLeft = nLeft + 2
            ' After the third byte the carry is a full 6 bits, so it is written at once and the
            ' state resets.
            If (nLeft < 6) Then
                Result = Result & Chr(cBits + 40)
                nDestPos = nDestPos + 1
            Else
                Result = Result & Chr(cBits + 40)
                Result = Result & Chr(cRest + 40)
                nDestPos = nDestPos + 1
                nLeft = 0
                cRest = 0
            End If
        Next y
        If (nLeft > 0) Then
            Result = Result & Chr(cRest + 40)
            nDestPos = nDestPos + 1
        End If
        Encode6BitBuf = Result
    End Function

    Public Function Decode6BitBuf(ByVal Data As String)
        Dim BitMask As Byte() = New Byte() {252, 248, 240, 224, 192}
        Dim nSrcPos, nSrcBit, nDestBit As Integer
        Dim cSrcBit, cRest, z As Byte
        Dim Result As String
        nSrcBit = 2
        nDestBit = 0
        nSrcPos = 0
        cRest = 0
        For nSrcPos = 1 To Len(Data)
            If Asc(Mid$(Data, nSrcPos, 1)) - 40 >= 0 Then
                cSrcBit = Asc(Mid$(Data, nSrcPos, 1)) - 40
            Else
                GoTo L1
            End If

            ' nSrcBit (2, 4 or 6) is how many bits of this character complete the byte pending in
            ' cRest. For "88", the first 16 leaves cRest 64, and the second adds 16 >> 4 = 1,
            ' giving 65.
            If nDestBit + 6 >= 8 Then
                z = cRest Or RShift(cSrcBit And 63, 6 - nSrcBit)
                Result = Result & Chr$(z)
                nDestBit = 0
                If nSrcBit < 6 Then
                    nSrcBit = nSrcBit + 2
                Else
                    nSrcBit = 2
                    GoTo L1
                End If
            End If
            cRest = LShift(cSrcBit, nSrcBit) And BitMask(nSrcBit - 2)
            nDestBit = 8 - nSrcBit
L1:
        Next nSrcPos
        Decode6BitBuf = Result
    End Function

    ''' <summary>
    ''' Shifts by multiplying or integer-dividing by a power of two, with no width mask, so callers
    ''' And the result to keep the bits they need.
    ''' </summary>
    Public Function Shift(ByVal lvalue As Long, ByVal lbits As Long, ByVal ldir As BitShiftDir)
        If ldir = BitShiftDir.Left Then
            Shift = lvalue * 2 ^ lbits
        End If
        If ldir = BitShiftDir.Right Then
            Shift = (lvalue \ 2 ^ lbits)
        End If
    End Function

    Function LShift(ByVal lvalue As Long, ByVal lbits As Long) As Long
        LShift = Shift(lvalue, lbits, BitShiftDir.Left)
    End Function

    Function RShift(ByVal lvalue As Long, ByVal lbits As Long) As Long
        RShift = Shift(lvalue, lbits, BitShiftDir.Right)
    End Function


End Module
