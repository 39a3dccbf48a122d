' Holds the program-wide state shared by every other part of the client: connection and input
' flags, tick-based timers, the Direct3D device and its texture caches, chat buffers, and the
' arrays of players, NPCs, lights and map tiles. Each texture array sits beside a Loaded array
' with the same bounds, and the two are read by the same index. All fields are set up when the
' module is first touched, in declaration order, so Config exists before LoginIP and LoginPort
' read from it. Rand supplies inclusive random integers, and the structures at the end give the
' record layouts that these arrays hold.
Imports System.Net.Sockets
Imports System.Math
Imports System.Threading
Imports System.Media.SoundPlayer
Imports Microsoft.DirectX

Module Variables

#Region "Declarations"
    Public Connected As Boolean
    '// General Splendid
    Public LoadClient As New Thread(AddressOf modClient.StartClient)

    '// My new area for the better DirectX
    Public PresentMode As Integer

    ''' <summary>
    ''' The ! suffix makes this a Single literal, so it mixes with Single coordinates without a
    ''' widening to Double.
    ''' </summary>
    Public Const PI As Single = 3.1415927!

    '// Timers used for certain things
    Public GammaTimer As TimerClass
    ''' <summary>
    ''' TimerClass is a structure, so copying one of these into a local and changing it leaves the
    ''' module field untouched; update the field itself.
    ''' </summary>
    Public CharSelTimer As TimerClass
    Public TempMoveTimer As TimerClass

    Public TempPlayerDirection As Integer
    Public MoveSpeed As Integer

    Public DebugAlpha As Boolean
    Public DebugLastMove As Boolean

    Public LastDebugMove1 As Long
    Public LastDebugMove2 As Long
    Public LastDebugMove3 As Long
    Public LastDebugMove4 As Long

    Public UseServerWalk As Boolean

    Public ProcessPlayerMoveBusy As Boolean

    '/ Highlight Text Box
    Public HighlightText As String
    Public HighlightOn As Boolean
    Public HighlightLeft As Integer
    Public HighlightType As Integer
    Public HighlightIndex As Integer
    Public HighlightTop As Integer
    '/ End Highlight Text Box

    Public FrmMain As FrmDirectX
    ''' <summary>
    ''' Must stay above LoginIP and LoginPort. Module field initializers run in textual order, and
    ''' reading Config before it is created would throw a NullReferenceException.
    ''' </summary>
    Public Config As New modSettings.Settings

    '#####################################################
    '#####################################################
    '\\\\\ Here is where we store all of the flags /////
    '#####################################################
    '#####################################################

    Public AARate As Boolean
    ''' <summary>
    ''' Copied once at initialization, so later changes to Config.LoginIP or Config.LoginPort do not
    ''' reach these fields.
    ''' </summary>
    Public LoginIP As String = Config.LoginIP
    Public LoginPort As Integer = Config.LoginPort
    Public Version As Long = 20051201
    Public LastPlayerStand As Long
    Public LastPlayerMove As Long
    Public Screen As Integer
    Public Background As Integer

    Public ScreenWidth As Integer
    Public ScreenHeight As Integer
    Public SelectBox As Integer
    Public FormHandle As Integer

    Public MouseControl As MouseEventArgs
    Public ShiftDown As Boolean = False
    Public CtrlDown As Boolean = False
    Public KeyboardDown As Boolean

    Public MouseButtonDown As Boolean
    Public MouseButtonType As MouseButtons
    Public CursorX As Integer
    Public CursorY As Integer
    Public CursorX2 As Integer
    Public CursorY2 As Integer
    Public SelectCordX As Integer
    Public SelectCordY As Integer
    Public MouseGameDown As Boolean

    Public Running As Boolean

    '/ Global variables which are referred to throughout the program.
    Public D3D As Direct3D.Device
    Public D3Dpp As Direct3D.PresentParameters
    Public DP As Direct3D.DisplayMode
    Public GameSprite As Direct3D.Sprite

    '/ Temporary names for the traveling business.
    Public TempBox As Direct3D.Line
    Public TempLine As Direct3D.Line
    Public AlphaSurface As Direct3D.Surface
    Public AlphaTexture As Direct3D.Texture
    Public GameSurface As Direct3D.Surface

    '/ Temporary texts to prevent memory leaks.
    Public TempText As TextType
    Public TempText2 As TextType
    Public TempText3 As TextType
    Public StayLight As Long

    '/ Chatbox
    Public ChatLines As Integer
    Public ChatModeOn As Boolean
    Public InputChat As String
    Public InputChatSelected As Boolean
    Public MsgedPlayer As Boolean
    Public ChatExtended As Boolean
    Public InfoBoxShow As Boolean
    Public InfoBoxButtons As Integer
    Public InfoBoxText As String
    Public EndResult As Integer

    '/ Start Screen
    Public LoginInput As String
    Public PasswordInput As String
    Public LoginSelText As Integer
    Public ChangeBackLink As Integer

    Public ChangeBackMode As Boolean
    Public ChangeBackBlend As Single

    '# New Char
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

    'Cursor Overlay
    Public OverlayTexture As Direct3D.Texture
    Public OverlayLoaded As Boolean
    Public CursorTexture As Direct3D.Texture
    Public CursorLoaded As Boolean
    Public ShowCursor As Boolean
    'End Cursor overlay.

    '/ Item, map objects, tiles, etc.
    Public FogTexture(9) As Direct3D.Texture
    Public FogLoaded(9) As Boolean
    '/ used for our lights
    Public HumEffectTexture(1000) As Direct3D.Texture
    Public HumEffectLoaded(1000) As Boolean

    '/ Chats
    Public ChatHistoryShow(3000) As Boolean
    ''' <summary>
    ''' The three ChatHistory arrays are parallel, 3001 entries each, and share one index per line.
    ''' </summary>
    Public ChatHistoryText(3000) As String
    Public ChatHistoryColour(3000) As Integer

    ''' <summary>
    ''' Eight visible chat slots, 0 to 7, kept as parallel arrays just like the history.
    ''' </summary>
    Public ChatShow(7) As Boolean
    Public ChatText(7) As String
    Public ChatColour(7) As Integer

    '/ Buttons and GUI's
    Public CharSelTexture(5, 100) As Direct3D.Texture
    Public CharSelLoaded(5, 100) As Boolean

    Public AccountInput(8) As String

    ''' <summary>
    ''' Each of these four parallel arrays has 10001 × 11 = 110011 slots, with the first index
    ''' running from 0 to 10000 and the second from 0 to 10.
    ''' </summary>
    Public ObjectTexture(10000, 10) As Direct3D.Texture
    Public ObjectTextureLoaded(10000, 10) As Boolean
    Public ObjectTextureHeight(10000, 10) As Integer
    Public ObjectTextureWidth(10000, 10) As Integer

    Public BigTexture(10000) As Direct3D.Texture
    Public BigTextureLoaded(10000) As Boolean
    Public BigTextureHeight(10000) As Integer
    Public BigTextureWidth(10000) As Integer

    Public SmallTexture(10000) As Direct3D.Texture
    Public SmallTextureLoaded(10000) As Boolean
    Public SmallTextureHeight(10000) As Integer
    Public SmallTextureWidth(10000) As Integer

    Public HumTexture(50000) As Direct3D.Texture
    Public HumTextureLoaded(50000) As Boolean

    '/ Values for the GUI's/Windows in-game
    Public BackgroundTexture(100) As Direct3D.Texture
    Public BackgroundLoaded(100) As Boolean

    Public GUITextureLoaded(100) As Boolean
    Public GUITexture(100) As Direct3D.Texture
    ''' <summary>
    ''' GUI holds GUIType values rather than references, so editing a copied element does not change
    ''' GUI itself; write back through GUI(i).
    ''' </summary>
    Public GUI(100) As GUIType

    Public GUIButtonTexture(20) As Direct3D.Texture
    Public GUIButtonTextureLoaded(20) As Boolean

    Public ButtonTexture(100) As Direct3D.Texture
    Public ButtonTextureLoaded(100) As Boolean
    Public MenuButton(1000) As ButtonType1
    Public GUISelected As Integer
    '# Button timer is to prevent a few problems
    Public ButtonLastClick As Long
    Public ButtonSelected As Integer
    Public ButtonIsSelected As Boolean

    '/ FPS
    Public FPS As Integer
    Public FPSShow As Integer
    Public FPSTick As Long

    '/ Map
    Public Map As MapType
    Public LightTotal As Integer

    '/ NPC Chat
    Public NPCChatName As String
    Public NPCChatText As String
    Public NPCChatServerIndex As Integer
    Public NPCActionLastTick As Long

    ''' <summary>
    ''' Created at module initialization, so Actor is never Nothing unless something reassigns it.
    ''' </summary>
    Public Actor As New clsPlayer

    Public PlayerGameIndex(10000) As Integer
    Public FloorItemGameIndex(10000) As Integer
    Public ItemGameIndex(100000) As Integer
    Public NPCGameIndex(10000) As Integer
    Public MobGameIndex(100000) As Integer
    Public LightType(1000) As Integer
    Public LightIndex(1000) As Integer
    Public LightMapCordX(1000) As Integer
    Public LightMapCordY(1000) As Integer
    Public LightExist(1000) As Boolean
    Public NPCTexture(10000) As Direct3D.Texture
    Public NPCTextureLoaded(50000) As Boolean
    Public NPC(1000) As NPCType
    Public Player(1000) As PlayerType
    ''' <summary>
    ''' This allocates 1001 × 1001 = 1002001 TileType values up front, because structures are stored
    ''' inline. Map coordinates must stay within 0 to 1000 on both axes, or an
    ''' IndexOutOfRangeException follows.
    ''' </summary>
    Public Tile(1000, 1000) As TileType
    Public TotalNPC As Integer
    Public TotalPlayer As Integer
    Public SelChrIP As String
    Public SelChrPort As Integer
    Public GameIP As String
    Public GamePort As Integer
    Public Notice As String

    Public SoundOn As Boolean
    Public MusicOn As Boolean

