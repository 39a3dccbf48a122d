Module modNpc

    ''' <summary>
    ''' Reads every row of TBL_Npc in reader order and, for each row, builds a clsNpc, registers it,
    ''' places it on its map and loads its script. The reader and command are closed only after the
    ''' last row.
    ''' </summary>
    Public Sub LoadNpcs()

        Dim SqlComm As SqlClient.SqlCommand
        Dim SqlRead As SqlClient.SqlDataReader
        Dim tempNpc As clsNpc
        Dim tempMap As Map
        Dim objectplaced As Boolean = False
        Dim x As Integer

        SqlComm = New SqlClient.SqlCommand("select * from TBL_Npc", SqlConnDB)
        SqlRead = SqlComm.ExecuteReader

        Do While SqlRead.Read

            tempNpc = New clsNpc

            With tempNpc
                .Filename = SqlRead("Filename")
                .Name = SqlRead("Name")
                .Map = SqlRead("Map")
                .X = SqlRead("X")
                .Y = SqlRead("Y")
                .NpcLook = SqlRead("Looks")
                ' Tax is read as text, trimmed, and converted to Boolean when it is assigned.
                .Tax = Trim(SqlRead("Tax"))
                ' Ids are taken from NpcList.Count before the add, so NPCs get 9000, 9001, ... in
                ' reader order: ObjectList keys players by their socket slot from 0 up, and
                ' monsters from 40000 up; the client keeps NPC ids up to 10000.
                .NpcId = 9000 + NpcList.Count
            End With

            ' An id already present in ObjectList is not added again, and in that case
            ' NpcList.Count does not grow either.
            If Not ObjectList.Contains(tempNpc.NpcId) Then
                ObjectList.Add(tempNpc.NpcId, tempNpc)
                NpcList.Add(NpcList.Count, tempNpc.NpcId)
            End If

            tempMap = Maps.Item(tempNpc.Map)

            objectplaced = False
            x = 0

            ' Up to ten objects can share one tile. Keys are "X/Y/slot" with slot 0 to 9, and the
            ' NPC takes the first free one. For example, an NPC at 120,45 whose tile already holds
            ' 120/45/0 is stored under 120/45/1. If all ten slots are taken, the NPC is not placed
            ' on the map but its script is still loaded.
            Do While x < 10 And objectplaced = False
                If Not tempMap.ObjectList.Contains(tempNpc.X & "/" & tempNpc.Y & "/" & x) Then
                    tempMap.ObjectList.Add(tempNpc.X & "/" & tempNpc.Y & "/" & x, tempNpc.NpcId)
                    objectplaced = True
                End If
                x = x + 1
            Loop

            ' LoadNpc fills NpcCode on this same object, which ObjectList already holds, so the
            ' registered NPC gets the parsed script.
            LoadNpc(tempNpc)

        Loop

        SqlRead.Close()
        SqlComm.Dispose()

        SqlRead = Nothing
        SqlComm = Nothing

    End Sub

    ''' <summary>
    ''' Parses the NPC's script file in two passes, using two readers on the same file. The first
    ''' pass only counts lines that begin with "[" into NpcCode.SubCount. The second pass builds one
    ''' clsNpcSub per "[@...]" header and stores it in NpcCode.NpcSub from index 1 up. A missing
    ''' file is logged and leaves the NPC with no subs.
    ''' </summary>
    Public Sub LoadNpc(ByVal Npc As clsNpc)
        Dim tempstr As String
        Dim tempstrnewsub As clsNpc.clsNpcSub
        Dim strnumeric As String
        Dim strone As String
        Dim strtwo As String
        Dim tempstrone As String
        Dim tempstrtwo As String
        Dim count As Integer
        Dim tempnpcsub As clsNpc.clsNpcSub

        If System.IO.File.Exists(Config.NpcFolder & Npc.Filename & ".txt") = False Then
            AddLog("LoadNpc", Npc.Filename & ".txt not found")
            Exit Sub
        End If

        Dim objreadfile As System.IO.TextReader = System.IO.File.OpenText(Config.NpcFolder & Npc.Filename & ".txt")
        Dim objreadmainloopfile As System.IO.TextReader = System.IO.File.OpenText(Config.NpcFolder & Npc.Filename & ".txt")

        tempstr = objreadfile.ReadLine
        strnumeric = objreadmainloopfile.ReadLine
        ' Every line starting with "[" adds one to SubCount, which ProccessNpcMain and ProccessNpc
        ' use as the last NpcSub index they read.
        Do While Not strnumeric Is Nothing

            If strnumeric.StartsWith("[") Then
                Npc.NpcCode.SubCount = Npc.NpcCode.SubCount + 1
            End If

            strnumeric = objreadmainloopfile.ReadLine

        Loop

        ' Second pass: tempstr holds the current line, and the inner loops read ahead with the
        ' same reader. When a block stops at a directive or header, that line is re-dispatched
        ' through the labels instead of being read again.
        Do While Not tempstr Is Nothing

lbl_readagain:
            Select Case True
                Case tempstr.StartsWith(";") 'ignore lines starting with ;
                    Exit Select

                ' A header opens a new sub. The sub before it was parked in tempstrnewsub when the
                ' inner loop met this header, and it is stored now at count - 1. The first header
                ' has nothing to store.
                Case tempstr.StartsWith("[@") And tempstr.EndsWith("]") 'look for new subs
                    tempnpcsub = New clsNpc.clsNpcSub
                    count = count + 1

                    If count <> 1 Then
                        Npc.NpcCode.NpcSub(count - 1) = tempstrnewsub
                    End If

                    ' The title keeps its brackets, for example "[@main]".
                    tempnpcsub.SubTitle = tempstr

                    ' Reads the sub's lines until a header or the end of the file. Lines that
                    ' match no directive, such as text before the first directive, are skipped.
                    Do While Not tempstr Is Nothing
                        tempstr = objreadfile.ReadLine

lbl_readagain2:
                        Select Case True

                            ' A line starting with "[" ends the sub. The sub is kept in
                            ' tempstrnewsub, and the header line goes back to the outer Select,
                            ' which stores the sub when it meets an "[@" header.
                            Case tempstr.StartsWith("[") 'new subs
                                tempstrnewsub = tempnpcsub
                                GoTo lbl_readagain

                            ' Directive names are compared without regard to case, but a directive
                            ' must fill the whole line.
                            Case tempstr.ToUpper() = "#SAY"

                                strone = ""
                                tempstr = objreadfile.ReadLine

                                ' End of file is caught here rather than by the loop test. When
                                ' ReadLine returns Nothing, tempstr.ToUpper() in the check below
                                ' throws, because Or evaluates every operand, and the handler
                                ' stores the text gathered so far and leaves the inner loop.
                                On Error GoTo SkipLoop

                                ' Say lines are joined with vbNewLine, and FormatSay later also
                                ' turns each backslash into a line break.
                                Do While tempstr Is Nothing = False And Not tempstr.StartsWith("[") And Not tempstr.StartsWith("#")

                                    If strone = "" Then
                                        strone = tempstr
                                    Else
                                        strone = strone & vbNewLine & tempstr
                                    End If

                                    tempstr = objreadfile.ReadLine

                                    If tempstr.ToUpper() = "#ACT" Or tempstr.ToUpper() = "#ELSESAY" Or tempstr.ToUpper() = "#IF" Or tempstr.ToUpper() = "#ELSEACT" Or tempstr.StartsWith("[") Or tempstr Is Nothing = True Then
                                        strone = strone.Replace("#SAY", "")

                                        tempnpcsub.NpcSay = strone
                                        ' The directive or header that stopped the block is still
                                        ' in tempstr, so control jumps back to dispatch it without
                                        ' another ReadLine.
                                        GoTo lbl_readagain2
                                    End If
                                Loop
                                GoTo lbl_readagain2

' Reached through the error handler at the end of the file. Exit Do leaves the inner loop so that
' the last sub is stored below.
SkipLoop:
                                tempnpcsub.NpcSay = strone
                                Exit Do

                            ' Unlike the other blocks, an #ACT block keeps lines that start with
                            ' "#" unless they are one of the listed directives, so an action line
                            ' may itself begin with "#".
                            Case tempstr.ToUpper() = "#ACT"

                                strtwo = ""
                                tempstr = objreadfile.ReadLine

                                On Error GoTo SkipLoop2

                                Do While Not tempstr Is Nothing

                                    If strtwo = "" Then
                                        strtwo = tempstr
                                    Else
                                        strtwo = strtwo & vbNewLine & tempstr
                                    End If

                                    tempstr = objreadfile.ReadLine

                                    If tempstr.ToUpper() = "#SAY" Or tempstr.ToUpper() = "#ELSESAY" Or tempstr.ToUpper() = "#IF" Or tempstr.ToUpper() = "#ELSEACT" Or tempstr.StartsWith("[") Then
                                        strtwo = strtwo.Replace("#ACT", "")

                                        tempnpcsub.NpcAct = strtwo
                                        GoTo lbl_readagain2
                                    End If
                                Loop
                                GoTo lbl_readagain2

SkipLoop2:
                                tempnpcsub.NpcAct = strtwo
                                Exit Do

                            ' Each line of an #IF block is one CheckIF condition, such as
                            ' "checklevel 20".
                            Case tempstr.ToUpper() = "#IF"

                                strtwo = ""
                                tempstr = objreadfile.ReadLine

                                On Error GoTo SkipLoop3

                                ' The loop test calls tempstr.StartsWith before it checks for
                                ' Nothing, because And evaluates both sides, so an #IF header on
                                ' the last line also ends in the SkipLoop3 handler.
                                Do While tempstr.StartsWith("[") = False And Not tempstr Is Nothing And Not tempstr.StartsWith("#")

                                    If strtwo = "" Then
                                        strtwo = tempstr
                                    Else
                                        strtwo = strtwo & vbNewLine & tempstr
                                    End If

                                    tempstr = objreadfile.ReadLine

                                    If tempstr.ToUpper() = "#SAY" Or tempstr.ToUpper() = "#ELSESAY" Or tempstr.ToUpper() = "#ELSEACT" Or tempstr.ToUpper() = "#ACT" Or tempstr.StartsWith("[") Then
                                        strtwo = strtwo.Replace("#IF", "")

                                        tempnpcsub.NpcIF = strtwo
                                        GoTo lbl_readagain2
                                    End If
                                Loop
                                GoTo lbl_readagain2

SkipLoop3:
                                tempnpcsub.NpcIF = strtwo
                                Exit Do

                            ' This text is sent instead of #SAY when an #IF condition fails.
                            Case tempstr.ToUpper() = "#ELSESAY"

                                tempstrone = ""
                                tempstr = objreadfile.ReadLine

                                On Error GoTo skiploop4

                                Do While tempstr.StartsWith("[") = False And Not tempstr Is Nothing And Not tempstr.StartsWith("#")

                                    If tempstrone = "" Then
                                        tempstrone = tempstr
                                    Else
                                        tempstrone = tempstrone & vbNewLine & tempstr
                                    End If

                                    tempstr = objreadfile.ReadLine

                                    If tempstr.ToUpper() = "#SAY" Or tempstr.ToUpper() = "#IF" Or tempstr.ToUpper() = "#ELSEACT" Or tempstr.ToUpper() = "#ACT" Or tempstr.StartsWith("[") Then
                                        tempstrone = tempstrone.Replace("#ELSESAY", "")

                                        tempnpcsub.NpcElseSay = tempstrone
                                        GoTo lbl_readagain2
                                    End If

                                Loop
                                GoTo lbl_readagain2

skiploop4:
                                tempnpcsub.NPCElseSay = tempstrone
                                Exit Do

                            ' These actions run instead of #ACT when an #IF condition fails.
                            Case tempstr.ToUpper() = "#ELSEACT"

                                tempstrtwo = ""
                                tempstr = objreadfile.ReadLine
                                On Error GoTo SkipLoop5

                                Do While tempstr.StartsWith("[") = False And Not tempstr Is Nothing And Not tempstr.StartsWith("#")

                                    If tempstrtwo = "" Then
                                        tempstrtwo = tempstr
                                    Else
                                        tempstrtwo = tempstrtwo & vbNewLine & tempstr
                                    End If

                                    tempstr = objreadfile.ReadLine

                                    If tempstr.ToUpper() = "#SAY" Or tempstr.ToUpper() = "#ELSESAY" Or tempstr.ToUpper() = "#IF" Or tempstr.ToUpper() = "#ACT" Or tempstr.StartsWith("[") Then
                                        tempstrtwo = tempstrtwo.Replace("#ELSEACT", "")

                                        tempnpcsub.NpcElseAct = tempstrtwo
                                        GoTo lbl_readagain2
                                    End If

                                Loop
                                GoTo lbl_readagain2
SkipLoop5:
                                tempnpcsub.NpcElseAct = tempstrtwo
                                Exit Do

                        End Select
                    Loop

                    ' Reached after an end-of-file handler exits the inner loop, so this stores
                    ' the file's last sub. Earlier subs are stored when the next header arrives.
                    Npc.NpcCode.NpcSub(count) = tempnpcsub

            End Select
            tempstr = objreadfile.ReadLine

        Loop

        objreadfile.Close()
        objreadmainloopfile.Close()

    End Sub

    ''' <summary>
    ''' One NPC: its position and look from the database, its parsed script in NpcCode, and the
    ''' methods that run that script for a player identified by an ObjectList key.
    ''' </summary>
    Public Class clsNpc

        Public Name As String
        Public Filename As String
        Public Dir As Byte
        Public Map As String
        Public X As Short
        Public Y As Short
        Public Light As Byte
        Public NpcLook As Integer
        Public Tax As Boolean
        ''' <summary>
        ''' Key of this NPC in ObjectList, and the id sent with each NPC packet and close request.
        ''' </summary>
        Public NpcId As Short
        Public NpcCode As New clsNpcCode

        Public Sub ProccessNpcMain(ByVal Index As Integer)
            Dim MainSubTitle As String = "[@main]"
            Dim tmpNpccode As String
            Dim tmpNpcMainCode As String
            Dim i As Integer
            Dim Count As Integer = NpcCode.SubCount
            Dim subindex As Integer

            For i = 1 To Count

                ' SubTitle keeps its brackets, so it is compared against "[@main]". If a
                ' script has more than one [@main], the last one wins. If it has none,
                ' subindex stays 0 and nothing is sent.
                If NpcCode.NpcSub(i).SubTitle.ToLower = MainSubTitle Then
                    subindex = i
                End If

            Next
            If subindex = 0 Then Exit Sub

            tmpNpcMainCode = NpcCode.NpcSub(subindex).NpcSay

            tmpNpccode = FormatSay(tmpNpcMainCode, Index)

            Packets.SendNpcData(Index, NpcId, tmpNpccode)

        End Sub

        Public Sub ProccessNpc(ByVal Index As Integer, ByVal NpcMenu As String)

            Dim player As clsPlayer = ObjectList.Item(Index)
            Dim BooleanValue As Boolean = True
            Dim BooleanValue2 As Boolean = False
            Dim token As Integer
            Dim rNpcIF As String
            Dim X As Integer
            Dim CmdActions As String
            Dim CmdElseActions As String
            Dim Strcheck As String

            ' Every sub whose title matches is run, in index order.
            For X = 1 To NpcCode.SubCount
                rNpcIF = NpcCode.NpcSub(X).SubTitle
                rNpcIF = Replace(rNpcIF, "]", "")
                rNpcIF = Replace(rNpcIF, "[", "")

                If rNpcIF.ToLower = NpcMenu.ToLower Then


                    If NpcCode.NpcSub(X).NpcIF Is Nothing = True Then

                        If NpcCode.NpcSub(X).NpcAct Is Nothing Then
                            GoTo Skip
                        Else
                            BooleanValue2 = True
                        End If

                    Else

                        ' Every line of NpcIF must pass; the lines are combined with AND. The
                        ' first line that fails jumps to ElseAct, where the else actions run and
                        ' the else text is sent instead. Tokens are read from index 0 until
                        ' GetTok yields "failure".
                        Do Until Strcheck = "failure"

                            If BooleanValue = False Then
                                GoTo ElseSay
                            End If

                            Strcheck = GetTok(NpcCode.NpcSub(X).NpcIF, token, vbNewLine)
                            token = token + 1

                            If Strcheck = "failure" Then
                                Exit Do
                            Else
                                If CheckIF(Strcheck, player) = True And BooleanValue = True Then
                                    BooleanValue = True
                                Else
                                    BooleanValue = False
                                    GoTo ElseAct
                                End If
                            End If


                        Loop

                    End If

                    ' Reset so that the action lines are read from their first token after the
                    ' condition loop advanced it.
                    token = 0

                    ' Runs each #ACT line through DoACT in order. The "failure" token that ends
                    ' the list jumps straight to Skip to send the say text.
                    Do Until CmdActions = "failure"
                        If BooleanValue = True Then
                            CmdActions = GetTok(NpcCode.NpcSub(X).NpcAct, token, vbNewLine)
                            token = token + 1
                            If CmdActions = "failure" Then
                                GoTo Skip
                            Else
                                DoACT(CmdActions, player)
                            End If
                        End If
                    Loop

                    ' A failed condition jumps here: its #ELSEACT lines run, then its #ELSESAY is sent.
                    If BooleanValue2 = True Or BooleanValue = True Then

                    Else
