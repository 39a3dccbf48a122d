Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Every field here is shared across the whole process. A VB module is static, so its arrays are
''' allocated once, on first use of any member, and live until exit. A declaration X(n) gives an
''' upper bound of n, so the array has n + 1 slots, as the trailing comments note.
''' </summary>
Module Variables


    ''' <summary>
    ''' Single rather than Double, so angle math stays in Single. 3.1415927 is Math.PI rounded to
    ''' the nearest Single.
    ''' </summary>
    Public Const PI As Single = 3.1415927

    Public PresentMode As Integer

    Public TempPlayerDirection As Integer

    Public MoveSpeed As Integer
    Public AttackSpeed As Integer

    Public DebugAlpha As Boolean
    Public DebugLastMove As Boolean
    Public LastDebugMove1 As Long
    Public LastDebugMove2 As Long
    Public LastDebugMove3 As Long
    Public LastDebugMove4 As Long

    Public UseServerWalk As Boolean
    Public ProcessPlayerMoveBusy As Boolean
    Public FogColour As Color

    ''' <summary>
    ''' Declared before LoginIP and LoginPort further down. Module field initializers run in
    ''' declaration order, so moving this line below them would leave Config as Nothing when they
    ''' read it.
    ''' </summary>
    Public Config As New modSettings.Settings()

    Public InventorySelect As Boolean
    Public EquipSelect As Boolean
    Public BeltSelect As Boolean
    Public BeltIndex As Short
    Public BeltSelectX As Integer
    Public BeltSelectY As Integer
    Public EquipSelectX As Integer
    Public EquipSelectY As Integer
    Public EquipSelectWidth As Integer
    Public EquipSelectIndex As Short
    Public EquipSelectHeight As Integer
    Public InventoryX As Integer
    Public InventoryY As Integer
    Public TempStun As Integer
    Public NewSlotIndex As Short
    Public NewSlotX As Short
    Public NewSlotY As Short
    Public Check1 As Integer
    Public HighlightText As String
    Public HighlightOn As Boolean
    Public HighlightLeft As Integer
    Public HighlightType As Integer
    Public HighlightIndex As Integer
    Public HighlightTop As Integer


    Public FrmMain As FrmDirectX
    Public GammaTimer As TimerClass
    Public CharSelTimer As TimerClass

    Public TempMoveTimer As TimerClass
    Public AARate As Boolean

    ''' <summary>
    ''' A Structure, not a class, so assigning a timer to a local copies it. Changing LastTick or
    ''' Enabled on the copy leaves the shared timer as it was, so update the module field itself.
    ''' </summary>
    Public Structure TimerClass
        Public LastTick As Long
        Public Enabled As Boolean
        Public Interval As Long
    End Structure

    Public LastPlayerStand As Long
    Public LastPlayerMove As Long
    Public LastPlayerDie As Long
    Public LastPlayerAttack As Long
    Public LastPlayerCast As Long
    Public LastPlayerStun As Long

    Public Screen As Integer
    Public Background As Integer

    Public ScreenWidth As Integer
    Public ScreenHeight As Integer

    Public SelectBox As Integer

    Public FormHandle As Integer

    Public MouseControl As System.Windows.Forms.MouseEventArgs
    Public KeyboardDown As Boolean
    Public MouseButtonDown As Boolean
    Public MouseButtonType As System.Windows.Forms.MouseButtons
    Public CursorX As Integer
    Public CursorY As Integer
    Public CursorX2 As Integer
    Public CursorY2 As Integer

    Public SelectCordX As Integer
    Public SelectCordY As Integer
    Public MouseGameDown As Boolean

    Public TextOverlayX As Integer
    Public TextOverlayY As Integer
    Public TextOverlayType As Short
    Public TextOverlayColour As Integer
    Public TextOverlay As Boolean

    Public Running As Boolean
    Public D3D As Device
    Public D3Dpp As PresentParameters
    Public DP As DisplayMode
    Public GameSprite As Sprite
    Public TempBox As Line
    Public TempLine As Line
    Public AlphaSurface As Surface
    Public GameSurface As Surface
    Public AlphaTexture As Texture

    Public TextOverlayText(10) As String '*11
    Public Structure TextType2
        Public D3DNormal As Font
        Public D3DBold As Font
        Public SystemNormal As System.Drawing.Font
        Public SystemBold As System.Drawing.Font
    End Structure
    Public Structure TextType
        Public Size7 As TextType2
        Public Size8 As TextType2
        Public Size9 As TextType2
        Public Size10 As TextType2
        Public Size11 As TextType2
        Public Size12 As TextType2
        Public Size14 As TextType2
        Public Size16 As TextType2
    End Structure
    Public TempText As TextType
    Public TempText2 As TextType
    Public TempText3 As TextType

    ''' <summary>
    ''' Each texture array is paired with a Boolean array of the same bounds, and flag slot i
    ''' belongs to texture slot i. Texture slots start as Nothing.
    ''' </summary>
    Public FogTexture(9) As Texture '*10
    Public FogLoaded(9) As Boolean '*10

    Public HumEffectTexture(10000) As Texture ' *10001
    Public HumEffectLoaded(10000) As Boolean '*10001

    Public ChatOverHead(700) As Boolean '*701
    Public ChatOverHeadTick(700) As Long '*701
    Public ChatExist(700) As Boolean '*701
    Public ChatText(700) As String '*701
    Public ChatColour(700) As Integer '*701
    Public ChatPlayerID(700) As Integer '*701

    ''' <summary>
    ''' Two-dimensional: 6 by 101 slots, 606 in all. Both arrays must keep the same bounds.
    ''' </summary>
    Public CharSelTexture(5, 100) As Texture '(,) *6, 101)
    Public CharSelLoaded(5, 100) As Boolean '(,) *6, 101)

    Public AccountInput(8) As String '*9

    Public StayLight As Long
    Public LastMsgTick As Long
    Public LastMsgString As String

    Public ChatLines As Integer
    Public ChatModeOn As Boolean
    Public InputChat As String
    Public InputChatSelected As Boolean
    Public MsgedPlayer As Boolean
    Public ChatPointer As Integer
    Public ChatExtended As Boolean

    Public InfoBoxShow As Boolean
    Public InfoBoxButtons As Integer
    Public InfoBoxText As String
    Public EndResult As Integer

    Public LoginInput As String
    Public PasswordInput As String
    Public LoginSelText As Integer

    Public ChangeBackLink As Integer
    ''' <summary>
    ''' True while the account form serves as the change-password screen.
    ''' </summary>
    Public ChangePasswordMode As Boolean
    Public ChangeBackMode As Boolean
    Public ChangeBackBlend As Single

    Public CharNewShow As Boolean
    Public CharNewState As Integer
    Public CharNewInput As String
    Public CharNewClass As Integer
    Public CharNewSex As Integer
    Public CharNewImage1 As Integer
    Public CharNewInterval1 As Integer
    Public CharNewSet1 As Integer
    Public CharNewShow1 As Boolean
    Public CharNewStone1 As Boolean
    Public CharNewImage2 As Integer
    Public CharNewInterval2 As Integer
    Public CharNewSet2 As Integer
    Public CharNewShow2 As Boolean
    Public CharNewStone2 As Boolean
    Public CharNewSelect As Integer
    Public CharNewCharSelect As Integer

    Public OverlayTexture As Texture
    Public OverlayLoaded As Boolean
    Public CursorTexture As Texture
    Public CursorLoaded As Boolean
    Public ShowCursor As Boolean

    ''' <summary>
    ''' 10001 by 11 = 110,011 slots in each of these four parallel arrays. The Loaded, Height and
    ''' Width entries describe the texture at the same pair of indices, so all four must keep the
    ''' same bounds.
    ''' </summary>
    Public ObjectTexture(10000, 10) As Texture '(,) '*10001, 11)
    Public ObjectTextureLoaded(10000, 10) As Boolean '(,) '*10001, 11)
    Public ObjectTextureHeight(10000, 10) As Integer '(,) '*10001, 11)
    Public ObjectTextureWidth(10000, 10) As Integer '(,) '*10001, 11)
    Public BigTexture(10000) As Texture '*10001
    Public BigTextureLoaded(10000) As Boolean '*10001
    Public BigTextureHeight(10000) As Integer '*10001
    Public BigTextureWidth(10000) As Integer '*10001
    Public SmallTexture(10000) As Texture '*10001
    Public SmallTextureLoaded(10000) As Boolean '*10001
    Public SmallTextureHeight(10000) As Integer '*10001
    Public SmallTextureWidth(10000) As Integer '*10001

    ''' <summary>
    ''' 50001 slots each. The reference arrays take memory even while every element is Nothing,
    ''' about 200 KB each in a 32-bit process and 400 KB in a 64-bit one.
    ''' </summary>
    Public WeaponTexture(50000) As Texture '*50001
    Public WeaponTextureLoaded(50000) As Boolean '*50001
    Public HumTexture(50000) As Texture '*50001
    Public HumTextureLoaded(50000) As Boolean '*50001

    Public Class clsImage
        Public PlayerTexture As Texture
        Public Width As Integer
        Public Height As Integer
        Public OffsetX As Integer
        Public OffsetY As Integer
    End Class

    Public BackgroundTexture(100) As Texture '*101
    Public BackgroundLoaded(100) As Boolean '*101
    Public GUITextureLoaded(100) As Boolean '*101
    Public GUITexture(100) As Texture '*101
    Public MinimapTextureLoaded(1000) As Boolean '*1001
    Public MinimapTexture(1000) As Texture '*1001
    Public MinimapItemsTextureLoaded(10) As Boolean '*11
    Public MinimapItemsTexture(10) As Texture '*11
    Public Structure GUIType
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Exist As Boolean
        Public X As Integer
        Public Y As Integer
        Public DragTick As Long
        Public DragX As Integer
        Public DragY As Integer
        Public Image As Integer
        Public DefaultFade As Single
        Public Fade As Single
        Public Dragable As Boolean
        Public Selectable As Boolean
        Public Screen As Integer
        Public Background As Integer
    End Structure
    ''' <summary>
    ''' GUI(i).X = 5 changes the stored element in place. Copying GUI(i) into a local, or looping
    ''' with For Each, works on a copy, and changes to it are lost.
    ''' </summary>
    Public GUI(100) As GUIType '*101

    Public StdItemTexture(10000) As Texture '*10001
    Public StdItemTextureLoaded(10000) As Boolean '*10001
    Public StateItemTexture(10000) As Texture '*10001
    Public StateItemTextureLoaded(10000) As Boolean '*10001
    Public FloorItemTexture(10000) As Texture '*10001
    Public FloorItemTextureLoaded(10000) As Boolean '*10001


    Public GUIButtonTexture(30) As Texture '*31
    Public GUIButtonTextureLoaded(30) As Boolean '*31
    Public ButtonTexture(100) As Texture '*101
    Public ButtonTextureLoaded(100) As Boolean '*101
    Public HeroSkillTexture(17) As Texture '*18
    Public HeroSkillTextureLoaded(17) As Boolean '*18
    Public MenuButton(1000) As ButtonType1 '*1001
    Public MagicButtonTexture(50) As Texture '*51
    Public MagicButtonLoaded(50) As Boolean '*51


    ''' <summary>
    ''' Dim inside a Structure declares Public fields, the same as the Public members of GUIType.
    ''' </summary>
    Public Structure ButtonType1
        Dim Image As Integer
        Dim Image2 As Integer
        Dim Visible As Boolean
        Dim Width As Integer
        Dim Height As Integer
        Dim Exist As Boolean
        Dim X As Integer
        Dim Y As Integer
        Dim Screen As Integer
        Dim Background As Integer
    End Structure

    Public ButtonLastClick As Long

    Public GUISelect As Boolean
    Public GUISelected As Integer
    Public GUIOnTop As Integer
    Public DragOn As Boolean
    Public DragItem As Integer
    Public GUIButtonSelected As Short
    Public GUIButtonX As Short
    Public GUIButtonY As Short
    Public GUIButtonIsSelected As Boolean

    Public ButtonSelected As Integer
    Public ButtonIsSelected As Boolean


    Public FPS As Integer
    Public FPSShow As Integer
    Public FPSTick As Long

    Public StackLoadMap As Boolean

    Structure MapType
        Public Width As Short
        Public Height As Short
        Public Name As String
        Public MiniMap As Integer
        Public MiniMapOption As Short
    End Structure
    Public Map As MapType
    Structure TileType
        Public TileSmall As Integer
        Public TileSmallExist As Boolean
        Public TileBig As Integer
        Public TileBigExist As Boolean
        Public TileObject As Integer
        Public TileObjectSet As Integer
        Public TileObjectExist As Boolean
        Public TileMapCollision As Boolean
        Public TileUnitCollisions As Integer
    End Structure
    ''' <summary>
    ''' 1001 by 1001 = 1,002,001 tiles, allocated once whatever size the loaded map is. Both indices
    ''' must stay within 0 to 1000, so a map wider or taller than 1001 tiles cannot be stored.
    ''' </summary>
    Public Tile(1000, 1000) As TileType '(,) '*1001, 1001)


    Public Actor As New clsPlayer


    Public HoldingItem As Boolean
    Public HoldingItemImage As Integer
    Public HoldingItemType As Integer
    Public HoldingItemX As Integer
    Public HoldingItemY As Integer
    Public HoldingItemIndex As Short

    Public Structure FloorItemType
        Public Exist As Boolean
        Public CordX As Integer
        Public CordY As Integer
        Public Look As Integer
        Public Name As String
        Public ServerIndex As Integer
    End Structure
    Public FloorItem(1000) As FloorItemType '*1001
    Public TotalFloorItems As Integer

    Public PlayerGameIndex(10000) As Integer '*10001
    Public FloorItemGameIndex(10000) As Integer '*10001
    Public ItemGameIndex(100000) As Integer '*100001
    Public NPCGameIndex(10000) As Integer '*10001
    Public MobGameIndex(100000) As Integer '*100001


    Public LightTotal As Integer
    Public LightType(1000) As Integer '*1001
    Public LightIndex(1000) As Integer '*1001
    Public LightMapCordX(1000) As Integer '*1001
    Public LightMapCordY(1000) As Integer '*1001
    Public LightExist(1000) As Boolean '*1001


    Public MagicTexture(1, 10000) As Texture '(,) '*2, 10001)
    Public MagicTextureLoaded(1, 10000) As Boolean '(,) '*2, 10001)


    Public MagicActionLastTick As Long
    Public TotalMagic As Integer
    Structure MagicType
        Public TickMiss As Short
        Public Ticks As Short
        Public FollowPlayer As Boolean
        Public FollowMob As Boolean
        Public FollowPlayerID As Integer
        Public FollowMobID As Integer
        Public Light As Short
        Public StartFrame As Integer
        Public EndFrame As Integer
        Public MagicFile As Short
        Public Exist As Boolean
        Public CordX As Single
        Public CordY As Single
        Public X As Short
        Public Y As Short
        Public Animation As Short
        Public LightIndex As Integer
    End Structure
    Public Magic(1000) As MagicType '*1001

    Public NPCChatName As String
    Public NPCChatText As String
    Public NPCChatServerIndex As Integer
    Public NPCTexture(10000) As Texture '*10001
    Public NPCTextureLoaded(10000) As Boolean '*10001

    Public NPCActionLastTick As Long
    Public TotalNPC As Integer
    Structure NPCType
        Public Name As String
        Public CordX As Integer
        Public CordY As Integer
        Public ServerIndex As Integer
        Public Look As Integer
        Public Direction As Short
        Public Exist As Boolean
        Public LightIndex As Integer
        Public Animation As Integer
        Public MainLeft As Integer
        Public MainTop As Integer
        Public MainWidth As Integer
        Public MainHeight As Integer
        Public CurrentWidth As Integer
        Public CurrentHeight As Integer
        Public MainPlaceX As Integer
        Public MainPlaceY As Integer
    End Structure
    Public NPC(1000) As NPCType '*1001

    Public MobTexture(100000) As Texture '*100001
    Public MobTextureLoaded(100000) As Boolean '*100001

    Public LastMobStandTick As Long
    Public LastMobMoveTick As Long
    Public LastMobStunTick As Long
    Public LastMobAttackTick As Long
    Public LastMobDieTick As Long
    Public TotalMob As Integer
    Structure MobType
        Public Name As String
        Public CordX As Single
        Public CordY As Single
        Public X As Integer
        Public Y As Integer
        Public ServerIndex As Integer
        Public ActionLook As Short
        Public Look As Short
        Public File As Short
        Public Direction As Short
        Public Exist As Boolean
        Public LightIndex As Integer
        Public Animation As Integer
        Public MainLeft As Integer
        Public MainTop As Integer
        Public MainWidth As Integer
        Public MainHeight As Integer
        Public CurrentWidth As Integer
        Public CurrentHeight As Integer
        Public MainPlaceX As Integer
        Public MainPlaceY As Integer
        Public OwnerName As String
        Public HP As Integer
        Public MP As Integer
        Public MaxHP As Integer
        Public Status As Integer
        Public ActionState As Integer
        Public IsDead As Boolean
        Public IsPet As Boolean
        Public IsReved As Boolean
        ''' <summary>
        ''' Arrays inside a structure start as Nothing, so Initialize must run on each element
        ''' before any Stack array is indexed. Call it on the stored element, as
        ''' Mob(i).Initialize(), so the arrays attach to the array slot and not to a copy. Copying
        ''' one MobType into another copies the structure, but both copies then share the same Stack
        ''' arrays, because arrays are reference types.
        ''' </summary>
        Public StackDirection() As Short '(35)
        Public StackCordX() As Short '(35)
        Public StackCordY() As Short '(35)
        Public StackActionType() As Modenums.PlayerActionType '(35)
        Public StackExist() As Boolean '(35)
        Public StackItems As Short

        ''' <summary>
        ''' Each Stack array has 36 slots, 0 to 35. New arrays are zero-filled, so every
        ''' StackActionType entry starts at 0, which is no PlayerActionType member, and every
        ''' StackExist entry starts False.
        ''' </summary>
        Public Sub Initialize()
            StackDirection = New Short(35) {}
            StackCordX = New Short(35) {}
            StackCordY = New Short(35) {}
            StackActionType = New Modenums.PlayerActionType(35) {}
            StackExist = New Boolean(35) {}
        End Sub
    End Structure
    Public Mob(1000) As MobType '*1001
    Public TotalPlayer As Integer
    Public SelChrIP As String
    Public SelChrPort As Integer
    Public GameIP As String
    Public GamePort As Integer

    Public Notice As String
    Public SoundPlayBusy As Boolean
    Public SoundPlayTick As Long

    Public PacketBusy As Boolean

    Structure PlayerType
        Public PlayerID As Integer
        Public Name As String
        Public NameColour As Short
        Public Dir As Byte
        ''' <summary>
        ''' This nested enum is a separate type from Modenums.Genders, although both give Male the
        ''' value 0 and Female the value 1.
        ''' </summary>
        Enum Genders
            Male
            Female
        End Enum
        Public Gender As Genders
        Public Hair As Byte
        Public Guild As String
        Public MainHeight As Integer
        Public MainWidth As Integer
        Public CurrentHeight As Integer
        Public CurrentWidth As Integer
        Public MainLeft As Integer
        Public MainTop As Integer
        Public MainPlaceX As Integer
        Public MainPlaceY As Integer
        Public X As Short
        Public Y As Short
        Public LastX As Short
        Public LastY As Short
        Public CordX As Single
        Public CordY As Single
        Public Light As Byte
        Public LightIndex As Integer
        Public HP As Integer
        Public MaxHP As Integer
        Public MP As Integer
        Public MaxMP As Integer
        Public Reved As Boolean
        Public IsDead As Boolean
        Public Status As Integer
        Public MagicShieldEffect As Boolean
        Public MagicShieldEffectAnimation As Integer
        Public CastDirection As Integer
        Public LockDirection As Boolean
        Public Stance As Short
        Public MoveType As Integer
        ''' <summary>
        ''' Same rules as MobType: these stay Nothing until Initialize runs on the element. All
        ''' stack arrays hold 36 entries (0 to 35) except StackExist, which holds 136 (0 to 135), so
        ''' an index above 35 is valid only for StackExist. EquipItem holds 14 entries, 0 to 13.
        ''' </summary>
        Public StackDirection() As Short '(35)
        Public StackCordX() As Short '(35)
        Public StackUseSound() As Boolean '(35)
        Public StackCordY() As Short '(35)
        Public StackMoveType() As Short '(35)
        Public StackActionType() As Modenums.PlayerActionType '(35)
        Public StackExist() As Boolean '(135)
        Public StackItems As Short
        Public EquipItem() As clsPlayer.ItemType '(13)
        Public ActionLook As Integer
        Public LastActionTick As Long
        Public LastNextActionTick As Long
        Public ActionState As Integer
        Public Animation As Integer
        Public StanceTick As Long
        Public Exist As Boolean

        Public Sub Initialize()
            EquipItem = New clsPlayer.ItemType(13) {}
            StackDirection = New Short(35) {}
            StackUseSound = New Boolean(35) {}
            StackCordX = New Short(35) {}
            StackCordY = New Short(35) {}
            StackMoveType = New Short(35) {}
            StackExist = New Boolean(135) {}
            StackActionType = New Modenums.PlayerActionType(35) {}
        End Sub
    End Structure
    Public Player(1000) As PlayerType

    ''' <summary>
    ''' Parsed from the digit string once, when the module initializes. CLng throws if the string is
    ''' not numeric.
    ''' </summary>
    Public Version As Long = CLng("20051201")
    Public SoundOn As Boolean
    Public MusicOn As Boolean

    ''' <summary>
    ''' Copied from Config once, when the module initializes. Later changes to Config.LoginIP or
    ''' Config.LoginPort do not reach these fields.
    ''' </summary>
    Public LoginIP As String = Config.LoginIP
    Public LoginPort As Integer = Config.LoginPort

    ''' <summary>
    ''' Returns a whole number from Low to High inclusive. Rnd is in [0, 1), so Rand(1, 6) scales to
    ''' [0, 6), truncates to 0 to 5, and adds 1. Low = High always returns Low. High - Low + 1 uses
    ''' Integer arithmetic, so a range wider than Integer.MaxValue throws OverflowException under
    ''' the default overflow checking.
    ''' </summary>
    Public Function Rand(ByVal Low As Integer, ByVal High As Integer) As Integer
        Return CInt(Int((High - Low + 1) * Rnd()) + Low)
    End Function


    Public ChangingScene As Boolean = False


    Public ShiftDown As Boolean = False

    Public CtrlDown As Boolean = False

End Module
