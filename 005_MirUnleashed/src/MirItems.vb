' Draws the player's item sprites and keeps the client's item slots in step with server messages.
' Floor items live in a fixed table of 1001 slots: AddFloorItem fills it, RemoveFloorItem clears
' it, DrawFloorItems scans it row by row, and TotalFloorItems tracks how many are set. The panel
' draw methods read Actor.EquipItem, Actor.InventoryItem and Actor.BeltItem and load each texture
' the first time its Look is seen, into caches that later draws reuse. They also leave the held
' slot blank, and DrawHoldingItem draws that item at the cursor instead. The Swop methods exchange
' two slots field by field through Actor.TempItem. RequestItemMove stores the target slot in
' NewSlotX, NewSlotY and NewSlotIndex, and RemoveEquipItem and the one-argument AddEquipItem read
' those values later to finish the move.
Imports Microsoft.DirectX

''' <summary>
''' Every member is Public and works on state declared outside this module (Actor, GUI, the texture
''' caches, the hold flags and the NewSlot values), so every caller sees and changes the same slots
''' and the same cached textures.
''' </summary>
Module MirItems

    ''' <summary>
    ''' Draws only the floor items whose CordY equals the row Y passed in, so drawing every visible
    ''' floor item takes one call per map row. Positions are relative to the player: the tile at
    ''' Actor.CordX, Actor.CordY maps to the centre of the screen, and each tile step moves the
    ''' sprite 48 pixels across or 32 down. The scan covers FloorItem slots 0 to 1000 and can stop
    ''' early by comparing a draw count with TotalFloorItems.
    ''' </summary>
    Public Sub DrawFloorItems(ByVal Y As Short)

        'Draws Pending Floor Items
        'Loops Through All Used Floor Items
        Dim ItemCounter As Integer, DrawX As Integer, DrawY As Integer
        ' pDestVector is passed to Sprite.Draw as the texture centre and pPositionVector as the
        ' screen position; both are rebuilt for each item drawn.
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' X and Z hold the player's tile column and row as Single. The tile differences below are
        ' therefore worked out in floating point, and the result is rounded only when it is stored
        ' in the Integer draw coordinates.
        Dim X As Single
        Dim Z As Single
        ' Z takes the player's row (CordY), so in the DrawY formula a floor item on the player's
        ' own row gets a vertical tile offset of zero.
        X = Actor.CordX
        Z = Actor.CordY

        'setup loop
        For i As Integer = 0 To 1000

            ' A slot is drawn only when it is in use and lies on the requested row. Exist is the
            ' only flag that marks a slot in use. A cleared slot keeps its old Look and
            ' coordinates but is skipped here, and AddFloorItem later reuses it by overwriting the
            ' fields it sets.
            If FloorItem(i).Exist = True And Y = FloorItem(i).CordY Then

                'render item if it exist and correct Y
                'load item texture if it isnt loaded
                If FloorItemTextureLoaded(FloorItem(i).Look) = False Then
                    ' The loaded flag is set before the load call. The file is therefore asked for
                    ' a given Look only on the first frame it appears, and one cached Texture is
                    ' shared by every floor item with that Look. The image number passed is Look +
                    ' 1, so Look 0 reads image 1 and Look 113 reads image 114.
                    FloorItemTextureLoaded(FloorItem(i).Look) = True
                    ' 17 is the floor sprites
                    FloorItemTexture(FloorItem(i).Look) = LoadTextureFromFile("DnItems.gil", FloorItem(i).Look + 1, 17, 0, True)
                End If

                'FunkyStuff :)
                If FloorItem(i).Look > 112 And FloorItem(i).Look < 115 Then
                    ' The strict bounds match only Looks 113 and 114. Each time such an item is
                    ' drawn, their entries in the shared offset tables are overwritten with X 3
                    ' and Y -41. Any other value stored for those two looks is replaced before the
                    ' position is worked out, and the new values stay in the tables for later
                    ' readers.
                    FloorItemReturnOffsetY(FloorItem(i).Look) = -41
                    FloorItemReturnOffsetX(FloorItem(i).Look) = 3
                End If

                ' The 30-pixel shift and the per-look X offset place the sprite relative to its
                ' tile. Example: on a screen 800 wide, an item two tiles right of the player with
                ' offset 0 gives 400 + 96 - 30 = 466. The / operator makes the sum a Double, and
                ' storing it in an Integer rounds to the nearest whole number, with halves going
                ' to the even neighbour.
                DrawX = (ScreenWidth / 2) + (48 * (FloorItem(i).CordX - X)) - 30 + FloorItemReturnOffsetX(FloorItem(i).Look)
                ' The sprite is lifted 42 pixels in all (32, then 10) before the per-look Y offset
                ' is added. Example: on a screen 600 high, an item on the player's own row with
                ' offset 0 gives 300 + 0 - 32 - 10 = 258. An item one row further down gives 290,
                ' and one row up gives 226.
                DrawY = (ScreenHeight / 2) + (32 * (FloorItem(i).CordY - Z)) - 32 + FloorItemReturnOffsetY(FloorItem(i).Look) - 10

                ' This test always passes when reached, because the flag for this Look was set to
                ' True in the load step above the first time the Look was seen.
                If FloorItemTextureLoaded(FloorItem(i).Look) = True Then
                    pDestVector = New Vector3(0, 0, 0)
                    pPositionVector = New Vector3(DrawX, DrawY, 0)
                    ' In the Managed DirectX Sprite.Draw call, Rectangle.Empty draws the whole
                    ' texture and the zero centre puts the texture's top-left corner at the
                    ' position. Color.White leaves the texture colours untinted. As with any D3DX
                    ' sprite, the draw takes effect only between the Begin and End calls on
                    ' GameSprite, which the caller makes.
                    GameSprite.Draw(FloorItemTexture(FloorItem(i).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
                End If

                'next item count
                ItemCounter = ItemCounter + 1
                'end when no more items to draw
            End If
            ' ItemCounter counts only the items drawn on this row, but it is compared with the
            ' count of all floor items. The loop therefore stops early only when every existing
            ' item lies on row Y; otherwise all 1001 slots are scanned. When TotalFloorItems is 0
            ' and slot 0 is not drawn, the test is true on the first pass and the loop ends after
            ' slot 0.
            If ItemCounter = TotalFloorItems Then Exit For
        Next

    End Sub

    Public Sub RenderGUIItems(ByVal I As Integer)
        If GUI(10).Visible = True And I = 10 Then 'CHARACTER
            ' The two large slots, armour (index 11) and weapon (index 12), are drawn first. The
            ' eleven small cells for indexes 0 to 10 follow in the order listed, each through its
            ' own method with its own fixed cell position.
            DrawEquipArmour()
            DrawEquipWeapon()
            DrawEquipNeck()
            DrawEquipCandle()
            DrawEquipRing1()
            DrawEquipRing2()
            DrawEquipBracelet1()
            DrawEquipBracelet2()
            DrawEquipBelt()
            DrawEquipBoots()
            DrawEquipAmulet()
            DrawEquipStone()
            DrawEquipPoison()
        End If
        If GUI(11).Visible = True And I = 11 Then 'INVENTORY
            ' The inventory and belt draws share the Items.gil texture cache, so an item moved
            ' between them needs no new load.
            DrawInventoryItems()
        End If
        If GUI(19).Visible = True And I = 19 Then 'BELT
            DrawBeltItems()
        End If
        If GUI(9).Visible = True And I = 9 Then 'BOOK
            MirGUI.DrawBookGUI()
        End If
        If GUI(20).Visible = True And I = 20 Then 'BUTTONS FOR SKILLS
            MirButtons.DrawHeroSkillButtons()
        End If
        DrawHoldingItem()
    End Sub


    ''' <summary>
    ''' Draws equip slot 4, which sits in the middle column of the panel's second row of small cells
    ''' (x 98, y 228). Like every small-cell method below, it loads the StateItem texture for the
    ''' slot's Look on first use and centres the image on a point 17 right and 16 below the cell's
    ''' corner. It also leaves the cell blank while that same equip slot is the held item.
    ''' </summary>
    Public Sub DrawEquipBelt()
        'Draw Belt Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' HoldingItemType 2 marks an item picked up from the equip panel, and HoldingItemIndex
        ' says which slot. This slot is hidden only when both match. An item held from the
        ' inventory (type 1) or belt (type 3) does not hide it, even when HoldingItemIndex happens
        ' to be 4.
        If Actor.EquipItem(4).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 4 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(4).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(4).Look) = True
                ' Equip items are drawn from StateItem.gil with 15 as the third argument. This
                ' image set differs from the Items.gil pictures used for the same Look in the
                ' inventory, belt and cursor. StateItemTextureLoaded and StdItemTextureLoaded keep
                ' the two caches apart, so the same Look can be loaded once in each.
                StateItemTexture(Actor.EquipItem(4).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(4).Look + 1, 15, 0, True)
            End If

            ' Half the look's width is subtracted so the image is centred across GUI X + 115.
            ' Example: a panel at X 200 and a look 24 pixels wide give 200 + 98 + 17 - 12 = 303,
            ' so the image spans 303 to 327 with its middle at 315.
            DrawX = GUI(10).X + 98 + 17 - (StateItemReturnWidth(Actor.EquipItem(4).Look) / 2)
            ' Vertical centring works the same way on GUI Y + 244. A look 30 pixels high in a
            ' panel at Y 100 starts at 100 + 228 + 16 - 15 = 329.
            DrawY = GUI(10).Y + 228 + 16 - (StateItemReturnHeight(Actor.EquipItem(4).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(4).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(4).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 9, which sits below the belt cell in the same column (x 98, y 264). Its
    ''' image is centred on GUI X + 115 and GUI Y + 280. RequestItemMove lets only Type 19 items
    ''' into this index.
    ''' </summary>
    Public Sub DrawEquipBoots()
        'Draw Boots Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' The cell is blank only while slot 9 itself is held from the equip panel (type 2). A held
        ' inventory cell has no effect here, because only HoldingItemIndex and HoldingItemType are
        ' tested.
        If Actor.EquipItem(9).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 9 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(9).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(9).Look) = True
                ' The first frame that shows a new Look triggers the file load. Later frames, and
                ' the other equip slots showing the same Look, reuse the texture stored in
                ' StateItemTexture.
                StateItemTexture(Actor.EquipItem(9).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(9).Look + 1, 15, 0, True)
            End If

            ' Example: a look 40 pixels wide in a panel at X 0 starts at 0 + 98 + 17 - 20 = 95, so
            ' it reaches 20 pixels either side of x 115.
            DrawX = GUI(10).X + 98 + 17 - (StateItemReturnWidth(Actor.EquipItem(9).Look) / 2)
            ' An odd height gives a half-pixel result, which the Integer assignment rounds. A look
            ' 31 pixels high at panel Y 0 gives 280 - 15.5 = 264.5, stored as 264 because halves
            ' round to the even neighbour.
            DrawY = GUI(10).Y + 264 + 16 - (StateItemReturnHeight(Actor.EquipItem(9).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(9).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(9).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 0, the top-left small cell of the character panel (x 22, y 192).
    ''' RequestItemMove accepts only items of Type 8 into this index.
    ''' </summary>
    Public Sub DrawEquipNeck()
        'Draw Neck Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Drawing is left out while slot 0 is the held equip item. The picture then follows the
        ' cursor through DrawHoldingItem instead of showing in two places.
        If Actor.EquipItem(0).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 0 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(0).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(0).Look) = True
                StateItemTexture(Actor.EquipItem(0).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(0).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 39. Example: a panel at X 50 and a look 16 pixels
            ' wide give 50 + 22 + 17 - 8 = 81.
            DrawX = GUI(10).X + 22 + 17 - (StateItemReturnWidth(Actor.EquipItem(0).Look) / 2)
            ' The vertical centre is GUI Y + 208. A look 20 pixels high in a panel at Y 10 starts
            ' at 10 + 208 - 10 = 208.
            DrawY = GUI(10).Y + 192 + 16 - (StateItemReturnHeight(Actor.EquipItem(0).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(0).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(0).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 7, the bottom-left small cell (x 22, y 264), in the same column as slots 0
    ''' and 2. RequestItemMove accepts only Type 12 here.
    ''' </summary>
    Public Sub DrawEquipAmulet()
        'Draw Amulet Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' The cell is hidden only while slot 7 is the held equip item; holds from other panels
        ' leave it drawn.
        If Actor.EquipItem(7).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 7 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(7).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(7).Look) = True
                StateItemTexture(Actor.EquipItem(7).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(7).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 39 and GUI Y + 280. A look 30 by 30 at panel origin
            ' (0, 0) starts at (24, 265).
            DrawX = GUI(10).X + 22 + 17 - (StateItemReturnWidth(Actor.EquipItem(7).Look) / 2)
            DrawY = GUI(10).Y + 264 + 16 - (StateItemReturnHeight(Actor.EquipItem(7).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(7).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(7).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 8, which sits at x 60, y 264, between the cells for slots 7 and 9 on the
    ''' bottom row. Only Type 20 passes the check in RequestItemMove for this index.
    ''' </summary>
    Public Sub DrawEquipStone()
        'Draw Stone Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' The image is skipped while slot 8 is picked up from the equip panel (HoldingItemType 2,
        ' HoldingItemIndex 8).
        If Actor.EquipItem(8).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 8 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(8).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(8).Look) = True
                StateItemTexture(Actor.EquipItem(8).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(8).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 77 and GUI Y + 280. A look 22 pixels wide at panel X
            ' 0 starts at 77 - 11 = 66.
            DrawX = GUI(10).X + 60 + 17 - (StateItemReturnWidth(Actor.EquipItem(8).Look) / 2)
            DrawY = GUI(10).Y + 264 + 16 - (StateItemReturnHeight(Actor.EquipItem(8).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(8).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(8).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 10, whose cell starts at x 139 on the bottom row; the slot-5 cell above it
    ''' starts at 136. RequestItemMove accepts only Type 11 into this index.
    ''' </summary>
    Public Sub DrawEquipPoison()
        'Draw Poison Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Hidden only while slot 10 is the held equip item, so the cursor shows the picture in its
        ' place.
        If Actor.EquipItem(10).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 10 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(10).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(10).Look) = True
                StateItemTexture(Actor.EquipItem(10).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(10).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 156 and GUI Y + 280. A look 26 pixels wide at panel
            ' X 0 starts at 156 - 13 = 143.
            DrawX = GUI(10).X + 139 + 17 - (StateItemReturnWidth(Actor.EquipItem(10).Look) / 2)
            DrawY = GUI(10).Y + 264 + 16 - (StateItemReturnHeight(Actor.EquipItem(10).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(10).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(10).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 3, the second cell of the middle row (x 60, y 228). RequestItemMove accepts
    ''' Type 10 both here and in slot 5.
    ''' </summary>
    Public Sub DrawEquipBracelet1()
        'Draw Bracelet Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Slot 3 is hidden only while it is the held equip item; slot 5, which also takes Type 10,
        ' is tested separately in its own method.
        If Actor.EquipItem(3).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 3 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(3).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(3).Look) = True
                StateItemTexture(Actor.EquipItem(3).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(3).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 77 and GUI Y + 244. A look 28 by 18 in a panel at
            ' (100, 100) starts at (163, 335).
            DrawX = GUI(10).X + 60 + 17 - (StateItemReturnWidth(Actor.EquipItem(3).Look) / 2)
            DrawY = GUI(10).Y + 228 + 16 - (StateItemReturnHeight(Actor.EquipItem(3).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(3).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(3).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 5, which mirrors slot 3 on the right side of the middle row at x 136. It is
    ''' the second slot that accepts Type 10.
    ''' </summary>
    Public Sub DrawEquipBracelet2()
        'Draw Bracelet Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Hidden only when slot 5 is the one held from the equip panel.
        If Actor.EquipItem(5).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 5 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(5).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(5).Look) = True
                StateItemTexture(Actor.EquipItem(5).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(5).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 153 and GUI Y + 244. A look 20 pixels wide at panel
            ' X 0 starts at 143.
            DrawX = GUI(10).X + 136 + 17 - (StateItemReturnWidth(Actor.EquipItem(5).Look) / 2)
            DrawY = GUI(10).Y + 228 + 16 - (StateItemReturnHeight(Actor.EquipItem(5).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(5).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(5).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 2, the leftmost cell of the middle row (x 22, y 228). RequestItemMove
    ''' accepts Type 9 here and in slot 6.
    ''' </summary>
    Public Sub DrawEquipRing1()
        'Draw Ring Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Hidden only while slot 2 itself is held from the equip panel.
        If Actor.EquipItem(2).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 2 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(2).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(2).Look) = True
                StateItemTexture(Actor.EquipItem(2).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(2).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 39 and GUI Y + 244. A look 18 by 18 at panel (0, 0)
            ' starts at (30, 235).
            DrawX = GUI(10).X + 22 + 17 - (StateItemReturnWidth(Actor.EquipItem(2).Look) / 2)
            DrawY = GUI(10).Y + 228 + 16 - (StateItemReturnHeight(Actor.EquipItem(2).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(2).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(2).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 6, the rightmost cell of the middle row at x 174, in the same column as the
    ''' slot-1 cell above it. It is the second slot that takes Type 9.
    ''' </summary>
    Public Sub DrawEquipRing2()
        'Draw Ring Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Hidden only while slot 6 is the held equip item.
        If Actor.EquipItem(6).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 6 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(6).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(6).Look) = True
                StateItemTexture(Actor.EquipItem(6).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(6).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 191 and GUI Y + 244. A look 14 pixels wide at panel
            ' X 0 starts at 184.
            DrawX = GUI(10).X + 174 + 17 - (StateItemReturnWidth(Actor.EquipItem(6).Look) / 2)
            DrawY = GUI(10).Y + 228 + 16 - (StateItemReturnHeight(Actor.EquipItem(6).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(6).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(6).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 1, the top-right small cell (x 174, y 192). RequestItemMove accepts only
    ''' Type 13 here.
    ''' </summary>
    Public Sub DrawEquipCandle()
        'Draw Lamp Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Hidden only while slot 1 is the item held from the equip panel.
        If Actor.EquipItem(1).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 1 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(1).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(1).Look) = True
                StateItemTexture(Actor.EquipItem(1).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(1).Look + 1, 15, 0, True)
            End If

            ' The image is centred on GUI X + 191 and GUI Y + 208. A look 12 by 28 at panel (0, 0)
            ' starts at (185, 194).
            DrawX = GUI(10).X + 174 + 17 - (StateItemReturnWidth(Actor.EquipItem(1).Look) / 2)
            DrawY = GUI(10).Y + 192 + 16 - (StateItemReturnHeight(Actor.EquipItem(1).Look) / 2)

            If StateItemTextureLoaded(Actor.EquipItem(1).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(1).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 11, the large body slot. Unlike the small cells, it is not centred by size.
    ''' The image is anchored at a fixed base point and moved by the look's own
    ''' StateItemReturnOffsetX and StateItemReturnOffsetY, so the offset tables alone decide where
    ''' each armour picture sits.
    ''' </summary>
    Public Sub DrawEquipArmour()
        'Draw Armour Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' RequestItemMove accepts only Type 6 into this index. The picture is hidden while slot 11
        ' is the held equip item.
        If Actor.EquipItem(11).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 11 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(11).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(11).Look) = True
                StateItemTexture(Actor.EquipItem(11).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(11).Look + 1, 15, 0, True)
            End If

            ' 73 - 49 and 80 - 16 reduce to a base of GUI X + 24, GUI Y + 64, the same base the
            ' weapon slot uses. Example: offsets (10, -5) in a panel at (100, 50) draw at (134,
            ' 109).
            DrawX = GUI(10).X + 73 - 49 + StateItemReturnOffsetX(Actor.EquipItem(11).Look)
            DrawY = GUI(10).Y + 80 - 16 + StateItemReturnOffsetY(Actor.EquipItem(11).Look)

            If StateItemTextureLoaded(Actor.EquipItem(11).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(11).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws equip slot 12, placed the same way as the armour: from per-look offsets rather than
    ''' from its size. The two large pictures share one base point and are told apart only by their
    ''' offsets.
    ''' </summary>
    Public Sub DrawEquipWeapon()
        'Draw Weapon Holding item on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        ' Only Type 5 passes the RequestItemMove check for this index. The image disappears here
        ' while slot 12 is held from the equip panel.
        If Actor.EquipItem(12).Exist = True And Not (HoldingItem = True And HoldingItemIndex = 12 And HoldingItemType = 2) Then

            'load item texture if it isnt loaded
            If StateItemTextureLoaded(Actor.EquipItem(12).Look) = False Then
                StateItemTextureLoaded(Actor.EquipItem(12).Look) = True
                StateItemTexture(Actor.EquipItem(12).Look) = LoadTextureFromFile("StateItem.gil", Actor.EquipItem(12).Look + 1, 15, 0, True)
            End If

            ' Example: a weapon look with offsets (-3, 20) in a panel at (0, 0) is drawn at (21,
            ' 84).
            DrawX = GUI(10).X + 24 + StateItemReturnOffsetX(Actor.EquipItem(12).Look)
            DrawY = GUI(10).Y + 64 + StateItemReturnOffsetY(Actor.EquipItem(12).Look)

            If StateItemTextureLoaded(Actor.EquipItem(12).Look) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StateItemTexture(Actor.EquipItem(12).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws the picked-up item at the mouse. The image number comes from HoldingItemImage, not
    ''' from the source slot, and the picture always comes from the Items.gil cache. An item lifted
    ''' from an equip slot therefore shows its Items.gil picture at the cursor while its StateItem
    ''' picture is hidden on the panel.
    ''' </summary>
    Public Sub DrawHoldingItem()
        If HoldingItem = True Then
            'Draw when holding item only
            Dim DrawX As Integer, DrawY As Integer
            Dim pDestVector As Vector3
            Dim pPositionVector As Vector3
            'load item texture if it isnt loaded
            If StdItemTextureLoaded(HoldingItemImage) = False Then
                ' The cursor shares the StdItemTexture cache with the inventory and belt, so a
                ' look already shown in either panel is not loaded again when it is picked up.
                StdItemTextureLoaded(HoldingItemImage) = True
                'Standard items
                StdItemTexture(HoldingItemImage) = LoadTextureFromFile("Items.gil", HoldingItemImage + 1, 14, 0, True)
            End If
            ' The image's top-left corner is placed 12 pixels up and left of the cursor, so the
            ' pointer sits 12 pixels inside the picture. With the cursor at (300, 200), drawing
            ' starts at (288, 188).
            DrawX = CursorX - 12
            DrawY = CursorY - 12

            If StdItemTextureLoaded(HoldingItemImage) = True Then
                pDestVector = New Vector3(0, 0, 0)
                pPositionVector = New Vector3(DrawX, DrawY, 0)
                GameSprite.Draw(StdItemTexture(HoldingItemImage), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws the inventory grid of 6 columns by 8 rows, column by column. Each cell is 38 pixels on
    ''' a side and the grid starts 19 pixels right and 71 down from the panel corner. Each item is
    ''' centred in its cell using ItemReturnWidth and ItemReturnHeight.
    ''' </summary>
    Public Sub DrawInventoryItems()
        'Draw Inventory items on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        'Loop through inventory items
        For X As Integer = 0 To 5
            For Y As Integer = 0 To 7
                ' HoldingItemType 1 marks a pickup from the inventory. Only the cell at
                ' HoldingItemX, HoldingItemY is left empty, and HoldingItemIndex plays no part
                ' here.
                If Actor.InventoryItem(X, Y).Exist = True And Not (HoldingItemX = X And HoldingItemY = Y And HoldingItem = True And HoldingItemType = 1) Then

                    'load item texture if it isnt loaded
                    If StdItemTextureLoaded(Actor.InventoryItem(X, Y).Look) = False Then
                        StdItemTextureLoaded(Actor.InventoryItem(X, Y).Look) = True
                        ' Uses the same Items.gil set and cache as the belt and the cursor, so any
                        ' Look is loaded at most once for all three.
                        StdItemTexture(Actor.InventoryItem(X, Y).Look) = LoadTextureFromFile("Items.gil", Actor.InventoryItem(X, Y).Look + 1, 14, 0, True)
                    End If

                    ' A cell's left edge is 19 + 38X and its centre is 19 further on. A look 30
                    ' pixels wide in column 2 of a panel at X 0 starts at 19 + 76 + 19 - 15 = 99.
                    DrawX = GUI(11).X + (19 + (X * 38)) + 19 - (ItemReturnWidth(Actor.InventoryItem(X, Y).Look) / 2)
                    ' Rows follow the same 38-pixel step down from 71. A look 24 pixels high in
                    ' row 1 at panel Y 0 starts at 71 + 38 + 19 - 12 = 116.
                    DrawY = GUI(11).Y + (71 + (Y * 38)) + 19 - (ItemReturnHeight(Actor.InventoryItem(X, Y).Look) / 2)

                    If StdItemTextureLoaded(Actor.InventoryItem(X, Y).Look) = True Then
                        pDestVector = New Vector3(0, 0, 0)
                        pPositionVector = New Vector3(DrawX, DrawY, 0)
                        GameSprite.Draw(StdItemTexture(Actor.InventoryItem(X, Y).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Draws the eight belt slots in one row, 39 pixels apart. Unlike the inventory, items are
    ''' placed by per-look offsets (ItemReturnOffsetX and ItemReturnOffsetY), not centred by size,
    ''' so where an image sits within its cell depends only on those offsets.
    ''' </summary>
    Public Sub DrawBeltItems()
        'Draw belt items on this gui
        Dim DrawX As Integer, DrawY As Integer
        Dim pDestVector As Vector3
        Dim pPositionVector As Vector3
        For X As Integer = 0 To 7
            ' HoldingItemType 3 marks a pickup from the belt. HoldingItemIndex then names the belt
            ' slot that is left empty while its item follows the cursor.
            If Actor.BeltItem(X).Exist = True And Not (HoldingItemIndex = X And HoldingItem = True And HoldingItemType = 3) Then
                'load item texture if it isnt loaded
                If StdItemTextureLoaded(Actor.BeltItem(X).Look) = False Then
                    StdItemTextureLoaded(Actor.BeltItem(X).Look) = True
                    ' A look shown on the belt shares its cached Items.gil texture with the
                    ' inventory grid and the cursor.
                    StdItemTexture(Actor.BeltItem(X).Look) = LoadTextureFromFile("Items.gil", Actor.BeltItem(X).Look + 1, 14, 0, True)
                End If

                ' The constants reduce to GUI X + 17 + 39X plus the offset. Belt slot 3 with
                ' offset 5 in a panel at X 0 is drawn from 17 + 117 + 5 = 139.
                DrawX = GUI(19).X + 23 + (X * 39) + 2 + ItemReturnOffsetX(Actor.BeltItem(X).Look) - 8
                ' Every slot shares one baseline of GUI Y + 52, plus the look's Y offset. Offset
                ' -4 in a panel at Y 400 gives 448.
                DrawY = GUI(19).Y + 11 + ItemReturnOffsetY(Actor.BeltItem(X).Look) + 41

                If StdItemTextureLoaded(Actor.BeltItem(X).Look) = True Then
                    pDestVector = New Vector3(0, 0, 0)
                    pPositionVector = New Vector3(DrawX, DrawY, 0)
                    GameSprite.Draw(StdItemTexture(Actor.BeltItem(X).Look), Rectangle.Empty, pDestVector, pPositionVector, Color.White)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores a floor item sent by the server in the first unused FloorItem slot, scanning from 0
    ''' to 1000, then links the slot to the server ID and raises TotalFloorItems. If all 1001 slots
    ''' are in use, the loop ends without storing anything and the count is unchanged. No check is
    ''' made for an entry with the same server ID, so a repeated add takes another slot.
    ''' </summary>
    Public Sub AddFloorItem(ByVal ItemServerID As Integer, ByVal CordX As Integer, ByVal CordY As Integer, ByVal Name As String, ByVal Look As Integer)
        'adds a floor item into game
        Dim FloorItemIndex As Short
        'find a unused floor item slot
        For FloorItemIndex = 0 To 1000
            ' The first slot with Exist False is taken, so slots freed by RemoveFloorItem are
            ' reused before higher ones. With slots 0 to 4 in use and slot 2 cleared, the next
            ' item goes to slot 2.
            If FloorItem(FloorItemIndex).Exist = False Then
                'add Floor Item to game
                FloorItem(FloorItemIndex).Exist = True
                FloorItem(FloorItemIndex).CordY = CordY
                FloorItem(FloorItemIndex).CordX = CordX
                FloorItem(FloorItemIndex).Look = Look
                FloorItem(FloorItemIndex).Name = Name
                ' Only these five fields and Exist are written. Any other field the slot held from
                ' an earlier item is left unchanged.
                FloorItem(FloorItemIndex).ServerIndex = ItemServerID
                ' The slot, the server ID and 4 are passed to LinkServerID. RemoveFloorItem finds
                ' the slot only through FloorItemGameIndex by server ID, never by scanning
                ' FloorItem.
                LinkServerID(FloorItemIndex, ItemServerID, 4)
                ' DrawFloorItems compares its per-row draw count with this total to decide when to
                ' stop scanning.
                TotalFloorItems = TotalFloorItems + 1
                ' Exit For stops after the first free slot, so one call fills at most one slot.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks the floor item with the given server ID as gone and lowers the count. Only Exist is
    ''' cleared: the slot's Look, coordinates and name stay until AddFloorItem writes over them. The
    ''' cached texture for that Look stays loaded for other items.
    ''' </summary>
    Public Sub RemoveFloorItem(ByVal ItemServerID As Integer)
        'removes a item of the floor
        AddChat("Floor Item Removed, " & ItemServerID, ChatColours.Green, -1)

        ' The slot is taken from FloorItemGameIndex for this server ID; FloorItem itself is not
        ' searched here.
        FloorItem(FloorItemGameIndex(ItemServerID)).Exist = False
        ' The count drops by one on every call, and DrawFloorItems reads the new value on its next
        ' scan.
        TotalFloorItems = TotalFloorItems - 1
    End Sub


    ''' <summary>
    ''' Exchanges the contents of two belt slots in three passes: the source into Actor.TempItem,
    ''' the destination into the source, then TempItem into the destination. Each pass copies the
    ''' same fields one by one, so a field added to the item structure is swapped only if it is
    ''' added to all three passes. Unlike the swaps that touch the inventory, this one does not call
    ''' CountInventory.
    ''' </summary>
    Public Sub SwopBeltItemToBeltSlot(ByVal SourceIndex As Integer, ByVal DestIndex As Integer)
        'adds the belt item to another belt slot

        Actor.TempItem.Exist = True
        ' TempItem's Exist was just set True whatever the source holds. The destination therefore
        ' ends with Exist True in every case, even when the source slot was empty.
        Actor.TempItem.Look = Actor.BeltItem(SourceIndex).Look
        Actor.TempItem.Name = Actor.BeltItem(SourceIndex).Name 'Name Of item
        Actor.TempItem.Type = Actor.BeltItem(SourceIndex).Type
        Actor.TempItem.Luck = Actor.BeltItem(SourceIndex).Luck
        Actor.TempItem.Shape = Actor.BeltItem(SourceIndex).Shape
        Actor.TempItem.AC = Actor.BeltItem(SourceIndex).AC
        Actor.TempItem.MAC = Actor.BeltItem(SourceIndex).MAC
        Actor.TempItem.MaxAC = Actor.BeltItem(SourceIndex).MaxAC
        Actor.TempItem.MaxMAC = Actor.BeltItem(SourceIndex).MaxMAC
        Actor.TempItem.DC = Actor.BeltItem(SourceIndex).DC
        Actor.TempItem.SC = Actor.BeltItem(SourceIndex).SC
        Actor.TempItem.MC = Actor.BeltItem(SourceIndex).MC
        Actor.TempItem.MaxDC = Actor.BeltItem(SourceIndex).MaxDC
        Actor.TempItem.MaxSC = Actor.BeltItem(SourceIndex).MaxSC
        Actor.TempItem.MaxMC = Actor.BeltItem(SourceIndex).MaxMC
        Actor.TempItem.NeededClass = Actor.BeltItem(SourceIndex).NeededClass
        Actor.TempItem.Accuracy = Actor.BeltItem(SourceIndex).Accuracy
        Actor.TempItem.LevelReq = Actor.BeltItem(SourceIndex).LevelReq
        Actor.TempItem.SCReq = Actor.BeltItem(SourceIndex).SCReq
        Actor.TempItem.MCReq = Actor.BeltItem(SourceIndex).MCReq
        Actor.TempItem.DCReq = Actor.BeltItem(SourceIndex).DCReq
        Actor.TempItem.Weight = Actor.BeltItem(SourceIndex).Weight
        Actor.TempItem.DurabilityMax = Actor.BeltItem(SourceIndex).DurabilityMax
        Actor.TempItem.Durability = Actor.BeltItem(SourceIndex).Durability
        Actor.TempItem.Holy = Actor.BeltItem(SourceIndex).Holy
        Actor.TempItem.MP = Actor.BeltItem(SourceIndex).MP
        Actor.TempItem.MPRegen = Actor.BeltItem(SourceIndex).MPRegen
        Actor.TempItem.HP = Actor.BeltItem(SourceIndex).HP
        Actor.TempItem.HPRegen = Actor.BeltItem(SourceIndex).HPRegen
        Actor.TempItem.ServerIndex = Actor.BeltItem(SourceIndex).ServerIndex
        Actor.TempItem.AttackSpeed = Actor.BeltItem(SourceIndex).AttackSpeed
        Actor.TempItem.HPLeech = Actor.BeltItem(SourceIndex).HPLeech
        Actor.TempItem.MPLeech = Actor.BeltItem(SourceIndex).MPLeech
        Actor.TempItem.PoisonEvasion = Actor.BeltItem(SourceIndex).PoisonEvasion
        Actor.TempItem.MagicEvasion = Actor.BeltItem(SourceIndex).MagicEvasion
        Actor.TempItem.PoisonRecovery = Actor.BeltItem(SourceIndex).PoisonRecovery
        Actor.TempItem.Agility = Actor.BeltItem(SourceIndex).Agility
        Actor.TempItem.BagWeight = Actor.BeltItem(SourceIndex).BagWeight
        Actor.TempItem.HandsWeight = Actor.BeltItem(SourceIndex).HandsWeight
        Actor.TempItem.Inten = Actor.BeltItem(SourceIndex).Inten
        'Move the item
        Actor.BeltItem(SourceIndex).Exist = Actor.BeltItem(DestIndex).Exist
        ' The source takes the destination's Exist flag, so moving onto an empty belt slot leaves
        ' the source marked empty. Example: an item in slot 1 and slot 5 empty; after the call,
        ' slot 5 holds the item and slot 1 has Exist False.
        Actor.BeltItem(SourceIndex).Look = Actor.BeltItem(DestIndex).Look
        Actor.BeltItem(SourceIndex).Name = Actor.BeltItem(DestIndex).Name 'Name Of item
        Actor.BeltItem(SourceIndex).Type = Actor.BeltItem(DestIndex).Type
        Actor.BeltItem(SourceIndex).Luck = Actor.BeltItem(DestIndex).Luck
        Actor.BeltItem(SourceIndex).Shape = Actor.BeltItem(DestIndex).Shape
        Actor.BeltItem(SourceIndex).AC = Actor.BeltItem(DestIndex).AC
        Actor.BeltItem(SourceIndex).MAC = Actor.BeltItem(DestIndex).MAC
        Actor.BeltItem(SourceIndex).MaxAC = Actor.BeltItem(DestIndex).MaxAC
        Actor.BeltItem(SourceIndex).MaxMAC = Actor.BeltItem(DestIndex).MaxMAC
        Actor.BeltItem(SourceIndex).DC = Actor.BeltItem(DestIndex).DC
        Actor.BeltItem(SourceIndex).SC = Actor.BeltItem(DestIndex).SC
        Actor.BeltItem(SourceIndex).MC = Actor.BeltItem(DestIndex).MC
        Actor.BeltItem(SourceIndex).MaxDC = Actor.BeltItem(DestIndex).MaxDC
        Actor.BeltItem(SourceIndex).MaxSC = Actor.BeltItem(DestIndex).MaxSC
        Actor.BeltItem(SourceIndex).MaxMC = Actor.BeltItem(DestIndex).MaxMC
        Actor.BeltItem(SourceIndex).NeededClass = Actor.BeltItem(DestIndex).NeededClass
        Actor.BeltItem(SourceIndex).Accuracy = Actor.BeltItem(DestIndex).Accuracy
        Actor.BeltItem(SourceIndex).LevelReq = Actor.BeltItem(DestIndex).LevelReq
        Actor.BeltItem(SourceIndex).SCReq = Actor.BeltItem(DestIndex).SCReq
        Actor.BeltItem(SourceIndex).MCReq = Actor.BeltItem(DestIndex).MCReq
        Actor.BeltItem(SourceIndex).DCReq = Actor.BeltItem(DestIndex).DCReq
        Actor.BeltItem(SourceIndex).Weight = Actor.BeltItem(DestIndex).Weight
        Actor.BeltItem(SourceIndex).DurabilityMax = Actor.BeltItem(DestIndex).DurabilityMax
        Actor.BeltItem(SourceIndex).Durability = Actor.BeltItem(DestIndex).Durability
        Actor.BeltItem(SourceIndex).Holy = Actor.BeltItem(DestIndex).Holy
        Actor.BeltItem(SourceIndex).MP = Actor.BeltItem(DestIndex).MP
        Actor.BeltItem(SourceIndex).MPRegen = Actor.BeltItem(DestIndex).MPRegen
        Actor.BeltItem(SourceIndex).HP = Actor.BeltItem(DestIndex).HP
        Actor.BeltItem(SourceIndex).HPRegen = Actor.BeltItem(DestIndex).HPRegen
        Actor.BeltItem(SourceIndex).ServerIndex = Actor.BeltItem(DestIndex).ServerIndex
        Actor.BeltItem(SourceIndex).AttackSpeed = Actor.BeltItem(DestIndex).AttackSpeed
        Actor.BeltItem(SourceIndex).HPLeech = Actor.BeltItem(DestIndex).HPLeech
        Actor.BeltItem(SourceIndex).MPLeech = Actor.BeltItem(DestIndex).MPLeech
        Actor.BeltItem(SourceIndex).PoisonEvasion = Actor.BeltItem(DestIndex).PoisonEvasion
        Actor.BeltItem(SourceIndex).MagicEvasion = Actor.BeltItem(DestIndex).MagicEvasion
        Actor.BeltItem(SourceIndex).PoisonRecovery = Actor.BeltItem(DestIndex).PoisonRecovery
        Actor.BeltItem(SourceIndex).Agility = Actor.BeltItem(DestIndex).Agility
        Actor.BeltItem(SourceIndex).BagWeight = Actor.BeltItem(DestIndex).BagWeight
        Actor.BeltItem(SourceIndex).HandsWeight = Actor.BeltItem(DestIndex).HandsWeight
        Actor.BeltItem(SourceIndex).Inten = Actor.BeltItem(DestIndex).Inten
        'Move the item

        Actor.BeltItem(DestIndex).Exist = True
        ' When SourceIndex equals DestIndex, every field is copied onto itself, and the only
        ' change is that the slot's Exist becomes True.
        Actor.BeltItem(DestIndex).Look = Actor.TempItem.Look
        Actor.BeltItem(DestIndex).Name = Actor.TempItem.Name 'Name Of item
        Actor.BeltItem(DestIndex).Type = Actor.TempItem.Type
        Actor.BeltItem(DestIndex).Luck = Actor.TempItem.Luck
        Actor.BeltItem(DestIndex).Shape = Actor.TempItem.Shape
        Actor.BeltItem(DestIndex).AC = Actor.TempItem.AC
        Actor.BeltItem(DestIndex).MAC = Actor.TempItem.MAC
        Actor.BeltItem(DestIndex).MaxAC = Actor.TempItem.MaxAC
        Actor.BeltItem(DestIndex).MaxMAC = Actor.TempItem.MaxMAC
        Actor.BeltItem(DestIndex).DC = Actor.TempItem.DC
        Actor.BeltItem(DestIndex).SC = Actor.TempItem.SC
        Actor.BeltItem(DestIndex).MC = Actor.TempItem.MC
        Actor.BeltItem(DestIndex).MaxDC = Actor.TempItem.MaxDC
        Actor.BeltItem(DestIndex).MaxSC = Actor.TempItem.MaxSC
        Actor.BeltItem(DestIndex).MaxMC = Actor.TempItem.MaxMC
        Actor.BeltItem(DestIndex).NeededClass = Actor.TempItem.NeededClass
        Actor.BeltItem(DestIndex).Accuracy = Actor.TempItem.Accuracy
        Actor.BeltItem(DestIndex).LevelReq = Actor.TempItem.LevelReq
        Actor.BeltItem(DestIndex).SCReq = Actor.TempItem.SCReq
        Actor.BeltItem(DestIndex).MCReq = Actor.TempItem.MCReq
        Actor.BeltItem(DestIndex).DCReq = Actor.TempItem.DCReq
        Actor.BeltItem(DestIndex).Weight = Actor.TempItem.Weight
        Actor.BeltItem(DestIndex).DurabilityMax = Actor.TempItem.DurabilityMax
        Actor.BeltItem(DestIndex).Durability = Actor.TempItem.Durability
        Actor.BeltItem(DestIndex).Holy = Actor.TempItem.Holy
        Actor.BeltItem(DestIndex).MP = Actor.TempItem.MP
        Actor.BeltItem(DestIndex).MPRegen = Actor.TempItem.MPRegen
        Actor.BeltItem(DestIndex).HP = Actor.TempItem.HP
        Actor.BeltItem(DestIndex).HPRegen = Actor.TempItem.HPRegen
        Actor.BeltItem(DestIndex).ServerIndex = Actor.TempItem.ServerIndex
        Actor.BeltItem(DestIndex).AttackSpeed = Actor.TempItem.AttackSpeed
        Actor.BeltItem(DestIndex).HPLeech = Actor.TempItem.HPLeech
        Actor.BeltItem(DestIndex).MPLeech = Actor.TempItem.MPLeech
        Actor.BeltItem(DestIndex).PoisonEvasion = Actor.TempItem.PoisonEvasion
        Actor.BeltItem(DestIndex).MagicEvasion = Actor.TempItem.MagicEvasion
        Actor.BeltItem(DestIndex).PoisonRecovery = Actor.TempItem.PoisonRecovery
        Actor.BeltItem(DestIndex).Agility = Actor.TempItem.Agility
        Actor.BeltItem(DestIndex).BagWeight = Actor.TempItem.BagWeight
        Actor.BeltItem(DestIndex).HandsWeight = Actor.TempItem.HandsWeight
        Actor.BeltItem(DestIndex).Inten = Actor.TempItem.Inten
    End Sub

    ''' <summary>
    ''' Exchanges belt slot SourceIndex with inventory cell (DestX, DestY) through Actor.TempItem,
    ''' then recounts the inventory. The belt slot is copied out first, before the second pass
    ''' writes the cell's contents over it.
    ''' </summary>
    Public Sub SwopBeltItemToInventorySlot(ByVal SourceIndex As Integer, ByVal DestX As Integer, ByVal DestY As Integer)
        'adds the belt item to the inventory

        Actor.TempItem.Exist = True
        ' TempItem always carries Exist True, so the inventory cell ends up marked filled even if
        ' the belt slot was empty.
        Actor.TempItem.Look = Actor.BeltItem(SourceIndex).Look
        Actor.TempItem.Name = Actor.BeltItem(SourceIndex).Name 'Name Of item
        Actor.TempItem.Type = Actor.BeltItem(SourceIndex).Type
        Actor.TempItem.Luck = Actor.BeltItem(SourceIndex).Luck
        Actor.TempItem.Shape = Actor.BeltItem(SourceIndex).Shape
        Actor.TempItem.AC = Actor.BeltItem(SourceIndex).AC
        Actor.TempItem.MAC = Actor.BeltItem(SourceIndex).MAC
        Actor.TempItem.MaxAC = Actor.BeltItem(SourceIndex).MaxAC
        Actor.TempItem.MaxMAC = Actor.BeltItem(SourceIndex).MaxMAC
        Actor.TempItem.DC = Actor.BeltItem(SourceIndex).DC
        Actor.TempItem.SC = Actor.BeltItem(SourceIndex).SC
        Actor.TempItem.MC = Actor.BeltItem(SourceIndex).MC
        Actor.TempItem.MaxDC = Actor.BeltItem(SourceIndex).MaxDC
        Actor.TempItem.MaxSC = Actor.BeltItem(SourceIndex).MaxSC
        Actor.TempItem.MaxMC = Actor.BeltItem(SourceIndex).MaxMC
        Actor.TempItem.NeededClass = Actor.BeltItem(SourceIndex).NeededClass
        Actor.TempItem.Accuracy = Actor.BeltItem(SourceIndex).Accuracy
        Actor.TempItem.LevelReq = Actor.BeltItem(SourceIndex).LevelReq
        Actor.TempItem.SCReq = Actor.BeltItem(SourceIndex).SCReq
        Actor.TempItem.MCReq = Actor.BeltItem(SourceIndex).MCReq
        Actor.TempItem.DCReq = Actor.BeltItem(SourceIndex).DCReq
        Actor.TempItem.Weight = Actor.BeltItem(SourceIndex).Weight
        Actor.TempItem.DurabilityMax = Actor.BeltItem(SourceIndex).DurabilityMax
        Actor.TempItem.Durability = Actor.BeltItem(SourceIndex).Durability
        Actor.TempItem.Holy = Actor.BeltItem(SourceIndex).Holy
        Actor.TempItem.MP = Actor.BeltItem(SourceIndex).MP
        Actor.TempItem.MPRegen = Actor.BeltItem(SourceIndex).MPRegen
        Actor.TempItem.HP = Actor.BeltItem(SourceIndex).HP
        Actor.TempItem.HPRegen = Actor.BeltItem(SourceIndex).HPRegen
        Actor.TempItem.ServerIndex = Actor.BeltItem(SourceIndex).ServerIndex
        Actor.TempItem.AttackSpeed = Actor.BeltItem(SourceIndex).AttackSpeed
        Actor.TempItem.HPLeech = Actor.BeltItem(SourceIndex).HPLeech
        Actor.TempItem.MPLeech = Actor.BeltItem(SourceIndex).MPLeech
        Actor.TempItem.PoisonEvasion = Actor.BeltItem(SourceIndex).PoisonEvasion
        Actor.TempItem.MagicEvasion = Actor.BeltItem(SourceIndex).MagicEvasion
        Actor.TempItem.PoisonRecovery = Actor.BeltItem(SourceIndex).PoisonRecovery
        Actor.TempItem.Agility = Actor.BeltItem(SourceIndex).Agility
        Actor.TempItem.BagWeight = Actor.BeltItem(SourceIndex).BagWeight
        Actor.TempItem.HandsWeight = Actor.BeltItem(SourceIndex).HandsWeight
        Actor.TempItem.Inten = Actor.BeltItem(SourceIndex).Inten
        'Move the item
        Actor.BeltItem(SourceIndex).Exist = Actor.InventoryItem(DestX, DestY).Exist
        Actor.BeltItem(SourceIndex).Look = Actor.InventoryItem(DestX, DestY).Look
        Actor.BeltItem(SourceIndex).Name = Actor.InventoryItem(DestX, DestY).Name 'Name Of item
        Actor.BeltItem(SourceIndex).Type = Actor.InventoryItem(DestX, DestY).Type
        Actor.BeltItem(SourceIndex).Luck = Actor.InventoryItem(DestX, DestY).Luck
        Actor.BeltItem(SourceIndex).Shape = Actor.InventoryItem(DestX, DestY).Shape
        Actor.BeltItem(SourceIndex).AC = Actor.InventoryItem(DestX, DestY).AC
        Actor.BeltItem(SourceIndex).MAC = Actor.InventoryItem(DestX, DestY).MAC
        Actor.BeltItem(SourceIndex).MaxAC = Actor.InventoryItem(DestX, DestY).MaxAC
        Actor.BeltItem(SourceIndex).MaxMAC = Actor.InventoryItem(DestX, DestY).MaxMAC
        Actor.BeltItem(SourceIndex).DC = Actor.InventoryItem(DestX, DestY).DC
        Actor.BeltItem(SourceIndex).SC = Actor.InventoryItem(DestX, DestY).SC
        Actor.BeltItem(SourceIndex).MC = Actor.InventoryItem(DestX, DestY).MC
        Actor.BeltItem(SourceIndex).MaxDC = Actor.InventoryItem(DestX, DestY).MaxDC
        Actor.BeltItem(SourceIndex).MaxSC = Actor.InventoryItem(DestX, DestY).MaxSC
        Actor.BeltItem(SourceIndex).MaxMC = Actor.InventoryItem(DestX, DestY).MaxMC
        Actor.BeltItem(SourceIndex).NeededClass = Actor.InventoryItem(DestX, DestY).NeededClass
        Actor.BeltItem(SourceIndex).Accuracy = Actor.InventoryItem(DestX, DestY).Accuracy
        Actor.BeltItem(SourceIndex).LevelReq = Actor.InventoryItem(DestX, DestY).LevelReq
        Actor.BeltItem(SourceIndex).SCReq = Actor.InventoryItem(DestX, DestY).SCReq
        Actor.BeltItem(SourceIndex).MCReq = Actor.InventoryItem(DestX, DestY).MCReq
        Actor.BeltItem(SourceIndex).DCReq = Actor.InventoryItem(DestX, DestY).DCReq
        Actor.BeltItem(SourceIndex).Weight = Actor.InventoryItem(DestX, DestY).Weight
        Actor.BeltItem(SourceIndex).DurabilityMax = Actor.InventoryItem(DestX, DestY).DurabilityMax
        Actor.BeltItem(SourceIndex).Durability = Actor.InventoryItem(DestX, DestY).Durability
        Actor.BeltItem(SourceIndex).Holy = Actor.InventoryItem(DestX, DestY).Holy
        Actor.BeltItem(SourceIndex).MP = Actor.InventoryItem(DestX, DestY).MP
        Actor.BeltItem(SourceIndex).MPRegen = Actor.InventoryItem(DestX, DestY).MPRegen
        Actor.BeltItem(SourceIndex).HP = Actor.InventoryItem(DestX, DestY).HP
        Actor.BeltItem(SourceIndex).HPRegen = Actor.InventoryItem(DestX, DestY).HPRegen
        Actor.BeltItem(SourceIndex).ServerIndex = Actor.InventoryItem(DestX, DestY).ServerIndex
        Actor.BeltItem(SourceIndex).AttackSpeed = Actor.InventoryItem(DestX, DestY).AttackSpeed
        Actor.BeltItem(SourceIndex).HPLeech = Actor.InventoryItem(DestX, DestY).HPLeech
        Actor.BeltItem(SourceIndex).MPLeech = Actor.InventoryItem(DestX, DestY).MPLeech
        Actor.BeltItem(SourceIndex).PoisonEvasion = Actor.InventoryItem(DestX, DestY).PoisonEvasion
        Actor.BeltItem(SourceIndex).MagicEvasion = Actor.InventoryItem(DestX, DestY).MagicEvasion
        Actor.BeltItem(SourceIndex).PoisonRecovery = Actor.InventoryItem(DestX, DestY).PoisonRecovery
        Actor.BeltItem(SourceIndex).Agility = Actor.InventoryItem(DestX, DestY).Agility
        Actor.BeltItem(SourceIndex).BagWeight = Actor.InventoryItem(DestX, DestY).BagWeight
        Actor.BeltItem(SourceIndex).HandsWeight = Actor.InventoryItem(DestX, DestY).HandsWeight
        Actor.BeltItem(SourceIndex).Inten = Actor.InventoryItem(DestX, DestY).Inten
        'Move the item
        Actor.InventoryItem(DestX, DestY).Exist = True
        ' This pass finishes the exchange by writing the saved belt item into the inventory cell.
        Actor.InventoryItem(DestX, DestY).Look = Actor.TempItem.Look
        Actor.InventoryItem(DestX, DestY).Name = Actor.TempItem.Name 'Name Of item
        Actor.InventoryItem(DestX, DestY).Type = Actor.TempItem.Type
        Actor.InventoryItem(DestX, DestY).Luck = Actor.TempItem.Luck
        Actor.InventoryItem(DestX, DestY).Shape = Actor.TempItem.Shape
        Actor.InventoryItem(DestX, DestY).AC = Actor.TempItem.AC
        Actor.InventoryItem(DestX, DestY).MAC = Actor.TempItem.MAC
        Actor.InventoryItem(DestX, DestY).MaxAC = Actor.TempItem.MaxAC
        Actor.InventoryItem(DestX, DestY).MaxMAC = Actor.TempItem.MaxMAC
        Actor.InventoryItem(DestX, DestY).DC = Actor.TempItem.DC
        Actor.InventoryItem(DestX, DestY).SC = Actor.TempItem.SC
        Actor.InventoryItem(DestX, DestY).MC = Actor.TempItem.MC
        Actor.InventoryItem(DestX, DestY).MaxDC = Actor.TempItem.MaxDC
        Actor.InventoryItem(DestX, DestY).MaxSC = Actor.TempItem.MaxSC
        Actor.InventoryItem(DestX, DestY).MaxMC = Actor.TempItem.MaxMC
        Actor.InventoryItem(DestX, DestY).NeededClass = Actor.TempItem.NeededClass
        Actor.InventoryItem(DestX, DestY).Accuracy = Actor.TempItem.Accuracy
        Actor.InventoryItem(DestX, DestY).LevelReq = Actor.TempItem.LevelReq
        Actor.InventoryItem(DestX, DestY).SCReq = Actor.TempItem.SCReq
        Actor.InventoryItem(DestX, DestY).MCReq = Actor.TempItem.MCReq
        Actor.InventoryItem(DestX, DestY).DCReq = Actor.TempItem.DCReq
        Actor.InventoryItem(DestX, DestY).Weight = Actor.TempItem.Weight
        Actor.InventoryItem(DestX, DestY).DurabilityMax = Actor.TempItem.DurabilityMax
        Actor.InventoryItem(DestX, DestY).Durability = Actor.TempItem.Durability
        Actor.InventoryItem(DestX, DestY).Holy = Actor.TempItem.Holy
        Actor.InventoryItem(DestX, DestY).MP = Actor.TempItem.MP
        Actor.InventoryItem(DestX, DestY).MPRegen = Actor.TempItem.MPRegen
        Actor.InventoryItem(DestX, DestY).HP = Actor.TempItem.HP
        Actor.InventoryItem(DestX, DestY).HPRegen = Actor.TempItem.HPRegen
        Actor.InventoryItem(DestX, DestY).ServerIndex = Actor.TempItem.ServerIndex
        Actor.InventoryItem(DestX, DestY).AttackSpeed = Actor.TempItem.AttackSpeed
        Actor.InventoryItem(DestX, DestY).HPLeech = Actor.TempItem.HPLeech
        Actor.InventoryItem(DestX, DestY).MPLeech = Actor.TempItem.MPLeech
        Actor.InventoryItem(DestX, DestY).PoisonEvasion = Actor.TempItem.PoisonEvasion
        Actor.InventoryItem(DestX, DestY).MagicEvasion = Actor.TempItem.MagicEvasion
        Actor.InventoryItem(DestX, DestY).PoisonRecovery = Actor.TempItem.PoisonRecovery
        Actor.InventoryItem(DestX, DestY).Agility = Actor.TempItem.Agility
        Actor.InventoryItem(DestX, DestY).BagWeight = Actor.TempItem.BagWeight
        Actor.InventoryItem(DestX, DestY).HandsWeight = Actor.TempItem.HandsWeight
        Actor.InventoryItem(DestX, DestY).Inten = Actor.TempItem.Inten
        ' CountInventory is called once, after all three passes, when the grid holds its final
        ' contents.
        CountInventory()
    End Sub

    ''' <summary>
    ''' Exchanges inventory cell (DestX, DestY) with belt slot SourceIndex, the reverse direction of
    ''' SwopBeltItemToInventorySlot. Although the inventory coordinates are named Dest, the cell is
    ''' the one read first. The belt slot ends with Exist True in every case, and the cell takes the
    ''' belt slot's old Exist.
    ''' </summary>
    Public Sub SwopInventoryItemToBeltSlot(ByVal SourceIndex As Integer, ByVal DestX As Integer, ByVal DestY As Integer)
        'swop the inventory item to the belt

        Actor.TempItem.Exist = True
        ' DestX and DestY name the inventory cell being lifted. It is saved into TempItem before
        ' the belt data is written over it.
        Actor.TempItem.Look = Actor.InventoryItem(DestX, DestY).Look
        Actor.TempItem.Name = Actor.InventoryItem(DestX, DestY).Name 'Name Of item
        Actor.TempItem.Type = Actor.InventoryItem(DestX, DestY).Type
        Actor.TempItem.Luck = Actor.InventoryItem(DestX, DestY).Luck
        Actor.TempItem.Shape = Actor.InventoryItem(DestX, DestY).Shape
        Actor.TempItem.AC = Actor.InventoryItem(DestX, DestY).AC
        Actor.TempItem.MAC = Actor.InventoryItem(DestX, DestY).MAC
        Actor.TempItem.MaxAC = Actor.InventoryItem(DestX, DestY).MaxAC
        Actor.TempItem.MaxMAC = Actor.InventoryItem(DestX, DestY).MaxMAC
        Actor.TempItem.DC = Actor.InventoryItem(DestX, DestY).DC
        Actor.TempItem.SC = Actor.InventoryItem(DestX, DestY).SC
        Actor.TempItem.MC = Actor.InventoryItem(DestX, DestY).MC
        Actor.TempItem.MaxDC = Actor.InventoryItem(DestX, DestY).MaxDC
        Actor.TempItem.MaxSC = Actor.InventoryItem(DestX, DestY).MaxSC
        Actor.TempItem.MaxMC = Actor.InventoryItem(DestX, DestY).MaxMC
        Actor.TempItem.NeededClass = Actor.InventoryItem(DestX, DestY).NeededClass
        Actor.TempItem.Accuracy = Actor.InventoryItem(DestX, DestY).Accuracy
        Actor.TempItem.LevelReq = Actor.InventoryItem(DestX, DestY).LevelReq
        Actor.TempItem.SCReq = Actor.InventoryItem(DestX, DestY).SCReq
        Actor.TempItem.MCReq = Actor.InventoryItem(DestX, DestY).MCReq
        Actor.TempItem.DCReq = Actor.InventoryItem(DestX, DestY).DCReq
        Actor.TempItem.Weight = Actor.InventoryItem(DestX, DestY).Weight
        Actor.TempItem.DurabilityMax = Actor.InventoryItem(DestX, DestY).DurabilityMax
        Actor.TempItem.Durability = Actor.InventoryItem(DestX, DestY).Durability
        Actor.TempItem.Holy = Actor.InventoryItem(DestX, DestY).Holy
        Actor.TempItem.MP = Actor.InventoryItem(DestX, DestY).MP
        Actor.TempItem.MPRegen = Actor.InventoryItem(DestX, DestY).MPRegen
        Actor.TempItem.HP = Actor.InventoryItem(DestX, DestY).HP
        Actor.TempItem.HPRegen = Actor.InventoryItem(DestX, DestY).HPRegen
        Actor.TempItem.ServerIndex = Actor.InventoryItem(DestX, DestY).ServerIndex
        Actor.TempItem.AttackSpeed = Actor.InventoryItem(DestX, DestY).AttackSpeed
        Actor.TempItem.HPLeech = Actor.InventoryItem(DestX, DestY).HPLeech
        Actor.TempItem.MPLeech = Actor.InventoryItem(DestX, DestY).MPLeech
        Actor.TempItem.PoisonEvasion = Actor.InventoryItem(DestX, DestY).PoisonEvasion
        Actor.TempItem.MagicEvasion = Actor.InventoryItem(DestX, DestY).MagicEvasion
        Actor.TempItem.PoisonRecovery = Actor.InventoryItem(DestX, DestY).PoisonRecovery
        Actor.TempItem.Agility = Actor.InventoryItem(DestX, DestY).Agility
        Actor.TempItem.BagWeight = Actor.InventoryItem(DestX, DestY).BagWeight
        Actor.TempItem.HandsWeight = Actor.InventoryItem(DestX, DestY).HandsWeight
        Actor.TempItem.Inten = Actor.InventoryItem(DestX, DestY).Inten
        'Move the item
        Actor.InventoryItem(DestX, DestY).Exist = Actor.BeltItem(SourceIndex).Exist
        Actor.InventoryItem(DestX, DestY).Look = Actor.BeltItem(SourceIndex).Look
        Actor.InventoryItem(DestX, DestY).Name = Actor.BeltItem(SourceIndex).Name 'Name Of item
        Actor.InventoryItem(DestX, DestY).Type = Actor.BeltItem(SourceIndex).Type
        Actor.InventoryItem(DestX, DestY).Luck = Actor.BeltItem(SourceIndex).Luck
        Actor.InventoryItem(DestX, DestY).Shape = Actor.BeltItem(SourceIndex).Shape
        Actor.InventoryItem(DestX, DestY).AC = Actor.BeltItem(SourceIndex).AC
        Actor.InventoryItem(DestX, DestY).MAC = Actor.BeltItem(SourceIndex).MAC
        Actor.InventoryItem(DestX, DestY).MaxAC = Actor.BeltItem(SourceIndex).MaxAC
        Actor.InventoryItem(DestX, DestY).MaxMAC = Actor.BeltItem(SourceIndex).MaxMAC
        Actor.InventoryItem(DestX, DestY).DC = Actor.BeltItem(SourceIndex).DC
        Actor.InventoryItem(DestX, DestY).SC = Actor.BeltItem(SourceIndex).SC
        Actor.InventoryItem(DestX, DestY).MC = Actor.BeltItem(SourceIndex).MC
        Actor.InventoryItem(DestX, DestY).MaxDC = Actor.BeltItem(SourceIndex).MaxDC
        Actor.InventoryItem(DestX, DestY).MaxSC = Actor.BeltItem(SourceIndex).MaxSC
        Actor.InventoryItem(DestX, DestY).MaxMC = Actor.BeltItem(SourceIndex).MaxMC
        Actor.InventoryItem(DestX, DestY).NeededClass = Actor.BeltItem(SourceIndex).NeededClass
        Actor.InventoryItem(DestX, DestY).Accuracy = Actor.BeltItem(SourceIndex).Accuracy
        Actor.InventoryItem(DestX, DestY).LevelReq = Actor.BeltItem(SourceIndex).LevelReq
        Actor.InventoryItem(DestX, DestY).SCReq = Actor.BeltItem(SourceIndex).SCReq
        Actor.InventoryItem(DestX, DestY).MCReq = Actor.BeltItem(SourceIndex).MCReq
        Actor.InventoryItem(DestX, DestY).DCReq = Actor.BeltItem(SourceIndex).DCReq
        Actor.InventoryItem(DestX, DestY).Weight = Actor.BeltItem(SourceIndex).Weight
        Actor.InventoryItem(DestX, DestY).DurabilityMax = Actor.BeltItem(SourceIndex).DurabilityMax
        Actor.InventoryItem(DestX, DestY).Durability = Actor.BeltItem(SourceIndex).Durability
        Actor.InventoryItem(DestX, DestY).Holy = Actor.BeltItem(SourceIndex).Holy
        Actor.InventoryItem(DestX, DestY).MP = Actor.BeltItem(SourceIndex).MP
        Actor.InventoryItem(DestX, DestY).MPRegen = Actor.BeltItem(SourceIndex).MPRegen
        Actor.InventoryItem(DestX, DestY).HP = Actor.BeltItem(SourceIndex).HP
        Actor.InventoryItem(DestX, DestY).HPRegen = Actor.BeltItem(SourceIndex).HPRegen
        Actor.InventoryItem(DestX, DestY).ServerIndex = Actor.BeltItem(SourceIndex).ServerIndex
        Actor.InventoryItem(DestX, DestY).AttackSpeed = Actor.BeltItem(SourceIndex).AttackSpeed
        Actor.InventoryItem(DestX, DestY).HPLeech = Actor.BeltItem(SourceIndex).HPLeech
        Actor.InventoryItem(DestX, DestY).MPLeech = Actor.BeltItem(SourceIndex).MPLeech
        Actor.InventoryItem(DestX, DestY).PoisonEvasion = Actor.BeltItem(SourceIndex).PoisonEvasion
        Actor.InventoryItem(DestX, DestY).MagicEvasion = Actor.BeltItem(SourceIndex).MagicEvasion
        Actor.InventoryItem(DestX, DestY).PoisonRecovery = Actor.BeltItem(SourceIndex).PoisonRecovery
        Actor.InventoryItem(DestX, DestY).Agility = Actor.BeltItem(SourceIndex).Agility
        Actor.InventoryItem(DestX, DestY).BagWeight = Actor.BeltItem(SourceIndex).BagWeight
        Actor.InventoryItem(DestX, DestY).HandsWeight = Actor.BeltItem(SourceIndex).HandsWeight
        Actor.InventoryItem(DestX, DestY).Inten = Actor.BeltItem(SourceIndex).Inten
        'Move the item
        Actor.BeltItem(SourceIndex).Exist = True
        ' The belt slot was just marked filled whatever it held, and now receives the saved
        ' inventory item field by field.
        Actor.BeltItem(SourceIndex).Look = Actor.TempItem.Look
        Actor.BeltItem(SourceIndex).Name = Actor.TempItem.Name 'Name Of item
        Actor.BeltItem(SourceIndex).Type = Actor.TempItem.Type
        Actor.BeltItem(SourceIndex).Luck = Actor.TempItem.Luck
        Actor.BeltItem(SourceIndex).Shape = Actor.TempItem.Shape
        Actor.BeltItem(SourceIndex).AC = Actor.TempItem.AC
        Actor.BeltItem(SourceIndex).MAC = Actor.TempItem.MAC
        Actor.BeltItem(SourceIndex).MaxAC = Actor.TempItem.MaxAC
        Actor.BeltItem(SourceIndex).MaxMAC = Actor.TempItem.MaxMAC
        Actor.BeltItem(SourceIndex).DC = Actor.TempItem.DC
        Actor.BeltItem(SourceIndex).SC = Actor.TempItem.SC
        Actor.BeltItem(SourceIndex).MC = Actor.TempItem.MC
        Actor.BeltItem(SourceIndex).MaxDC = Actor.TempItem.MaxDC
        Actor.BeltItem(SourceIndex).MaxSC = Actor.TempItem.MaxSC
        Actor.BeltItem(SourceIndex).MaxMC = Actor.TempItem.MaxMC
        Actor.BeltItem(SourceIndex).NeededClass = Actor.TempItem.NeededClass
        Actor.BeltItem(SourceIndex).Accuracy = Actor.TempItem.Accuracy
        Actor.BeltItem(SourceIndex).LevelReq = Actor.TempItem.LevelReq
        Actor.BeltItem(SourceIndex).SCReq = Actor.TempItem.SCReq
        Actor.BeltItem(SourceIndex).MCReq = Actor.TempItem.MCReq
        Actor.BeltItem(SourceIndex).DCReq = Actor.TempItem.DCReq
        Actor.BeltItem(SourceIndex).Weight = Actor.TempItem.Weight
        Actor.BeltItem(SourceIndex).DurabilityMax = Actor.TempItem.DurabilityMax
        Actor.BeltItem(SourceIndex).Durability = Actor.TempItem.Durability
        Actor.BeltItem(SourceIndex).Holy = Actor.TempItem.Holy
        Actor.BeltItem(SourceIndex).MP = Actor.TempItem.MP
        Actor.BeltItem(SourceIndex).MPRegen = Actor.TempItem.MPRegen
        Actor.BeltItem(SourceIndex).HP = Actor.TempItem.HP
        Actor.BeltItem(SourceIndex).HPRegen = Actor.TempItem.HPRegen
        Actor.BeltItem(SourceIndex).ServerIndex = Actor.TempItem.ServerIndex
        Actor.BeltItem(SourceIndex).AttackSpeed = Actor.TempItem.AttackSpeed
        Actor.BeltItem(SourceIndex).HPLeech = Actor.TempItem.HPLeech
        Actor.BeltItem(SourceIndex).MPLeech = Actor.TempItem.MPLeech
        Actor.BeltItem(SourceIndex).PoisonEvasion = Actor.TempItem.PoisonEvasion
        Actor.BeltItem(SourceIndex).MagicEvasion = Actor.TempItem.MagicEvasion
        Actor.BeltItem(SourceIndex).PoisonRecovery = Actor.TempItem.PoisonRecovery
        Actor.BeltItem(SourceIndex).Agility = Actor.TempItem.Agility
        Actor.BeltItem(SourceIndex).BagWeight = Actor.TempItem.BagWeight
        Actor.BeltItem(SourceIndex).HandsWeight = Actor.TempItem.HandsWeight
        Actor.BeltItem(SourceIndex).Inten = Actor.TempItem.Inten
        ' The recount follows because one inventory cell may have changed between filled and
        ' empty.
        CountInventory()
    End Sub

    ''' <summary>
    ''' Exchanges two equip slots through Actor.TempItem. It does not check either item's Type
    ''' against the slots and does not call CountInventory. The source takes the destination's
    ''' Exist, and the destination always ends filled.
    ''' </summary>
    Public Sub SwopEquipItemToEquipSlot(ByVal SourceIndex As Integer, ByVal DestIndex As Integer)
        'this will just move to the equip slot

        Actor.TempItem.Exist = True
        ' TempItem.Exist is forced True just above. An empty source therefore still leaves the
        ' destination marked filled, carrying whatever field values the empty source slot held.
        Actor.TempItem.Look = Actor.EquipItem(SourceIndex).Look
        Actor.TempItem.Name = Actor.EquipItem(SourceIndex).Name 'Name Of item
        Actor.TempItem.Type = Actor.EquipItem(SourceIndex).Type
        Actor.TempItem.Luck = Actor.EquipItem(SourceIndex).Luck
        Actor.TempItem.Shape = Actor.EquipItem(SourceIndex).Shape
        Actor.TempItem.AC = Actor.EquipItem(SourceIndex).AC
        Actor.TempItem.MAC = Actor.EquipItem(SourceIndex).MAC
        Actor.TempItem.MaxAC = Actor.EquipItem(SourceIndex).MaxAC
        Actor.TempItem.MaxMAC = Actor.EquipItem(SourceIndex).MaxMAC
        Actor.TempItem.DC = Actor.EquipItem(SourceIndex).DC
        Actor.TempItem.SC = Actor.EquipItem(SourceIndex).SC
        Actor.TempItem.MC = Actor.EquipItem(SourceIndex).MC
        Actor.TempItem.MaxDC = Actor.EquipItem(SourceIndex).MaxDC
        Actor.TempItem.MaxSC = Actor.EquipItem(SourceIndex).MaxSC
        Actor.TempItem.MaxMC = Actor.EquipItem(SourceIndex).MaxMC
        Actor.TempItem.NeededClass = Actor.EquipItem(SourceIndex).NeededClass
        Actor.TempItem.Accuracy = Actor.EquipItem(SourceIndex).Accuracy
        Actor.TempItem.LevelReq = Actor.EquipItem(SourceIndex).LevelReq
        Actor.TempItem.SCReq = Actor.EquipItem(SourceIndex).SCReq
        Actor.TempItem.MCReq = Actor.EquipItem(SourceIndex).MCReq
        Actor.TempItem.DCReq = Actor.EquipItem(SourceIndex).DCReq
        Actor.TempItem.Weight = Actor.EquipItem(SourceIndex).Weight
        Actor.TempItem.DurabilityMax = Actor.EquipItem(SourceIndex).DurabilityMax
        Actor.TempItem.Durability = Actor.EquipItem(SourceIndex).Durability
        Actor.TempItem.Holy = Actor.EquipItem(SourceIndex).Holy
        Actor.TempItem.MP = Actor.EquipItem(SourceIndex).MP
        Actor.TempItem.MPRegen = Actor.EquipItem(SourceIndex).MPRegen
        Actor.TempItem.HP = Actor.EquipItem(SourceIndex).HP
        Actor.TempItem.HPRegen = Actor.EquipItem(SourceIndex).HPRegen
        Actor.TempItem.ServerIndex = Actor.EquipItem(SourceIndex).ServerIndex
        Actor.TempItem.AttackSpeed = Actor.EquipItem(SourceIndex).AttackSpeed
        Actor.TempItem.HPLeech = Actor.EquipItem(SourceIndex).HPLeech
        Actor.TempItem.MPLeech = Actor.EquipItem(SourceIndex).MPLeech
        Actor.TempItem.PoisonEvasion = Actor.EquipItem(SourceIndex).PoisonEvasion
        Actor.TempItem.MagicEvasion = Actor.EquipItem(SourceIndex).MagicEvasion
        Actor.TempItem.PoisonRecovery = Actor.EquipItem(SourceIndex).PoisonRecovery
        Actor.TempItem.Agility = Actor.EquipItem(SourceIndex).Agility
        Actor.TempItem.BagWeight = Actor.EquipItem(SourceIndex).BagWeight
        Actor.TempItem.HandsWeight = Actor.EquipItem(SourceIndex).HandsWeight
        Actor.TempItem.Inten = Actor.EquipItem(SourceIndex).Inten
        'Move the item
        Actor.EquipItem(SourceIndex).Exist = Actor.EquipItem(DestIndex).Exist
        Actor.EquipItem(SourceIndex).Look = Actor.EquipItem(DestIndex).Look
        Actor.EquipItem(SourceIndex).Name = Actor.EquipItem(DestIndex).Name 'Name Of item
        Actor.EquipItem(SourceIndex).Type = Actor.EquipItem(DestIndex).Type
        Actor.EquipItem(SourceIndex).Luck = Actor.EquipItem(DestIndex).Luck
        Actor.EquipItem(SourceIndex).Shape = Actor.EquipItem(DestIndex).Shape
        Actor.EquipItem(SourceIndex).AC = Actor.EquipItem(DestIndex).AC
        Actor.EquipItem(SourceIndex).MAC = Actor.EquipItem(DestIndex).MAC
        Actor.EquipItem(SourceIndex).MaxAC = Actor.EquipItem(DestIndex).MaxAC
        Actor.EquipItem(SourceIndex).MaxMAC = Actor.EquipItem(DestIndex).MaxMAC
        Actor.EquipItem(SourceIndex).DC = Actor.EquipItem(DestIndex).DC
        Actor.EquipItem(SourceIndex).SC = Actor.EquipItem(DestIndex).SC
        Actor.EquipItem(SourceIndex).MC = Actor.EquipItem(DestIndex).MC
        Actor.EquipItem(SourceIndex).MaxDC = Actor.EquipItem(DestIndex).MaxDC
        Actor.EquipItem(SourceIndex).MaxSC = Actor.EquipItem(DestIndex).MaxSC
        Actor.EquipItem(SourceIndex).MaxMC = Actor.EquipItem(DestIndex).MaxMC
        Actor.EquipItem(SourceIndex).NeededClass = Actor.EquipItem(DestIndex).NeededClass
        Actor.EquipItem(SourceIndex).Accuracy = Actor.EquipItem(DestIndex).Accuracy
        Actor.EquipItem(SourceIndex).LevelReq = Actor.EquipItem(DestIndex).LevelReq
        Actor.EquipItem(SourceIndex).SCReq = Actor.EquipItem(DestIndex).SCReq
        Actor.EquipItem(SourceIndex).MCReq = Actor.EquipItem(DestIndex).MCReq
        Actor.EquipItem(SourceIndex).DCReq = Actor.EquipItem(DestIndex).DCReq
        Actor.EquipItem(SourceIndex).Weight = Actor.EquipItem(DestIndex).Weight
        Actor.EquipItem(SourceIndex).DurabilityMax = Actor.EquipItem(DestIndex).DurabilityMax
        Actor.EquipItem(SourceIndex).Durability = Actor.EquipItem(DestIndex).Durability
        Actor.EquipItem(SourceIndex).Holy = Actor.EquipItem(DestIndex).Holy
        Actor.EquipItem(SourceIndex).MP = Actor.EquipItem(DestIndex).MP
        Actor.EquipItem(SourceIndex).MPRegen = Actor.EquipItem(DestIndex).MPRegen
        Actor.EquipItem(SourceIndex).HP = Actor.EquipItem(DestIndex).HP
        Actor.EquipItem(SourceIndex).HPRegen = Actor.EquipItem(DestIndex).HPRegen
        Actor.EquipItem(SourceIndex).ServerIndex = Actor.EquipItem(DestIndex).ServerIndex
        Actor.EquipItem(SourceIndex).AttackSpeed = Actor.EquipItem(DestIndex).AttackSpeed
        Actor.EquipItem(SourceIndex).HPLeech = Actor.EquipItem(DestIndex).HPLeech
        Actor.EquipItem(SourceIndex).MPLeech = Actor.EquipItem(DestIndex).MPLeech
        Actor.EquipItem(SourceIndex).PoisonEvasion = Actor.EquipItem(DestIndex).PoisonEvasion
        Actor.EquipItem(SourceIndex).MagicEvasion = Actor.EquipItem(DestIndex).MagicEvasion
        Actor.EquipItem(SourceIndex).PoisonRecovery = Actor.EquipItem(DestIndex).PoisonRecovery
        Actor.EquipItem(SourceIndex).Agility = Actor.EquipItem(DestIndex).Agility
        Actor.EquipItem(SourceIndex).BagWeight = Actor.EquipItem(DestIndex).BagWeight
        Actor.EquipItem(SourceIndex).HandsWeight = Actor.EquipItem(DestIndex).HandsWeight
        Actor.EquipItem(SourceIndex).Inten = Actor.EquipItem(DestIndex).Inten
        'Move the item

        Actor.EquipItem(DestIndex).Exist = True
        ' The destination is filled from the saved copy. The three passes must run in this order,
        ' or one slot's data would be written over before it was saved.
        Actor.EquipItem(DestIndex).Look = Actor.TempItem.Look
        Actor.EquipItem(DestIndex).Name = Actor.TempItem.Name 'Name Of item
        Actor.EquipItem(DestIndex).Type = Actor.TempItem.Type
        Actor.EquipItem(DestIndex).Luck = Actor.TempItem.Luck
        Actor.EquipItem(DestIndex).Shape = Actor.TempItem.Shape
        Actor.EquipItem(DestIndex).AC = Actor.TempItem.AC
        Actor.EquipItem(DestIndex).MAC = Actor.TempItem.MAC
        Actor.EquipItem(DestIndex).MaxAC = Actor.TempItem.MaxAC
        Actor.EquipItem(DestIndex).MaxMAC = Actor.TempItem.MaxMAC
        Actor.EquipItem(DestIndex).DC = Actor.TempItem.DC
        Actor.EquipItem(DestIndex).SC = Actor.TempItem.SC
        Actor.EquipItem(DestIndex).MC = Actor.TempItem.MC
        Actor.EquipItem(DestIndex).MaxDC = Actor.TempItem.MaxDC
        Actor.EquipItem(DestIndex).MaxSC = Actor.TempItem.MaxSC
        Actor.EquipItem(DestIndex).MaxMC = Actor.TempItem.MaxMC
        Actor.EquipItem(DestIndex).NeededClass = Actor.TempItem.NeededClass
        Actor.EquipItem(DestIndex).Accuracy = Actor.TempItem.Accuracy
        Actor.EquipItem(DestIndex).LevelReq = Actor.TempItem.LevelReq
        Actor.EquipItem(DestIndex).SCReq = Actor.TempItem.SCReq
        Actor.EquipItem(DestIndex).MCReq = Actor.TempItem.MCReq
        Actor.EquipItem(DestIndex).DCReq = Actor.TempItem.DCReq
        Actor.EquipItem(DestIndex).Weight = Actor.TempItem.Weight
        Actor.EquipItem(DestIndex).DurabilityMax = Actor.TempItem.DurabilityMax
        Actor.EquipItem(DestIndex).Durability = Actor.TempItem.Durability
        Actor.EquipItem(DestIndex).Holy = Actor.TempItem.Holy
        Actor.EquipItem(DestIndex).MP = Actor.TempItem.MP
        Actor.EquipItem(DestIndex).MPRegen = Actor.TempItem.MPRegen
        Actor.EquipItem(DestIndex).HP = Actor.TempItem.HP
        Actor.EquipItem(DestIndex).HPRegen = Actor.TempItem.HPRegen
        Actor.EquipItem(DestIndex).ServerIndex = Actor.TempItem.ServerIndex
        Actor.EquipItem(DestIndex).AttackSpeed = Actor.TempItem.AttackSpeed
        Actor.EquipItem(DestIndex).HPLeech = Actor.TempItem.HPLeech
        Actor.EquipItem(DestIndex).MPLeech = Actor.TempItem.MPLeech
        Actor.EquipItem(DestIndex).PoisonEvasion = Actor.TempItem.PoisonEvasion
        Actor.EquipItem(DestIndex).MagicEvasion = Actor.TempItem.MagicEvasion
        Actor.EquipItem(DestIndex).PoisonRecovery = Actor.TempItem.PoisonRecovery
        Actor.EquipItem(DestIndex).Agility = Actor.TempItem.Agility
        Actor.EquipItem(DestIndex).BagWeight = Actor.TempItem.BagWeight
        Actor.EquipItem(DestIndex).HandsWeight = Actor.TempItem.HandsWeight
        Actor.EquipItem(DestIndex).Inten = Actor.TempItem.Inten
    End Sub

    ''' <summary>
    ''' Exchanges two inventory cells, or moves an item into an empty cell, through Actor.TempItem,
    ''' then recounts. The source takes the destination's Exist and the destination always ends with
    ''' Exist True.
    ''' </summary>
    Public Sub SwopInventoryItemToInventorySlot(ByVal SourceX As Integer, ByVal SourceY As Integer, ByVal DestX As Integer, ByVal DestY As Integer)
        'this will move the inventory item to another slot

        Actor.TempItem.Exist = True
        ' Saving the source first is what lets the next pass write over it; if the passes ran in
        ' another order, the source item would be lost.
        Actor.TempItem.Look = Actor.InventoryItem(SourceX, SourceY).Look
        Actor.TempItem.Name = Actor.InventoryItem(SourceX, SourceY).Name 'Name Of item
        Actor.TempItem.Type = Actor.InventoryItem(SourceX, SourceY).Type
        Actor.TempItem.Luck = Actor.InventoryItem(SourceX, SourceY).Luck
        Actor.TempItem.Shape = Actor.InventoryItem(SourceX, SourceY).Shape
        Actor.TempItem.AC = Actor.InventoryItem(SourceX, SourceY).AC
        Actor.TempItem.MAC = Actor.InventoryItem(SourceX, SourceY).MAC
        Actor.TempItem.MaxAC = Actor.InventoryItem(SourceX, SourceY).MaxAC
        Actor.TempItem.MaxMAC = Actor.InventoryItem(SourceX, SourceY).MaxMAC
        Actor.TempItem.DC = Actor.InventoryItem(SourceX, SourceY).DC
        Actor.TempItem.SC = Actor.InventoryItem(SourceX, SourceY).SC
        Actor.TempItem.MC = Actor.InventoryItem(SourceX, SourceY).MC
        Actor.TempItem.MaxDC = Actor.InventoryItem(SourceX, SourceY).MaxDC
        Actor.TempItem.MaxSC = Actor.InventoryItem(SourceX, SourceY).MaxSC
        Actor.TempItem.MaxMC = Actor.InventoryItem(SourceX, SourceY).MaxMC
        Actor.TempItem.NeededClass = Actor.InventoryItem(SourceX, SourceY).NeededClass
        Actor.TempItem.Accuracy = Actor.InventoryItem(SourceX, SourceY).Accuracy
        Actor.TempItem.LevelReq = Actor.InventoryItem(SourceX, SourceY).LevelReq
        Actor.TempItem.SCReq = Actor.InventoryItem(SourceX, SourceY).SCReq
        Actor.TempItem.MCReq = Actor.InventoryItem(SourceX, SourceY).MCReq
        Actor.TempItem.DCReq = Actor.InventoryItem(SourceX, SourceY).DCReq
        Actor.TempItem.Weight = Actor.InventoryItem(SourceX, SourceY).Weight
        Actor.TempItem.DurabilityMax = Actor.InventoryItem(SourceX, SourceY).DurabilityMax
        Actor.TempItem.Durability = Actor.InventoryItem(SourceX, SourceY).Durability
        Actor.TempItem.Holy = Actor.InventoryItem(SourceX, SourceY).Holy
        Actor.TempItem.MP = Actor.InventoryItem(SourceX, SourceY).MP
        Actor.TempItem.MPRegen = Actor.InventoryItem(SourceX, SourceY).MPRegen
        Actor.TempItem.HP = Actor.InventoryItem(SourceX, SourceY).HP
        Actor.TempItem.HPRegen = Actor.InventoryItem(SourceX, SourceY).HPRegen
        Actor.TempItem.ServerIndex = Actor.InventoryItem(SourceX, SourceY).ServerIndex
        Actor.TempItem.AttackSpeed = Actor.InventoryItem(SourceX, SourceY).AttackSpeed
        Actor.TempItem.HPLeech = Actor.InventoryItem(SourceX, SourceY).HPLeech
        Actor.TempItem.MPLeech = Actor.InventoryItem(SourceX, SourceY).MPLeech
        Actor.TempItem.PoisonEvasion = Actor.InventoryItem(SourceX, SourceY).PoisonEvasion
        Actor.TempItem.MagicEvasion = Actor.InventoryItem(SourceX, SourceY).MagicEvasion
        Actor.TempItem.PoisonRecovery = Actor.InventoryItem(SourceX, SourceY).PoisonRecovery
        Actor.TempItem.Agility = Actor.InventoryItem(SourceX, SourceY).Agility
        Actor.TempItem.BagWeight = Actor.InventoryItem(SourceX, SourceY).BagWeight
        Actor.TempItem.HandsWeight = Actor.InventoryItem(SourceX, SourceY).HandsWeight
        Actor.TempItem.Inten = Actor.InventoryItem(SourceX, SourceY).Inten
        'Move the item
        Actor.InventoryItem(SourceX, SourceY).Exist = Actor.InventoryItem(DestX, DestY).Exist
        Actor.InventoryItem(SourceX, SourceY).Look = Actor.InventoryItem(DestX, DestY).Look
        Actor.InventoryItem(SourceX, SourceY).Name = Actor.InventoryItem(DestX, DestY).Name 'Name Of item
        Actor.InventoryItem(SourceX, SourceY).Type = Actor.InventoryItem(DestX, DestY).Type
        Actor.InventoryItem(SourceX, SourceY).Luck = Actor.InventoryItem(DestX, DestY).Luck
        Actor.InventoryItem(SourceX, SourceY).Shape = Actor.InventoryItem(DestX, DestY).Shape
        Actor.InventoryItem(SourceX, SourceY).AC = Actor.InventoryItem(DestX, DestY).AC
        Actor.InventoryItem(SourceX, SourceY).MAC = Actor.InventoryItem(DestX, DestY).MAC
        Actor.InventoryItem(SourceX, SourceY).MaxAC = Actor.InventoryItem(DestX, DestY).MaxAC
        Actor.InventoryItem(SourceX, SourceY).MaxMAC = Actor.InventoryItem(DestX, DestY).MaxMAC
        Actor.InventoryItem(SourceX, SourceY).DC = Actor.InventoryItem(DestX, DestY).DC
        Actor.InventoryItem(SourceX, SourceY).SC = Actor.InventoryItem(DestX, DestY).SC
        Actor.InventoryItem(SourceX, SourceY).MC = Actor.InventoryItem(DestX, DestY).MC
        Actor.InventoryItem(SourceX, SourceY).MaxDC = Actor.InventoryItem(DestX, DestY).MaxDC
        Actor.InventoryItem(SourceX, SourceY).MaxSC = Actor.InventoryItem(DestX, DestY).MaxSC
        Actor.InventoryItem(SourceX, SourceY).MaxMC = Actor.InventoryItem(DestX, DestY).MaxMC
        Actor.InventoryItem(SourceX, SourceY).NeededClass = Actor.InventoryItem(DestX, DestY).NeededClass
        Actor.InventoryItem(SourceX, SourceY).Accuracy = Actor.InventoryItem(DestX, DestY).Accuracy
        Actor.InventoryItem(SourceX, SourceY).LevelReq = Actor.InventoryItem(DestX, DestY).LevelReq
        Actor.InventoryItem(SourceX, SourceY).SCReq = Actor.InventoryItem(DestX, DestY).SCReq
        Actor.InventoryItem(SourceX, SourceY).MCReq = Actor.InventoryItem(DestX, DestY).MCReq
        Actor.InventoryItem(SourceX, SourceY).DCReq = Actor.InventoryItem(DestX, DestY).DCReq
        Actor.InventoryItem(SourceX, SourceY).Weight = Actor.InventoryItem(DestX, DestY).Weight
        Actor.InventoryItem(SourceX, SourceY).DurabilityMax = Actor.InventoryItem(DestX, DestY).DurabilityMax
        Actor.InventoryItem(SourceX, SourceY).Durability = Actor.InventoryItem(DestX, DestY).Durability
        Actor.InventoryItem(SourceX, SourceY).Holy = Actor.InventoryItem(DestX, DestY).Holy
        Actor.InventoryItem(SourceX, SourceY).MP = Actor.InventoryItem(DestX, DestY).MP
        Actor.InventoryItem(SourceX, SourceY).MPRegen = Actor.InventoryItem(DestX, DestY).MPRegen
        Actor.InventoryItem(SourceX, SourceY).HP = Actor.InventoryItem(DestX, DestY).HP
        Actor.InventoryItem(SourceX, SourceY).HPRegen = Actor.InventoryItem(DestX, DestY).HPRegen
        Actor.InventoryItem(SourceX, SourceY).ServerIndex = Actor.InventoryItem(DestX, DestY).ServerIndex
        Actor.InventoryItem(SourceX, SourceY).AttackSpeed = Actor.InventoryItem(DestX, DestY).AttackSpeed
        Actor.InventoryItem(SourceX, SourceY).HPLeech = Actor.InventoryItem(DestX, DestY).HPLeech
        Actor.InventoryItem(SourceX, SourceY).MPLeech = Actor.InventoryItem(DestX, DestY).MPLeech
        Actor.InventoryItem(SourceX, SourceY).PoisonEvasion = Actor.InventoryItem(DestX, DestY).PoisonEvasion
        Actor.InventoryItem(SourceX, SourceY).MagicEvasion = Actor.InventoryItem(DestX, DestY).MagicEvasion
        Actor.InventoryItem(SourceX, SourceY).PoisonRecovery = Actor.InventoryItem(DestX, DestY).PoisonRecovery
        Actor.InventoryItem(SourceX, SourceY).Agility = Actor.InventoryItem(DestX, DestY).Agility
        Actor.InventoryItem(SourceX, SourceY).BagWeight = Actor.InventoryItem(DestX, DestY).BagWeight
        Actor.InventoryItem(SourceX, SourceY).HandsWeight = Actor.InventoryItem(DestX, DestY).HandsWeight
        Actor.InventoryItem(SourceX, SourceY).Inten = Actor.InventoryItem(DestX, DestY).Inten
        'Move the item
        Actor.InventoryItem(DestX, DestY).Exist = True
        ' When source and destination are the same cell, these copies change nothing except
        ' setting its Exist to True.
        Actor.InventoryItem(DestX, DestY).Look = Actor.TempItem.Look
        Actor.InventoryItem(DestX, DestY).Name = Actor.TempItem.Name 'Name Of item
        Actor.InventoryItem(DestX, DestY).Type = Actor.TempItem.Type
        Actor.InventoryItem(DestX, DestY).Luck = Actor.TempItem.Luck
        Actor.InventoryItem(DestX, DestY).Shape = Actor.TempItem.Shape
        Actor.InventoryItem(DestX, DestY).AC = Actor.TempItem.AC
        Actor.InventoryItem(DestX, DestY).MAC = Actor.TempItem.MAC
        Actor.InventoryItem(DestX, DestY).MaxAC = Actor.TempItem.MaxAC
        Actor.InventoryItem(DestX, DestY).MaxMAC = Actor.TempItem.MaxMAC
        Actor.InventoryItem(DestX, DestY).DC = Actor.TempItem.DC
        Actor.InventoryItem(DestX, DestY).SC = Actor.TempItem.SC
        Actor.InventoryItem(DestX, DestY).MC = Actor.TempItem.MC
        Actor.InventoryItem(DestX, DestY).MaxDC = Actor.TempItem.MaxDC
        Actor.InventoryItem(DestX, DestY).MaxSC = Actor.TempItem.MaxSC
        Actor.InventoryItem(DestX, DestY).MaxMC = Actor.TempItem.MaxMC
        Actor.InventoryItem(DestX, DestY).NeededClass = Actor.TempItem.NeededClass
        Actor.InventoryItem(DestX, DestY).Accuracy = Actor.TempItem.Accuracy
        Actor.InventoryItem(DestX, DestY).LevelReq = Actor.TempItem.LevelReq
        Actor.InventoryItem(DestX, DestY).SCReq = Actor.TempItem.SCReq
        Actor.InventoryItem(DestX, DestY).MCReq = Actor.TempItem.MCReq
        Actor.InventoryItem(DestX, DestY).DCReq = Actor.TempItem.DCReq
        Actor.InventoryItem(DestX, DestY).Weight = Actor.TempItem.Weight
        Actor.InventoryItem(DestX, DestY).DurabilityMax = Actor.TempItem.DurabilityMax
        Actor.InventoryItem(DestX, DestY).Durability = Actor.TempItem.Durability
        Actor.InventoryItem(DestX, DestY).Holy = Actor.TempItem.Holy
        Actor.InventoryItem(DestX, DestY).MP = Actor.TempItem.MP
        Actor.InventoryItem(DestX, DestY).MPRegen = Actor.TempItem.MPRegen
        Actor.InventoryItem(DestX, DestY).HP = Actor.TempItem.HP
        Actor.InventoryItem(DestX, DestY).HPRegen = Actor.TempItem.HPRegen
        Actor.InventoryItem(DestX, DestY).ServerIndex = Actor.TempItem.ServerIndex
        Actor.InventoryItem(DestX, DestY).AttackSpeed = Actor.TempItem.AttackSpeed
        Actor.InventoryItem(DestX, DestY).HPLeech = Actor.TempItem.HPLeech
        Actor.InventoryItem(DestX, DestY).MPLeech = Actor.TempItem.MPLeech
        Actor.InventoryItem(DestX, DestY).PoisonEvasion = Actor.TempItem.PoisonEvasion
        Actor.InventoryItem(DestX, DestY).MagicEvasion = Actor.TempItem.MagicEvasion
        Actor.InventoryItem(DestX, DestY).PoisonRecovery = Actor.TempItem.PoisonRecovery
        Actor.InventoryItem(DestX, DestY).Agility = Actor.TempItem.Agility
        Actor.InventoryItem(DestX, DestY).BagWeight = Actor.TempItem.BagWeight
        Actor.InventoryItem(DestX, DestY).HandsWeight = Actor.TempItem.HandsWeight
        Actor.InventoryItem(DestX, DestY).Inten = Actor.TempItem.Inten
        ' CountInventory runs once, after both cells hold their final contents.
        CountInventory()
    End Sub

    ''' <summary>
    ''' Exchanges equip slot SourceIndex with inventory cell (DestX, DestY). RemoveEquipItem calls
    ''' it with the held equip slot and the cell stored by RequestItemMove. The equip slot takes the
    ''' cell's Exist, so unequipping onto an empty cell leaves the equip slot empty, and the cell
    ''' always ends filled.
    ''' </summary>
    Public Sub SwopEquipItemToInventorySlot(ByVal SourceIndex As Integer, ByVal DestX As Integer, ByVal DestY As Integer)
        'Swop Equip item to inventory slot

        Actor.TempItem.Exist = True
        ' The equip item is saved first so the cell's contents can be written into the equip slot
        ' next.
        Actor.TempItem.Look = Actor.EquipItem(SourceIndex).Look
        Actor.TempItem.Name = Actor.EquipItem(SourceIndex).Name 'Name Of item
        Actor.TempItem.Type = Actor.EquipItem(SourceIndex).Type
        Actor.TempItem.Luck = Actor.EquipItem(SourceIndex).Luck
        Actor.TempItem.Shape = Actor.EquipItem(SourceIndex).Shape
        Actor.TempItem.AC = Actor.EquipItem(SourceIndex).AC
        Actor.TempItem.MAC = Actor.EquipItem(SourceIndex).MAC
        Actor.TempItem.MaxAC = Actor.EquipItem(SourceIndex).MaxAC
        Actor.TempItem.MaxMAC = Actor.EquipItem(SourceIndex).MaxMAC
        Actor.TempItem.DC = Actor.EquipItem(SourceIndex).DC
        Actor.TempItem.SC = Actor.EquipItem(SourceIndex).SC
        Actor.TempItem.MC = Actor.EquipItem(SourceIndex).MC
        Actor.TempItem.MaxDC = Actor.EquipItem(SourceIndex).MaxDC
        Actor.TempItem.MaxSC = Actor.EquipItem(SourceIndex).MaxSC
        Actor.TempItem.MaxMC = Actor.EquipItem(SourceIndex).MaxMC
        Actor.TempItem.NeededClass = Actor.EquipItem(SourceIndex).NeededClass
        Actor.TempItem.Accuracy = Actor.EquipItem(SourceIndex).Accuracy
        Actor.TempItem.LevelReq = Actor.EquipItem(SourceIndex).LevelReq
        Actor.TempItem.SCReq = Actor.EquipItem(SourceIndex).SCReq
        Actor.TempItem.MCReq = Actor.EquipItem(SourceIndex).MCReq
        Actor.TempItem.DCReq = Actor.EquipItem(SourceIndex).DCReq
        Actor.TempItem.Weight = Actor.EquipItem(SourceIndex).Weight
        Actor.TempItem.DurabilityMax = Actor.EquipItem(SourceIndex).DurabilityMax
        Actor.TempItem.Durability = Actor.EquipItem(SourceIndex).Durability
        Actor.TempItem.Holy = Actor.EquipItem(SourceIndex).Holy
        Actor.TempItem.MP = Actor.EquipItem(SourceIndex).MP
        Actor.TempItem.MPRegen = Actor.EquipItem(SourceIndex).MPRegen
        Actor.TempItem.HP = Actor.EquipItem(SourceIndex).HP
        Actor.TempItem.HPRegen = Actor.EquipItem(SourceIndex).HPRegen
        Actor.TempItem.ServerIndex = Actor.EquipItem(SourceIndex).ServerIndex
        Actor.TempItem.AttackSpeed = Actor.EquipItem(SourceIndex).AttackSpeed
        Actor.TempItem.HPLeech = Actor.EquipItem(SourceIndex).HPLeech
        Actor.TempItem.MPLeech = Actor.EquipItem(SourceIndex).MPLeech
        Actor.TempItem.PoisonEvasion = Actor.EquipItem(SourceIndex).PoisonEvasion
        Actor.TempItem.MagicEvasion = Actor.EquipItem(SourceIndex).MagicEvasion
        Actor.TempItem.PoisonRecovery = Actor.EquipItem(SourceIndex).PoisonRecovery
        Actor.TempItem.Agility = Actor.EquipItem(SourceIndex).Agility
        Actor.TempItem.BagWeight = Actor.EquipItem(SourceIndex).BagWeight
        Actor.TempItem.HandsWeight = Actor.EquipItem(SourceIndex).HandsWeight
        Actor.TempItem.Inten = Actor.EquipItem(SourceIndex).Inten
        'Move the item
        Actor.EquipItem(SourceIndex).Exist = Actor.InventoryItem(DestX, DestY).Exist
        Actor.EquipItem(SourceIndex).Look = Actor.InventoryItem(DestX, DestY).Look
        Actor.EquipItem(SourceIndex).Name = Actor.InventoryItem(DestX, DestY).Name 'Name Of item
        Actor.EquipItem(SourceIndex).Type = Actor.InventoryItem(DestX, DestY).Type
        Actor.EquipItem(SourceIndex).Luck = Actor.InventoryItem(DestX, DestY).Luck
        Actor.EquipItem(SourceIndex).Shape = Actor.InventoryItem(DestX, DestY).Shape
        Actor.EquipItem(SourceIndex).AC = Actor.InventoryItem(DestX, DestY).AC
        Actor.EquipItem(SourceIndex).MAC = Actor.InventoryItem(DestX, DestY).MAC
        Actor.EquipItem(SourceIndex).MaxAC = Actor.InventoryItem(DestX, DestY).MaxAC
        Actor.EquipItem(SourceIndex).MaxMAC = Actor.InventoryItem(DestX, DestY).MaxMAC
        Actor.EquipItem(SourceIndex).DC = Actor.InventoryItem(DestX, DestY).DC
        Actor.EquipItem(SourceIndex).SC = Actor.InventoryItem(DestX, DestY).SC
        Actor.EquipItem(SourceIndex).MC = Actor.InventoryItem(DestX, DestY).MC
        Actor.EquipItem(SourceIndex).MaxDC = Actor.InventoryItem(DestX, DestY).MaxDC
        Actor.EquipItem(SourceIndex).MaxSC = Actor.InventoryItem(DestX, DestY).MaxSC
        Actor.EquipItem(SourceIndex).MaxMC = Actor.InventoryItem(DestX, DestY).MaxMC
        Actor.EquipItem(SourceIndex).NeededClass = Actor.InventoryItem(DestX, DestY).NeededClass
        Actor.EquipItem(SourceIndex).Accuracy = Actor.InventoryItem(DestX, DestY).Accuracy
        Actor.EquipItem(SourceIndex).LevelReq = Actor.InventoryItem(DestX, DestY).LevelReq
        Actor.EquipItem(SourceIndex).SCReq = Actor.InventoryItem(DestX, DestY).SCReq
        Actor.EquipItem(SourceIndex).MCReq = Actor.InventoryItem(DestX, DestY).MCReq
        Actor.EquipItem(SourceIndex).DCReq = Actor.InventoryItem(DestX, DestY).DCReq
        Actor.EquipItem(SourceIndex).Weight = Actor.InventoryItem(DestX, DestY).Weight
        Actor.EquipItem(SourceIndex).DurabilityMax = Actor.InventoryItem(DestX, DestY).DurabilityMax
        Actor.EquipItem(SourceIndex).Durability = Actor.InventoryItem(DestX, DestY).Durability
        Actor.EquipItem(SourceIndex).Holy = Actor.InventoryItem(DestX, DestY).Holy
        Actor.EquipItem(SourceIndex).MP = Actor.InventoryItem(DestX, DestY).MP
        Actor.EquipItem(SourceIndex).MPRegen = Actor.InventoryItem(DestX, DestY).MPRegen
        Actor.EquipItem(SourceIndex).HP = Actor.InventoryItem(DestX, DestY).HP
        Actor.EquipItem(SourceIndex).HPRegen = Actor.InventoryItem(DestX, DestY).HPRegen
        Actor.EquipItem(SourceIndex).ServerIndex = Actor.InventoryItem(DestX, DestY).ServerIndex
        Actor.EquipItem(SourceIndex).AttackSpeed = Actor.InventoryItem(DestX, DestY).AttackSpeed
        Actor.EquipItem(SourceIndex).HPLeech = Actor.InventoryItem(DestX, DestY).HPLeech
        Actor.EquipItem(SourceIndex).MPLeech = Actor.InventoryItem(DestX, DestY).MPLeech
        Actor.EquipItem(SourceIndex).PoisonEvasion = Actor.InventoryItem(DestX, DestY).PoisonEvasion
        Actor.EquipItem(SourceIndex).MagicEvasion = Actor.InventoryItem(DestX, DestY).MagicEvasion
        Actor.EquipItem(SourceIndex).PoisonRecovery = Actor.InventoryItem(DestX, DestY).PoisonRecovery
        Actor.EquipItem(SourceIndex).Agility = Actor.InventoryItem(DestX, DestY).Agility
        Actor.EquipItem(SourceIndex).BagWeight = Actor.InventoryItem(DestX, DestY).BagWeight
        Actor.EquipItem(SourceIndex).HandsWeight = Actor.InventoryItem(DestX, DestY).HandsWeight
        Actor.EquipItem(SourceIndex).Inten = Actor.InventoryItem(DestX, DestY).Inten
        'Move the item
        Actor.InventoryItem(DestX, DestY).Exist = True
        ' The saved equip item now fills the inventory cell, which was just marked filled whatever
        ' it held before.
        Actor.InventoryItem(DestX, DestY).Look = Actor.TempItem.Look
        Actor.InventoryItem(DestX, DestY).Name = Actor.TempItem.Name 'Name Of item
        Actor.InventoryItem(DestX, DestY).Type = Actor.TempItem.Type
        Actor.InventoryItem(DestX, DestY).Luck = Actor.TempItem.Luck
        Actor.InventoryItem(DestX, DestY).Shape = Actor.TempItem.Shape
        Actor.InventoryItem(DestX, DestY).AC = Actor.TempItem.AC
        Actor.InventoryItem(DestX, DestY).MAC = Actor.TempItem.MAC
        Actor.InventoryItem(DestX, DestY).MaxAC = Actor.TempItem.MaxAC
        Actor.InventoryItem(DestX, DestY).MaxMAC = Actor.TempItem.MaxMAC
        Actor.InventoryItem(DestX, DestY).DC = Actor.TempItem.DC
        Actor.InventoryItem(DestX, DestY).SC = Actor.TempItem.SC
        Actor.InventoryItem(DestX, DestY).MC = Actor.TempItem.MC
        Actor.InventoryItem(DestX, DestY).MaxDC = Actor.TempItem.MaxDC
        Actor.InventoryItem(DestX, DestY).MaxSC = Actor.TempItem.MaxSC
        Actor.InventoryItem(DestX, DestY).MaxMC = Actor.TempItem.MaxMC
        Actor.InventoryItem(DestX, DestY).NeededClass = Actor.TempItem.NeededClass
        Actor.InventoryItem(DestX, DestY).Accuracy = Actor.TempItem.Accuracy
        Actor.InventoryItem(DestX, DestY).LevelReq = Actor.TempItem.LevelReq
        Actor.InventoryItem(DestX, DestY).SCReq = Actor.TempItem.SCReq
        Actor.InventoryItem(DestX, DestY).MCReq = Actor.TempItem.MCReq
        Actor.InventoryItem(DestX, DestY).DCReq = Actor.TempItem.DCReq
        Actor.InventoryItem(DestX, DestY).Weight = Actor.TempItem.Weight
        Actor.InventoryItem(DestX, DestY).DurabilityMax = Actor.TempItem.DurabilityMax
        Actor.InventoryItem(DestX, DestY).Durability = Actor.TempItem.Durability
        Actor.InventoryItem(DestX, DestY).Holy = Actor.TempItem.Holy
        Actor.InventoryItem(DestX, DestY).MP = Actor.TempItem.MP
        Actor.InventoryItem(DestX, DestY).MPRegen = Actor.TempItem.MPRegen
        Actor.InventoryItem(DestX, DestY).HP = Actor.TempItem.HP
        Actor.InventoryItem(DestX, DestY).HPRegen = Actor.TempItem.HPRegen
        Actor.InventoryItem(DestX, DestY).ServerIndex = Actor.TempItem.ServerIndex
        Actor.InventoryItem(DestX, DestY).AttackSpeed = Actor.TempItem.AttackSpeed
        Actor.InventoryItem(DestX, DestY).HPLeech = Actor.TempItem.HPLeech
        Actor.InventoryItem(DestX, DestY).MPLeech = Actor.TempItem.MPLeech
        Actor.InventoryItem(DestX, DestY).PoisonEvasion = Actor.TempItem.PoisonEvasion
        Actor.InventoryItem(DestX, DestY).MagicEvasion = Actor.TempItem.MagicEvasion
        Actor.InventoryItem(DestX, DestY).PoisonRecovery = Actor.TempItem.PoisonRecovery
        Actor.InventoryItem(DestX, DestY).Agility = Actor.TempItem.Agility
        Actor.InventoryItem(DestX, DestY).BagWeight = Actor.TempItem.BagWeight
        Actor.InventoryItem(DestX, DestY).HandsWeight = Actor.TempItem.HandsWeight
        Actor.InventoryItem(DestX, DestY).Inten = Actor.TempItem.Inten
        ' The recount follows because the target cell's fill state may have changed.
        CountInventory()
    End Sub

    ''' <summary>
    ''' Exchanges inventory cell (DestX, DestY) with equip slot SourceIndex. The one-argument
    ''' AddEquipItem calls it with NewSlotIndex and the held cell. The equip slot always ends
    ''' filled, and the cell takes the equip slot's old Exist, so equipping into an empty slot
    ''' empties the cell.
    ''' </summary>
    Public Sub SwopInventoryItemToEquipSlot(ByVal SourceIndex As Integer, ByVal DestX As Integer, ByVal DestY As Integer)
        'swop the inventory item to the equip

        Actor.TempItem.Exist = True
        ' The inventory cell is read first, so its item is held in TempItem before the equip data
        ' is written over it.
        Actor.TempItem.Look = Actor.InventoryItem(DestX, DestY).Look
        Actor.TempItem.Name = Actor.InventoryItem(DestX, DestY).Name 'Name Of item
        Actor.TempItem.Type = Actor.InventoryItem(DestX, DestY).Type
        Actor.TempItem.Luck = Actor.InventoryItem(DestX, DestY).Luck
        Actor.TempItem.Shape = Actor.InventoryItem(DestX, DestY).Shape
        Actor.TempItem.AC = Actor.InventoryItem(DestX, DestY).AC
        Actor.TempItem.MAC = Actor.InventoryItem(DestX, DestY).MAC
        Actor.TempItem.MaxAC = Actor.InventoryItem(DestX, DestY).MaxAC
        Actor.TempItem.MaxMAC = Actor.InventoryItem(DestX, DestY).MaxMAC
        Actor.TempItem.DC = Actor.InventoryItem(DestX, DestY).DC
        Actor.TempItem.SC = Actor.InventoryItem(DestX, DestY).SC
        Actor.TempItem.MC = Actor.InventoryItem(DestX, DestY).MC
        Actor.TempItem.MaxDC = Actor.InventoryItem(DestX, DestY).MaxDC
        Actor.TempItem.MaxSC = Actor.InventoryItem(DestX, DestY).MaxSC
        Actor.TempItem.MaxMC = Actor.InventoryItem(DestX, DestY).MaxMC
        Actor.TempItem.NeededClass = Actor.InventoryItem(DestX, DestY).NeededClass
        Actor.TempItem.Accuracy = Actor.InventoryItem(DestX, DestY).Accuracy
        Actor.TempItem.LevelReq = Actor.InventoryItem(DestX, DestY).LevelReq
        Actor.TempItem.SCReq = Actor.InventoryItem(DestX, DestY).SCReq
        Actor.TempItem.MCReq = Actor.InventoryItem(DestX, DestY).MCReq
        Actor.TempItem.DCReq = Actor.InventoryItem(DestX, DestY).DCReq
        Actor.TempItem.Weight = Actor.InventoryItem(DestX, DestY).Weight
        Actor.TempItem.DurabilityMax = Actor.InventoryItem(DestX, DestY).DurabilityMax
        Actor.TempItem.Durability = Actor.InventoryItem(DestX, DestY).Durability
        Actor.TempItem.Holy = Actor.InventoryItem(DestX, DestY).Holy
        Actor.TempItem.MP = Actor.InventoryItem(DestX, DestY).MP
        Actor.TempItem.MPRegen = Actor.InventoryItem(DestX, DestY).MPRegen
        Actor.TempItem.HP = Actor.InventoryItem(DestX, DestY).HP
        Actor.TempItem.HPRegen = Actor.InventoryItem(DestX, DestY).HPRegen
        Actor.TempItem.ServerIndex = Actor.InventoryItem(DestX, DestY).ServerIndex
        Actor.TempItem.AttackSpeed = Actor.InventoryItem(DestX, DestY).AttackSpeed
        Actor.TempItem.HPLeech = Actor.InventoryItem(DestX, DestY).HPLeech
        Actor.TempItem.MPLeech = Actor.InventoryItem(DestX, DestY).MPLeech
        Actor.TempItem.PoisonEvasion = Actor.InventoryItem(DestX, DestY).PoisonEvasion
        Actor.TempItem.MagicEvasion = Actor.InventoryItem(DestX, DestY).MagicEvasion
        Actor.TempItem.PoisonRecovery = Actor.InventoryItem(DestX, DestY).PoisonRecovery
        Actor.TempItem.Agility = Actor.InventoryItem(DestX, DestY).Agility
        Actor.TempItem.BagWeight = Actor.InventoryItem(DestX, DestY).BagWeight
        Actor.TempItem.HandsWeight = Actor.InventoryItem(DestX, DestY).HandsWeight
        Actor.TempItem.Inten = Actor.InventoryItem(DestX, DestY).Inten
        'Move the item
        Actor.InventoryItem(DestX, DestY).Exist = Actor.EquipItem(SourceIndex).Exist
        Actor.InventoryItem(DestX, DestY).Look = Actor.EquipItem(SourceIndex).Look
        Actor.InventoryItem(DestX, DestY).Name = Actor.EquipItem(SourceIndex).Name 'Name Of item
        Actor.InventoryItem(DestX, DestY).Type = Actor.EquipItem(SourceIndex).Type
        Actor.InventoryItem(DestX, DestY).Luck = Actor.EquipItem(SourceIndex).Luck
        Actor.InventoryItem(DestX, DestY).Shape = Actor.EquipItem(SourceIndex).Shape
        Actor.InventoryItem(DestX, DestY).AC = Actor.EquipItem(SourceIndex).AC
        Actor.InventoryItem(DestX, DestY).MAC = Actor.EquipItem(SourceIndex).MAC
        Actor.InventoryItem(DestX, DestY).MaxAC = Actor.EquipItem(SourceIndex).MaxAC
        Actor.InventoryItem(DestX, DestY).MaxMAC = Actor.EquipItem(SourceIndex).MaxMAC
        Actor.InventoryItem(DestX, DestY).DC = Actor.EquipItem(SourceIndex).DC
        Actor.InventoryItem(DestX, DestY).SC = Actor.EquipItem(SourceIndex).SC
        Actor.InventoryItem(DestX, DestY).MC = Actor.EquipItem(SourceIndex).MC
        Actor.InventoryItem(DestX, DestY).MaxDC = Actor.EquipItem(SourceIndex).MaxDC
        Actor.InventoryItem(DestX, DestY).MaxSC = Actor.EquipItem(SourceIndex).MaxSC
        Actor.InventoryItem(DestX, DestY).MaxMC = Actor.EquipItem(SourceIndex).MaxMC
        Actor.InventoryItem(DestX, DestY).NeededClass = Actor.EquipItem(SourceIndex).NeededClass
        Actor.InventoryItem(DestX, DestY).Accuracy = Actor.EquipItem(SourceIndex).Accuracy
        Actor.InventoryItem(DestX, DestY).LevelReq = Actor.EquipItem(SourceIndex).LevelReq
        Actor.InventoryItem(DestX, DestY).SCReq = Actor.EquipItem(SourceIndex).SCReq
        Actor.InventoryItem(DestX, DestY).MCReq = Actor.EquipItem(SourceIndex).MCReq
        Actor.InventoryItem(DestX, DestY).DCReq = Actor.EquipItem(SourceIndex).DCReq
        Actor.InventoryItem(DestX, DestY).Weight = Actor.EquipItem(SourceIndex).Weight
        Actor.InventoryItem(DestX, DestY).DurabilityMax = Actor.EquipItem(SourceIndex).DurabilityMax
        Actor.InventoryItem(DestX, DestY).Durability = Actor.EquipItem(SourceIndex).Durability
        Actor.InventoryItem(DestX, DestY).Holy = Actor.EquipItem(SourceIndex).Holy
        Actor.InventoryItem(DestX, DestY).MP = Actor.EquipItem(SourceIndex).MP
        Actor.InventoryItem(DestX, DestY).MPRegen = Actor.EquipItem(SourceIndex).MPRegen
        Actor.InventoryItem(DestX, DestY).HP = Actor.EquipItem(SourceIndex).HP
        Actor.InventoryItem(DestX, DestY).HPRegen = Actor.EquipItem(SourceIndex).HPRegen
        Actor.InventoryItem(DestX, DestY).ServerIndex = Actor.EquipItem(SourceIndex).ServerIndex
        Actor.InventoryItem(DestX, DestY).AttackSpeed = Actor.EquipItem(SourceIndex).AttackSpeed
        Actor.InventoryItem(DestX, DestY).HPLeech = Actor.EquipItem(SourceIndex).HPLeech
        Actor.InventoryItem(DestX, DestY).MPLeech = Actor.EquipItem(SourceIndex).MPLeech
        Actor.InventoryItem(DestX, DestY).PoisonEvasion = Actor.EquipItem(SourceIndex).PoisonEvasion
        Actor.InventoryItem(DestX, DestY).MagicEvasion = Actor.EquipItem(SourceIndex).MagicEvasion
        Actor.InventoryItem(DestX, DestY).PoisonRecovery = Actor.EquipItem(SourceIndex).PoisonRecovery
        Actor.InventoryItem(DestX, DestY).Agility = Actor.EquipItem(SourceIndex).Agility
        Actor.InventoryItem(DestX, DestY).BagWeight = Actor.EquipItem(SourceIndex).BagWeight
        Actor.InventoryItem(DestX, DestY).HandsWeight = Actor.EquipItem(SourceIndex).HandsWeight
        Actor.InventoryItem(DestX, DestY).Inten = Actor.EquipItem(SourceIndex).Inten
        'Move the item
        Actor.EquipItem(SourceIndex).Exist = True
        ' The equip slot, just marked filled, now takes the saved inventory item field by field.
        Actor.EquipItem(SourceIndex).Look = Actor.TempItem.Look
        Actor.EquipItem(SourceIndex).Name = Actor.TempItem.Name 'Name Of item
        Actor.EquipItem(SourceIndex).Type = Actor.TempItem.Type
        Actor.EquipItem(SourceIndex).Luck = Actor.TempItem.Luck
        Actor.EquipItem(SourceIndex).Shape = Actor.TempItem.Shape
        Actor.EquipItem(SourceIndex).AC = Actor.TempItem.AC
        Actor.EquipItem(SourceIndex).MAC = Actor.TempItem.MAC
        Actor.EquipItem(SourceIndex).MaxAC = Actor.TempItem.MaxAC
        Actor.EquipItem(SourceIndex).MaxMAC = Actor.TempItem.MaxMAC
        Actor.EquipItem(SourceIndex).DC = Actor.TempItem.DC
        Actor.EquipItem(SourceIndex).SC = Actor.TempItem.SC
        Actor.EquipItem(SourceIndex).MC = Actor.TempItem.MC
        Actor.EquipItem(SourceIndex).MaxDC = Actor.TempItem.MaxDC
        Actor.EquipItem(SourceIndex).MaxSC = Actor.TempItem.MaxSC
        Actor.EquipItem(SourceIndex).MaxMC = Actor.TempItem.MaxMC
        Actor.EquipItem(SourceIndex).NeededClass = Actor.TempItem.NeededClass
        Actor.EquipItem(SourceIndex).Accuracy = Actor.TempItem.Accuracy
        Actor.EquipItem(SourceIndex).LevelReq = Actor.TempItem.LevelReq
        Actor.EquipItem(SourceIndex).SCReq = Actor.TempItem.SCReq
        Actor.EquipItem(SourceIndex).MCReq = Actor.TempItem.MCReq
        Actor.EquipItem(SourceIndex).DCReq = Actor.TempItem.DCReq
        Actor.EquipItem(SourceIndex).Weight = Actor.TempItem.Weight
        Actor.EquipItem(SourceIndex).DurabilityMax = Actor.TempItem.DurabilityMax
        Actor.EquipItem(SourceIndex).Durability = Actor.TempItem.Durability
        Actor.EquipItem(SourceIndex).Holy = Actor.TempItem.Holy
        Actor.EquipItem(SourceIndex).MP = Actor.TempItem.MP
        Actor.EquipItem(SourceIndex).MPRegen = Actor.TempItem.MPRegen
        Actor.EquipItem(SourceIndex).HP = Actor.TempItem.HP
        Actor.EquipItem(SourceIndex).HPRegen = Actor.TempItem.HPRegen
        Actor.EquipItem(SourceIndex).ServerIndex = Actor.TempItem.ServerIndex
        Actor.EquipItem(SourceIndex).AttackSpeed = Actor.TempItem.AttackSpeed
        Actor.EquipItem(SourceIndex).HPLeech = Actor.TempItem.HPLeech
        Actor.EquipItem(SourceIndex).MPLeech = Actor.TempItem.MPLeech
        Actor.EquipItem(SourceIndex).PoisonEvasion = Actor.TempItem.PoisonEvasion
        Actor.EquipItem(SourceIndex).MagicEvasion = Actor.TempItem.MagicEvasion
        Actor.EquipItem(SourceIndex).PoisonRecovery = Actor.TempItem.PoisonRecovery
        Actor.EquipItem(SourceIndex).Agility = Actor.TempItem.Agility
        Actor.EquipItem(SourceIndex).BagWeight = Actor.TempItem.BagWeight
        Actor.EquipItem(SourceIndex).HandsWeight = Actor.TempItem.HandsWeight
        Actor.EquipItem(SourceIndex).Inten = Actor.TempItem.Inten
        ' The recount follows because the inventory cell may have changed between filled and
        ' empty.
        CountInventory()
    End Sub

    ''' <summary>
    ''' Clears the first slot whose item carries the given server index, searching the inventory,
    ''' then the belt, then the equip slots, and posts a chat line. Only Exist is cleared, and the
    ''' other fields stay until they are written over. If no slot matches, nothing changes and no
    ''' chat line is posted. Only the inventory branch calls CountInventory.
    ''' </summary>
    Public Sub RemoveItem(ByVal ItemServerIndex As Integer)
        'remove item from inventory, belt, equip
        Dim inv As Short

        'Remove Inventory Item
        For X As Short = 0 To 5
            ' The grid is scanned column by column (X 0 to 5, each with rows 0 to 7). If the same
            ' server index appears in two cells, only the one in the lowest column, then lowest
            ' row, is cleared.
            For inv = 0 To 7
                ' Both conditions are required, so an empty cell that still holds a matching
                ' ServerIndex from an earlier item is passed over.
                If Actor.InventoryItem(X, inv).Exist = True And Actor.InventoryItem(X, inv).ServerIndex = ItemServerIndex Then
                    'Found item
                    Actor.InventoryItem(X, inv).Exist = False
                    ' CountInventory is called only on this path, because the belt and equip
                    ' removals below leave the grid unchanged.
                    CountInventory()
                    AddChat("Item Removed, " & ItemServerIndex, ChatColours.Green, -1)
                    ' Exit Sub stops after the first match. A server index present both in the
                    ' inventory and on the belt removes only the inventory copy.
                    Exit Sub
                End If
            Next inv
        Next X
        'Remove Belt Item
        For X As Short = 0 To 7
            ' The belt is checked only when no inventory cell matched, and slots are tried from 0
            ' to 7.
            If Actor.BeltItem(X).Exist = True And Actor.BeltItem(X).ServerIndex = ItemServerIndex Then
                'Found item
                Actor.BeltItem(X).Exist = False
                AddChat("Item Removed, " & ItemServerIndex, ChatColours.Green, -1)
                Exit Sub
            End If
        Next
        'REMOVE EQUIP ITEM
        For X As Short = 0 To 13
            ' All fourteen equip indexes, 0 to 13, are searched, and Exit For leaves after the
            ' first match.
            If Actor.EquipItem(X).Exist = True And Actor.EquipItem(X).ServerIndex = ItemServerIndex Then
                'Found item
                Actor.EquipItem(X).Exist = False
                AddChat("Item Removed, " & ItemServerIndex, ChatColours.Green, -1)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts an item sent by the server into the first empty inventory cell, then recounts. The
    ''' arguments are positional, so their order must match the caller's: the MC pair comes before
    ''' the SC pair, Durability before DurabilityMax, and PoisonEvasion through HandsWeight come
    ''' after Inten. There is no check for an item already holding this ServerIndex, so a repeated
    ''' add fills a second cell. If all 48 cells are occupied, the item is not stored and no cell
    ''' is changed.
    ''' </summary>
    Public Sub AddInventoryItem(ByVal Look As Integer, ByVal ServerIndex As Integer, ByVal Name As String, ByVal ItemType As Short, ByVal Shape As Short, ByVal MinAC As Short, ByVal MaxAC As Short, ByVal MinMAC As Short, ByVal MaxMAC As Short, ByVal MinDC As Short, ByVal MaxDC As Short, ByVal MinMC As Short, ByVal MaxMC As Short, ByVal MinSC As Short, ByVal MaxSC As Short, ByVal Luck As Short, ByVal NeededClass As Short, ByVal Accuracy As Short, ByVal LevelReq As Short, ByVal SCReq As Short, ByVal MCReq As Short, ByVal DCReq As Short, ByVal Weight As Short, ByVal Durability As Integer, ByVal DurabilityMax As Integer, ByVal Holy As Short, ByVal MP As Short, ByVal MPRegen As Short, ByVal HP As Short, ByVal HPRegen As Short, ByVal AttackSpeed As Short, ByVal HPLeech As Short, ByVal MPLeech As Short, ByVal Agility As Short, ByVal BagWeight As Short, ByVal Inten As Short, ByVal PoisonEvasion As Short, ByVal MagicEvasion As Short, ByVal PoisonRecovery As Short, ByVal HandsWeight As Short)
        'add item into inventory
        Dim EmptySlotX As Short, EmptySlotY As Short
        'check for free slot
        For Y As Short = 0 To 7
            ' The search runs row by row (Y outer, X inner), so items fill row 0 from left to
            ' right before row 1. The draw and remove loops go column first, but that changes only
            ' the order of visits, not which cells they find.
            For X As Short = 0 To 5
                If Actor.InventoryItem(X, Y).Exist = False Then
                    'This slot is empty, add item to it
                    EmptySlotX = X
                    EmptySlotY = Y
                    'Exit loop
                    Y = 8
                    ' Together with Y = 8, this ends both loops: Next raises X to 6, past its
                    ' limit of 5, then Next Y raises Y to 9, past 7. The first empty cell found is
                    ' kept.
                    X = 5
                End If
            Next
        Next Y
        ' EmptySlotX and EmptySlotY start at 0. When no empty cell was found they still name (0,
        ' 0), which is then filled, so the sub exits. When the loop did find a cell, including (0,
        ' 0) itself, that cell is empty and the add goes ahead.
        If Actor.InventoryItem(EmptySlotX, EmptySlotY).Exist = True Then Exit Sub
        'add item to free slot
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Exist = True
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Look = Look
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Name = Name
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Type = ItemType
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Luck = Luck
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Shape = Shape
        ' The Min values from the server go into the plain AC, MAC, DC, SC and MC fields, and the
        ' Max values go into the Max fields.
        Actor.InventoryItem(EmptySlotX, EmptySlotY).AC = MinAC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MAC = MinMAC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MaxAC = MaxAC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MaxMAC = MaxMAC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).DC = MinDC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).SC = MinSC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MC = MinMC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MaxDC = MaxDC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MaxSC = MaxSC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MaxMC = MaxMC
        Actor.InventoryItem(EmptySlotX, EmptySlotY).NeededClass = NeededClass
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Accuracy = Accuracy
        Actor.InventoryItem(EmptySlotX, EmptySlotY).LevelReq = LevelReq
        Actor.InventoryItem(EmptySlotX, EmptySlotY).SCReq = SCReq
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MCReq = MCReq
        Actor.InventoryItem(EmptySlotX, EmptySlotY).DCReq = DCReq
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Weight = Weight
        Actor.InventoryItem(EmptySlotX, EmptySlotY).DurabilityMax = DurabilityMax
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Durability = Durability
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Holy = Holy
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MP = MP
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MPRegen = MPRegen
        Actor.InventoryItem(EmptySlotX, EmptySlotY).HP = HP
        Actor.InventoryItem(EmptySlotX, EmptySlotY).HPRegen = HPRegen
        Actor.InventoryItem(EmptySlotX, EmptySlotY).ServerIndex = ServerIndex
        Actor.InventoryItem(EmptySlotX, EmptySlotY).AttackSpeed = AttackSpeed
        Actor.InventoryItem(EmptySlotX, EmptySlotY).HPLeech = HPLeech
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MPLeech = MPLeech
        Actor.InventoryItem(EmptySlotX, EmptySlotY).PoisonEvasion = PoisonEvasion
        Actor.InventoryItem(EmptySlotX, EmptySlotY).MagicEvasion = MagicEvasion
        Actor.InventoryItem(EmptySlotX, EmptySlotY).PoisonRecovery = PoisonRecovery
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Agility = Agility
        Actor.InventoryItem(EmptySlotX, EmptySlotY).BagWeight = BagWeight
        Actor.InventoryItem(EmptySlotX, EmptySlotY).HandsWeight = HandsWeight
        Actor.InventoryItem(EmptySlotX, EmptySlotY).Inten = Inten
        ' The chat line and the recount run only when an item was actually stored.
        AddChat("Inventory Item added, " & ServerIndex, ChatColours.Green, -1)
        CountInventory()
    End Sub

    ''' <summary>
    ''' Writes an item sent by the server straight into equip slot SlotIndex, replacing whatever was
    ''' there. It does not check the item's Type or whether the slot was filled. The argument order
    ''' matches AddInventoryItem, with the MC pair before SC and Durability before DurabilityMax.
    ''' Unlike the inventory add, it does no recount.
    ''' </summary>
    Public Sub AddEquipItem(ByVal SlotIndex As Short, ByVal Look As Integer, ByVal ServerIndex As Integer, ByVal Name As String, ByVal ItemType As Short, ByVal Shape As Short, ByVal MinAC As Short, ByVal MaxAC As Short, ByVal MinMAC As Short, ByVal MaxMAC As Short, ByVal MinDC As Short, ByVal MaxDC As Short, ByVal MinMC As Short, ByVal MaxMC As Short, ByVal MinSC As Short, ByVal MaxSC As Short, ByVal Luck As Short, ByVal NeededClass As Short, ByVal Accuracy As Short, ByVal LevelReq As Short, ByVal SCReq As Short, ByVal MCReq As Short, ByVal DCReq As Short, ByVal Weight As Short, ByVal Durability As Integer, ByVal DurabilityMax As Integer, ByVal Holy As Short, ByVal MP As Short, ByVal MPRegen As Short, ByVal HP As Short, ByVal HPRegen As Short, ByVal AttackSpeed As Short, ByVal HPLeech As Short, ByVal MPLeech As Short, ByVal Agility As Short, ByVal BagWeight As Short, ByVal Inten As Short, ByVal PoisonEvasion As Short, ByVal MagicEvasion As Short, ByVal PoisonRecovery As Short, ByVal HandsWeight As Short)
        'add item to equiptment
        'add free slot
        Actor.EquipItem(SlotIndex).Exist = True
        Actor.EquipItem(SlotIndex).Look = Look
        Actor.EquipItem(SlotIndex).Name = Name
        Actor.EquipItem(SlotIndex).Type = ItemType
        Actor.EquipItem(SlotIndex).Luck = Luck
        Actor.EquipItem(SlotIndex).Shape = Shape
        ' As in AddInventoryItem, each Min value goes into the field without the Max prefix.
        Actor.EquipItem(SlotIndex).AC = MinAC
        Actor.EquipItem(SlotIndex).MAC = MinMAC
        Actor.EquipItem(SlotIndex).MaxAC = MaxAC
        Actor.EquipItem(SlotIndex).MaxMAC = MaxMAC
        Actor.EquipItem(SlotIndex).DC = MinDC
        Actor.EquipItem(SlotIndex).SC = MinSC
        Actor.EquipItem(SlotIndex).MC = MinMC
        Actor.EquipItem(SlotIndex).MaxDC = MaxDC
        Actor.EquipItem(SlotIndex).MaxSC = MaxSC
        Actor.EquipItem(SlotIndex).MaxMC = MaxMC
        Actor.EquipItem(SlotIndex).NeededClass = NeededClass
        Actor.EquipItem(SlotIndex).Accuracy = Accuracy
        Actor.EquipItem(SlotIndex).LevelReq = LevelReq
        Actor.EquipItem(SlotIndex).SCReq = SCReq
        Actor.EquipItem(SlotIndex).MCReq = MCReq
        Actor.EquipItem(SlotIndex).DCReq = DCReq
        Actor.EquipItem(SlotIndex).Weight = Weight
        Actor.EquipItem(SlotIndex).DurabilityMax = DurabilityMax
        Actor.EquipItem(SlotIndex).Durability = Durability
        Actor.EquipItem(SlotIndex).Holy = Holy
        Actor.EquipItem(SlotIndex).MP = MP
        Actor.EquipItem(SlotIndex).MPRegen = MPRegen
        Actor.EquipItem(SlotIndex).HP = HP
        Actor.EquipItem(SlotIndex).HPRegen = HPRegen
        Actor.EquipItem(SlotIndex).ServerIndex = ServerIndex
        Actor.EquipItem(SlotIndex).AttackSpeed = AttackSpeed
        Actor.EquipItem(SlotIndex).HPLeech = HPLeech
        Actor.EquipItem(SlotIndex).MPLeech = MPLeech
        Actor.EquipItem(SlotIndex).PoisonEvasion = PoisonEvasion
        Actor.EquipItem(SlotIndex).MagicEvasion = MagicEvasion
        Actor.EquipItem(SlotIndex).PoisonRecovery = PoisonRecovery
        Actor.EquipItem(SlotIndex).Agility = Agility
        Actor.EquipItem(SlotIndex).BagWeight = BagWeight
        Actor.EquipItem(SlotIndex).HandsWeight = HandsWeight
        Actor.EquipItem(SlotIndex).Inten = Inten
        ' The chat line reports the server index, whether the slot was empty before or not.
        AddChat("Equip Item added, " & ServerIndex, ChatColours.Green, -1)
    End Sub

    ''' <summary>
    ''' Handles a drag onto or off the equip panel. The three target values are stored first, for
    ''' every TypeOfMove, so a later RemoveEquipItem or one-argument AddEquipItem uses the cell or
    ''' slot from the most recent request. TypeOfMove 0 checks the held inventory item's Type
    ''' against the target slot before calling PutOnItem. 1 calls PutOnItem with no check, 2 calls
    ''' TakeOffItem, and any other value only stores the targets.
    ''' </summary>
    Public Sub RequestItemMove(ByVal TypeOfMove As Integer, ByVal ItemServerIndex As Integer, ByVal ItemServerIndex2 As Integer, ByVal EmptySlot As Boolean, ByVal EmptySlotEquipIndex As Short, ByVal EmptySlotInventoryX As Short, ByVal EmptySlotInventoryY As Short)
        'remove item to inventory
        NewSlotX = EmptySlotInventoryX
        ' RemoveEquipItem reads NewSlotX and NewSlotY as the inventory cell that receives an
        ' unequipped item.
        NewSlotY = EmptySlotInventoryY
        ' The one-argument AddEquipItem reads NewSlotIndex as the equip slot that receives the
        ' held inventory item.
        NewSlotIndex = EmptySlotEquipIndex

        ' The Type is read from the held inventory cell (HoldingItemX, HoldingItemY), not looked
        ' up from ItemServerIndex, so the check applies to the item in the held cell. The accepted
        ' pairs are: slot 0 Type 8, 1 Type 13, 2 and 6 Type 9, 3 and 5 Type 10, 4 Type 18, 7 Type
        ' 12, 8 Type 20, 9 Type 19, 10 Type 11, 11 Type 6, 12 Type 5, 13 Type 7.
        If TypeOfMove = 0 Then
            ' CanWearItem starts False on each call and turns True only for a matching slot and
            ' Type pair.
            Dim CanWearItem As Boolean
            'Request move item to free equip slot
            'Verify Place
            If NewSlotIndex = 0 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 8 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 1 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 13 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 2 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 9 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 3 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 10 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 4 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 18 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 5 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 10 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 6 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 9 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 7 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 12 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 8 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 20 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 9 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 19 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 10 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 11 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 11 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 6 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 12 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 5 Then
                CanWearItem = True
            ElseIf NewSlotIndex = 13 And Actor.InventoryItem(HoldingItemX, HoldingItemY).Type = 7 Then
                CanWearItem = True
            End If

            ' A held Type 9 item dropped on slot 6 passes. The same item dropped on slot 7 leaves
            ' CanWearItem False, and nothing more happens, with no message.
            If CanWearItem = True Then
                'Put on item
                PutOnItem(ItemServerIndex, EmptySlotEquipIndex)
            End If
        ElseIf TypeOfMove = 1 Then
            'Put belt item in equip
            'Only able to put it on if you can actually wear it, so this should be set up when the belt item is added
            PutOnItem(ItemServerIndex, EmptySlotEquipIndex)
        ElseIf TypeOfMove = 2 Then
            'take off item
            TakeOffItem(ItemServerIndex)
        End If
    End Sub

    ''' <summary>
    ''' Finishes an unequip for the given item ID. If the held equip slot HoldingItemIndex carries
    ''' that server index, the hold is dropped and the slot is swapped into the inventory cell
    ''' stored by the last RequestItemMove. A non-matching ID only posts the chat line. ItemID is
    ''' declared without a type, so it is an Object, and the comparison uses VB's late-bound rules.
    ''' </summary>
    Public Sub RemoveEquipItem(ByVal ItemID)
        'Remove item from equip
        AddChat("Equip Item Removed, " & ItemID, ChatColours.Green, -1)
        ' Only the held slot is checked, so the ID must belong to the item currently picked up
        ' from the equip panel for anything to move.
        If Actor.EquipItem(HoldingItemIndex).ServerIndex = ItemID Then
            ' HoldingItem is cleared before the swap. The cursor image then stops drawing, and the
            ' hide test in the equip draw methods no longer applies to this slot.
            HoldingItem = False
            'set equip to inventory here
            SwopEquipItemToInventorySlot(HoldingItemIndex, NewSlotX, NewSlotY)
        End If
    End Sub

    ''' <summary>
    ''' Finishes an equip. If the held inventory cell carries the server index ItemID, the hold is
    ''' dropped and the cell is swapped into equip slot NewSlotIndex, as stored by the last
    ''' RequestItemMove. This overload takes a single untyped argument, which sets it apart from the
    ''' many-argument AddEquipItem above.
    ''' </summary>
    Public Sub AddEquipItem(ByVal ItemID)
        'Add item to equip
        AddChat("Equip Item Added, " & ItemID, ChatColours.Green, -1)
        ' The check uses HoldingItemX and HoldingItemY, so the ID is matched only against the
        ' picked-up inventory item and is not searched for across the grid; a mismatch leaves
        ' every slot and the hold as they were.
        If Actor.InventoryItem(HoldingItemX, HoldingItemY).ServerIndex = ItemID Then
            'Item belongs to this slot
            HoldingItem = False
            'set inventory to equip here
            SwopInventoryItemToEquipSlot(NewSlotIndex, HoldingItemX, HoldingItemY)
        End If
    End Sub

End Module
