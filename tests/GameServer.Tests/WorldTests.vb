Imports Game_Server
Imports Xunit

' The in-world jobs, each from a client's packets (as 005's clsSendPacket sends them) to the
' replies of the mover and of those near.
Public Class MoveTests
    Public Sub New()
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub WalkReachesThoseNearAndABlockedCellRefuses()
        ' Watcher, two cells below, is near enough to be told of Strider's steps.
        Place("Strider", 5, 20)
        Place("Watcher", 5, 22)
        Dim StriderId, WatcherId As Integer
        Using Strider As Client = Enter("Strider", StriderId), Watcher As Client = Enter("Watcher", WatcherId)
            ' Packet 135 asks to walk to 6,20, one cell right, with direction 2; Watcher gets 147
            ' with the mover's id as Recog and the new X/Y in the body.
            Strider.Send(135, "", 6, 20, 2, 1)
            Dim Move As Reply = Watcher.Expect(147)
            Assert.Equal(CLng(StriderId), Move.Recog)
            Assert.Equal("6/20/1", Move.Body)
            ' Left of x 1 is the map's blocked border.
            Place("Edger", 1, 5)
            Dim EdgerId As Integer
            Using Edger As Client = Enter("Edger", EdgerId)
                ' Edger asks for 0,5; the 148 refusal carries the cell where the player still
                ' stands, X 1 as Recog and Y 5 as Param.
                Edger.Send(135, "", 0, 5, 6, 1)
                Dim Refused As Reply = Edger.Expect(148)
                Assert.Equal(1L, Refused.Recog)
                Assert.Equal(5, Refused.Param)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DoorCellHandsThePlayerToItsTarget()
        Place("Doorman", 14, 10)
        Dim Id As Integer
        Using User As Client = Enter("Doorman", Id)
            ' 15,10 is one step right of 14,10; the step lands on a door, and 185 tells the player
            ' its new X 20 and Y 20.
            User.Send(135, "", 15, 10, 2, 1)
            Dim Teleport As Reply = User.Expect(185)
            Assert.Equal(20, Teleport.Param)
            Assert.Equal(20, Teleport.Tag)
            Dim Moved As clsPlayer = ObjectList(Id)
            Assert.Equal(20, CInt(Moved.X))
            ' The map's ObjectList maps cell keys x/y/layer to object ids; the player must not
            ' still be listed at its old cell 14,10.
            Assert.False(CType(Maps("0"), modMap.Map).ObjectList.ContainsValue(Id) AndAlso CType(Maps("0"), modMap.Map).ObjectList.Contains("14/10/0"))
        End Using
    End Sub

    <Fact>
    Public Sub PlayerOnASharedCellCanStillMove()
        ' Both stand on 7,30, so the second to enter takes the layer 1 key 7/30/1 beside 7/30/0.
        Place("Lower", 7, 30)
        Place("Upper", 7, 30)
        Dim LowerId, UpperId As Integer
        Using Lower As Client = Enter("Lower", LowerId), Upper As Client = Enter("Upper", UpperId)
            Assert.True(CType(Maps("0"), modMap.Map).ObjectList.Contains("7/30/1"))
            ' Upper, the one on layer 1, moves off and Lower is told of it, so a layer above 0
            ' does not hold a player in place.
            Upper.Send(135, "", 8, 30, 2, 1)
            Dim Move As Reply = Lower.Expect(147)
            Assert.Equal(CLng(UpperId), Move.Recog)
            Assert.Equal("8/30/1", Move.Body)
        End Using
    End Sub

    <Fact>
    Public Sub TurnReachesThoseNearAndAWrongCellIsRefused()
        Place("Turner", 3, 25)
        Place("Viewer", 3, 27)
        Dim TurnerId, ViewerId As Integer
        Using Turner As Client = Enter("Turner", TurnerId), Viewer As Client = Enter("Viewer", ViewerId)
            ' Packet 143 turns in place to direction 4 at the cell given, which must be the
            ' turner's own; Viewer gets 141 with the new direction as Tag.
            Turner.Send(143, "", 3, 25, 4)
            Dim Turn As Reply = Viewer.Expect(141)
            Assert.Equal(CLng(TurnerId), Turn.Recog)
            Assert.Equal(4, Turn.Tag)
            ' 9,9 is not Turner's cell, so 142 refuses and returns the true state: X 3 as Recog
            ' and direction 4, set just before, as Tag.
            Turner.Send(143, "", 9, 9, 2)
            Dim Refused As Reply = Turner.Expect(142)
            Assert.Equal(3L, Refused.Recog)
            Assert.Equal(4, Refused.Tag)
        End Using
    End Sub
End Class

Public Class ChatTests
    Public Sub New()
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub LocalChatWhisperAndWho()
        ' Hearer stands one cell away, within reach of local chat.
        Place("Talker", 4, 33)
        Place("Hearer", 5, 33)
        Dim TalkerId, HearerId As Integer
        Using Talker As Client = Enter("Talker", TalkerId), Hearer As Client = Enter("Hearer", HearerId)
            ' Packet 144 carries the chat line; a plain line goes to those near and back to the
            ' speaker, with the speaker's id as Recog.
            Talker.Send(144, "hello there")
            Dim Heard As Reply = Said(Hearer)
            Assert.Equal("Talker: hello there", Heard.Body)
            Assert.Equal(CLng(TalkerId), Heard.Recog)
            Assert.Equal("Talker: hello there", Said(Talker).Body)
            ' A line that starts with / and a name whispers; the body keeps the space that
            ' followed the name, hence two spaces after =>.
            Talker.Send(144, "/Hearer psst")
            Assert.Equal("Talker=>  psst", Said(Hearer).Body)
            ' An unknown name is answered to the sender alone.
            Talker.Send(144, "/Nobody psst")
            Assert.Equal("Nobody not found.", Said(Talker).Body)
            Talker.Send(144, "/who")
            Assert.StartsWith("Users On: ", Said(Talker).Body)
        End Using
    End Sub

    <Fact>
    Public Sub ShoutNeedsTheShoutLevel()
        Place("Crier", 4, 35)
        Place("Listener", 6, 35)
        Dim CrierId, ListenerId As Integer
        Using Crier As Client = Enter("Crier", CrierId), Listener As Client = Enter("Listener", ListenerId)
            ' A leading ! shouts; ShoutLevel is 2 in the shipped settings and Place makes level 1
            ' characters, so the first shout is refused.
            Crier.Send(144, "!anyone?")
            Dim Refused As Reply = Said(Crier)
            Assert.Equal("You need to be level 2 to shout.", Refused.Body)
            ' Setting Level directly on the live object lets the second shout through without a
            ' level up.
            CType(ObjectList(CrierId), clsPlayer).Level = 2
            Crier.Send(144, "!anyone?")
            Assert.Equal("(!)Crier: anyone?", Said(Listener).Body)
        End Using
    End Sub

    <Fact>
    Public Sub GameMasterCommandsAndNoneForOthers()
        Place("GameMaster", 3, 15)
        Place("Pretender", 3, 17)
        Dim GMId, PretenderId As Integer
        Using GM As Client = Enter("GameMaster", GMId), Pretender As Client = Enter("Pretender", PretenderId)
            ' The pretender sends first, so if its line went out it would be the first global line
            ' read below.
            Pretender.Send(144, "@!fake news")
            GM.Send(144, "@!real news")
            ' The pretender's "@" goes nowhere: the first global line is the game master's.
            Assert.Equal("(*)[GameMaster]  real news", Said(Pretender).Body)
            ' @make gives the named item as many times as asked, one 167 for each.
            GM.Send(144, "@make HPotion 2")
            Assert.StartsWith("HPotion/", GM.Expect(167).Body)
            Assert.StartsWith("HPotion/", GM.Expect(167).Body)
            ' @move teleports within the map and is answered by 185, with X as Param and Y as Tag.
            GM.Send(144, "@move 8 15")
            Dim Moved As Reply = GM.Expect(185)
            Assert.Equal(8, Moved.Param)
            Assert.Equal(15, Moved.Tag)
            Dim Before As Integer = MonsterList.Count
            ' The packet is handled after Send returns, so the monster count is polled before it
            ' is asserted.
            GM.Send(144, "@recallmob Hen 2")
            WaitFor(Function() MonsterList.Count = Before + 2)
            Assert.Equal(Before + 2, MonsterList.Count)
        End Using
    End Sub
End Class

Public Class NpcTests
    Public Sub New()
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub ClickShowsTheMainTextAndAChoiceRunsItsSub()
        Place("Visitor", 12, 14)
        Dim Id As Integer
        Using User As Client = Enter("Visitor", Id)
            ' Packet 154 clicks NPC 9000, the guide; 152 answers with its main text, which starts
            ' with the clicker's name.
            User.Send(154, "", 9000)
            Dim Say As Reply = User.Expect(152)
            Assert.Equal(9000L, Say.Recog)
            Assert.StartsWith("Hello Visitor.", Say.Body)
            ' Level 1 warrior: the #IF passes, its #ACT gives a potion, its #SAY follows.
            User.Send(155, "@potion", 9000)
            ' The #ACT's item comes as 167 before the #SAY's 152.
            Assert.StartsWith("HPotion/", User.Expect(167).Body)
            Assert.Equal("Take this potion, warrior.", User.Expect(152).Body)
            ' @exit closes the dialog, answered with 153 for the NPC.
            User.Send(155, "@exit", 9000)
            Assert.Equal(9000L, User.Expect(153).Recog)
        End Using
    End Sub

    <Fact>
    Public Sub FailedConditionRunsTheElseActionsAndElseText()
        ' Job 1, Gender 1 and 5 gold: not a warrior, a woman, and poor.
        Place("Pauper", 12, 15, 1, 1, 5)
        Dim Id As Integer
        Using User As Client = Enter("Pauper", Id)
            User.Send(155, "@potion", 9000)
            ' The failed warrior condition sends only the else text and gives nothing.
            Assert.Equal("Potions are for warriors.", User.Expect(152).Body)
            ' The wealth check fails on 5 gold, so the else actions give a candle before the else
            ' text is sent.
            User.Send(155, "@wealth", 9000)
            Assert.StartsWith("Candle/", User.Expect(167).Body)
            Assert.Equal("You are poor: take a candle.", User.Expect(152).Body)
            ' @candle takes the candle back, seen as 171, and the text addresses a woman as lady.
            User.Send(155, "@candle", 9000)
            Assert.Equal(171, User.Expect(171).Ident)
            Assert.Equal("Thank you for the candle, lady.", User.Expect(152).Body)
            User.Send(155, "@outlaw", 9000)
            Assert.Equal("You are a good citizen.", User.Expect(152).Body)
            Dim Answers As New List(Of String)
            ' @luck answers at random; the loop stops once Lucky. is seen or after 40 tries, so a
            ' miss on every try fails the test.
            Do
                User.Send(155, "@luck", 9000)
                Answers.Add(User.Expect(152).Body)
            Loop Until Answers.Contains("Lucky.") Or Answers.Count = 40
            Assert.Contains("Lucky.", Answers)
        End Using
    End Sub

    <Fact>
    Public Sub ActionsMoveSpawnAndShout()
        Place("Tripper", 13, 12)
        Dim Id As Integer
        Using User As Client = Enter("Tripper", Id)
            ' @trip moves the player, and 185 gives the new X as Param.
            User.Send(155, "@trip", 9000)
            Dim Trip As Reply = User.Expect(185)
            Assert.Equal(20, Trip.Param)
            Dim Before As Integer = MonsterList.Count
            ' @hen spawns one monster, counted once the server has handled the packet.
            User.Send(155, "@hen", 9000)
            WaitFor(Function() MonsterList.Count = Before + 1)
            Assert.Equal(Before + 1, MonsterList.Count)
            User.Send(155, "@shout", 9000)
            ' @shout sends a shout to those near, then a global line, in that order.
            Assert.Equal("(!)Guide: Hear ye", Said(User).Body)
            Assert.Equal("(*)[Guide] Hear all", Said(User).Body)
        End Using
    End Sub
End Class

Public Class FightTests
    Public Sub New()
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub KillingAHenDropsOnceAndGivesExperienceOnce()
        Place("Fighter", 5, 3)
        Place("Looker", 5, 5)
        Dim FighterId, LookerId As Integer
        Using Fighter As Client = Enter("Fighter", FighterId), Looker As Client = Enter("Looker", LookerId)
            Dim Field As modMap.Map = Maps("0")
            Dim DropsBefore As Integer = Field.Drops.Count
            ' A hen with one HP left in front of the fighter: one blow kills it.
            SyncLock ObjectList
                ' The lock keeps other threads away from the hen between its spawn and the HP
                ' change; the hen takes key 6/3/0 on the map.
                GMCommands.SpawnMob("Hen", "1", 6, 3, "0")
                CType(ObjectList(Field.ObjectList("6/3/0")), clsMonster).HP = 1
            End SyncLock
            ' Packet 156 attacks toward direction 2 from 5,3, the hen's side; 160 answers the
            ' attacker and 161 shows the swing to Looker.
            Fighter.Send(156, "", 5, 3, 2)
            Fighter.Expect(160)
            Assert.Equal(CLng(FighterId), Looker.Expect(161).Recog)
            Dim Died As Reply = Looker.Expect(138)
            Assert.Equal(3, Died.Param)
            ' 150 brings 150 experience; the fighter reaches level 2 (149 with Param 2) and keeps
            ' Exp 50, so 100 of the 150 went into the level and none was counted twice.
            Dim Exp As Reply = Fighter.Expect(150)
            Assert.Equal(150, Exp.Param)
            Assert.Equal(2, Fighter.Expect(149).Param)
            ' The drop is told as 180 with the item name, and the map's Drops grows by exactly
            ' one.
            Dim Dropped As Reply = Looker.Expect(180)
            Assert.Equal("HPotion", Dropped.Body)
            Assert.Equal(DropsBefore + 1, Field.Drops.Count)
            Dim Hero As clsPlayer = ObjectList(FighterId)
            Assert.Equal(2, CInt(Hero.Level))
            Assert.Equal(50L, Hero.Exp)
        End Using
    End Sub

    <Fact>
    Public Sub MonsterNextToAPlayerAttacksIt()
        Place("Bait", 30, 3)
        Dim Id As Integer
        Using User As Client = Enter("Bait", Id)
            ' With no agility to dodge, every strike of the hen lands.
            SyncLock ObjectList
                ' Agility is set before the spawn under the same lock, so the hen's first strike
                ' already meets it.
                CType(ObjectList(Id), clsPlayer).Agility = 0
                ' 31,3 is next to Bait at 30,3.
                GMCommands.SpawnMob("Hen", "1", 31, 3, "0")
            End SyncLock
            ' 161 shows the hen's swing, and 162 tells Bait it was struck, with a body that starts
            ' with Bait's id.
            Dim Hit As Reply = User.Expect(161)
            Assert.Equal(3, Hit.Param)
            Dim Struck As Reply = User.Expect(162)
            Assert.Equal(1L, Struck.Recog)
            Assert.StartsWith(Id & "/", Struck.Body)
        End Using
    End Sub

    <Fact>
    Public Sub MagicNeedsTheCastersOwnCellAndIsShownOnce()
        Place("Caster", 3, 8)
        Place("Onlooker", 3, 9)
        Dim CasterId, OnlookerId As Integer
        Using Caster As Client = Enter("Caster", CasterId), Onlooker As Client = Enter("Onlooker", OnlookerId)
            ' Packet 166 casts from the caster's own cell 3,8 in direction 4, and 160 acknowledges
            ' it.
            Caster.Send(166, "", 3, 8, 4)
            Caster.Expect(160)
            ' The onlooker's own refused turn (142) comes after every hit the cast sent it.
            Onlooker.Send(143, "", 9, 9, 2)
            Dim Hits As Integer
            ' Hits from the caster are counted until the 142; a second copy of the cast's 161
            ' would come before it and make the count 2.
            Dim Got As Reply = Onlooker.Expect(161)
            Do Until Got.Ident = 142
                If Got.Ident = 161 AndAlso Got.Recog = CasterId Then Hits += 1
                Got = Onlooker.Receive()
            Loop
            Assert.Equal(1, Hits)
            ' 4,8 is not the caster's cell, so the cast is refused with 159.
            Caster.Send(166, "", 4, 8, 4)
            Assert.Equal(159, Caster.Expect(159).Ident)
        End Using
    End Sub
End Class

Public Class ItemTests
    Public Sub New()
        GameHost.Start()
    End Sub

    Private Shared Function InBag(ByVal Player As clsPlayer, ByVal ItemID As Long) As clsPlayerItem
        ' BagItems can hold Nothing slots, which are skipped here.
        Return Player.BagItems.FirstOrDefault(Function(Item) Item IsNot Nothing AndAlso Item.ItemID = ItemID)
    End Function

    Private Shared Function Give(ByVal Player As clsPlayer, ByVal Name As String, ByVal User As Client) As Long
        GMCommands.MakeItem(Name, "1", Player, "")
        ' MakeItem's 167 body is split on /, and field 39 is the new item's id.
        Return CLng(User.Expect(167).Body.Split("/"c)(39))
    End Function

    <Fact>
    Public Sub WearTakeOffAndARefusedWearKeepsTheItem()
        Place("Dresser", 20, 33)
        Place("Admirer", 21, 33)
        Dim DresserId, AdmirerId As Integer
        Using Dresser As Client = Enter("Dresser", DresserId), Admirer As Client = Enter("Admirer", AdmirerId)
            Dim Player As clsPlayer = ObjectList(DresserId)
            Dim Sword As Long = Give(Player, "WoodenSword", Dresser)
            Dim Helmet As Long = Give(Player, "IronHelmet", Dresser)
            Dim Dress As Long = Give(Player, "BaseDress(M)", Dresser)
            Dim Gown As Long = Give(Player, "BaseDress(F)", Dresser)
            ' The looks the admirer got when the dresser came into view.
            Assert.Equal("0/0/0/0", Admirer.Expect(178).Body)
            ' Packet 174 wears the item in the given slot, and 169 confirms with its id.
            Dresser.Send(174, "", Sword, EquipType.Weapon)
            Assert.Equal(Sword, Dresser.Expect(169).Recog)
            Assert.Equal("1/0/0/0", Admirer.Expect(178).Body)
            ' The helmet needs level 10.
            Dresser.Send(174, "", Helmet, EquipType.Helmet)
            ' 176 refuses with a reason in Recog, 1 here for the level and 3 below for the gender;
            ' the refused item stays as the same object in the bag.
            Assert.Equal(1L, Dresser.Expect(176).Recog)
            Assert.Same(PlayerItemList(Helmet), InBag(Player, Helmet))
            ' Packet 175 takes the item off, 170 confirms and the looks go back to zero; a second
            ' take-off has nothing to remove and gets 177.
            Dresser.Send(175, "", Sword)
            Assert.Equal(Sword, Dresser.Expect(170).Recog)
            Assert.Equal("0/0/0/0", Admirer.Expect(178).Body)
            Dresser.Send(175, "", Sword)
            Assert.Equal(177, Dresser.Expect(177).Ident)
            ' A man wears the male dress, not the female one.
            Dresser.Send(174, "", Gown, EquipType.FemaleArmour)
            Assert.Equal(3L, Dresser.Expect(176).Recog)
            Dresser.Send(174, "", Dress, EquipType.FemaleArmour)
            Assert.Equal(Dress, Dresser.Expect(169).Recog)
            ' A full bag keeps the dress on and loses nothing.
            Dim Kept As clsPlayerItem = Player.BagItems(0)
            ' Slot 0 already holds Kept, so filling 1 to 55 leaves none of the 56 slots free.
            For Slot As Integer = 1 To 55
                Player.BagItems(Slot) = Kept
            Next
            ' Taking the dress off needs a free bag slot; with none, 177 refuses and the dress
            ' stays worn.
            Dresser.Send(175, "", Dress)
            Assert.Equal(177, Dresser.Expect(177).Ident)
            Assert.Same(PlayerItemList(Dress), Player.Equipment(EquipType.FemaleArmour))
            Assert.Same(Kept, Player.BagItems(0))
        End Using
    End Sub

    <Fact>
    Public Sub DropAndPickUp()
        Place("Dropper", 20, 36)
        Place("Picker", 22, 36)
        Dim DropperId, PickerId As Integer
        Using Dropper As Client = Enter("Dropper", DropperId), Picker As Client = Enter("Picker", PickerId)
            ' The dropper gets a potion and drops it with 182; Picker, two cells away, sees 180
            ' with the item id.
            Dim Potion As Long = Give(ObjectList(DropperId), "HPotion", Dropper)
            Dropper.Send(182, "", Potion)
            Dim Dropped As Reply = Picker.Expect(180)
            Assert.Equal(Potion, Dropped.Recog)
            Dim Item As clsPlayerItem
            ' The drop is told before the server has finished it.
            SyncLock ObjectList
                Item = PlayerItemList(Potion)
            End SyncLock
            ' The picker steps onto the item's cell; a full bag leaves the item there.
            Dim Player As clsPlayer = ObjectList(PickerId)
            ' PositionMove puts the picker on the item's cell directly, so 184 can reach the item.
            Player.PositionMove(Item.X, Item.Y)
            ' Kept, a new item with the potion's index, fills all 56 slots.
            Dim Kept As New clsPlayerItem With {.ItemIndex = Item.ItemIndex}
            For Slot As Integer = 0 To 55
                Player.BagItems(Slot) = Kept
            Next
            ' A refused pick-up gets no reply, so a take-off of the same id, which must fail with
            ' 177, is sent after it; the test relies on packets being handled in order, so 177
            ' means 184 was handled.
            Picker.Send(184, "", Potion)
            Picker.Send(175, "", Potion)
            Picker.Expect(177)
            Assert.Same(Kept, Player.BagItems(0))
            Assert.Same(Item, PlayerItemList(Potion))
            ' Freeing slot 0 lets the second pick-up through: the picker gets 167 and the dropper
            ' 183 for the item gone from the floor.
            Player.BagItems(0) = Nothing
            Picker.Send(184, "", Potion)
            Assert.Equal("HPotion", Picker.Expect(167).Body.Split("/"c)(0))
            Assert.Equal(Potion, Dropper.Expect(183).Recog)
            Assert.NotNull(InBag(ObjectList(PickerId), Potion))
        End Using
    End Sub

    <Fact>
    Public Sub LevelUpCountsTheItemsStatsOnce()
        Place("Lucky", 24, 30)
        Dim Id As Integer
        Using User As Client = Enter("Lucky", Id)
            Dim Player As clsPlayer = ObjectList(Id)
            Dim Sword As Long = Give(Player, "WoodenSword", User)
            ' PlusLuck 2 on the sword adds 2 Luck once it is worn.
            CType(PlayerItemList(Sword), clsPlayerItem).PlusLuck = 2
            User.Send(174, "", Sword, EquipType.Weapon)
            User.Expect(169)
            Assert.Equal(2, CInt(Player.Luck))
            Player.Level = 2
            ' LevelUp works the stats out again; Luck staying 2 means the item bonus is not added
            ' twice.
            Player.LevelUp()
            Assert.Equal(2, CInt(Player.Luck))
            ' Past level 51 the last threshold still holds.
            Player.Level = 52
            ' 10 experience at level 52 is kept without a level up, so Exp is 10.
            Player.AddExp(10, Nothing)
            Assert.Equal(10L, Player.Exp)
        End Using
    End Sub

    <Fact>
    Public Sub SavedGoldPkPointsItemBonusesAndBagWeightComeBack()
        Place("Keeper", 26, 30, 0, 0, 500)
        Dim Id As Integer
        Using User As Client = Enter("Keeper", Id)
            Dim Player As clsPlayer = ObjectList(Id)
            ' PKPoint and the sword's PlusHWeight change only on live objects, so only the save on
            ' leaving can carry them to the next login.
            Player.PKPoint = 150
            Dim Sword As Long = Give(Player, "WoodenSword", User)
            CType(PlayerItemList(Sword), clsPlayerItem).PlusHWeight = 3
        End Using
        ' The test waits for the save before logging in again.
        WaitFor(Function() Not PlayerList.Contains("Keeper"))
        Using User As New Client(17200)
            User.Send(127, "aKeeper/Keeper/777/20051201/pw")
            User.Expect(125)
            User.Send(130)
            Id = CInt(User.Expect(131).Recog)
            ' 133 carries the gold, 500 as Place set it.
            Assert.Equal(500, User.Expect(133).Param)
            User.Expect(128)
            Dim Player As clsPlayer = ObjectList(Id)
            Assert.Equal(150, Player.PKPoint)
            Assert.Equal(500L, Player.Gold)
            Assert.Equal(3S, Player.BagItems(0).PlusHWeight)
            ' The sword's weight 5 is in the bag, and leaves it when worn.
            Assert.Equal(5, Player.Weight)
            User.Send(174, "", Player.BagItems(0).ItemID, EquipType.Weapon)
            User.Expect(169)
            Assert.Equal(0, Player.Weight)
        End Using
    End Sub
End Class
