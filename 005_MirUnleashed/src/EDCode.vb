''' <summary>
''' Builds and parses the text packets exchanged with the server. MakeHeader fills a Header, and
''' EncodeHeader joins its fields with ")" and 6-bit encodes the result. MakeOutPacket joins that
''' header and an already encoded body with "^j^", encodes the whole string again and appends
''' Chr(30). DecodePacketHeader and DecodePacketBody undo this: they trim the terminator, decode the
''' packet, split it on "^j^" and decode the chosen part once more. Encode6BitBuf and Decode6BitBuf
''' do the bit packing, using the LShift and RShift helpers.
''' </summary>
Module EDCode
Enum BitShiftDir
Left = 1
Right = 2
End Enum

''' <summary>
''' Five numeric fields carried in every packet header; EncodeHeader writes them in declaration
''' order and DecodeHeader reads them back by the same positions.
''' </summary>
Structure Header
    Dim nRecog As Long
    Dim wIdent As Integer
    Dim wParam As Integer
    Dim wTag As Integer
    Dim wSeries As Integer
End Structure

''' <summary>
''' Every character of the result lies between 40 and 103 ('(' to 'g'), because each 6-bit value is
''' offset by 40.
''' </summary>
Function EncodeString(ByVal Str As String)
    Return Encode6BitBuf(Str, 512)
End Function

''' <summary>
''' Works in groups of four characters because Encode6BitBuf resets its bit state after every three
''' source bytes, so each group of four decodes on its own to up to three bytes.
''' </summary>
Function DecodeString(ByVal Str As String)
    Dim Buf As String
    Dim J As Integer
    For J = 1 To Len(Str) / 4
        Buf &= Decode6BitBuf(Mid(Str, J * 4 - 4 + 1, 4))
    Next
    ' Decodes the group that starts after the last one handled by the loop, such as a short tail;
    ' past the end Mid returns an empty string, which decodes to nothing.
    Buf &= Decode6BitBuf(Mid(Str, J * 4 - 4 + 1, 4))
    Return Buf
End Function

Function EncodeHeader(ByVal Header As Header) As String
    Dim Tmp As String
    ' Example: nRecog 5, wIdent 110 and the other fields 0 give "5)110)0)0)0" before encoding.
    Tmp = Header.nRecog & ")" & Header.wIdent & ")" & Header.wParam & ")" & Header.wTag & ")" & Header.wSeries
    Return EncodeString(Tmp)
End Function

Function DecodeHeader(ByVal Header As String) As Header
    ' A missing or non-numeric token raises a conversion error that is skipped, so that field
    ' keeps its default of zero.
    On Error Resume Next

    Dim Tmp As String
    Dim TmpHeader As Header
    Dim Idx As Integer

    Tmp = DecodeString(Header)

    TmpHeader.nRecog = LoadTextures.GetTok(Tmp, 0, ")")
    TmpHeader.wIdent = LoadTextures.GetTok(Tmp, 1, ")")
    TmpHeader.wParam = LoadTextures.GetTok(Tmp, 2, ")")
    TmpHeader.wTag = LoadTextures.GetTok(Tmp, 3, ")")
    TmpHeader.wSeries = LoadTextures.GetTok(Tmp, 4, ")")
    Return TmpHeader
End Function

Function MakeHeader(ByVal wIdent As Short, Optional ByVal nRecog As Long = 0, Optional ByVal wParam As Integer = 0, _
Optional ByVal wTag As Integer = 0, Optional ByVal wSeries As Integer = 0) As String

    Dim Header As Header

    Header.wIdent = wIdent
    Header.nRecog = nRecog
    Header.wParam = wParam
    Header.wTag = wTag
    Header.wSeries = wSeries

    Return EncodeHeader(Header)
End Function

''' <summary>
''' Callers pass an encoded header and an encoded body, so the body ends up encoded twice and
''' DecodePacketBody decodes it twice.
''' </summary>
Function MakeOutPacket(ByVal Header As String, Optional ByVal Body As String = "") As String
    Dim Buff As String
    ' "^j^" cannot occur inside encoded text, because 'j' (106) is above 'g' (103), the highest
    ' encoded character.
    Buff = Header & "^j^" & Body
    Buff = EncodeString(Buff)
    Buff = Buff & Chr(30)

    Return Buff
End Function

Function DecodePacketHeader(ByVal Packet As String) As Header
    Dim TmpPacket As String
    Dim TmpHeaderStr As String
    Dim TmpHeader As Header
    TmpPacket = Packet
    Packet = TmpPacket.TrimEnd(Chr(30))
    Packet = DecodeString(Packet)
    ' Token 0 is the header in its encoded form, and DecodeHeader decodes it a second time.
    TmpHeaderStr = LoadTextures.GetTok(Packet, 0, "^j^")
    TmpHeader = DecodeHeader(TmpHeaderStr)

    Return TmpHeader
