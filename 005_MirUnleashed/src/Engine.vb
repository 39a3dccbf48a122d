' Runs the game's frame loop and holds the helpers that it and the interface lean on. Each frame
' first paints a light map into AlphaSurface: an ambient clear colour chosen from the actor's
' state and MapLight, then additive light textures from the Light* arrays. It then draws the scene
' to GameSurface, multiplies it by AlphaTexture in DrawFogScene, overlays the GUI and presents.
' Item tooltip builders fill the seven TextOverlayText slots, first empty slot first, so the order
' in which they are called sets the line order. Other helpers map server indexes to local ones,
' find the tile in front of the actor for collision tests, keep per-tile unit counts, track lights
' by slot, and create the fonts and blend states that drawing uses.
Imports Microsoft.DirectX

Module Engine
    ''' <summary>
    ''' ShowMessage turns each style into an InfoBoxButtons count: OkOnly gives 1, OkCancel gives 2
    ''' and YesOrNo gives 3.
    ''' </summary>
    Enum MessageStyle
        OkOnly = 0
        OkCancel = 1
        YesOrNo = 2
    End Enum
    ''' <summary>
    ''' Zeroes HP and MP and sets GhostForm, which GameLoop reads every frame to clear the light map
    ''' with a blue tint instead of the MapLight ambient colour. It also hides GUI panels 9 to 11.
    ''' The actor's name is overwritten, and nothing here restores it.
    ''' </summary>
    Public Sub SetGhostForm()
        Actor.Name = "Ghost Form"
        Actor.HP = 0
        Actor.MP = 0
        Actor.GhostForm = True
        AddChat("You have entered Ghost Form. You must now", ChatColours.White, -1)
        AddChat("locate your body in order to revive.", ChatColours.White, -1)
        AddChat("Body Location: Bichon Province - Cords: 100, 100", ChatColours.Orange, -1)
        GUI(9).Visible = False
        GUI(10).Visible = False
        GUI(11).Visible = False
    End Sub
    ''' <summary>
    ''' Loads the weapon texture into slot 2 only on the first call. WeaponTextureLoaded(2) is set
    ''' before the load, so a repeated call never loads it twice.
    ''' </summary>
    Public Sub LoadLibraries()
        If WeaponTextureLoaded(2) = False Then
            WeaponTextureLoaded(2) = True
            WeaponTexture(2) = LoadTextureFromFile("Weapon.gil", 0, 19, 0, True)
        End If
    End Sub
    ''' <summary>
    ''' Sets Running, does one-time setup, then loops until something clears Running, after which
    ''' Terminate runs. Setup needs D3D to exist already: LoadFonts and both Direct3D.Line objects
    ''' are built on it, and DrawLine and DrawBox rely on TempLine and TempBox being created here.
    ''' </summary>
    Public Sub GameLoop()
        Running = True
        LoadFonts()
        TempLine = New Direct3D.Line(D3D)
        TempBox = New Direct3D.Line(D3D)
        LoadLibraries()
        ' Multisample antialiasing is turned on for every PresentMode except 0 and 4.
        If PresentMode <> 0 And PresentMode <> 4 Then
            D3D.RenderState.MultiSampleAntiAlias = True
        End If
        Do While Running
            ' A map load requested through StackLoadMap runs here, at the start of a frame before
            ' any drawing. The flag is cleared first, so each request loads the map once.
            If StackLoadMap Then
                StackLoadMap = False
                LoadMap()
            End If
            CheckSound()
            CheckMusic()
            ' First pass builds the light map. AlphaSurface is cleared to an ambient colour and
            ' DrawFog then adds light textures on top with additive blending, so the clear colour
            ' is what unlit areas keep.
            D3D.SetRenderTarget(0, AlphaSurface)
            ' Alive or in ghost form picks a colour here; dead and not a ghost falls through to
            ' the dark red clear below. Ghost form is tested first, so a ghost ignores MapLight.
            If Actor.IsDead = False Or Actor.GhostForm Then
                If Actor.GhostForm Then
                    FogColour = Color.FromArgb(0, 0, 250, 80)
                    D3D.Clear(Direct3D.ClearFlags.Target, Color.FromArgb(255, 0, 120, 240), 0, 0)
                Else
                    ' MapLight 0 to 4 choose both the ambient clear colour and FogColour, which
                    ' tints every light drawn in DrawFog; only MapLight 2 gives the lights a
                    ' coloured tint. A MapLight outside 0 to 4 leaves AlphaSurface uncleared and
                    ' FogColour unchanged this frame.
                    If Actor.MapLight = 0 Then
                        FogColour = Color.White
                        D3D.Clear(Direct3D.ClearFlags.Target, Color.FromArgb(0, 0, 0), 0, 0)
                    ElseIf Actor.MapLight = 1 Then
                        FogColour = Color.White
                        D3D.Clear(Direct3D.ClearFlags.Target, Color.FromArgb(255, 40, 40, 40), 0, 0)
                    ElseIf Actor.MapLight = 2 Then
                        FogColour = Color.FromArgb(255, 255, 150, 80)
                        D3D.Clear(Direct3D.ClearFlags.Target, Color.FromArgb(255, 50, 50, 50), 0, 0)
                    ElseIf Actor.MapLight = 3 Then
                        FogColour = Color.White
                        D3D.Clear(Direct3D.ClearFlags.Target, Color.White, 0, 0)
                    ElseIf Actor.MapLight = 4 Then
                        FogColour = Color.White
                        D3D.Clear(Direct3D.ClearFlags.Target, Color.FromArgb(255, 15, 15, 15), 0, 0)
                    End If
                End If
            Else
                ' When dead without ghost form, FogColour and the clear share this dark red, so
                ' any light drawn over it carries the same tint.
                FogColour = Color.FromArgb(1, 100, 0, 0)
                D3D.Clear(Direct3D.ClearFlags.Target, FogColour, 0, 0)
            End If
            ' Lights are drawn in their own scene and sprite batch so that the light map is
            ' finished before the render target switches to GameSurface.
            D3D.BeginScene()
            GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
            DrawFog()
            GameSprite.End()
            D3D.EndScene()
            ' Second pass builds the visible frame. GameSurface is cleared to black, DrawGame
            ' draws the scene and overlay, and CheckTimers runs inside the same scene, once per
            ' frame, before Present shows the result.
            D3D.SetRenderTarget(0, GameSurface)
            D3D.Clear(Direct3D.ClearFlags.Target, Color.FromArgb(0, 0, 0), 0, 0)
            D3D.BeginScene()
            'Process Since last frame
            DrawGame()
            CheckTimers()
            D3D.EndScene()
            D3D.Present()
            ' DoEvents lets the form handle input and window messages between frames; without it
            ' the window would not respond while the loop runs.
            Application.DoEvents()
        Loop
        ' Reached only after Running becomes False.
        Terminate()
    End Sub
    ''' <summary>
    ''' Runs once the game loop ends: releases the connection, the sound device and the Direct3D
    ''' device, then ends the program.
    ''' </summary>
    Public Sub Terminate()
        ' Called from the end of GameLoop, after the last frame has been presented.
        Socket.Disconnect()
        If DS IsNot Nothing Then DS.Dispose()
        If D3D IsNot Nothing Then D3D.Dispose()
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Shared pattern for every AddInventoryItem* and AddEquipItem* single-stat builder. If the
    ''' stat is nonzero, it scans TextOverlayText from slot 0, writes its line into the first slot
    ''' holding an empty string, and stops. Only slots 0 to 6 are checked, so if all seven are taken
    ''' the line is dropped. For example, with slots 0 and 1 filled, Agility 3 writes "Agility: 3"
    ''' to slot 2. Inventory variants read the item at InventoryX, InventoryY, which must be set
    ''' before the call.
    ''' </summary>
    Public Sub AddInventoryItemAgility()
        If Actor.InventoryItem(InventoryX, InventoryY).Agility <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Agility: " & Actor.InventoryItem(InventoryX, InventoryY).Agility
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' MagicEvasion is shown under the label "Magic Resistance", followed by a percent sign.
    ''' </summary>
    Public Sub AddInventoryItemMagicEvasion()
        If Actor.InventoryItem(InventoryX, InventoryY).MagicEvasion <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Magic Resistance: " & Actor.InventoryItem(InventoryX, InventoryY).MagicEvasion & "%"
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Same slot search as the Agility builder; a zero AttackSpeed adds no line.
    ''' </summary>
    Public Sub AddInventoryItemAttackSpeed()
        If Actor.InventoryItem(InventoryX, InventoryY).AttackSpeed <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Attack Speed: " & Actor.InventoryItem(InventoryX, InventoryY).AttackSpeed
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddInventoryItemAccuracy()
        If Actor.InventoryItem(InventoryX, InventoryY).Accuracy <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Accuracy: " & Actor.InventoryItem(InventoryX, InventoryY).Accuracy
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' HP here is the item's stat bonus. The amount healed by a potion comes from AC instead; see
    ''' AddInventoryItemPotionHP.
    ''' </summary>
    Public Sub AddInventoryItemHP()
        If Actor.InventoryItem(InventoryX, InventoryY).HP <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "HP: " & Actor.InventoryItem(InventoryX, InventoryY).HP
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddInventoryItemMP()
        If Actor.InventoryItem(InventoryX, InventoryY).MP <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "MP: " & Actor.InventoryItem(InventoryX, InventoryY).MP
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddInventoryItemHoly()
        If Actor.InventoryItem(InventoryX, InventoryY).Holy <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Holy: " & Actor.InventoryItem(InventoryX, InventoryY).Holy
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' For items of Type 2 the AC field carries the HP restored, so this line appears only when the
    ''' item is Type 2 and AC is nonzero. Example: a Type 2 item with AC 50 writes "HP Recovered:
    ''' 50".
    ''' </summary>
    Public Sub AddInventoryItemPotionHP()
        If Actor.InventoryItem(InventoryX, InventoryY).AC <> 0 And Actor.InventoryItem(InventoryX, InventoryY).Type = 2 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" And Actor.InventoryItem(InventoryX, InventoryY).Type = 2 Then
                    TextOverlayText(A) = "HP Recovered: " & Actor.InventoryItem(InventoryX, InventoryY).AC
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Same as the HP potion line, but reads MAC as the MP restored.
    ''' </summary>
    Public Sub AddInventoryItemPotionMP()
        If Actor.InventoryItem(InventoryX, InventoryY).MAC <> 0 And Actor.InventoryItem(InventoryX, InventoryY).Type = 2 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "MP Recovered: " & Actor.InventoryItem(InventoryX, InventoryY).MAC
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' HPRegen is shown as a percentage, for example 5 gives "HP Recovery: 5%".
    ''' </summary>
    Public Sub AddInventoryItemHPRecovery()
        If Actor.InventoryItem(InventoryX, InventoryY).HPRegen <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "HP Recovery: " & Actor.InventoryItem(InventoryX, InventoryY).HPRegen & "%"
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddInventoryItemMPRecovery()
        If Actor.InventoryItem(InventoryX, InventoryY).MPRegen <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "MP Recovery: " & Actor.InventoryItem(InventoryX, InventoryY).MPRegen & "%"
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Same slot search as the other single-stat builders, reading Luck.
    ''' </summary>
    Public Sub AddInventoryItemLuck()
        If Actor.InventoryItem(InventoryX, InventoryY).Luck <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Luck: " & Actor.InventoryItem(InventoryX, InventoryY).Luck
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Equip variants read Actor.EquipItem(EquipSelectIndex) instead of the inventory grid, so
    ''' EquipSelectIndex must be set to the slot being described before the call.
    ''' </summary>
    Public Sub AddEquipItemLuck()
        If Actor.EquipItem(EquipSelectIndex).Luck <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Luck: " & Actor.EquipItem(EquipSelectIndex).Luck
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemAccuracy()
        If Actor.EquipItem(EquipSelectIndex).Accuracy <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Accuracy: " & Actor.EquipItem(EquipSelectIndex).Accuracy
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemHP()
        If Actor.EquipItem(EquipSelectIndex).HP <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "HP: " & Actor.EquipItem(EquipSelectIndex).HP
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemMP()
        If Actor.EquipItem(EquipSelectIndex).MP <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "MP: " & Actor.EquipItem(EquipSelectIndex).MP
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' For an equipped Type 2 item, AC is shown as HP Recovered, as for inventory potions.
    ''' </summary>
    Public Sub AddEquipItemPotionHP()
        If Actor.EquipItem(EquipSelectIndex).AC <> 0 And Actor.EquipItem(EquipSelectIndex).Type = 2 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "HP Recovered: " & Actor.EquipItem(EquipSelectIndex).AC
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemPotionMP()
        If Actor.EquipItem(EquipSelectIndex).MAC <> 0 And Actor.EquipItem(EquipSelectIndex).Type = 2 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "MP Recovered: " & Actor.EquipItem(EquipSelectIndex).MAC
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemHoly()
        If Actor.EquipItem(EquipSelectIndex).Holy <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Holy: " & Actor.EquipItem(EquipSelectIndex).Holy
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemHPRecovery()
        If Actor.EquipItem(EquipSelectIndex).HPRegen <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "HP Recovery: " & Actor.EquipItem(EquipSelectIndex).HPRegen & "%"
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemMPRecovery()
        If Actor.EquipItem(EquipSelectIndex).MPRegen <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "MP Recovery: " & Actor.EquipItem(EquipSelectIndex).MPRegen & "%"
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemAttackSpeed()
        If Actor.EquipItem(EquipSelectIndex).AttackSpeed <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Attack Speed: " & Actor.EquipItem(EquipSelectIndex).AttackSpeed
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemAgility()
        If Actor.EquipItem(EquipSelectIndex).Agility <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Agility: " & Actor.EquipItem(EquipSelectIndex).Agility
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Like the inventory version, MagicEvasion is labelled "Magic Resistance" with a percent sign.
    ''' </summary>
    Public Sub AddEquipItemMagicEvasion()
        If Actor.EquipItem(EquipSelectIndex).MagicEvasion <> 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    TextOverlayText(A) = "Magic Resistance: " & Actor.EquipItem(EquipSelectIndex).MagicEvasion & "%"
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Builds one line that joins each nonzero requirement (level, DC, MC, SC), each followed by
    ''' two spaces, and puts it in the first empty slot. For example, LevelReq 22 and SCReq 5 give
    ''' "Required Level: 22  Required SC: 5  ". There is no outer nonzero test: with no requirements
    ''' the slot receives B still holding Nothing, which VB compares equal to "", so the next
    ''' builder can take that slot.
    ''' </summary>
    Public Sub AddInventoryItemReq()
        Dim A As Short = 0
        Dim B As String
        Do
            If TextOverlayText(A) = "" Then
                If Actor.InventoryItem(InventoryX, InventoryY).LevelReq <> 0 Then
                    B = B & "Required Level: " & Actor.InventoryItem(InventoryX, InventoryY).LevelReq & "  "
                End If
                If Actor.InventoryItem(InventoryX, InventoryY).DCReq <> 0 Then
                    B = B & "Required DC: " & Actor.InventoryItem(InventoryX, InventoryY).DCReq & "  "
                End If
                If Actor.InventoryItem(InventoryX, InventoryY).MCReq <> 0 Then
                    B = B & "Required MC: " & Actor.InventoryItem(InventoryX, InventoryY).MCReq & "  "
                End If
                If Actor.InventoryItem(InventoryX, InventoryY).SCReq <> 0 Then
                    B = B & "Required SC: " & Actor.InventoryItem(InventoryX, InventoryY).SCReq & "  "
                End If
                TextOverlayText(A) = B
                Exit Do
            Else
                A = A + 1
            End If
        Loop While A <= 6
    End Sub
    ''' <summary>
    ''' Equipment counterpart of AddInventoryItemReq, reading EquipItem(EquipSelectIndex).
    ''' </summary>
    Public Sub AddEquipItemReq()
        Dim A As Short = 0
        Dim B As String
        Do
            If TextOverlayText(A) = "" Then
                If Actor.EquipItem(EquipSelectIndex).LevelReq <> 0 Then
                    B = B & "Required Level: " & Actor.EquipItem(EquipSelectIndex).LevelReq & "  "
                End If
                If Actor.EquipItem(EquipSelectIndex).DCReq <> 0 Then
                    B = B & "Required DC: " & Actor.EquipItem(EquipSelectIndex).DCReq & "  "
                End If
                If Actor.EquipItem(EquipSelectIndex).MCReq <> 0 Then
                    B = B & "Required MC: " & Actor.EquipItem(EquipSelectIndex).MCReq & "  "
                End If
                If Actor.EquipItem(EquipSelectIndex).SCReq <> 0 Then
                    B = B & "Required SC: " & Actor.EquipItem(EquipSelectIndex).SCReq & "  "
                End If
                TextOverlayText(A) = B
                Exit Do
            Else
                A = A + 1
            End If
        Loop While A <= 6
    End Sub
    ''' <summary>
    ''' Puts weight and durability on one line. Durability appears only when DurabilityMax is
    ''' nonzero and shows current over maximum; for example, 12 and 15 give "Durability: 12/15  ".
    ''' </summary>
    Public Sub AddInventoryItemWeightDura()
        Dim A As Short = 0
        Dim B As String
        Do
            If TextOverlayText(A) = "" Then
                If Actor.InventoryItem(InventoryX, InventoryY).Weight <> 0 Then
                    B = B & "Weight: " & Actor.InventoryItem(InventoryX, InventoryY).Weight & "  "
                End If
                If Actor.InventoryItem(InventoryX, InventoryY).DurabilityMax <> 0 Then
                    B = B & "Durability: " & Actor.InventoryItem(InventoryX, InventoryY).Durability & "/" & Actor.InventoryItem(InventoryX, InventoryY).DurabilityMax & "  "
                End If
                TextOverlayText(A) = B
                Exit Do
            Else
                A = A + 1
            End If
        Loop While A <= 6
    End Sub
    Public Sub AddEquipItemWeightDura()
        Dim A As Short = 0
        Dim B As String
        Do
            If TextOverlayText(A) = "" Then
                If Actor.EquipItem(EquipSelectIndex).Weight <> 0 Then
                    B = B & "Weight: " & Actor.EquipItem(EquipSelectIndex).Weight & "  "
                End If
                If Actor.EquipItem(EquipSelectIndex).DurabilityMax <> 0 Then
                    B = B & "Durability: " & Actor.EquipItem(EquipSelectIndex).Durability & "/" & Actor.EquipItem(EquipSelectIndex).DurabilityMax & "  "
                End If
                TextOverlayText(A) = B
                Exit Do
            Else
                A = A + 1
            End If
        Loop While A <= 6
    End Sub
    ''' <summary>
    ''' Writes a line only if any of the six attack stats is positive. Each pair is shown as
    ''' minimum-maximum and appears when either end is positive, so DC 0 and MaxDC 4 give "DC: 0-4
    ''' ". These tests use &gt; 0, so negative values count as absent here, whereas the single-stat
    ''' builders test &lt;&gt; 0.
    ''' </summary>
    Public Sub AddInventoryItemDCMCSC()
        Dim B As String
        If Actor.InventoryItem(InventoryX, InventoryY).DC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxDC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxMC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).SC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxSC > 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    If Actor.InventoryItem(InventoryX, InventoryY).DC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxDC > 0 Then
                        B = B & "DC: " & Actor.InventoryItem(InventoryX, InventoryY).DC & "-" & Actor.InventoryItem(InventoryX, InventoryY).MaxDC & "  "
                    End If
                    If Actor.InventoryItem(InventoryX, InventoryY).MC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxMC > 0 Then
                        B = B & "MC: " & Actor.InventoryItem(InventoryX, InventoryY).MC & "-" & Actor.InventoryItem(InventoryX, InventoryY).MaxMC & "  "
                    End If
                    If Actor.InventoryItem(InventoryX, InventoryY).SC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxSC > 0 Then
                        B = B & "SC: " & Actor.InventoryItem(InventoryX, InventoryY).SC & "-" & Actor.InventoryItem(InventoryX, InventoryY).MaxSC & "  "
                    End If
                    TextOverlayText(A) = B
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemDCMCSC()
        Dim B As String
        If Actor.EquipItem(EquipSelectIndex).DC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxDC > 0 Or Actor.EquipItem(EquipSelectIndex).MC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxMC > 0 Or Actor.EquipItem(EquipSelectIndex).SC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxSC > 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    If Actor.EquipItem(EquipSelectIndex).DC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxDC > 0 Then
                        B = B & "DC: " & Actor.EquipItem(EquipSelectIndex).DC & "-" & Actor.EquipItem(EquipSelectIndex).MaxDC & "  "
                    End If
                    If Actor.EquipItem(EquipSelectIndex).MC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxMC > 0 Then
                        B = B & "MC: " & Actor.EquipItem(EquipSelectIndex).MC & "-" & Actor.EquipItem(EquipSelectIndex).MaxMC & "  "
                    End If
                    If Actor.EquipItem(EquipSelectIndex).SC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxSC > 0 Then
                        B = B & "SC: " & Actor.EquipItem(EquipSelectIndex).SC & "-" & Actor.EquipItem(EquipSelectIndex).MaxSC & "  "
                    End If
                    TextOverlayText(A) = B
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Same min-max layout for AC and MAC, written only when at least one of the four values is
    ''' positive.
    ''' </summary>
    Public Sub AddInventoryItemACMAC()
        Dim B As String
        If Actor.InventoryItem(InventoryX, InventoryY).AC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxAC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MAC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxMAC > 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    If Actor.InventoryItem(InventoryX, InventoryY).AC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxAC > 0 Then
                        B = B & "AC: " & Actor.InventoryItem(InventoryX, InventoryY).AC & "-" & Actor.InventoryItem(InventoryX, InventoryY).MaxAC & "  "
                    End If
                    If Actor.InventoryItem(InventoryX, InventoryY).MAC > 0 Or Actor.InventoryItem(InventoryX, InventoryY).MaxMAC > 0 Then
                        B = B & "MAC: " & Actor.InventoryItem(InventoryX, InventoryY).MAC & "-" & Actor.InventoryItem(InventoryX, InventoryY).MaxMAC & "  "
                    End If
                    TextOverlayText(A) = B
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    Public Sub AddEquipItemACMAC()
        Dim B As String
        If Actor.EquipItem(EquipSelectIndex).AC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxAC > 0 Or Actor.EquipItem(EquipSelectIndex).MAC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxMAC > 0 Then
            Dim A As Short = 0
            Do
                If TextOverlayText(A) = "" Then
                    If Actor.EquipItem(EquipSelectIndex).AC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxAC > 0 Then
                        B = B & "AC: " & Actor.EquipItem(EquipSelectIndex).AC & "-" & Actor.EquipItem(EquipSelectIndex).MaxAC & "  "
                    End If
                    If Actor.EquipItem(EquipSelectIndex).MAC > 0 Or Actor.EquipItem(EquipSelectIndex).MaxMAC > 0 Then
                        B = B & "MAC: " & Actor.EquipItem(EquipSelectIndex).MAC & "-" & Actor.EquipItem(EquipSelectIndex).MaxMAC & "  "
                    End If
                    TextOverlayText(A) = B
                    Exit Do
                Else
                    A = A + 1
                End If
            Loop While A <= 6
        End If
    End Sub
    ''' <summary>
    ''' Returns 18 for type 1; any other type returns Nothing because the function ends without a
    ''' Return.
    ''' </summary>
    Public Function FindMagicButtonImage(ByVal TypeInt As Integer) As Object
        If TypeInt = 1 Then
            Return 18
        End If
    End Function
    ''' <summary>
    ''' Draws the scene, then the overlay in its own alpha-blended batch, then updates the frame
    ''' counter. Date ticks are 100-nanosecond units, so 10,000,000 ticks is one second. Once a
    ''' second, FPSShow takes the frames counted since the last reset and FPS restarts at 0.
    ''' </summary>
    Public Sub DrawGame() 'Main view loop
        RenderScene()
        GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
        DrawOverlay()
        GameSprite.End()
        If Date.Now.Ticks > FPSTick + 10000000 Then
            FPSShow = FPS
            FPS = 0
            FPSTick = Date.Now.Ticks
        Else
            FPS = FPS + 1
        End If
    End Sub
    ''' <summary>
    ''' Screen 1 is the in-game view; any other value draws the menu screens chosen by Background.
    ''' Layering follows call order, each later call drawing over the earlier ones: map and layers,
    ''' the fog multiply, bars, GUI panels, then shapes, buttons and text, and last the text
    ''' overlay.
    ''' </summary>
    Public Sub RenderScene()
        If Screen = 1 Then
            ' Background is reset to 0 on every game frame, so leaving the game view starts from
            ' background 0 unless something sets it again.
            Background = 0
            DrawMap()
            DrawLayers()
            GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
            ' The fog multiply comes after the map and layers but before the bars and GUI, so the
            ' light map darkens only the world, not the interface.
            DrawFogScene()
            GameSprite.End()
            GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
            DrawBars()
            GameSprite.End()
            DrawGUI(0, 99, True)
            GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
            ' SetBlend(1) restores ordinary alpha blending after DrawFogScene changed the blend
            ' states, before shapes, buttons and text are drawn.
            SetBlend(1)
            DrawShapes()
            DrawGUIButtons()
            DrawGhostFormButtons()
            DrawGameText()
            GameSprite.End()
            ' Drawn last, after the batch closes, so the tooltip lines sit above everything else.
            DrawTextOverlay()
        Else
            SetBlend(1)
            GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
            DrawBackground()
            ' Only Background 1 adds the character selection view and refreshes its buttons.
            If Background = 1 Then
                DrawCharSel()
                UpdateCharSelButtons()
            End If
            DrawGUI(0, 99, False)
            GameSprite.End()
            DrawShapes()
            GameSprite.Begin(Direct3D.SpriteFlags.AlphaBlend)
            DrawMenuText()
            ' The info box panel (GUI index 100) is drawn only while InfoBoxShow is set, and after
            ' the menu text so it covers it.
            If InfoBoxShow Then
                DrawGUI(100, 100, False)
            End If
            DrawInfoBoxText()
            DrawMenuButtons()
            GameSprite.End()
        End If
    End Sub
    ''' <summary>
    ''' Parameters come as X1, X2, Y1, Y2 rather than as point pairs; the line runs from (X1, Y1) to
    ''' (X2, Y2). It uses the shared TempLine created in GameLoop, whose Width changes on every
    ''' call.
    ''' </summary>
    Public Sub DrawLine(ByVal X1 As Integer, ByVal X2 As Integer, ByVal Y1 As Integer, ByVal Y2 As Integer, ByVal Width As Single, ByVal Colour As Color)
        Dim TempLocation(1) As Vector2
        TempLocation(0).X = X1
        TempLocation(0).Y = Y1
        TempLocation(1).X = X2
        TempLocation(1).Y = Y2
        TempLine.Width = Width
        TempLine.Begin()
        TempLine.Draw(TempLocation, Colour)
        TempLine.End()
    End Sub
    ''' <summary>
    ''' Outlines the axis-aligned rectangle with corners (X1, Y1) and (X2, Y2), drawing the top,
    ''' bottom, left and right edges in that order, all with the given width and colour.
    ''' </summary>
    Public Sub DrawBox(ByVal X1 As Integer, ByVal X2 As Integer, ByVal Y1 As Integer, ByVal Y2 As Integer, ByVal Width As Single, ByVal Colour As Color)
        Dim TempLocation(1) As Vector2
        TempLine.Width = Width
        TempBox.Begin()
        TempLocation(0).X = X1
        TempLocation(0).Y = Y1
        TempLocation(1).X = X2
        TempLocation(1).Y = Y1
        TempLine.Draw(TempLocation, Colour)
        TempLocation(0).X = X1
        TempLocation(0).Y = Y2
        TempLocation(1).X = X2
        TempLocation(1).Y = Y2
        TempLine.Draw(TempLocation, Colour)
        TempLocation(0).X = X1
        TempLocation(0).Y = Y1
        TempLocation(1).X = X1
        TempLocation(1).Y = Y2
        TempLine.Draw(TempLocation, Colour)
        TempLocation(0).X = X2
        TempLocation(0).Y = Y1
        TempLocation(1).X = X2
        TempLocation(1).Y = Y2
        TempLine.Draw(TempLocation, Colour)
        TempBox.End()
    End Sub
    ''' <summary>
    ''' Loads the cursor texture from GUI.gil on first use, guarded by CursorLoaded. CursorX2 and
    ''' CursorY2 are copied into CursorX and CursorY here, so FindTarget sees the position as of the
    ''' last drawn frame. It calls GameSprite.Draw, so GameSprite must already have been begun.
    ''' </summary>
    Public Sub DrawCursor()
        If ShowCursor Then
            If CursorLoaded = False Then
                CursorLoaded = True
                CursorTexture = LoadTextureFromFile("GUI.gil", 2, 8, 0, True)
            End If
            CursorY = CursorY2
            CursorX = CursorX2
            GameSprite.Draw(CursorTexture, Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(CursorX, CursorY, 0), Color.White)
        End If
    End Sub
    ''' <summary>
    ''' Maps a 16-bit unsigned value into the signed range by subtracting 65535 from anything above
    ''' 32767; for example, 40000 gives -25535 and 32767 stays 32767.
    ''' </summary>
    Public Function ConvToSignedValue(ByVal lngValue As Long) As Integer
        If lngValue > 32767 Then ConvToSignedValue = lngValue - 65535 Else ConvToSignedValue = lngValue
    End Function
    ''' <summary>
    ''' Reverse of ConvToSignedValue, adding 65535 to negatives, so the two round-trip: -25535
    ''' becomes 40000.
    ''' </summary>
    Public Function ConvToUnSignedValue(ByVal intValue As Integer) As Long
        If intValue < 0 Then ConvToUnSignedValue = intValue + 65535 Else ConvToUnSignedValue = intValue
    End Function
    'Shows a message on screen
    Public Function ShowMessage(ByVal Text As String, Optional ByVal Buttons As MessageStyle = 0) As Object
        ' Fills the shared info box state that RenderScene draws from while InfoBoxShow is set.
        ' Styles outside 0 to 2 leave that state unchanged, and the function returns Nothing.
        Select Case Buttons
            Case 0
                InfoBoxText = Text
                InfoBoxShow = True
                InfoBoxButtons = 1
            Case 1
                InfoBoxText = Text
                InfoBoxShow = True
                InfoBoxButtons = 2
            Case 2
                InfoBoxText = Text
                InfoBoxShow = True
                InfoBoxButtons = 3
        End Select
    End Function
    ''' <summary>
    ''' Rounds half away from zero to DecimalPlaces digits: scale up, add 0.5 with the sign of X,
    ''' truncate toward zero with Fix, then scale back. For example, 2.345 with one place gives
    ''' 23.45 + 0.5 = 23.95, Fix 23, result 2.3; -1.25 gives -12.5 - 0.5 = -13, result -1.3.
    ''' </summary>
    Public Function SymArith(ByVal X As Double, Optional ByVal DecimalPlaces As Double = 1) As Double
        Return Fix(X * 10 ^ DecimalPlaces + 0.5 * Math.Sign(X)) / 10 ^ DecimalPlaces
    End Function
    ''' <summary>
    ''' Direction codes 0 to 7 go round in steps. X grows for 1, 2 and 3, shrinks for 5, 6 and 7,
    ''' and stays put for 0 and 4. With InfrontY this gives the cell Amount steps from the actor;
    ''' for example, direction 1 with Amount 2 from (10, 10) gives (12, 8). Unknown codes return the
    ''' actor's own coordinate.
    ''' </summary>
    Public Function InfrontX(ByVal Amount As Integer, ByVal TempDirection As Integer) As Object
        If TempDirection = 1 Then
            Return Actor.X + Amount
        ElseIf TempDirection = 2 Then
            Return Actor.X + Amount
        ElseIf TempDirection = 3 Then
            Return Actor.X + Amount
        ElseIf TempDirection = 5 Then
            Return Actor.X - Amount
        ElseIf TempDirection = 6 Then
            Return Actor.X - Amount
        ElseIf TempDirection = 7 Then
            Return Actor.X - Amount
        Else
            Return Actor.X
        End If
    End Function
    ''' <summary>
    ''' Y counterpart of InfrontX: Y shrinks for 7, 0 and 1, grows for 3, 4 and 5, and stays for 2,
    ''' 6 and unknown codes.
    ''' </summary>
    Public Function InfrontY(ByVal Amount As Integer, ByVal TempDirection As Integer) As Object
        If TempDirection = 0 Then
            Return Actor.Y - Amount
        ElseIf TempDirection = 1 Then
            Return Actor.Y - Amount
        ElseIf TempDirection = 3 Then
            Return Actor.Y + Amount
        ElseIf TempDirection = 4 Then
            Return Actor.Y + Amount
        ElseIf TempDirection = 5 Then
            Return Actor.Y + Amount
        ElseIf TempDirection = 7 Then
            Return Actor.Y - Amount
        Else
            Return Actor.Y
        End If
    End Function
    ''' <summary>
    ''' With no highlight, converts the cursor to a map cell using 48 by 32 pixel cells offset from
    ''' the actor's cell. For example, cursor (480, 320) with the actor at (50, 50) gives X = 10 -
    ''' 1.1 + 50 - 7 = 51.9 and Y = 10 + 0.1 + 50 - 8 = 52.1, before conversion to SelectCordX/Y's
    ''' type. A highlighted mob (4) or player (2) gives that unit's cell directly, type 1 uses the
    ''' cursor, and any other type leaves the selection unchanged.
    ''' </summary>
    Public Sub FindTarget()
        If HighlightOn = False Then
            SelectCordY = CursorY / 32 + 0.1 + Actor.Y - 10 + 2
            SelectCordX = CursorX / 48 - 1.1 + Actor.X - 10 + 3
        ElseIf HighlightType = 4 Then
            SelectCordY = Mob(HighlightIndex).Y
            SelectCordX = Mob(HighlightIndex).X
        ElseIf HighlightType = 2 Then
            SelectCordY = Player(HighlightIndex).Y
            SelectCordX = Player(HighlightIndex).X
        ElseIf HighlightType = 1 Then
            SelectCordY = CursorY / 32 + 0.1 + Actor.Y - 10 + 2
            SelectCordX = CursorX / 48 - 1.1 + Actor.X - 10 + 3
        End If
    End Sub
    ''' <summary>
    ''' Draws every active light into the light map relative to the actor, whose cell sits at screen
    ''' centre. Each cell of difference moves a light 48 pixels in X and 32 in Y, plus fixed offsets
    ''' that place each texture. One/One blending makes overlapping lights add their colours, each
    ''' tinted by FogColour.
    ''' </summary>
    Public Sub DrawFog()
        Dim TempX As Single = Actor.CordX
        Dim TempY As Single = Actor.CordY
        Dim X As Integer
        Dim Y As Integer
        Dim K As Integer
        Dim Count As Integer
        ' Each fog texture is loaded from the Data folder once, at a fixed size, into the managed
        ' pool; texture 1 is the large 1600 by 1200 one used for the wider lights.
        If FogLoaded(0) = False Then
            FogTexture(0) = Direct3D.TextureLoader.FromFile(D3D, My.Application.Info.DirectoryPath & "\Data\0.bmp", 800, 600, 0, Direct3D.Usage.None, Direct3D.Format.A8B8G8R8, Direct3D.Pool.Managed, Direct3D.Filter.None, Direct3D.Filter.None, 1)
            FogLoaded(0) = True
        End If
        If FogLoaded(1) = False Then
            FogTexture(1) = Direct3D.TextureLoader.FromFile(D3D, My.Application.Info.DirectoryPath & "\Data\2.bmp", 1600, 1200, 0, Direct3D.Usage.None, Direct3D.Format.A8B8G8R8, Direct3D.Pool.Managed, Direct3D.Filter.None, Direct3D.Filter.None, 1)
            FogLoaded(1) = True
        End If
        If FogLoaded(2) = False Then
            FogTexture(2) = Direct3D.TextureLoader.FromFile(D3D, My.Application.Info.DirectoryPath & "\Data\3.bmp", 800, 600, 0, Direct3D.Usage.None, Direct3D.Format.A8B8G8R8, Direct3D.Pool.Managed, Direct3D.Filter.None, Direct3D.Filter.None, 1)
            FogLoaded(2) = True
        End If
        'Player & Mob Light Types
        For K = 0 To UBound(LightExist)
            ' Type 1 is a fixed light at the map cell stored by AddLight. Type 2 has no coordinate
            ' term, so it stays at screen centre with the actor. Types 3 to 5 follow a player, NPC
            ' or mob found through the server-to-game index tables. Type 6 follows a magic effect,
            ' using the small texture for Light 1 and the large one for Light 2. A player one cell
            ' right of the actor draws 48 pixels right of a type 2 light.
            If LightExist(K) Then
                If LightType(K) = 1 Then
                    Y = ScreenHeight / 2 + 32 * (LightMapCordY(K) - TempY) - 68 + 10 - 246 - 40 - 164
                    X = ScreenWidth / 2 + 48 * (LightMapCordX(K) - TempX) - 26 - 236.5 - 10 - 157.66666666666666
                    D3D.RenderState.AlphaBlendEnable = True
                    D3D.RenderState.SourceBlend = Direct3D.Blend.One
                    D3D.RenderState.DestinationBlend = Direct3D.Blend.One
                    GameSprite.Draw(FogTexture(1), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), FogColour)
                ElseIf LightType(K) = 2 Then
                    Y = ScreenHeight / 2 - 68 + 10 - 246 - 2
                    X = ScreenWidth / 2 - 26 - 236.5 + 10
                    D3D.RenderState.AlphaBlendEnable = True
                    D3D.RenderState.SourceBlend = Direct3D.Blend.One
                    D3D.RenderState.DestinationBlend = Direct3D.Blend.One
                    GameSprite.Draw(FogTexture(0), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), FogColour)
                ElseIf LightType(K) = 3 Then
                    Y = ScreenHeight / 2 + 32 * (Player(PlayerGameIndex(LightIndex(K))).CordY - TempY) - 68 + 10 - 246 - 2
                    X = ScreenWidth / 2 + 48 * (Player(PlayerGameIndex(LightIndex(K))).CordX - TempX) - 26 - 236.5 + 10
                    D3D.RenderState.AlphaBlendEnable = True
                    D3D.RenderState.SourceBlend = Direct3D.Blend.One
                    D3D.RenderState.DestinationBlend = Direct3D.Blend.One
                    GameSprite.Draw(FogTexture(0), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), FogColour)
                ElseIf LightType(K) = 4 Then
                    Y = ScreenHeight / 2 + 32 * (NPC(NPCGameIndex(LightIndex(K))).CordY - TempY) - 68 + 10 - 246 - 2
                    X = ScreenWidth / 2 + 48 * (NPC(NPCGameIndex(LightIndex(K))).CordX - TempX) - 26 - 236.5 + 10
                    D3D.RenderState.AlphaBlendEnable = True
                    D3D.RenderState.SourceBlend = Direct3D.Blend.One
                    D3D.RenderState.DestinationBlend = Direct3D.Blend.One
                    GameSprite.Draw(FogTexture(0), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), FogColour)
                ElseIf LightType(K) = 5 Then
                    Y = ScreenHeight / 2 + 32 * (Mob(MobGameIndex(LightIndex(K))).CordY - TempY) - 68 + 10 - 246 - 2
                    X = ScreenWidth / 2 + 48 * (Mob(MobGameIndex(LightIndex(K))).CordX - TempX) - 26 - 236.5 + 10
                    D3D.RenderState.AlphaBlendEnable = True
                    D3D.RenderState.SourceBlend = Direct3D.Blend.One
                    D3D.RenderState.DestinationBlend = Direct3D.Blend.One
                    GameSprite.Draw(FogTexture(0), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), FogColour)
                ElseIf LightType(K) = 6 Then 'Magic
                    D3D.RenderState.AlphaBlendEnable = True
                    D3D.RenderState.SourceBlend = Direct3D.Blend.One
                    D3D.RenderState.DestinationBlend = Direct3D.Blend.One
                    If Magic(LightIndex(K)).Light = 1 Then
                        Y = ScreenHeight / 2 + 32 * (Magic(LightIndex(K)).CordY - TempY) - 68 + 10 - 246 - 2
                        X = ScreenWidth / 2 + 48 * (Magic(LightIndex(K)).CordX - TempX) - 26 - 236.5 + 10
                        GameSprite.Draw(FogTexture(0), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), FogColour)
                    ElseIf Magic(LightIndex(K)).Light = 2 Then
                        Y = ScreenHeight / 2 + 32 * (Magic(LightIndex(K)).CordY - TempY) - 68 + 10 - 246 - 164 + 20
                        X = ScreenWidth / 2 + 48 * (Magic(LightIndex(K)).CordX - TempX) - 26 - 236.5 - 157.66666666666666 + 30
                        GameSprite.Draw(FogTexture(1), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(X, Y, 0), FogColour)
                    End If
                End If
                ' Count tracks the active lights seen so far, and the loop stops once it equals
                ' LightTotal. That relies on LightTotal matching the number of LightExist entries
                ' that are set.
                Count = Count + 1
            End If
            If LightTotal = Count Then Exit For
        Next K
    End Sub
    ''' <summary>
    ''' Multiplies the frame drawn so far by AlphaTexture. A source factor of Zero and a destination
    ''' factor of SourceColor give result = destination × texture colour, so white leaves a pixel
    ''' unchanged and black turns it black. With DebugAlpha set, the blend states are left as they
    ''' are and the texture draws with whatever blending is current.
    ''' </summary>
    Public Sub DrawFogScene()
        If DebugAlpha = False Then
            D3D.RenderState.AlphaBlendEnable = True
            D3D.RenderState.SourceBlend = Direct3D.Blend.Zero
            D3D.RenderState.DestinationBlend = Direct3D.Blend.SourceColor
        End If
        GameSprite.Draw(AlphaTexture, Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(0, 0, 0), Color.White)
    End Sub
    ''' <summary>
    ''' Records which local slot holds the unit the server knows by ServerIndex. DrawFog and
    ''' ShowNPCChat later read these tables. Types are 1 player, 2 mob, 3 NPC and 4 floor item;
    ''' other values do nothing.
    ''' </summary>
    Public Sub LinkServerID(ByVal GameIndex As Integer, ByVal ServerIndex As Integer, ByVal Types As Integer)
        If Types = 1 Then
            PlayerGameIndex(ServerIndex) = GameIndex
        ElseIf Types = 2 Then
            MobGameIndex(ServerIndex) = GameIndex
        ElseIf Types = 3 Then
            NPCGameIndex(ServerIndex) = GameIndex
        ElseIf Types = 4 Then
            FloorItemGameIndex(ServerIndex) = GameIndex
        End If
    End Sub
    ''' <summary>
    ''' Gives, in degrees, the arctangent of the slope from (X1, Y1) to (X2, Y2), so the result lies
    ''' between -90 and 90 and opposite directions match. Both (0, 0)→(10, 10) and (10, 10)→(0, 0)
    ''' give about 45. A vertical line (X2 = X1) skips the division and returns 0.
    ''' </summary>
    Public Function GetAngle(ByVal X1 As Long, ByVal Y1 As Long, ByVal X2 As Long, ByVal Y2 As Long) As Double
        Dim TempValue As Double
        If X2 - X1 <> 0 Then
            TempValue = Math.Atan((Y2 - Y1) / (X2 - X1))
        End If
        Return (TempValue * 180) / CSng(Math.PI)
    End Function
    ''' <summary>
    ''' Measures text by giving FrmDirectX.TempLabel the text and font and returning the label's
    ''' Width, so the result depends on how that label sizes itself.
    ''' </summary>
    Public Function FindTextWidth(ByVal Text As String, ByVal Fonts As Font) As Object
        FrmDirectX.TempLabel.Text = Text
        FrmDirectX.TempLabel.Font = Fonts
        Return FrmDirectX.TempLabel.Width
    End Function
    ''' <summary>
    ''' Builds each Direct3D font from a GDI font of the same face, size and style, so the GDI font
    ''' must be assigned first, and D3D must exist. TempText covers Arial 7 to 12 and 14. TempText2
    ''' covers Verdana 7 to 12 plus a bold 16 only. TempText3 holds a single Lucida Sans 8.
    ''' </summary>
    Public Sub LoadFonts()
        TempText3.Size8.SystemNormal = New Font("Lucida Sans", 8, FontStyle.Regular)
        TempText3.Size8.D3DNormal = New Direct3D.Font(D3D, TempText3.Size8.SystemNormal)

        TempText.Size7.SystemBold = New Font("Arial", 7, FontStyle.Bold)
        TempText.Size8.SystemBold = New Font("Arial", 8, FontStyle.Bold)
        TempText.Size9.SystemBold = New Font("Arial", 9, FontStyle.Bold)
        TempText.Size10.SystemBold = New Font("Arial", 10, FontStyle.Bold)
        TempText.Size11.SystemBold = New Font("Arial", 11, FontStyle.Bold)
        TempText.Size12.SystemBold = New Font("Arial", 12, FontStyle.Bold)
        TempText.Size14.SystemBold = New Font("Arial", 14, FontStyle.Bold)
        TempText.Size7.SystemNormal = New Font("Arial", 7, FontStyle.Regular)
        TempText.Size8.SystemNormal = New Font("Arial", 8, FontStyle.Regular)
        TempText.Size9.SystemNormal = New Font("Arial", 9, FontStyle.Regular)
        TempText.Size10.SystemNormal = New Font("Arial", 10, FontStyle.Regular)
        TempText.Size11.SystemNormal = New Font("Arial", 11, FontStyle.Regular)
        TempText.Size12.SystemNormal = New Font("Arial", 12, FontStyle.Regular)
        TempText.Size14.SystemNormal = New Font("Arial", 14, FontStyle.Regular)

        TempText.Size7.D3DBold = New Direct3D.Font(D3D, TempText.Size7.SystemBold)
        TempText.Size8.D3DBold = New Direct3D.Font(D3D, TempText.Size8.SystemBold)
        TempText.Size9.D3DBold = New Direct3D.Font(D3D, TempText.Size9.SystemBold)
        TempText.Size10.D3DBold = New Direct3D.Font(D3D, TempText.Size10.SystemBold)
        TempText.Size11.D3DBold = New Direct3D.Font(D3D, TempText.Size11.SystemBold)
        TempText.Size12.D3DBold = New Direct3D.Font(D3D, TempText.Size12.SystemBold)
        TempText.Size14.D3DBold = New Direct3D.Font(D3D, TempText.Size14.SystemBold)
        TempText.Size7.D3DNormal = New Direct3D.Font(D3D, TempText.Size7.SystemNormal)
        TempText.Size8.D3DNormal = New Direct3D.Font(D3D, TempText.Size8.SystemNormal)
        TempText.Size9.D3DNormal = New Direct3D.Font(D3D, TempText.Size9.SystemNormal)
        TempText.Size10.D3DNormal = New Direct3D.Font(D3D, TempText.Size10.SystemNormal)
        TempText.Size11.D3DNormal = New Direct3D.Font(D3D, TempText.Size11.SystemNormal)
        TempText.Size12.D3DNormal = New Direct3D.Font(D3D, TempText.Size12.SystemNormal)
        TempText.Size14.D3DNormal = New Direct3D.Font(D3D, TempText.Size14.SystemNormal)
        TempText2.Size7.SystemBold = New Font("Verdana", 7, FontStyle.Bold)
        TempText2.Size8.SystemBold = New Font("Verdana", 8, FontStyle.Bold)
        TempText2.Size9.SystemBold = New Font("Verdana", 9, FontStyle.Bold)
        TempText2.Size10.SystemBold = New Font("Verdana", 10, FontStyle.Bold)
        TempText2.Size11.SystemBold = New Font("Verdana", 11, FontStyle.Bold)
        TempText2.Size12.SystemBold = New Font("Verdana", 12, FontStyle.Bold)
        TempText2.Size16.SystemBold = New Font("Verdana", 16, FontStyle.Bold)
        TempText2.Size7.SystemNormal = New Font("Verdana", 7, FontStyle.Regular)
        TempText2.Size8.SystemNormal = New Font("Verdana", 8, FontStyle.Regular)
        TempText2.Size9.SystemNormal = New Font("Verdana", 9, FontStyle.Regular)
        TempText2.Size10.SystemNormal = New Font("Verdana", 10, FontStyle.Regular)
        TempText2.Size11.SystemNormal = New Font("Verdana", 11, FontStyle.Regular)
        TempText2.Size12.SystemNormal = New Font("Verdana", 12, FontStyle.Regular)
        TempText2.Size7.D3DBold = New Direct3D.Font(D3D, TempText2.Size7.SystemBold)
        TempText2.Size8.D3DBold = New Direct3D.Font(D3D, TempText2.Size8.SystemBold)
        TempText2.Size9.D3DBold = New Direct3D.Font(D3D, TempText2.Size9.SystemBold)
        TempText2.Size10.D3DBold = New Direct3D.Font(D3D, TempText2.Size10.SystemBold)
        TempText2.Size11.D3DBold = New Direct3D.Font(D3D, TempText2.Size11.SystemBold)
        TempText2.Size12.D3DBold = New Direct3D.Font(D3D, TempText2.Size12.SystemBold)
        TempText2.Size16.D3DBold = New Direct3D.Font(D3D, TempText2.Size16.SystemBold)
        TempText2.Size7.D3DNormal = New Direct3D.Font(D3D, TempText2.Size7.SystemNormal)
        TempText2.Size8.D3DNormal = New Direct3D.Font(D3D, TempText2.Size8.SystemNormal)
        TempText2.Size9.D3DNormal = New Direct3D.Font(D3D, TempText2.Size9.SystemNormal)
        TempText2.Size10.D3DNormal = New Direct3D.Font(D3D, TempText2.Size10.SystemNormal)
        TempText2.Size11.D3DNormal = New Direct3D.Font(D3D, TempText2.Size11.SystemNormal)
        TempText2.Size12.D3DNormal = New Direct3D.Font(D3D, TempText2.Size12.SystemNormal)
    End Sub
    ''' <summary>
    ''' Fade 1 sets ordinary blending by the texture's own alpha. Any other Fade blends by a
    ''' constant factor of 255 × Fade in every channel: 0.5 gives 127.5, rounded to 128, mixing the
    ''' drawing roughly half and half with what lies behind. Fade must stay between 0 and 1, because
    ''' a component above 255 makes Color.FromArgb throw.
    ''' </summary>
    Public Sub SetBlend(ByVal Fade As Single)
        If Fade = 1 Then
            D3D.RenderState.AlphaBlendEnable = True
            D3D.RenderState.SourceBlend = Direct3D.Blend.SourceAlpha
            D3D.RenderState.AlphaSourceBlend = Direct3D.Blend.One
            D3D.RenderState.DestinationBlend = Direct3D.Blend.InvSourceAlpha
            D3D.RenderState.BlendFactor = Color.FromArgb(255, 255, 255, 255)
        Else
            D3D.RenderState.AlphaBlendEnable = True
            D3D.RenderState.SourceBlend = Direct3D.Blend.BlendFactor
            D3D.RenderState.DestinationBlend = Direct3D.Blend.InvBlendFactor
            D3D.RenderState.AlphaSourceBlend = Direct3D.Blend.SourceAlpha
            D3D.RenderState.BlendFactor = Color.FromArgb(255 * Fade, 255 * Fade, 255 * Fade, 255 * Fade)
        End If
    End Sub
    ''' <summary>
    ''' Walk (1) checks the cell one step ahead; rush (2) checks the cells one and two steps ahead.
    ''' A cell blocks if it is marked as map collision or holds at least one unit. The function
    ''' returns True when blocked and Nothing otherwise, including for other movement types. Tile is
    ''' indexed directly, so the cells ahead must lie inside the map array.
    ''' </summary>
    Public Function CollisionDetect(ByVal MovementType As Integer, ByVal TempDirection As Integer) As Object 'New modified Collision Detection
        If MovementType = 1 Then 'For Normal Walk
            If Tile(InfrontX(1, TempDirection), InfrontY(1, TempDirection)).TileMapCollision = True Then
                Return True
            ElseIf Tile(InfrontX(1, TempDirection), InfrontY(1, TempDirection)).TileUnitCollisions > 0 Then
                Return True
            End If
        ElseIf MovementType = 2 Then 'For Rush
            If Tile(InfrontX(1, TempDirection), InfrontY(1, TempDirection)).TileMapCollision = True Then
                Return True
            ElseIf Tile(InfrontX(2, TempDirection), InfrontY(2, TempDirection)).TileMapCollision = True Then
                Return True
            ElseIf Tile(InfrontX(1, TempDirection), InfrontY(1, TempDirection)).TileUnitCollisions > 0 Then
                Return True
            ElseIf Tile(InfrontX(2, TempDirection), InfrontY(2, TempDirection)).TileUnitCollisions > 0 Then
                Return True
            End If
        End If
        If CollisionDetect = True Then
            AddChat("Collision Client", ChatColours.White, -1)
        End If
    End Function
    ''' <summary>
    ''' Keeps a per-tile count of units rather than a flag, so a tile shared by two units stays
    ''' blocked in CollisionDetect until both are removed.
    ''' </summary>
    Public Sub AddTilePlayerCollsion(ByVal CordX As Integer, ByVal CordY As Integer)
        Tile(CordX, CordY).TileUnitCollisions += 1
    End Sub
    ''' <summary>
    ''' Clamped at zero, so a removal without a matching add cannot leave a negative count.
    ''' </summary>
    Public Sub RemoveTilePlayerCollsion(ByVal CordX As Integer, ByVal CordY As Integer)
        Tile(CordX, CordY).TileUnitCollisions -= 1
        If Tile(CordX, CordY).TileUnitCollisions < 0 Then
            Tile(CordX, CordY).TileUnitCollisions = 0
        End If
    End Sub
    'Updated Character creation for set 1 and set 2.
    Public Sub UpdateNewChar(ByVal Class1 As Integer, ByVal Sex As Integer, ByVal State As Integer, Optional ByVal RemoveOld As Boolean = False)
        ' The set number is Sex × 3 + Class1 for Sex 0 or 1 and Class1 0 to 2; a female wizard,
        ' for example, is 1 × 3 + 1 = 4. State 0 writes the first set and State 1 the second,
        ' showing it and clearing its stone flag. Other values change nothing.
        If Sex = 0 Then 'Male
            If Class1 = 0 Then 'Warrior - 0
                If State = 0 Then 'Set1
                    CharNewSet1 = 0
                    CharNewShow1 = True
                    CharNewStone1 = False
                ElseIf State = 1 Then 'Set2
                    CharNewSet2 = 0
                    CharNewShow2 = True
                    CharNewStone2 = False
                End If
            ElseIf Class1 = 1 Then 'Wizard - 1
                If State = 0 Then 'Set1
                    CharNewSet1 = 1
                    CharNewShow1 = True
                    CharNewStone1 = False
                ElseIf State = 1 Then 'Set2
                    CharNewSet2 = 1
                    CharNewShow2 = True
                    CharNewStone2 = False
                End If
            ElseIf Class1 = 2 Then 'Taoist - 2
                If State = 0 Then 'Set1
                    CharNewSet1 = 2
                    CharNewShow1 = True
                    CharNewStone1 = False
                ElseIf State = 1 Then 'Set2
                    CharNewSet2 = 2
                    CharNewShow2 = True
                    CharNewStone2 = False
                End If
            End If
        ElseIf Sex = 1 Then 'Female
            If Class1 = 0 Then 'Warrior - 3
                If State = 0 Then 'Set1
                    CharNewSet1 = 3
                    CharNewShow1 = True
                    CharNewStone1 = False
                ElseIf State = 1 Then 'Set2
                    CharNewSet2 = 3
                    CharNewShow2 = True
                    CharNewStone2 = False
                End If
            ElseIf Class1 = 1 Then 'Wizard - 4
                If State = 0 Then 'Set1
                    CharNewSet1 = 4
                    CharNewShow1 = True
                    CharNewStone1 = False
                ElseIf State = 1 Then 'Set2
                    CharNewSet2 = 4
                    CharNewShow2 = True
                    CharNewStone2 = False
                End If
            ElseIf Class1 = 2 Then 'Taoist - 5
                If State = 0 Then 'Set1
                    CharNewSet1 = 5
                    CharNewShow1 = True
                    CharNewStone1 = False
                ElseIf State = 1 Then 'Set2
                    CharNewSet2 = 5
                    CharNewShow2 = True
                    CharNewStone2 = False
                End If
            End If
        End If
        ' With RemoveOld, a slot whose stored character has an empty name is hidden. Stone1 is set
        ' for a named first character when CharNewSelect is 1, and Stone2 for a named second
        ' character when CharNewSelect is 0.
        If RemoveOld Then
            If Actor.Character1.Name = "" Then
                CharNewShow1 = False
            ElseIf Actor.Character1.Name <> "" And CharNewSelect = 1 Then
                CharNewStone1 = True
            End If
            If Actor.Character2.Name = "" Then
                CharNewShow2 = False
            ElseIf Actor.Character2.Name <> "" And CharNewSelect = 0 Then
                CharNewStone2 = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps class numbers 0 to 2 to their names; any other value returns Nothing.
    ''' </summary>
    Public Function ConvertClass(ByVal IntVal As Integer) As Object
        If IntVal = 0 Then 'Warrior
            Return "Warrior"
        ElseIf IntVal = 1 Then 'Wizard
            Return "Wizard"
        ElseIf IntVal = 2 Then 'Taoist
            Return "Taoist"
        End If
    End Function
    ''' <summary>
    ''' Switches to the non-game screens with background 3. RenderScene then takes its menu branch,
    ''' where only background 1 adds character selection.
    ''' </summary>
    Public Sub ShowNotice()
        Background = 3
        Screen = 0
    End Sub
    ''' <summary>
    ''' Takes the lowest free slot from 0 to 1000, stores the type, map cell and index, bumps
    ''' LightTotal and returns the slot, which the caller keeps for RemoveLight. If every slot is
    ''' taken, nothing is stored and Nothing is returned. Index must be a server index for types 3
    ''' to 5 and a magic index for type 6, because DrawFog reads it that way.
    ''' </summary>
    Public Function AddLight(ByVal Types As Integer, ByVal CordX As Integer, ByVal CordY As Integer, Optional ByVal Index As Integer = 0) As Object
        Dim I As Integer
        For I = 0 To 1000
            If LightExist(I) = False Then
                LightExist(I) = True
                LightType(I) = Types
                LightMapCordX(I) = CordX
                LightMapCordY(I) = CordY
                LightIndex(I) = Index
                LightTotal = LightTotal + 1
                Return I
            End If
        Next I
    End Function
    ''' <summary>
    ''' Decrements LightTotal on every call, so the slot passed must be currently in use; otherwise
    ''' DrawFog's early stop comes at the wrong count. Slot 0 raises a message box and a beep but is
    ''' still freed.
    ''' </summary>
    Public Sub RemoveLight(ByVal LightIndex As Integer)
        LightTotal = LightTotal - 1
        If LightIndex = 0 Then
            MsgBox("Trying to remove actor light")
            Beep()
        End If
        LightExist(LightIndex) = False
    End Sub
    ''' <summary>
    ''' Opens GUI panel 8 and stores the NPC's name, the text and the server index. The name lookup
    ''' goes through NPCGameIndex, so LinkServerID must already have linked that NPC.
    ''' </summary>
    Public Sub ShowNPCChat(ByVal NPCServerIndex As Integer, ByVal Text As String)
        GUI(8).Visible = True
        NPCChatName = NPC(NPCGameIndex(NPCServerIndex)).Name
        NPCChatText = Text
        NPCChatServerIndex = NPCServerIndex
    End Sub
    ''' <summary>
    ''' The inventory grid is 6 columns by 8 rows, 48 cells in all; the number of cells whose Exist
    ''' flag is set goes into Actor.InventoryItems.
    ''' </summary>
    Public Sub CountInventory() 'Calculate total items in inventory
        Dim TempInt As Short
        For X As Short = 0 To 5
            For Y As Short = 0 To 7
                If Actor.InventoryItem(X, Y).Exist Then
                    TempInt = TempInt + 1
                End If
            Next Y
        Next X
        Actor.InventoryItems = TempInt
    End Sub
    ''' <summary>
    ''' The look number is EquipItem(11).Shape × 2 + Gender; shape 3 with gender 1 gives 7, for
    ''' example. While the item held from index 11 has HoldingItemType 2, the shape counts as 0 and
    ''' only the gender is returned.
    ''' </summary>
    Public Function ActorLook() As Object
        If HoldingItemIndex = 11 And HoldingItem And HoldingItemType = 2 Then
            Return Actor.Gender
        Else
            Return Actor.EquipItem(11).Shape * 2 + Actor.Gender
        End If
    End Function
    ''' <summary>
    ''' Same formula for another player, read from Player(Index), without the held-item case.
    ''' </summary>
    Public Function PlayerLook(ByVal Index As Integer) As Object
        Return Player(Index).EquipItem(11).Shape * 2 + Player(Index).Gender
    End Function
End Module