ElseAct:
                        ' Restarts at token 0 of NpcElseAct, since token was left past the failed
                        ' condition.
                        token = 0

                        ' Each #ELSEACT line runs through DoACT. The closing "failure" jumps to
                        ' Skip, where BooleanValue is False, so the else text is sent.
                        Do Until CmdElseActions = "failure"

                            If BooleanValue = False Then
                                CmdElseActions = GetTok(NpcCode.NpcSub(X).NpcElseAct, token, vbNewLine)
                                token = token + 1
                                If CmdElseActions = "failure" Then
                                    GoTo Skip
                                Else
                                    DoACT(CmdElseActions, player)
                                End If
                            End If

                        Loop

                        token = 0

                    End If



                    'send say
Skip:
                    If BooleanValue = True Then

                        Dim tmpmsg As String = FormatSay(NpcCode.NpcSub(X).NpcSay, Index)
                        ' A sub without say text (a plain close) leaves the dialog as its actions
                        ' left it.
                        If tmpmsg <> "" Then Packets.SendNpcData(Index, NpcId, tmpmsg)

                    Else
ElseSay:
                        Dim tmpmsg As String = FormatSay(NpcCode.NpcSub(X).NPCElseSay, Index)
                        Packets.SendNpcData(Index, NpcId, tmpmsg)

                    End If

                End If

            Next

            BooleanValue = True

        End Sub

        ''' <summary>
        ''' Tests one #IF line against the player. The keyword picks the test, and token 1 of the
        ''' space-split line is its argument, so "checklevel 20" passes for level 20 and above. The
        ''' result is returned as an Object holding a Boolean. A line that matches no case,
        ''' "checkquest" included, returns Nothing.
        ''' </summary>
        Public Function CheckIF(ByVal Code As String, ByVal Player As clsPlayer)

            Select Case True

                Case Code.ToLower.StartsWith("checklevel")
                    Dim Level As Integer = GetTok(Code, 1, " ")
                    If Player.Level >= Level Then Return True Else Return False

                Case Code.ToLower.StartsWith("random")
                    Dim Chance As Integer = GetTok(Code, 1, " ")
                    ' Passes only when Rand(0, Chance) yields exactly 1.
                    If Rand(0, Chance) = 1 Then Return True Else Return False

                Case Code.ToLower.StartsWith("checkjob")
                    Dim job As String = GetTok(Code, 1, " ")
                    Dim selected_job As Integer

                    ' Job names map to 0, 1 and 2, and any other name leaves selected_job at 0.
                    If job.ToLower = "warr" Then selected_job = 0
                    If job.ToLower = "wizard" Then selected_job = 1
                    If job.ToLower = "taos" Then selected_job = 2

                    If Player.Job = selected_job Then Return True Else Return False

                Case Code.ToLower.StartsWith("gender")
                    Dim Gender As String = GetTok(Code, 1, " ")
                    Dim selected_gender As Integer

                    ' "man" is 0 and "women" is 1, and any other word also gives 0.
                    If Gender.ToLower = "man" Then selected_gender = 0
                    If Gender.ToLower = "women" Then selected_gender = 1

                    If Player.Gender = selected_gender Then Return True Else Return False

                Case Code.ToLower.StartsWith("checkgold")
                    Dim gold As Integer = GetTok(Code, 1, " ")

                    ' Gold and PK points must be strictly greater than the argument, so "checkgold
                    ' 100" fails with exactly 100 gold.
                    If Player.Gold > gold Then Return True Else Return False

                Case Code.ToLower.StartsWith("checkpkpoint")
                    Dim pkpoint As Integer = GetTok(Code, 1, " ")
                    If Player.PKPoint > pkpoint Then Return True Else Return False

                Case Code.ToLower.StartsWith("checkquest")


            End Select

        End Function

        ''' <summary>
        ''' Runs one action line for the player. The keyword prefix, compared without regard to
        ''' case, picks the case, and the first match wins. Arguments are read from between the
        ''' parentheses and split on a comma followed by a space. A line that matches no keyword
        ''' does nothing.
        ''' </summary>
        Public Sub DoACT(ByVal Code As String, ByVal Player As clsPlayer)

            Select Case True
                Case Code.ToLower.StartsWith("close")
                    Packets.SendNpcCloseDlg(Player.StateId, NpcId)

                ' mapmove(name, x, y) moves the player to that spot, while mapmove(name) with no
                ' ", " calls RandomMove with the name. For example, mapmove(town, 100, 200) gives
                ' Name "town", X 100 and Y 200.
                Case Code.ToLower.StartsWith("mapmove")
                    Dim actiondata As String = GetBetween(Code, "(", ")")
                    If actiondata.Contains(", ") = True Then
                        Dim components() As String = Split(actiondata, ", ")
                        Dim Name As String = components(0)
                        Dim X As Integer = components(1)
                        Dim Y As Integer = components(2)
                        Player.PositionMove(X, Y, Name)
                    Else
                        Dim Name As String = actiondata
                        Player.RandomMove(Name)
                    End If
                Case Code.ToLower.StartsWith("spawnmonster")
                    Dim actiondata As String = GetBetween(Code, "(", ")")
                    Dim components() As String = Split(actiondata, ", ")
                    ' Needs exactly six arguments: quoted monster name, amount, map, x, y and
                    ' radius. Any other count spawns nothing. A radius above 0 replaces x and y
                    ' with a spot from GetRandomSpot around them.
                    If components.Length = 6 Then
                        Dim Name As String = components(0).TrimStart(Chr(34)).TrimEnd(Chr(34))
                        Dim amount As Integer = components(1)
                        Dim Map As String = components(2)
                        Dim x As Integer = components(3)
                        Dim Y As Integer = components(4)
                        Dim radius As Integer = components(5)
                        If radius > 0 Then
                            Dim spot As Point = GetRandomSpot(x, Y, Map, radius)
                            x = spot.X
                            Y = spot.Y
                        End If
                        Game_Server.GMCommands.SpawnMob(Name, amount, x, Y, Map)
                    End If
                Case Code.ToLower.StartsWith("give")
                    Dim actiondata As String = GetBetween(Code, "(", ")")
                    Dim components() As String = Split(actiondata, ", ")
                    Dim Name As String
                    Dim amount As Integer
                    ' give("Potion", 3) gives three. give("Potion"), or any line without exactly
                    ' two parts, gives one and uses the whole argument text as the name, with
                    ' quote characters trimmed from both ends.
                    If components.Length = 2 Then
                        Name = components(0).TrimStart(Chr(34)).TrimEnd(Chr(34))
                        amount = components(1)
                    Else
                        amount = 1
                        Name = actiondata.TrimStart(Chr(34)).TrimEnd(Chr(34))
                    End If
                    Game_Server.GMCommands.MakeItem(Name, amount, Player, "Npc-Give-Item")
                Case Code.ToLower.StartsWith("take")
                    Dim actiondata As String = GetBetween(Code, "(", ")")
                    Dim components() As String = Split(actiondata, ", ")
                    Dim Name As String
                    Dim Amount As Integer
                    ' Same argument rules as give, applied to removal.
                    If components.Length = 2 Then
                        Name = components(0).TrimStart(Chr(34)).TrimEnd(Chr(34))
                        Amount = components(1)
                    Else
                        Amount = 1
                        Name = actiondata.TrimStart(Chr(34)).TrimEnd(Chr(34))
                    End If
                    Game_Server.GMCommands.DeleteItem(Name, Amount, Player, "Npc-Take-Item")
                Case Code.ToLower.StartsWith("shout")
                    ' The text must sit between (" and "). The NPC shouts it at its own X, Y and
                    ' Map under its own Name, and an empty result sends nothing.
                    Dim actiondata As String = GetBetween(Code, "(" & Chr(34), Chr(34) & ")")
                    If actiondata <> "" Then
                        DoNpcShout(X, Y, Map, Name, actiondata)
                    End If
                Case Code.ToLower.StartsWith("worldshout")
                    ' Uses the same quoting rule as shout, but the text goes out through GMShout
                    ' under the NPC's name.
                    Dim actiondata As String = GetBetween(Code, "(" & Chr(34), Chr(34) & ")")
                    If actiondata <> "" Then
                        Game_Server.GMCommands.GMShout(Name, actiondata)
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Prepares say text for sending: &lt;$USERNAME&gt; becomes the player's name, and each
        ''' backslash becomes a line break. So "Hello &lt;$USERNAME&gt;\Welcome" reaches the player
        ''' as a greeting with their name, then "Welcome" on a second line.
        ''' </summary>
        Private Function FormatSay(ByVal Say As String, ByVal Index As Integer) As String

            ' A sub without say text gives an empty message.
            If Say Is Nothing Then Return ""

            Dim player As clsPlayer = ObjectList.Item(Index)

            Say = Replace(Say, "<$USERNAME>", player.Name)
            Say = Replace(Say, "\", vbNewLine)

            Return Say

        End Function

        ''' <summary>
        ''' Holds a script's subs. NpcSub has 101 slots, 0 to 100; the parser fills them from 1 up,
        ''' and loops run from 1 to SubCount.
        ''' </summary>
        Public Class clsNpcCode
            Public SubCount As Integer = 0
            Public NpcSub(100) As clsNpcSub
        End Class

        ''' <summary>
        ''' One [@...] sub: its bracketed title and the newline-joined text of each directive block.
        ''' A block the script never gives stays Nothing.
        ''' </summary>
        Public Class clsNpcSub
            Public SubTitle As String
            Public NpcSay As String
            Public NPCElseSay As String
            Public NpcAct As String
            Public NpcElseAct As String
            Public NpcIF As String
        End Class

    End Class

End Module