End Function

Function DecodePacketBody(ByVal Packet As String) As String
    Dim TmpPacket As String
    Dim TmpBody As String
    Dim TmpBodyStr As String
    TmpPacket = Packet
    Packet = TmpPacket.TrimEnd(Chr(30))
    Packet = DecodeString(Packet)
    TmpBodyStr = LoadTextures.GetTok(Packet, 1, "^j^")
    TmpBody = DecodeString(TmpBodyStr)
    Return TmpBody
End Function

''' <summary>
''' Packs each source byte into 6-bit units offset by 40. Example: "A" (65) gives d0 = 65 \ 4 = 16
''' and d1 = (65 And 3) * 16 = 16, both written as Chr(56), so the output is "88".
''' </summary>
Public Function Encode6BitBuf(ByVal Src As String, ByVal DestLen As Integer)

	Dim i, srcLen As Integer
	Dim s0, d0, d1 As Byte
        Dim bitPos, destChars As Integer
        Dim Dest As String

        srcLen = Len(Src)
        bitPos = 0
        d1 = 0
        destChars = 0

        For i = 0 To srcLen - 1
            s0 = Asc(Mid(Src, i + 1, 1))
            ' With bitPos at 0, 2 and 4 in turn, d0 joins the bits pending in d1 with the top 6 -
            ' bitPos bits of s0, and d1 keeps the low 2 + bitPos bits of s0 moved to the top of a
            ' 6-bit value.
            d0 = d1 Or (RShift(s0, 2 + bitPos) And &H3F)
            d1 = (RShift(LShift(s0, 8 - (2 + bitPos)), 2) And &H3F)
            bitPos += 2
            If bitPos < 6 Then
                Dest &= Chr(d0 + 40)
                destChars += 1
            Else
                Dest &= Chr(d0 + 40)
                Dest &= Chr(d1 + 40)
                destChars += 1
                bitPos = 0
                d1 = 0
            End If
        Next i
        ' Writes the partial unit left over when the input length is not a multiple of three.
        If bitPos > 0 Then
            Dest &= Chr(d1 + 40)
            destChars += 1
            End If
            Return Dest
    End Function

''' <summary>
''' Reverses Encode6BitBuf. Here i counts the bits already held in d0, and a byte is complete once a
''' new 6-bit value brings the total to 8 or more. Example: "88" gives s0 = 16 twice. The first sets
''' d0 = (16 * 4) And 252 = 64 and i = 6, and the second adds 16 \ 16 = 1, which gives 65, "A".
''' </summary>
Public Function Decode6BitBuf(ByVal Data As String)
    Dim bitPos, destChars, i As Integer
    Dim s0 As Byte
    Dim d0 As Byte
    Dim Mask() As Byte = {252, 248, 240, 224, 192}
    Dim Dest As String

    bitPos = 2
            i = 0
            destChars = 0
    d0 = 0
    For J = 1 To Len(Data)
        ' Characters below '(' (40), such as the Chr(30) terminator, are skipped.
        If (Asc(Mid(Data, J, 1)) - &H28) >= 0 Then
            s0 = Asc(Mid(Data, J, 1)) - &H28
        Else
            Continue For
        End If
        If (i + 6) >= 8 Then
            Dim B As Byte
            B = d0 Or (RShift((s0 And &H3F), (6 - bitPos)))
            Dest &= Chr(B)
            i = 0
            ' bitPos steps through 2, 4 and 6. At 6 the whole value went into the byte, so nothing
            ' is carried and the cycle starts again.
            If bitPos < 6 Then
                bitPos += 2
            Else
                bitPos = 2
                Continue For
            End If
        End If
        ' Keeps the unused bits of s0, shifted up, and the mask drops the bits already written.
        ' Bits still pending at the end are discarded, so the encoder's padding produces no extra
        ' byte.
        d0 = LShift(s0, bitPos) And Mask(bitPos - 2)
        i = 8 - bitPos
    Next J
    Return Dest
End Function

''' <summary>
''' Shifts by multiplying or integer-dividing by 2 ^ lbits; for non-negative values the right shift
''' gives the same result as a logical shift.
''' </summary>
Function Shift(ByVal lvalue As Long, ByVal lbits As Long, ByVal ldir As BitShiftDir)
    If ldir = BitShiftDir.Left Then
        Shift = lvalue * (2 ^ lbits)
    End If
    If ldir = BitShiftDir.Right Then
        Shift = lvalue \ (2 ^ lbits)
    End If
End Function
Function LShift(ByVal lvalue As Long, ByVal lbits As Long) As Long
    LShift = CLng(Shift(lvalue, lbits, BitShiftDir.Left))
End Function
Function RShift(ByVal lvalue As Long, ByVal lbits As Long) As Long
	RShift = CLng(Shift(lvalue, lbits, BitShiftDir.Right))
End Function

End Module
