''' <summary>
''' Holds one character's live state on the server and runs its life cycle. LoadPlayer reads the
''' character row and sets up a new character's start position, gold and bag items, rebuilds stats,
''' then loads bag and worn items from the database. Stats are built in layers: CalcBasicStats
''' resets level- and job-based values, AddItemStats adds each worn item and CalcMagicStats adds
''' skill bonuses. PutOnItem and TakeOffItem adjust the same totals through AddItemStats and
''' RemoveItemStats. Items sit in the BagItems array or the Equipment array, which is indexed by
''' equip type. The methods that move items between bag, body and floor also update the shared
''' PlayerItemList keyed by ItemID, along with Weight.
''' </summary>
Public Class clsPlayer
    Public Username As String
    Public Password As String
    Public Certification As Integer
    ''' <summary>
    ''' Identifies this player's connection. Packets are addressed to it, and it is the value stored
    ''' in map ObjectList cells, which PositionMove searches for and removes.
    ''' </summary>
    Public StateId As Integer
    Public Name As String 'Player's Name
    ''' <summary>
    ''' Set by GetNameColour from PKPoint: 0 below 100, 1 from 100 to 199, 2 from 200 up.
    ''' </summary>
    Public NameColour As Int16 'NameColour
    Public Level As Int16 'Player's Level
    Public Enum Jobs
        Warrior = 0
        Wizard = 1
        Taoist = 2
    End Enum
    Public Job As Jobs 'Player's Job
    Public Dir As Byte 'Player's Direction
    Public Enum Genders
        Male = 0
        Female = 1
    End Enum
    Public Gender As Genders
    Public Guild As String 'Player's Guild
    Public Gold As Long 'Player's Gold
    Public Light As Byte
    'Player's Map, X, Y
    Public Map As String
    Public X As Int16
    Public Y As Int16
    Public LastX As Int16
    Public LastY As Int16

    'Player's HomeMap, X, Y
    Public HomeMap As String
    ''' <summary>
    ''' The home spot is where LoadPlayer revives a dead character, and the target of the return and
    ''' magic-teleport scrolls in UseItem.
    ''' </summary>
    Public HomeX As Int16
    Public HomeY As Int16

    ''' <summary>
    ''' A saved HP of 0 marks a dead character, whom LoadPlayer revives near home. Died sets it, and
    ''' CalcBasicStats keeps it from going below 0.
    ''' </summary>
    Public HP As Int32 'Player's Health Points

    Public MaxHP As Int32 'Player's Max Hp
    Public MP As Int32 'Player's Mana Points
    Public MaxMP As Int32 'Player's Max Mp

    'Class Stats
    Public AC As Int32
    ''' <summary>
    ''' Combat stats come in min/max pairs. An item's Plus bonus is added only to the Max half of
    ''' each pair, see AddItemStats.
    ''' </summary>
    Public MaxAC As Int32
    Public AMC As Int32
    Public MaxAMC As Int32
    Public DC As Int32
    Public MaxDC As Int32
    Public MC As Int32
    Public MaxMC As Int32
    Public SC As Int32
    Public MaxSC As Int32

    'Player Class Stats
    Public Accuracy As Int32
    Public Agility As Int32
    Public ASpeed As Int32
    Public Holy As Int32
    Public Inten As Int32
    Public Luck As Int32
    Public Curse As Int32
    Public MPRecov As Int32
    Public HPRecov As Int32
    Public HPLeech As Int32
    Public MPLeech As Int32
    Public PoisonEvasion As Int32
    Public MagicEvasion As Int32
    Public PoisonRecov As Int32
    Public PKPoint As Int32

    'Experience
    Public Exp As Long
    ''' <summary>
    ''' Copy of the current level's threshold from MaxExpList, refreshed by LoadPlayer and LevelUp.
    ''' AddExp reads MaxExpList directly for its own check.
    ''' </summary>
    Public MaxExp As Long
    'Hand + Bag Weight
    Public Weight As Int32
    ''' <summary>
    ''' Bag carry limit from CalcBasicStats plus item BWeight bonuses. Weight above it is the
    ''' running total of bag item weights, kept by the bag methods.
    ''' </summary>
    Public MaxWeight As Int32
    'Equiped Weight
    Public WearWeight As Int32
    ''' <summary>
    ''' WearWeight is the sum of worn item weights. CalcBasicStats resets it to 0, and AddItemStats
    ''' and RemoveItemStats move it as items go on and off.
    ''' </summary>
    Public MaxWearWeight As Int32
    'Hand Weight
    Public HandWeight As Int32
    Public MaxHandWeight As Int32

    ''' <summary>
    ''' Saved to the database as an integer and cast back in GetPlayerValues. For Editmode,
    ''' GetAttackMode returns its attack-all text, since Editmode has no branch of its own there.
    ''' </summary>
    Public Enum AttackModes
        Peaceful = 0
        GroupAttack = 1
        GuildAttack = 2
        RedBrownAttack = 3
        AttackAll = 4
        MarriageAttack = 5
        Editmode = 6
        ' The same modes under the names the hit rules use.
        Peace = Peaceful
        Group = GroupAttack
        Guild = GuildAttack
        RedBlue = RedBrownAttack
        All = AttackAll
    End Enum
    Public AttackMode As AttackModes

    Public AllowGroup As Boolean
    Public AllowGroupRecall As Boolean
    Public Reved As Boolean
    Public MagicShield As Boolean

    'Mir Colours (RGB)
    Public IncHealth As Integer
    Public IncMana As Integer
    Public IncHealing As Integer

    'Used for DeathSystem
    Public IsDead As Boolean


    'Timers
    Public MoveSpeed As Long = 300
    ''' <summary>
    ''' PositionMove sets this to DateTime.Now.Ticks, so it holds 100-nanosecond ticks, not
    ''' milliseconds.
    ''' </summary>
    Public LastMove As Long 'Stops movement-hacks
    Public LastHit As Long 'Stops Killing-hacks
    Public LastCast As Long 'Stops magic hacks etc.
    Public LastEat As Long 'Stops potion-hacks

    Public LastProcess As Long

    'Looks 
    Public Looks As Int32 'the skin color
    Public Hair As Byte 'Hair Style
    'Gears
    Public Weapon As Int32 'Weapon Appearance

    'Poison status
    Public Enum Poisons
        None = 0
        Health = 1
        Defense = 2
        Paralysis = 3
        Agility = 4
        Accuracy = 5
    End Enum
    Public Poison As Poisons

    ''' <summary>
    ''' The order matters. GetPlayerValues must fill Level before the new-character check.
    ''' FirstLogin needs CalcBasicStats for its HP and MP. UpdatePlayerStats must run before the
    ''' revive step reads MaxHP and MaxMP.
    ''' </summary>
    Public Sub LoadPlayer(ByVal PlayerName As String)
        Dim SelectedCoords As Point

        'Initialize
        Name = PlayerName
        IsDead = False
        'Playerstats
        GetPlayerValues()

        ' A saved Level of 0 means the row holds only the appearance fields, or that no row was
        ' read at all. In both cases the character gets level 1 and the start setup.
        If Level = 0 Then
            FirstLogin()
        End If

        'Calculate
        UpdatePlayerStats()

        ' For a dead character, integer division revives with a fifth of MaxHP and a tenth of
        ' MaxMP. For example, MaxHP 79 gives HP 15 and MaxMP 31 gives MP 3.
        If HP = 0 Then
            HP = MaxHP \ 5
            MP = MaxMP \ 10
            'Safezone Teleport in case player was in house/building
            SelectedCoords = GetRandomSpot(HomeX, HomeY, HomeMap, 6)
            ' GetRandomSpot picks a cell within 6 of the home coordinates on HomeMap, and that
            ' cell becomes the position.
            X = SelectedCoords.X
            Y = SelectedCoords.Y
        End If

        ' MaxExpList is indexed by Level - 1, so Level 1 reads index 0. Index 50 serves every
        ' level above 50.
        If Level > 50 Then
            MaxExp = MaxExpList(50)
        Else
            MaxExp = MaxExpList(Level - 1)
        End If

        'Calculate Name Colour
        GetNameColour()
        ' Worn items load after UpdatePlayerStats. LoadEquipmentItems calls AddItemStats itself,
        ' so their bonuses land on top of the freshly rebuilt base stats.
        LoadBagItems()
        LoadEquipmentItems()
    End Sub
    ''' <summary>
    ''' Maps keys to dropped item IDs. PickupItem finds an entry's key by its value with
    ''' GetKeyFromValue and removes that entry.
    ''' </summary>
    Public LocalDropItems As New Hashtable
    Public LocalObjects As New Hashtable
    Public GroupMembers As New Hashtable

    ''' <summary>
    ''' Reads this character's bag rows, rebuilds each item object, registers it in PlayerItemList
    ''' and adds the bag's total weight to Weight.
    ''' </summary>
    Private Sub LoadBagItems()
        Dim Counter As Integer
        Dim Reader As SqlClient.SqlDataReader
        Dim Cmd As SqlClient.SqlCommand
        Dim Query As String
        Dim ItemStats As clsItem
        Dim TotalWeight As Integer
        Try
            ' Rows with Type 14 are bag items; LoadEquipmentItems takes the rows with Type below
            ' 14.
            Query = "Select * From TBL_PlayerItems Where Character = @Character and Type = 14"
            Cmd = New SqlClient.SqlCommand(Query, SqlConnAcc)
            Cmd.Parameters.AddWithValue("@Character", If(Name, ""))
            Reader = Cmd.ExecuteReader()
            ' Rows fill BagItems from slot 0 in the order the reader returns them, so slot
            ' positions follow row order.
            While Reader.Read()
                'Create New Item
                BagItems(Counter) = New clsPlayerItem
                BagItems(Counter).ItemIndex = Reader("ItemIndex")
                'Calculate Weight
                ItemStats = ItemStatList(BagItems(Counter).ItemIndex)
                ' Weights are summed here and added to Weight once, after the loop ends.
                TotalWeight += ItemStats.Weight

                BagItems(Counter).ItemID = Reader("ItemID")
                BagItems(Counter).Dura = Reader("Dura")
                BagItems(Counter).MaxDura = Reader("MaxDura")
                BagItems(Counter).Type = Reader("Type")
                ' Character and NamePrefix may be NULL in the table. They become empty strings so
                ' later string comparisons never meet DBNull.
                If Reader("Character") IsNot DBNull.Value Then
                    BagItems(Counter).Character = Reader("Character")
                Else
                    BagItems(Counter).Character = ""
                End If
                If Reader("NamePrefix") IsNot DBNull.Value Then
                    BagItems(Counter).NamePrefix = Reader("NamePrefix")
                Else
                    BagItems(Counter).NamePrefix = ""
                End If

                BagItems(Counter).PlusAC = Reader("PlusAC")
                BagItems(Counter).PlusAccuracy = Reader("PlusAccuracy")
                BagItems(Counter).PlusAgility = Reader("PlusAgility")
                BagItems(Counter).PlusAMC = Reader("PlusAMC")
                BagItems(Counter).PlusASpeed = Reader("PlusASpeed")
                BagItems(Counter).PlusBWeight = Reader("PlusBWeight")
                BagItems(Counter).PlusHWeight = Reader("PlusHWeight")
                BagItems(Counter).PlusDC = Reader("PlusDC")
                BagItems(Counter).PlusHoly = Reader("PlusHoly")
                BagItems(Counter).PlusHPLeech = Reader("PlusHPLeech")
                BagItems(Counter).PlusHPRecov = Reader("PlusHPRecov")
                BagItems(Counter).PlusInten = Reader("PlusInten")
                BagItems(Counter).PlusLuck = Reader("PlusLuck")
                BagItems(Counter).PlusMagicEvasion = Reader("PlusMagicEvasion")
                BagItems(Counter).PlusMaxHP = Reader("PlusMaxHP")
                BagItems(Counter).PlusMaxMP = Reader("PlusMaxMP")
                BagItems(Counter).PlusMC = Reader("PlusMC")
                BagItems(Counter).PlusMPLeech = Reader("PlusMPLeech")
                BagItems(Counter).PlusMPRecov = Reader("PlusMPRecov")
                BagItems(Counter).PlusPoisonEvasion = Reader("PlusPoisonEvasion")
                BagItems(Counter).PlusPoisonRecov = Reader("PlusPoisonRecov")
                BagItems(Counter).PlusSC = Reader("PlusSC")
                ' The indexer assignment adds the ItemID or overwrites an existing entry, so
                ' reloading never throws on a duplicate key.
                PlayerItemList(BagItems(Counter).ItemID) = BagItems(Counter)

                Counter += 1
            End While
            ' Adds to Weight rather than setting it, so weight already counted, such as items
            ' FirstLogin placed through AddItemToBag, is kept.
            Weight += TotalWeight

            Reader.Close()
            Cmd.Dispose()
            Reader = Nothing
            Cmd = Nothing
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            Windows.Forms.MessageBox.Show("LoadBagItems: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Loads worn items and uses each row's Type as the Equipment index. Each item's stats are
    ''' added as it loads.
    ''' </summary>
    Private Sub LoadEquipmentItems()
        Dim Counter As Integer
        Dim Reader As SqlClient.SqlDataReader
        Dim Cmd As SqlClient.SqlCommand
        Dim Query As String
        Dim ItemStats As clsItem
        Dim TotalWeight As Integer
        Try
            Query = "Select * From TBL_PlayerItems Where Character = @Character and Type < 14"
            Cmd = New SqlClient.SqlCommand(Query, SqlConnAcc)
            Cmd.Parameters.AddWithValue("@Character", If(Name, ""))
            Reader = Cmd.ExecuteReader()
            While Reader.Read()
                'Create New Item
                Counter = Reader("Type")
                Equipment(Counter) = New clsPlayerItem
                Equipment(Counter).ItemIndex = Reader("ItemIndex")
                'Calculate Weight
                ItemStats = ItemStatList(Equipment(Counter).ItemIndex)
                TotalWeight += ItemStats.Weight

                Equipment(Counter).ItemID = Reader("ItemID")
                Equipment(Counter).Dura = Reader("Dura")
                Equipment(Counter).MaxDura = Reader("MaxDura")
                Equipment(Counter).Type = Reader("Type")
                If Reader("Character") IsNot DBNull.Value Then
                    Equipment(Counter).Character = Reader("Character")
                Else
                    Equipment(Counter).Character = ""
                End If
                If Reader("NamePrefix") IsNot DBNull.Value Then
                    Equipment(Counter).NamePrefix = Reader("NamePrefix")
                Else
                    Equipment(Counter).NamePrefix = ""
                End If

                Equipment(Counter).PlusAC = Reader("PlusAC")
                Equipment(Counter).PlusAccuracy = Reader("PlusAccuracy")
                Equipment(Counter).PlusAgility = Reader("PlusAgility")
                Equipment(Counter).PlusAMC = Reader("PlusAMC")
                Equipment(Counter).PlusASpeed = Reader("PlusASpeed")
                Equipment(Counter).PlusBWeight = Reader("PlusBWeight")
                Equipment(Counter).PlusHWeight = Reader("PlusHWeight")
                Equipment(Counter).PlusDC = Reader("PlusDC")
                Equipment(Counter).PlusHoly = Reader("PlusHoly")
                Equipment(Counter).PlusHPLeech = Reader("PlusHPLeech")
                Equipment(Counter).PlusHPRecov = Reader("PlusHPRecov")
                Equipment(Counter).PlusInten = Reader("PlusInten")
                Equipment(Counter).PlusLuck = Reader("PlusLuck")
                Equipment(Counter).PlusMagicEvasion = Reader("PlusMagicEvasion")
                Equipment(Counter).PlusMaxHP = Reader("PlusMaxHP")
                Equipment(Counter).PlusMaxMP = Reader("PlusMaxMP")
                Equipment(Counter).PlusMC = Reader("PlusMC")
                Equipment(Counter).PlusMPLeech = Reader("PlusMPLeech")
                Equipment(Counter).PlusMPRecov = Reader("PlusMPRecov")
                Equipment(Counter).PlusPoisonEvasion = Reader("PlusPoisonEvasion")
                Equipment(Counter).PlusPoisonRecov = Reader("PlusPoisonRecov")
                Equipment(Counter).PlusSC = Reader("PlusSC")

                ' Adds onto the stats UpdatePlayerStats built in LoadPlayer; calling this again
                ' for an already-counted item would count its bonuses twice.
                AddItemStats(Equipment(Counter))
                PlayerItemList(Equipment(Counter).ItemID) = Equipment(Counter)
            End While
            Reader.Close()
            Cmd.Dispose()
            Reader = Nothing
            Cmd = Nothing
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            MessageBox.Show("LoadEquipmentItems: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once for a character whose saved Level is 0. It sets level 1, a full HP and MP pool,
    ''' the configured start map, home and gold, and up to five start items in the bag.
    ''' </summary>
    Private Sub FirstLogin()
        Dim SelectedCoords As Point
        ' player is a newbie: starts with the full HP and MP of Level 1
        Level = 1
        ' Basic stats are computed first so MaxHP and MaxMP exist. For a level 1 Warrior, MaxHP is
        ' 14 + (1/4 + 4) * 1 = 18.25, stored as 18, and MaxMP is 11 + 2 = 13.
        CalcBasicStats()
        HP = MaxHP
        MP = MaxMP
        HomeMap = Config.StartMap
        HomeX = Config.StartX
        HomeY = Config.StartY
        Map = Config.StartMap
        Gold = Config.StartGold
        ' Both Map and HomeMap are the start map here, so the random spot within 6 of home lies on
        ' the map the player starts on.
        SelectedCoords = GetRandomSpot(HomeX, HomeY, HomeMap, 6)
        X = SelectedCoords.X
        Y = SelectedCoords.Y
        For ItemNum As Int32 = 1 To 5 'Put Items in bag
            'Get ItemStats
            Dim StartItemInfo As clsItem = ItemStatList(GetItemIndex(StartItem(ItemNum).ToLower()))
            ' Start item names are lowercased before GetItemIndex. A name with no matching item
            ' yields Nothing here, and that slot is skipped.
            If StartItemInfo IsNot Nothing Then
                'Dont Give Start Armour to the wrong gender
                If StartItemInfo.Type = ItemType.Armour Then
                    ' Female armour is skipped for a male character and male armour for a female
                    ' one. GoTo SkipItem jumps to the label just before Next, so the loop goes on
                    ' to the next item.
                    Select Case StartItemInfo.Type2
                        Case SubItemType.FemaleArmour
                            If Gender = Genders.Male Then GoTo SkipItem
                        Case SubItemType.MaleArmour
                            If Gender = Genders.Female Then GoTo SkipItem
                    End Select
                End If
                'Create Item And Place In Bag
                Dim NewItem As New clsPlayerItem
                ' Each start item gets a new ItemID from GenerateItemID, and its durability is set
                ' to the template's DuraMax.
                NewItem.ItemID = GenerateItemID()
                NewItem.Dura = StartItemInfo.DuraMax
                NewItem.ItemIndex = StartItemInfo.Index
                NewItem.Type = EquipType.Bag
                NewItem.NamePrefix = "Start-Item"
                AddItemToBag(NewItem)
            End If
SkipItem:
        Next ItemNum

    End Sub
    ''' <summary>
    ''' Maps 1 to 5 onto the five configured start item names. Any other number reaches End Function
    ''' and returns Nothing, the default for String.
    ''' </summary>
    Private Function StartItem(ByVal Number As Integer) As String
        Select Case Number
            Case 1
                Return Config.StartItem1
            Case 2
                Return Config.StartItem2
            Case 3
                Return Config.StartItem3
            Case 4
                Return Config.StartItem4
            Case 5
                Return Config.StartItem5
        End Select
    End Function

    ''' <summary>
    ''' Only HP and IsDead change. A saved HP of 0 is what LoadPlayer checks at the next load, and
    ''' PositionMove refuses to move while IsDead is set.
    ''' </summary>
    Public Sub Died()
        HP = 0
        IsDead = True
    End Sub


    ''' <summary>
    ''' Bounds 0 to 55 give 56 bag slots, the range GetEmptyBagSlot scans.
    ''' </summary>
    Public BagItems(55) As clsPlayerItem
    ''' <summary>
    ''' Bounds 0 to 13 give 14 slots, indexed by EquipType values. CalcItemStats walks the same 0 to
    ''' 13 range.
    ''' </summary>
    Public Equipment(13) As clsPlayerItem
    ''' <summary>
    ''' Keyed by MagicIds with clsPlayerMagic values, as CalcMagicStats reads it.
    ''' </summary>
    Public Magics As New Hashtable

    ''' <summary>
    ''' Places the item in the first free slot, marks it as this character's bag item and adds its
    ''' weight. It relies on a free slot existing: PickupItem and TakeOffItem check GetEmptyBagSlot
    ''' before calling it.
    ''' </summary>
    Public Sub AddItemToBag(ByVal Item As clsPlayerItem)
        'Get Item Info
        Dim ItemStats As clsItem = ItemStatList(Item.ItemIndex)

        Item.Character = Name
        Item.Type = EquipType.Bag
        BagItems(GetEmptyBagSlot()) = Item
        Weight += ItemStats.Weight

        ' Hashtable.Add throws on a key that is already present, so any old entry for this ItemID
        ' is removed first; removing a missing key does nothing.
        PlayerItemList.Remove(Item.ItemID)
        PlayerItemList.Add(Item.ItemID, Item)
    End Sub
    ''' <summary>
    ''' Clears the bag slot that holds this ItemID, takes its weight off Weight and drops it from
    ''' PlayerItemList.
    ''' </summary>
    Public Sub RemoveItemFromBag(ByVal Item As clsPlayerItem)
        'Get Item Info
        Dim ItemStats As clsItem = ItemStatList(Item.ItemIndex)
        'Get Item Slot
        Dim Slot As Integer = FindItemInBag(Item.ItemID)
        ' When the ID is not in the bag, Weight and PlayerItemList are left as they were.
        If Slot = -1 Then Exit Sub 'Couldnt find Item
        Weight -= ItemStats.Weight
        BagItems(Slot) = Nothing
        PlayerItemList.Remove(Item.ItemID)
    End Sub

    ''' <summary>
    ''' The full-bag check comes first, so nothing is removed from the map when the item could not
    ''' be stored.
    ''' </summary>
    Public Function PickupItem(ByVal ItemID As Long) As Integer
        Dim tMap As Map = Maps(Map)
        Dim PlayerItem As clsPlayerItem
        If GetEmptyBagSlot() = -1 Then Return 2 'No room in the bag
        ' The map's Drops table stores item IDs as values, so the ID is matched by value and its
        ' key is looked up afterwards for removal.
        If tMap.Drops.ContainsValue(ItemID) Then 'Make sure Item is on the Map
            ' Floor items are registered in PlayerItemList too, which is where their X and Y come
            ' from.
            PlayerItem = CType(PlayerItemList(ItemID), clsPlayerItem)
            If PlayerItem IsNot Nothing Then 'Make sure Item Exists
                If PlayerItem.X = X And PlayerItem.Y = Y Then 'Make sure Item is in same Location
                    'Remove from List
                    PlayerItemList.Remove(PlayerItem.ItemID)
                    'Remove from Map
                    Dim Key As String = GetKeyFromValue(tMap.Drops, ItemID)
                    tMap.Drops.Remove(Key)
                    Dim ID As Object = GetKeyFromValue(LocalDropItems, ItemID)
                    If ID IsNot Nothing Then LocalDropItems.Remove(ID)
                    ' AddItemToBag puts the item back into PlayerItemList with this character as
                    ' owner and the bag type.
                    AddItemToBag(PlayerItem)
                    ' Returns 0 on pickup and 2 for any failure: a full bag, not on this map,
                    ' not in PlayerItemList, or not on the player's cell.
                    Return 0 'We got the item
                End If
            End If
        End If
        Return 2 'Couldnt pickup item
    End Function
    ''' <summary>
    ''' Moves a bag item to the floor at the player's cell. An ID not found in the bag is ignored.
    ''' </summary>
    Public Sub DropItem(ByVal ItemID As Long)
        Dim Slot As Integer = FindItemInBag(ItemID)
        If Slot = -1 Then Exit Sub
        Dim PlayerItem As clsPlayerItem = BagItems(Slot)
        Dim ItemInfo As clsItem = ItemStatList(PlayerItem.ItemIndex)
        RemoveItemFromBag(PlayerItem)
        PlayerItem.Character = ""
        ' The item is cleared of its owner and marked as a floor item before DoDropItem places it
        ' on the map.
        PlayerItem.Type = EquipType.Floor
        'Drop the Item
        DoDropItem(PlayerItem, X, Y, Map)
        ' RemoveItemFromBag took the ID out of PlayerItemList, so it is added back here as a floor
        ' item, which PickupItem later looks up.
        PlayerItemList.Add(PlayerItem.ItemID, PlayerItem)
    End Sub

    ''' <summary>
    ''' Removes the first bag item whose template name matches exactly and returns its ItemID, or -1
    ''' if no bag item has that name.
    ''' </summary>
    Public Function DeleteItem(ByVal ItemName As String) As Int64
        'Get Item Info
        Dim NeedItem As clsItem = ItemStatList(GetItemIndex(ItemName))
        'Get Item Slot
        Dim Slot As Integer = FindItemInBag(ItemName)
        If Slot = -1 Then Return -1 'Couldnt find Item
        If BagItems(Slot) IsNot Nothing Then
            ' Nothing changes the bag between these calls until the slot is cleared, so each
            ' FindItemInBag call returns the same slot as Slot.
            Dim ID As Int64 = BagItems(FindItemInBag(ItemName)).ItemID
            ' The weight subtracted is looked up by the given name, which is the same template
            ' that matched in the bag.
            Weight -= NeedItem.Weight
            PlayerItemList.Remove(BagItems(FindItemInBag(ItemName)).ItemID)
            BagItems(FindItemInBag(ItemName)) = Nothing
            Return ID 'Return ItemID
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Removes the bag item with this ID, subtracts its template weight and returns the same ID, or
    ''' -1 if it is not in the bag.
    ''' </summary>
    Public Function DeleteItem(ByVal ItemID As Int64) As Int64
        'Get Item Slot
        Dim Slot As Integer = FindItemInBag(ItemID)
        If Slot = -1 Then Return -1 'Couldnt find Item
        If BagItems(Slot) IsNot Nothing Then
            Dim NeedItem As clsItem = ItemStatList(BagItems(Slot).ItemIndex)
            'Get Item Info
            Weight -= NeedItem.Weight
            PlayerItemList.Remove(BagItems(Slot).ItemID)
            BagItems(Slot) = Nothing
            Return ItemID 'Return ItemID
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Moves a bag item into an equipment slot and adds its stats. Returns 0 on success, or
    ''' CanItemBeWorn's code: 1 for an unmet need, 3 for a wrong slot or gender, 4 for an occupied
    ''' slot.
    ''' </summary>
    Public Function PutOnItem(ByVal Item As clsPlayerItem, ByVal Slot As EquipType) As Byte
        'Get Item Info
        Dim ItemStats As clsItem = ItemStatList(Item.ItemIndex)

        'Check if Item can be worn; a refused item stays in the bag
        Dim Result As Byte = CanItemBeWorn(ItemStats, Slot)
        If Result <> 0 Then Return Result

        'Remove Item From Bag
        RemoveItemFromBag(Item)

        'Do item
        Item.Character = Name
        ' Setting Type to the slot keeps the saved type equal to the Equipment index that
        ' LoadEquipmentItems uses when it reloads.
        Item.Type = Slot
        Equipment(Slot) = Item
        ' The bonuses go straight onto the current totals, so no full UpdatePlayerStats is needed.
        AddItemStats(Item)
        'Add Item back to List
        PlayerItemList.Add(Item.ItemID, Item)
        Return 0 'It worked
    End Function
    ''' <summary>
    ''' Moves a worn item back to the bag. Returns 0 on success, 1 if the item is not worn, or
    ''' TakeOffError.ErrorAssigning if the bag is full.
    ''' </summary>
    Public Function TakeOffItem(ByVal Item As clsPlayerItem) As Byte
        'Get Item Info
        Dim ItemStats As clsItem = ItemStatList(Item.ItemIndex)
        'Get Item Slot
        Dim Slot As EquipType = FindItemInEquipment(Item.ItemID)
        ' FindItemInEquipment returns EquipType.Floor when no slot holds the ID.
        If Slot = EquipType.Floor Then
            Return 1 'Could not find the Item
        End If
        ' The bag check comes before any stat or slot change, so a full bag leaves the item worn
        ' and the stats untouched.
        If GetEmptyBagSlot() = -1 Then Return TakeOffError.ErrorAssigning 'No room in the bag
        ' Subtracts exactly what AddItemStats added when the item went on, returning the totals to
        ' their unequipped values.
        RemoveItemStats(Item)

        'Clear the Equipment slot
        Equipment(Slot) = Nothing
        PlayerItemList.Remove(Item.ItemID)
        ' AddItemToBag puts the ID back into PlayerItemList with the bag type and adds the item's
        ' weight to Weight.
        AddItemToBag(Item)
        Return 0
    End Function
    ''' <summary>
    ''' Uses a bag item by its template type. Book, USEABLE and USEABLE2 items apply their effect,
    ''' are deleted from the bag, the client is told to remove them, and the method returns True.
    ''' </summary>
    Public Function UseItem(ByVal ItemID As Int64) As Boolean
        'Get Item Slot
        Dim Slot As Integer = FindItemInBag(ItemID)
        If Slot <> -1 Then
            Dim ItemInfo As clsItem = ItemStatList(BagItems(Slot).ItemIndex)
            Select Case ItemInfo.Type
                Case ItemType.Book
                    'Delete item from bag
                    DeleteItem(ItemID)
                    'Send Delete packet
                    Packets.SendDeleteItem(StateId, ItemID)
                    Return True
                Case ItemType.USEABLE
                    'Enable use of these items
                    Select Case ItemInfo.Type2
                        Case SubItemType.Potion
                            'Modifies: HP + MP
                        Case SubItemType.Book
                        Case SubItemType.Gem
                        Case SubItemType.Food
                        Case SubItemType.RevivalPills
                        Case SubItemType.Scrolls
                            'May Include: Return Home, Magic Tper Scroll, Etc.
                    End Select
                    'Delete item from bag
                    DeleteItem(ItemID)
                    'Send Delete packet
                    Packets.SendDeleteItem(StateId, ItemID)
                    Return True
                Case ItemType.USEABLE2
                    'Enable use of these items
                    Select Case ItemInfo.Type2
                        Case SubItemType.ReturnScroll
                            ' A return scroll sends the player to a random usable cell on HomeMap,
                            ' and a teleport scroll to one on the current map.
                            RandomMove(HomeMap)
                        Case SubItemType.HealthPotion
                            'Modifies: HP + MP
                        Case SubItemType.TeleportScroll
                            RandomMove(Map)
                        Case SubItemType.MagicTeleportScroll
                            'Magic Teleport To Safe area
                            If CanWalk(New Point(HomeX, HomeY), HomeMap) Then
                                ' The magic teleport scroll uses the exact home cell when it can
                                ' be walked on; otherwise GetRandomSpot picks a cell within 10 of
                                ' it.
                                PositionMove(HomeX, HomeY, HomeMap)
                            Else
                                Dim SpotGood As Point = GetRandomSpot(HomeX, HomeY, HomeMap, 10)
                                PositionMove(SpotGood.X, SpotGood.Y, HomeMap)
                            End If
                    End Select
                    'Delete item from bag
                    DeleteItem(ItemID)
                    'Send Delete packet
                    Packets.SendDeleteItem(StateId, ItemID)
                    Return True
            End Select
        End If
        ' Reached when the ID is not in the bag or the item type is none of the three above; the
        ' item stays in the bag.
        Return False
    End Function

    ''' <summary>
    ''' Teleports the player to a cell. An empty map name means the current map, and a named map not
    ''' found in Maps cancels the move.
    ''' </summary>
    Public Sub PositionMove(ByVal tX As Int16, ByVal tY As Int16, Optional ByVal tMap As String = "")
        ' A dead player cannot be moved.
        If IsDead Then Exit Sub
        If Not Maps.Contains(tMap) Then
            If tMap = "" Then
                'Do Local Same Map Move
                tMap = Me.Map
            Else
                Exit Sub
            End If
        End If

        Dim NewMap As Map = CType(Maps(tMap), Map)
        Dim OldMap As Map = CType(Maps(Me.Map), Map)

        'Quick Check
        If NewMap.MapFlags(tX, tY) Then
            ' Map cells hold objects under keys "x/y/layer" with layers 0 to 9. The player takes
            ' the first free layer at the target cell; if all ten are taken, the move does not
            ' happen.
            Dim c As Integer = 0
            Do
                If Not NewMap.ObjectList.Contains(tX & "/" & tY & "/" & c) Then
                    'Make Disappear
                    ProcessPlayerDisappear(StateId)
                    ' Removes this player's entry from each layer of the old cell where the stored
                    ' value equals StateId, leaving other objects on that cell in place.
                    For Layer As Integer = 0 To 9
                        If Equals(OldMap.ObjectList(X & "/" & Y & "/" & Layer), StateId) Then OldMap.ObjectList.Remove(X & "/" & Y & "/" & Layer)
                    Next
                    Me.Map = tMap
                    X = tX
                    Y = tY
                    Me.LastMove = DateTime.Now.Ticks

                    ' The new key uses the free layer c found above, so it cannot collide with an
                    ' existing entry.
                    NewMap.ObjectList.Add(Me.X & "/" & Me.Y & "/" & c, StateId)
                    modOutgoing.Packets.SendTeleport(StateId, X, Y, NewMap.LightMode, NewMap.MapFilename, NewMap.MapName)
                    ' Looks up this player's socket entry by StateId and passes it to
                    ' ProcessMyAppears, which shows the player at the new place.
                    ProcessMyAppears(Socket.Lst.Item(StateId))
                    Exit Do
                End If
                c += 1
            Loop Until c > 9
        End If
    End Sub
    ''' <summary>
    ''' Teleports to a random cell of tMap by drawing coordinates until MapFlags accepts one.
    ''' </summary>
    Public Sub RandomMove(ByVal tMap As String)
        'Quick Check
        If Maps.Contains(Me.Map) Then
            Dim NewMap As Map = CType(Maps(tMap), Map)
            Dim Counter As Integer
            Dim Placed As Boolean
            Dim tX As Int16, tY As Int16
            'Do Local Same Map Move
            Do
                ' Coordinates run from 0 to the map's width and height.
                tX = Rand(0, NewMap.MapSize.Width)
                tY = Rand(0, NewMap.MapSize.Height)
                If NewMap.MapFlags(tX, tY) Then
                    ProcessPlayerDisappear(StateId)
                    Placed = True
                End If
                Counter += 1
                ' Drawing stops after 50 tries. The position is then the last pair drawn, whether
                ' or not MapFlags accepted it.
                If Counter = 50 Then Placed = True
            Loop While Not Placed
            X = tX
            Y = tY
            ' The teleport packet goes out before Map is updated, but it takes its map details
            ' from NewMap, so it already names the target map.
            modOutgoing.Packets.SendTeleport(StateId, X, Y, NewMap.LightMode, NewMap.MapFilename, NewMap.MapName)
            Map = tMap
        End If
    End Sub
    ''' <summary>
    ''' Adds experience, capping the gain for monsters far below the player's level, and levels up
    ''' when the current threshold is reached. A carried-over remainder is added again through a
    ''' recursive call with no target.
    ''' </summary>
    Public Sub AddExp(ByVal Amount As Long, ByVal TargetId As Object)
        Dim Monster As clsMonster
        Dim Target As clsMonster

        Dim BaseStats As clsMobStats

        If TargetId Is Nothing Then
            'Do nothing
        Else
            ' With a target, an amount of 0 or a target missing from ObjectList ends the call with
            ' no packet sent.
            If Amount = 0 Or ObjectList(TargetId) Is Nothing Then Exit Sub
            ' The new instance only supplies the clsMonster type for the comparison below; gains
            ' from targets of any other type keep the passed amount.
            Monster = New clsMonster
            If TargetId IsNot Nothing Then
                If ObjectList(TargetId).GetType Is Monster.GetType Then
                    Target = CType(ObjectList(TargetId), clsMonster)

                    BaseStats = CType(MonsterStatsList(Target.Name), clsMobStats)

                    ' From 10 levels above the monster, the gain becomes the monster's MaxHP less
                    ' a fifteenth of it per extra level. With MaxHP 150 and monster level 20, a
                    ' level 32 player gets 150 - 10 * 2 = 130; at level 45 or above the result is
                    ' 0.
                    If Level >= BaseStats.Level + 10 Then
                        Amount = BaseStats.MaxHP - (BaseStats.MaxHP / 15 * (Level - (BaseStats.Level + 10)))
                        If Amount < 0 Then Amount = 0
                    End If
                End If
            End If
        End If


        ' The threshold for the current level is MaxExpList(Level - 1), so a Level 1 character
        ' uses index 0; index 50 serves every level above 50, as in LevelUp.
        If Exp + Amount >= MaxExpList(Math.Min(Level - 1, 50)) Then
            ' Level rises before LevelUp so that LevelUp reads the new level's threshold and
            ' stats.
            Level += 1
            If TargetId IsNot Nothing Then
                ' An amount of -1 in the packet marks a gain with no target, such as a
                ' carried-over remainder. This packet carries Exp from before the gain.
                modOutgoing.Packets.SendExpAdd(StateId, Exp, Amount)
            Else
                modOutgoing.Packets.SendExpAdd(StateId, Exp, -1)
            End If
            Exp += Amount

            LevelUp()

            ' After Level rises, index Level - 2 is the threshold just passed. If MaxExpList(0)
            ' held 100, a level 1 player with 90 gaining 30 reaches level 2 and carries 120 - 100
            ' = 20 over.
            Dim NewExpAdd As Integer = Exp - MaxExpList(Math.Min(Level - 2, 50))
            Exp = 0
            ' Exp restarts at 0 and the remainder is added again. That call can pass the next
            ' threshold too, so one large gain can raise several levels.
            AddExp(NewExpAdd, Nothing)
            Exit Sub
        Else
            ' Below the threshold, the packet carries Exp after the gain, unlike the level-up
            ' branch above.
            Exp += Amount

            If TargetId IsNot Nothing Then
                modOutgoing.Packets.SendExpAdd(StateId, Exp, Amount)
            Else
                modOutgoing.Packets.SendExpAdd(StateId, Exp, -1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Tells each player within 15 cells, this one included if GetLocalPlayers returns it, about
    ''' the new level and experience.
    ''' </summary>
    Private Sub LeveledUp()
        Dim Counter As Integer
        Dim LocalPlayers As Hashtable = GetLocalPlayers(X, Y, Map, 15, 15)
        ' The returned table is read with keys 0 to Count - 1, and each value is an ObjectList key
        ' for a clsPlayer.
        For Counter = 0 To LocalPlayers.Count - 1
            If LocalPlayers(Counter) IsNot Nothing Then
                Dim Player As clsPlayer = CType(ObjectList(LocalPlayers(Counter)), clsPlayer)
                modOutgoing.Packets.SendLevelUp(Player.StateId, StateId, Level, 1, Exp, MaxExp)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reached from AddExp after Level has risen. It refreshes MaxExp and stats, refills HP and MP
    ''' to the new maximums, sends the stats to this client and notifies nearby players.
    ''' </summary>
    Public Sub LevelUp()
        If Level > 50 Then
            MaxExp = MaxExpList(50)
        Else
            MaxExp = MaxExpList(Level - 1)
        End If
        ' Rebuilds stats from base, items and skills, so the maximums used for the refill below
        ' already reflect the new level.
        UpdatePlayerStats()
        HP = MaxHP
        MP = MaxMP
        modOutgoing.Packets.SendPlayerStats(StateId, Gold, Job, GetPlayerStats(Me))
        LeveledUp()
    End Sub
    ''' <summary>
    ''' Maps the attack mode to the text shown to the player. Any mode without its own branch,
    ''' Editmode included, gets the attack-all text.
    ''' </summary>
    Public Function GetAttackMode() As String
        If AttackMode = AttackModes.Peaceful Then
            Return "[Peace attack mode]"
        ElseIf AttackMode = AttackModes.GroupAttack Then
            Return "[Group attack mode]"
        ElseIf AttackMode = AttackModes.GuildAttack Then
            Return "[Guild attack mode]"
        ElseIf AttackMode = AttackModes.RedBrownAttack Then
            Return "[Red & brown mode]"
        ElseIf AttackMode = AttackModes.MarriageAttack Then
            Return "[Marriage mode]"
        Else
            Return "[Attack all mode]"
        End If
    End Function

    ''' <summary>
    ''' Reads the character row into the fields. Position, vitals, gold and settings are read only
    ''' when the saved Level is above 0.
    ''' </summary>
    Private Sub GetPlayerValues()
        Dim Reader As SqlClient.SqlDataReader
        Dim Cmd As SqlClient.SqlCommand
        Dim Query As String
        Try
            Query = "Select * From TBL_Chars where (Character = @Character)"
            Cmd = New SqlClient.SqlCommand(Query, SqlConnAcc)
            Cmd.Parameters.AddWithValue("@Character", If(Name, ""))
            Reader = Cmd.ExecuteReader()
            ' With no row, the fields keep their defaults and Level stays 0, so LoadPlayer runs
            ' FirstLogin.
            If Reader.HasRows = True Then
                Reader.Read()
                Level = CShort(Reader("Level"))
                Job = Reader("Class")
                Gender = Reader("Gender")
                Hair = Reader("Hair")
                ' A level 0 row supplies only level, job, gender and hair. FirstLogin then sets
                ' the map, home, HP, MP and gold.
                If Level > 0 Then
                    Map = Trim(CStr(Reader("Map")))
                    X = CShort(Reader("X"))
                    Y = CShort(Reader("Y"))
                    Dir = CByte(Reader("Dir"))
                    HomeMap = Trim(CStr(Reader("HomeMap")))
                    HomeX = CShort(Reader("HomeX"))
                    HomeY = CShort(Reader("HomeY"))

                    HP = CInt(Reader("HP"))
                    MP = CInt(Reader("MP"))
                    Exp = CLng(Reader("CurrentEXP"))
                    PKPoint = CInt(Reader("PKPoint"))
                    Gold = CLng(Reader("Gold"))

                    AllowGroup = CBool(Reader("AllowGroup"))
                    ' The stored integer becomes an AttackModes value, with 0 to 6 matching the
                    ' named modes.
                    AttackMode = CInt(Reader("AttackMode"))
                    AllowGroupRecall = CBool(Reader("AllowGroupRecall"))

                    IncHealth = CInt(Reader("IncHealth"))
                    IncMana = CInt(Reader("IncMana"))
                    IncHealing = CInt(Reader("IncHealing"))
                End If
            End If

            Reader.Close()
            Cmd.Dispose()
            Reader = Nothing
            Cmd = Nothing
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' For example, PKPoint 250 gives colour 2, 150 gives 1 and 99 gives 0.
    ''' </summary>
    Public Sub GetNameColour()
        If PKPoint >= 200 Then
            NameColour = 2
        ElseIf PKPoint >= 100 Then
            NameColour = 1
        Else
            NameColour = 0
        End If
    End Sub

    ''' <summary>
    ''' CalcBasicStats overwrites or resets the totals first, so the item and skill bonuses added
    ''' after it are counted once per call.
    ''' </summary>
    Public Sub UpdatePlayerStats()
        CalcBasicStats()
        CalcItemStats()
        CalcMagicStats()
    End Sub
    ''' <summary>
    ''' Sets level- and job-based base stats and resets the bonus-only stats to 0. Formulas with /
    ''' produce a Double, which assignment rounds to the nearest integer, with halves going to the
    ''' even number.
    ''' </summary>
    Private Sub CalcBasicStats()
        Dim ACMAC As Integer
        Select Case Job
            Case Jobs.Warrior
                Agility = 15
                ' Warrior at level 10: MaxHP = 14 + (2.5 + 4) * 10 = 79 and MaxWeight = 50 +
                ' 33.33, stored as 83; DC = Max(0, 1) = 1 and MaxDC = 2.
                MaxHP = 14 + ((((Level) / 4) + 4) * Level)
                MaxMP = 11 + (Level * 2)
                MaxWeight = 50 + ((Level / 3) * Level)
                MaxWearWeight = 15 + ((Level / 20) * Level)
                MaxHandWeight = 12 + ((Level / 13) * Level)
                DC = Math.Max(((Level \ 7) - 1), 1)
                MaxDC = Math.Max((Level \ 5), 1)
                AC = 0
                MaxAC = (Level \ 7)
                AMC = 0
                MaxAMC = 0
                MC = 0
                MaxMC = 0
                SC = 0
                MaxSC = 0
            Case Jobs.Wizard
                Agility = 15
                ' Wizard at level 10: MaxHP = 14 + (0.667 + 1.8) * 10 = 38.67, stored as 39, and
                ' MaxMP = 13 + 4 * 2.2 * 10 = 101.
                MaxHP = 14 + ((((Level) / 15) + 1.8) * Level)
                MaxMP = 13 + ((((Level) / 5) + 2) * 2.2 * Level)
                MaxWeight = 50 + ((Level / 5) * Level)
                MaxWearWeight = 15 + ((Level / 100) * Level)
                MaxHandWeight = 12 + ((Level / 90) * Level)
                DC = Math.Max(((Level \ 7) - 1), 0)
                MaxDC = Math.Max((Level \ 7), 1)
                MC = Math.Max(((Level \ 7) - 1), 0)
                MaxMC = Math.Max((Level \ 7), 1)
                SC = 0
                MaxSC = 0
                AC = 0
                MaxAC = 0
                AMC = 0
                MaxAMC = 0
            Case Jobs.Taoist
                Agility = 18
                MaxHP = 14 + ((((Level) / 6) + 2.5) * Level)
                MaxMP = 13 + Math.Round((((Level) / 8) + 2) * 2.2 * Level)
                MaxWeight = 50 + ((Level / 4) * Level)
                MaxWearWeight = 15 + Math.Round((Level / 50) * Level)
                MaxHandWeight = 12 + ((Level / 42) * Level)
                DC = Math.Max(((Level \ 7) - 1), 0)
                MaxDC = Math.Max((Level \ 7), 1)
                MC = 0
                MaxMC = 0
                SC = Math.Max(((Level \ 7) - 1), 0)
                MaxSC = Math.Max((Level \ 7), 1)
                AC = 0
                MaxAC = 0
                ' Taoist magic resistance: at level 10, 10 / 6 rounds to 2, so AMC is 1 and MaxAMC
                ' 3; at level 6, 1 / 2 = 0.5 rounds to 0, the even neighbour.
                ACMAC = Level / 6
                AMC = ACMAC / 2
                MaxAMC = ACMAC + 1
        End Select

        ' Base accuracy is 5 before items and skills are added.
        Accuracy = 5
        ' The stats only items give start again from 0, so CalcItemStats adds them once.
        Holy = 0 : Inten = 0 : Luck = 0 : ASpeed = 0 : WearWeight = 0
        HPRecov = 0 : MPRecov = 0 : HPLeech = 0 : MPLeech = 0
        PoisonEvasion = 0 : PoisonRecov = 0 : MagicEvasion = 0

        ' HP and MP are kept between 0 and MaxHP and MaxMP, so a saved HP of 0 still marks a dead
        ' character for LoadPlayer.
        If HP > MaxHP Then HP = MaxHP
        If MP > MaxMP Then MP = MaxMP

        If HP < 0 Then HP = 0
        If MP < 0 Then MP = 0
    End Sub
    ''' <summary>
    ''' Adds each worn item's bonuses onto the base set by CalcBasicStats; empty slots are skipped.
    ''' </summary>
    Private Sub CalcItemStats()
        For Slot As Integer = 0 To 13
            If Equipment(Slot) IsNot Nothing Then
                'Add the Item's Stats
                AddItemStats(Equipment(Slot))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds accuracy from learned sword skills. Each counts only when its skill level is above 0,
    ''' the three stack, and each scales with the character's Level.
    ''' </summary>
    Private Sub CalcMagicStats()
        Dim tMagic As clsPlayerMagic
        'Check Magic Bonuses
        'If they have fencing then add 3 Accuracy per Level
        If Magics.Contains(Modenums.MagicIds.SKILL_FENCING) Then
            tMagic = CType(Magics(Modenums.MagicIds.SKILL_FENCING), clsPlayerMagic)
            If tMagic.Level > 0 Then
                ' At character level 20, fencing adds 60.
                Accuracy = Accuracy + (3 * Level)
            End If
        End If
        'If they have spirit sword then add 8/3 Accuracy per Level
        If Magics.Contains(Modenums.MagicIds.SKILL_SPIRITSWORD) Then
            tMagic = CType(Magics(Modenums.MagicIds.SKILL_SPIRITSWORD), clsPlayerMagic)
            If tMagic.Level > 0 Then
                ' 8 / 3 gives a Double, so the sum is rounded on assignment: at level 10 the total
                ' is 5 + 26.67 = 31.67, stored as 32 if nothing else was added.
                Accuracy = Accuracy + ((8 / 3) * Level)
            End If
        End If
        'If they have slaying then add 1 Accuracy per Level
        If Magics.Contains(Modenums.MagicIds.SKILL_SLAYING) Then
            tMagic = CType(Magics(Modenums.MagicIds.SKILL_SLAYING), clsPlayerMagic)
            If tMagic.Level > 0 Then
                Accuracy = Accuracy + (1 * Level)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A slot counts as free when it is empty or holds an item with ItemIndex 0. A full bag
    ''' returns -1.
    ''' </summary>
    Public Function GetEmptyBagSlot() As Integer
        For Slot As Integer = 0 To 55
            If BagItems(Slot) Is Nothing Then
                Return Slot
            ElseIf BagItems(Slot).ItemIndex = 0 Then
                Return Slot
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Returns the first bag slot holding this ItemID, or -1.
    ''' </summary>
    Private Function FindItemInBag(ByVal ItemID As Long) As Integer
        Dim Counter As Integer
        For Counter = 0 To BagItems.Length - 1
            If BagItems(Counter) IsNot Nothing Then
                If BagItems(Counter).ItemID = ItemID Then
                    Return Counter
                End If
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Compares the template Name of each bag item with the given name and returns the first
    ''' matching slot, or -1.
    ''' </summary>
    Private Function FindItemInBag(ByVal ItemName As String) As Integer
        Dim Counter As Integer
        Dim tItem As clsItem
        For Counter = 0 To BagItems.Length - 1
            If BagItems(Counter) IsNot Nothing Then
                tItem = CType(ItemStatList(BagItems(Counter).ItemIndex), clsItem)
                If tItem.Name = ItemName Then
                    Return Counter
                End If
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Returns the slot index as an EquipType, or EquipType.Floor when the ID is not worn.
    ''' </summary>
    Private Function FindItemInEquipment(ByVal ItemID As Int64) As EquipType
        For Location As Integer = 0 To Equipment.Length - 1
            If Equipment(Location) IsNot Nothing Then
                If Equipment(Location).ItemID = ItemID Then
                    Return Location
                End If
            End If
        Next
        Return EquipType.Floor 'Couldnt find item
    End Function

    ''' <summary>
    ''' Checks in order: the item's stat or job need, that the item type fits the slot, that armour
    ''' matches the gender, and then that the slot is empty. The first failed check decides the
    ''' code.
    ''' </summary>
    Private Function CanItemBeWorn(ByVal rItem As clsItem, ByVal Slot As EquipType) As Byte
        'Check our attributes
        Select Case rItem.NeedType
            Case NeedTypes.Level
                If Level < rItem.NeedAmount Then Return 1
            Case NeedTypes.DamageCore
                If MaxDC < rItem.NeedAmount Then Return 1
            Case NeedTypes.MagicCore
                If MaxMC < rItem.NeedAmount Then Return 1
            Case NeedTypes.TaoistCore
                If MaxSC < rItem.NeedAmount Then Return 1
            Case NeedTypes.Job
                ' For a job need, NeedAmount holds the Jobs value: 0 Warrior, 1 Wizard, 2 Taoist.
                If Job <> rItem.NeedAmount Then Return 1
        End Select
        'Check if item is in right slot
        Select Case Slot
            ' Slot values not listed here skip the type check. The FemaleArmour slot takes any
            ' armour, and gender is checked separately below.
            Case EquipType.Amulet
                If rItem.Type <> ItemType.Amulet Then Return 3
            Case EquipType.Belt
                If rItem.Type <> ItemType.Belt Then Return 3
            Case EquipType.Boots
                If rItem.Type <> ItemType.Shoes Then Return 3
            Case EquipType.Candle
                If rItem.Type <> ItemType.Candle Then Return 3
            Case EquipType.FemaleArmour
                If rItem.Type <> ItemType.Armour Then Return 3
            Case EquipType.Helmet
                If rItem.Type <> ItemType.Helmet Then Return 3
            Case EquipType.LeftBracelet
                If rItem.Type <> ItemType.Bracelet Then Return 3
            Case EquipType.LeftRing
                If rItem.Type <> ItemType.Ring Then Return 3
            Case EquipType.Necklace
                If rItem.Type <> ItemType.Necklace Then Return 3
            Case EquipType.Poison
                If rItem.Type <> ItemType.Poison Then Return 3
            Case EquipType.RearBracelet
                If rItem.Type <> ItemType.Bracelet Then Return 3
            Case EquipType.RearRing
                If rItem.Type <> ItemType.Ring Then Return 3
            Case EquipType.Stone
                If rItem.Type <> ItemType.Stone Then Return 3
            Case EquipType.Weapon
                If rItem.Type <> ItemType.Weapon Then Return 3
        End Select
        'Check if the Gender is correct
        With rItem
            ' Armour whose sub-type is neither female nor male passes this check for either
            ' gender.
            Select Case .Type
                Case ItemType.Armour
                    Select Case .Type2
                        Case SubItemType.FemaleArmour
                            ' The FemaleArmour sub-type is accepted only for Genders.Female, and
                            ' MaleArmour only for Genders.Male, as FirstLogin's skip rule gives them.
                            If Gender <> Genders.Female Then Return 3
                        Case SubItemType.MaleArmour
                            If Gender <> Genders.Male Then Return 3
                    End Select
            End Select
        End With

        'Check if Slot is Empty
        If Equipment(Slot) IsNot Nothing Then Return 4
        'Item Can be worn
        Return 0
    End Function

    ''' <summary>
    ''' Adds one item's template stats and its Plus bonuses to the player's totals. RemoveItemStats
    ''' must stay its exact mirror, or putting an item on and taking it off would leave the stats
    ''' changed.
    ''' </summary>
    Private Sub AddItemStats(ByVal Item As clsPlayerItem)
        Dim ItemInfo As clsItem = ItemStatList(Item.ItemIndex)
        ' The min halves of AC, AMC, DC, MC and SC take only the template value; the Plus bonuses
        ' go to the Max halves alone.
        AC += ItemInfo.AC '  AC
        MaxAC += ItemInfo.MaxAC + Item.PlusAC  '  Max AC
        AMC += ItemInfo.AMC '  AMC
        MaxAMC += ItemInfo.MaxAMC + Item.PlusAMC  '  Max AMC
        DC += ItemInfo.DC '  DC
        MaxDC += ItemInfo.MaxDC + Item.PlusDC  '  Max DC
        MC += ItemInfo.MC '  MC
        MaxMC += ItemInfo.MaxMC + Item.PlusMC '  Max MC
        SC += ItemInfo.SC '  SC
        MaxSC += ItemInfo.MaxSC + Item.PlusSC '  Max SC

        Accuracy += ItemInfo.Accuracy + Item.PlusAccuracy  '  Accuracy
        Agility += ItemInfo.Agility + Item.PlusAgility   '  Agility
        Holy += ItemInfo.Holy + Item.PlusHoly   '  Holy
        Inten += ItemInfo.Inten + Item.PlusInten   '  Inten
        Luck += ItemInfo.Luck + Item.PlusLuck     '  Luck
        ASpeed += ItemInfo.ASpeed + Item.PlusASpeed   '  Attack Speed

        HPRecov += ItemInfo.HPRecovery + Item.PlusHPRecov  '  HPRecov
        MPRecov += ItemInfo.MPRecovery + Item.PlusMPRecov   '  MPRecov
        HPLeech += ItemInfo.HPLeech + Item.PlusHPLeech   '  HPLeech
        MPLeech += ItemInfo.MPLeech + Item.PlusMPLeech   '  MPLeech
        PoisonEvasion += ItemInfo.PoisonEvasion + Item.PlusPoisonEvasion  '  Poison resist
        PoisonRecov += ItemInfo.PoisonRecovery + Item.PlusPoisonRecov   '  Poison Recovery
        MagicEvasion += ItemInfo.MagicEvasion + Item.PlusMagicEvasion  '  MagicEvasion

        MaxWeight += ItemInfo.BWeight + Item.PlusBWeight   '  Bag Weight
        MaxHandWeight += ItemInfo.HWeight + Item.PlusHWeight  '  Hand Weight
        MaxHP += ItemInfo.MaxHP + Item.PlusMaxHP      '  Max HP
        MaxMP += ItemInfo.MaxMP + Item.PlusMaxMP      '  Max MP

        ' WearWeight grows by the item's own weight. Weight, the bag total, is handled by the bag
        ' methods instead.
        WearWeight += ItemInfo.Weight     '  Wear Weight
    End Sub
    ''' <summary>
    ''' Subtracts the same amounts AddItemStats adds, reading the same template and Plus values, so
    ''' the item must be unchanged between being put on and taken off.
    ''' </summary>
    Private Sub RemoveItemStats(ByVal Item As clsPlayerItem)
        Dim ItemInfo As clsItem = ItemStatList(Item.ItemIndex)
        AC -= ItemInfo.AC '  AC
        MaxAC -= ItemInfo.MaxAC + Item.PlusAC  '  Max AC
        AMC -= ItemInfo.AMC '  AMC
        MaxAMC -= ItemInfo.MaxAMC + Item.PlusAMC  '  Max AMC
        DC -= ItemInfo.DC '  DC
        MaxDC -= ItemInfo.MaxDC + Item.PlusDC  '  Max DC
        MC -= ItemInfo.MC '  MC
        MaxMC -= ItemInfo.MaxMC + Item.PlusMC '  Max MC
        SC -= ItemInfo.SC '  SC
        MaxSC -= ItemInfo.MaxSC + Item.PlusSC '  Max SC

        Accuracy -= ItemInfo.Accuracy + Item.PlusAccuracy  '  Accuracy
        Agility -= ItemInfo.Agility + Item.PlusAgility   '  Agility
        Holy -= ItemInfo.Holy + Item.PlusHoly   '  Holy
        Inten -= ItemInfo.Inten + Item.PlusInten   '  Inten
        Luck -= ItemInfo.Luck + Item.PlusLuck     '  Luck
        ASpeed -= ItemInfo.ASpeed + Item.PlusASpeed   '  Attack Speed

        HPRecov -= ItemInfo.HPRecovery + Item.PlusHPRecov  '  HPRecov
        MPRecov -= ItemInfo.MPRecovery + Item.PlusMPRecov   '  MPRecov
        HPLeech -= ItemInfo.HPLeech + Item.PlusHPLeech   '  HPLeech
        MPLeech -= ItemInfo.MPLeech + Item.PlusMPLeech   '  MPLeech
        PoisonEvasion -= ItemInfo.PoisonEvasion + Item.PlusPoisonEvasion  '  Poison resist
        PoisonRecov -= ItemInfo.PoisonRecovery + Item.PlusPoisonRecov   '  Poison Recovery
        MagicEvasion -= ItemInfo.MagicEvasion + Item.PlusMagicEvasion  '  MagicEvasion

        MaxWeight -= ItemInfo.BWeight + Item.PlusBWeight   '  Bag Weight
        MaxHandWeight -= ItemInfo.HWeight + Item.PlusHWeight  '  Hand Weight
        MaxHP -= ItemInfo.MaxHP + Item.PlusMaxHP      '  Max HP
        MaxMP -= ItemInfo.MaxMP + Item.PlusMaxMP      '  Max MP

        WearWeight -= ItemInfo.Weight     '  Wear Weight
    End Sub

End Class
