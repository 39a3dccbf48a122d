' Keeps the client's NPCs in the shared NPC array, found from server ids through NPCGameIndex.
' AddNPC fills the first free slot, links the server id, and takes a light and a collision tile.
' RemoveNPC gives both back and frees the slot. DrawNPC picks a frame from NPC.gil by look,
' direction and animation, and places it relative to the player the same way monsters are placed.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module MirNPC

    ''' <summary>
    ''' Searches slots 0 to 1000, and the NPC is skipped when none is free. The tile taken here is
    ''' released by RemoveNPC using the same CordX, CordY, which nothing in this module changes
    ''' afterwards.
    ''' </summary>
    Public Sub AddNPC(ByVal NPCServerID As Integer, ByVal Look As Integer, ByVal CordX As Short, ByVal CordY As Short, ByVal Direction As Short, ByVal Name As String)
        Dim count As Integer

        For count = 0 To 1000
            If NPC(count).Exist = False Then
                NPC(count).Exist = True
                NPC(count).ServerIndex = NPCServerID
                NPC(count).Look = Look
                NPC(count).CordX = CordX
                NPC(count).CordY = CordY
                NPC(count).Name = Name
                NPC(count).Direction = Direction
                NPC(count).Animation = 0
                TotalNPC = TotalNPC + 1
                LinkServerID(count, NPCServerID, 3)
                NPC(count).LightIndex = AddLight(4, CordX, CordY, NPCServerID)
                Call AddChat("NPC Added, " & count, Modenums.ChatColours.Green, -1)
                AddTilePlayerCollsion(CordX, CordY)
                Exit Sub
            End If
        Next
    End Sub

    Public Sub RemoveNPC(ByVal NPCID As Integer)
        TotalNPC = TotalNPC - 1
        Call AddChat("NPC Removed, " & NPCID, Modenums.ChatColours.Green, -1)
        ' AddNPC always gives an NPC a light, so the light is removed here without the check mobs
        ' need.
        Engine.RemoveLight(NPC(NPCGameIndex(NPCID)).LightIndex)
        NPC(NPCGameIndex(NPCID)).Exist = False
        Engine.RemoveTilePlayerCollsion(NPC(NPCGameIndex(NPCID)).CordX, NPC(NPCGameIndex(NPCID)).CordY)
    End Sub

    Public Sub DrawNPC(ByVal Index As Integer)
        Dim ScreenX As Integer
        Dim ScreenY As Integer
        Dim CenterX As Single
        Dim CenterY As Single
        Dim LookID As Integer

        CenterX = Actor.CordX
        CenterY = Actor.CordY

        ' Each look owns 60 frames, 10 per direction. The base frame sets MainHeight and
        ' MainWidth.
        LookID = NPC(Index).Look * 60
        If NPCTextureLoaded(LookID) = False Then
            NPCTextureLoaded(LookID) = True
            NPCTexture(LookID) = LoadTextureFromFile("NPC.gil", LookID + 1, 11, 0, True)
        End If

        NPC(Index).MainHeight = NPCReturnHeight(LookID)
        NPC(Index).MainWidth = NPCReturnWidth(LookID)

        ' Example: Look 2, Direction 3, Animation 1 gives 120 + 1 + 30 = 151.
        LookID = (NPC(Index).Look * 60) + NPC(Index).Animation + (NPC(Index).Direction * 10)

        If NPCTextureLoaded(LookID) = False Then
            NPCTextureLoaded(LookID) = True
            NPCTexture(LookID) = LoadTextureFromFile("NPC.gil", LookID + 1, 11, 0, True)
        End If

        ' Uses 48 by 32 pixels per tile, relative to Actor at the screen centre, with the same
        ' formula as DrawMob.
        ScreenX = (ScreenWidth / 2) + (48 * (NPC(Index).CordX - CenterX)) - 30 + NPCReturnOffsetX(LookID)
        ScreenY = (ScreenHeight / 2) + (32 * (NPC(Index).CordY - CenterY)) - 75 + NPCReturnOffsetY(LookID) - 10

        NPC(Index).MainTop = ScreenY
        NPC(Index).MainLeft = ScreenX
        NPC(Index).MainPlaceX = NPCReturnOffsetX(LookID)
        NPC(Index).MainPlaceY = NPCReturnOffsetY(LookID)
        NPC(Index).CurrentHeight = NPCReturnHeight(LookID)
        NPC(Index).CurrentWidth = NPCReturnWidth(LookID)
        If NPCTextureLoaded(LookID) = True Then
            GameSprite.Draw(NPCTexture(LookID), Rectangle.Empty, New Vector3(0, 0, 0), New Vector3(ScreenX, ScreenY, 0), Color.White)
        End If
    End Sub


End Module