#End Region

    ''' <summary>
    ''' Rnd returns a Single in [0, 1). Scaling it by the count High - Low + 1, flooring with Int
    ''' and adding Low gives a value from Low to High inclusive. For Rand(1, 6), Rnd 0.99 gives
    ''' 5.94, which floors to 5, and adding 1 returns 6. If High is below Low the count is zero or
    ''' negative, and the result falls outside the requested range.
    ''' </summary>
    Public Function Rand(ByVal Low As Integer, ByVal High As Integer) As Integer
        Return CInt(Int((High - Low + 1) * Rnd()) + Low)
    End Function

#Region "Types"
    ''' <summary>
    ''' Unlike the structures below, this is a reference type, so every variable that holds one
    ''' shares the same object.
    ''' </summary>
    Public Class clsImage
        Public PlayerTexture As Direct3D.Texture
        Public Width As Integer
        Public Height As Integer
        Public OffsetX As Integer
        Public OffsetY As Integer
    End Class

    ''' <summary>
    ''' The Stack arrays are Nothing until Initialize runs on each element, and Player(1000) starts
    ''' with every element in that state. Copying a PlayerType copies the array references, so both
    ''' copies then share the same stack arrays.
    ''' </summary>
    Public Structure PlayerType
        Public PlayerID As Integer
        Public Name As String
        Public NameColour As Short
        Public Dir As Byte
        Public Gender As Genders
        Public Hair As Byte
        Public Guild As String
        Public MainHeight As Integer
        Public MainWidth As Integer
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
        Public MoveType As Integer
        ''' <summary>
        ''' The five Stack arrays are parallel; one index describes one queued entry across all of
        ''' them.
        ''' </summary>
        Public StackDirection() As Short
        Public StackCordX() As Short
        Public StackCordY() As Short
        Public StackMoveType() As Short
        Public StackExist() As Boolean
        Public StackItems As Short
        Public ActionLook As Integer
        Public LastActionTick As Long
        Public LastNextActionTick As Long
        Public ActionState As Integer
        Public Animation As Integer
        Public Weapon As Integer
        Public Look As Integer
        Public Exist As Boolean

        ''' <summary>
        ''' ReDim with an upper bound of 5 gives six slots, 0 to 5. Without Preserve it discards any
        ''' existing contents, so calling Initialize again empties the stacks.
        ''' </summary>
        Public Sub Initialize()
            ReDim StackDirection(5)
            ReDim StackCordX(5)
            ReDim StackCordY(5)
            ReDim StackMoveType(5)
            ReDim StackExist(5)
        End Sub

        ''' <summary>
        ''' Inside this structure the unqualified name Genders resolves to this nested enum, not to
        ''' the module-level one in Modenums, so the Gender field uses this type.
        ''' </summary>
        Public Enum Genders
            Male = 0
            Female = 1
        End Enum
    End Structure

    Public Structure ButtonType1
        Public Image As Integer
        Public Image2 As Integer
        Public Visible As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Exist As Boolean
        Public X As Integer
        Public Y As Integer
        Public Screen As Integer
        Public Background As Integer
    End Structure

    Public Structure GUIType
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Exist As Boolean
        Public X As Integer
        Public Y As Integer
        Public DragX As Integer
        Public DragY As Integer
        Public Image As Integer
        Public DefaultFade As Single
        Public Fade As Single
        Public Dragable As Boolean
        Public DragOn As Boolean
        Public Selectable As Boolean
        Public Screen As Integer
        Public Background As Integer
    End Structure

    Public Structure MapType
        Public Width As Short
        Public Height As Short
        Public Name As String
    End Structure

    Public Structure NPCType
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
        Public MainPlaceX As Integer
        Public MainPlaceY As Integer
    End Structure

    ''' <summary>
    ''' Each TextType holds six sizes, and each size holds four fonts, so one TextType carries 24
    ''' font objects; TempText, TempText2 and TempText3 together hold 72.
    ''' </summary>
    Public Structure TextType
        Public Size7 As TextType2
        Public Size8 As TextType2
        Public Size9 As TextType2
        Public Size10 As TextType2
        Public Size11 As TextType2
        Public Size12 As TextType2
    End Structure

    ''' <summary>
    ''' Both Direct3D.Font and System.Drawing.Font implement IDisposable, so replacing one of these
    ''' fields without disposing the old font leaves its resources allocated until finalization.
    ''' </summary>
    Public Structure TextType2
        Public D3DNormal As Direct3D.Font
        Public D3DBold As Direct3D.Font
        Public SystemNormal As System.Drawing.Font
        Public SystemBold As System.Drawing.Font
    End Structure

    ''' <summary>
    ''' TileSmall, TileBig and TileObject are indices, each with an Exist flag beside it. TileObject
    ''' is paired with TileObjectSet, which matches the two-dimensional ObjectTexture arrays.
    ''' </summary>
    Public Structure TileType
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
    ''' Despite its name, this is a structure holding only a last tick, an interval and an enabled
    ''' flag. It does nothing by itself; code elsewhere has to compare the current tick against
    ''' LastTick + Interval.
    ''' </summary>
    Public Structure TimerClass
        Public LastTick As Long
        Public Enabled As Boolean
        Public Interval As Long
    End Structure
#End Region

End Module
