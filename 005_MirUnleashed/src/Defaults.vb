Option Explicit On

''' <summary>
''' Holds the screen, panel and button index constants and LoadDefaults, which fills the shared GUI
''' and MenuButton arrays, the Actor and Map records and other module-level state with starting
''' values. Within this module the only state read back is Screen and the positions of panels set
''' earlier in the same routine.
''' </summary>
Module Defaults
    ' Screens, as ProcessGoSelChar (0) and ProcessGoGame (1) set them.
    Public Const LOGO_SCREEN As Integer = 0
    ''' <summary>
    ''' LOGO_SCREEN and GAME_SCREEN are the two values LoadDefaults stores in each panel's Screen
    ''' field, written either by name or as the literal 0.
    ''' </summary>
    Public Const GAME_SCREEN As Integer = 1

    ' Panel indexes into GUI: the number the code itself uses for a panel (GUI(0) the bottom bar,
    ' GUI(1) login, GUI(2) map name, GUI(3) chat, GUI(4) character creation, GUI(5) notice, GUI(6)
    ' the HP bar, GUI(8) NPC dialog, GUI(9) magic book, GUI(10) character, GUI(11) bag, GUI(18)
    ' ghost form, GUI(19) belt, GUI(20) hero skills, GUI(21) the experience bar, GUI(100) the info
    ' box); a panel that no such use fits takes a number nothing else reads.
    Public Const HUD_BAR As Integer = 0
    ''' <summary>
    ''' Panel constants run from 0 to 30 with no name for index 7, and LoadDefaults never writes
    ''' GUI(7).
    ''' </summary>
    Public Const LOGIN_GUI As Integer = 1
    Public Const HUD_BAR_PA As Integer = 2
    Public Const PUBLIC_CHAT_GUI As Integer = 3
    Public Const LOADING_GCO_GUI As Integer = 4
    Public Const NOTICE_GUI As Integer = 5
    Public Const HPMPBAR_GEO_FILL_GUI As Integer = 6
    Public Const NPC_DIALOG_GUI As Integer = 8
    Public Const MAGIC_BOOK_GUI As Integer = 9
    Public Const CHARACTER_GUI As Integer = 10
    Public Const INVENTORY_GUI As Integer = 11
    Public Const WHISPER_BOX_GUI As Integer = 12
    Public Const SHOUT_BOX_GUI As Integer = 13
    Public Const GROUP_BOX_GUI As Integer = 14
    Public Const AVA_GUI As Integer = 15
    Public Const PARTY_BOX_GUI As Integer = 16
    Public Const ANIMATION_GUI As Integer = 17
    Public Const GHOST_FORM_GUI As Integer = 18
    Public Const BELT_GUI As Integer = 19
    Public Const HERO_SKILL_GUI As Integer = 20
    Public Const XPBAR_GEO_FILL_GUI As Integer = 21
    Public Const DIALOG_EXT_GUI As Integer = 22
    Public Const MINIMAP_GUI As Integer = 23
    Public Const NPCLIST_GUI As Integer = 24
    Public Const BLANK_QUEST_HUD_GUI As Integer = 25
    Public Const SLIDER_INDICATOR_GUI As Integer = 26
    Public Const FPS_GUI As Integer = 27
    Public Const CURSOR_IMAGE_GUI As Integer = 28
    Public Const XPBAR_POST_PA As Integer = 29
    Public Const HPMPBAR_POST_PA As Integer = 30
    ''' <summary>
    ''' INFO_BOX_GUI jumps to 100, so the GUI array must accept index 100, or LoadDefaults fails
    ''' when it sets the info box's X, Y and Image.
    ''' </summary>
    Public Const INFO_BOX_GUI As Integer = 100

    ' Button indexes into MenuButton: the quest buttons are the 8 to 13 that MirButtons sets up;
    ' the others follow their image numbers upward around them.
    Public Const PANEL_CLOSE_BUTTON As Integer = 0
    Public Const PANEL_EXIT_BUTTON As Integer = 1
    Public Const LARROW_BUTTON As Integer = 2
    Public Const RARROW_BUTTON As Integer = 3
    Public Const GURU_BUTTON As Integer = 4
    Public Const BANK_BUTTON As Integer = 5
    Public Const WARRIOR_BUTTON As Integer = 6
    Public Const MAIL_BUTTON As Integer = 7
    Public Const QUICKPLAY_BUTTON As Integer = 8
    Public Const NEXT_QUEST_BUTTON As Integer = 9
    Public Const PREVIOUS_QUEST_BUTTON As Integer = 10
    Public Const QUEST_ACCEPT_1_BUTTON As Integer = 11
    Public Const QUEST_ACCEPT_2_BUTTON As Integer = 12
    Public Const QUEST_COMPLETE_OK_BUTTON As Integer = 13
    Public Const STAR_BUTTON As Integer = 14
    Public Const LOGIN_BUTTON As Integer = 15
    Public Const NEXT_SCREEN_BUTTON As Integer = 16
    Public Const PLAY_BUTTON As Integer = 17
    Public Const CREATE_BUTTON As Integer = 18
    ' The info box's buttons: OK and Yes share a spot, and so do the two No buttons.
    Public Const INFO_YES_BUTTON As Integer = 97
    Public Const INFO_NO_BUTTON As Integer = 98
    Public Const INFO_CANCEL_BUTTON As Integer = 99
    Public Const INFO_OK_BUTTON As Integer = 100

    ''' <summary>
    ''' Resets player, screen and panel state to start-up values. The order matters: several panels
    ''' and buttons take their position from a panel set earlier (HUD_BAR, LOADING_GCO_GUI,
    ''' NPC_DIALOG_GUI, NPCLIST_GUI, LOGIN_GUI), so an anchor panel must be set before anything
    ''' placed relative to it.
    ''' </summary>
    Sub LoadDefaults()
        GUIOnTop = 0 'nothing on top
        ' Actor's level, direction, vitals, name, guild and coordinates are all overwritten below,
        ' so calling LoadDefaults again discards whatever values a character already had.
        Actor.Level = 0
        Actor.Dir = 4
        ' Start on LOGO_SCREEN. Of the panels set below, LOGIN_GUI, LOADING_GCO_GUI and NOTICE_GUI
        ' carry this screen by name, and NPCLIST_GUI carries it as the literal 0.
        Screen = LOGO_SCREEN
        Background = 4
        Map.Name = "NoMapName"
        Map.MiniMap = 98
        SoundOn = False
        MusicOn = False
        MoveSpeed = 700
        AttackSpeed = 0
        Actor.MapLight = 0
        AddLight(2, 0, 0, 0)
        ' Current HP and MP are set equal to their maximums, so both start full at 100 of 100.
        Actor.MaxMP = 100
        Actor.MaxHP = 100
        Actor.HP = 100
        Actor.MP = 100
        Actor.MapFileName = "0"
        If Screen = GAME_SCREEN Then StackLoadMap = True
        ' With HUD_BAR at Y = 544, this 650-pixel height leaves 650 - 544 = 106 pixels from the
        ' bar's top edge to the bottom. The belt, quest, chat and minimap panels sit just above
        ' it, between Y = 486 and Y = 509.
        ScreenWidth = 800
        ScreenHeight = 650
        Actor.Name = "ADM"
        Actor.Guild = "GameMasters"
        Actor.CordX = 300
        Actor.CordY = 300
        ' &H12C is 300, so the starting X and Y match CordX and CordY above.
        Actor.X = &H12C
        Actor.Y = &H12C
        ShowCursor = True

        ' HUD_BAR is the anchor for the XP bar, HP/MP bar, their overlays and the FPS panel, so
        ' moving it moves all of those too.
        GUI(HUD_BAR).Dragable = False
        GUI(HUD_BAR).Selectable = False
        GUI(HUD_BAR).Exist = True
        GUI(HUD_BAR).Visible = True
        GUI(HUD_BAR).Y = 544
        ' X = -1 puts the bar's left edge one pixel off screen, and every panel placed from
        ' HUD_BAR inherits that one-pixel shift in its X.
        GUI(HUD_BAR).X = -1
        GUI(HUD_BAR).DefaultFade = 1
        GUI(HUD_BAR).Image = 0
        ' HUD_BAR is the only fully set panel in this routine whose Background is never written,
        ' so it keeps whatever value it held before this call.
        GUI(HUD_BAR).Screen = GAME_SCREEN

        ' LOADING_GCO_GUI must be written before PANEL_CLOSE_BUTTON and PANEL_EXIT_BUTTON, which
        ' read its X and Y. Those two buttons also share its Background value of 2.
        GUI(LOADING_GCO_GUI).Exist = True
        GUI(LOADING_GCO_GUI).Dragable = False
        GUI(LOADING_GCO_GUI).Selectable = False
        GUI(LOADING_GCO_GUI).Visible = True
        GUI(LOADING_GCO_GUI).Y = 84
        GUI(LOADING_GCO_GUI).X = 136
        GUI(LOADING_GCO_GUI).DefaultFade = 1
        GUI(LOADING_GCO_GUI).Image = 4
        GUI(LOADING_GCO_GUI).Background = 2
        GUI(LOADING_GCO_GUI).Screen = LOGO_SCREEN

        ' At X = 664 the panel's left edge is 800 - 664 = 136 pixels from the right side of the
        ' 800-wide screen, and Y = 1 puts it one pixel below the top.
        GUI(HUD_BAR_PA).Exist = True
        GUI(HUD_BAR_PA).Dragable = True
        GUI(HUD_BAR_PA).Selectable = True
        GUI(HUD_BAR_PA).Visible = True
        GUI(HUD_BAR_PA).Y = 1
        GUI(HUD_BAR_PA).X = 664
        ' The D suffix makes these fades Decimal literals. In this routine every draggable panel
        ' gets 0.6 or 0.8 and the fixed panels get 1, with FPS_GUI the one fixed panel at 0.8.
        GUI(HUD_BAR_PA).DefaultFade = 0.6D
        GUI(HUD_BAR_PA).Image = 3
        GUI(HUD_BAR_PA).Background = 0
        GUI(HUD_BAR_PA).Screen = GAME_SCREEN

        ' MINIMAP_GUI and PUBLIC_CHAT_GUI both sit at Y = 509 and both start visible, with the
        ' chat panel 7 pixels further right at X = 10.
        GUI(MINIMAP_GUI).Exist = True
        GUI(MINIMAP_GUI).Dragable = True
        GUI(MINIMAP_GUI).Selectable = True
        GUI(MINIMAP_GUI).Visible = True
        GUI(MINIMAP_GUI).Y = 509
        GUI(MINIMAP_GUI).X = 3
        GUI(MINIMAP_GUI).DefaultFade = 0.6D
        GUI(MINIMAP_GUI).Image = 6
        GUI(MINIMAP_GUI).Background = 0
        GUI(MINIMAP_GUI).Screen = GAME_SCREEN

        ' NPC_DIALOG_GUI starts hidden, and so do the six buttons placed from its X and Y further
        ' down. Those button positions are plain integers worked out once when this routine runs,
        ' so a later change to the dialog's X or Y does not change them by itself.
        GUI(NPC_DIALOG_GUI).Exist = True
        GUI(NPC_DIALOG_GUI).Dragable = False
        GUI(NPC_DIALOG_GUI).Selectable = False
        GUI(NPC_DIALOG_GUI).Visible = False
        GUI(NPC_DIALOG_GUI).Y = 16
        GUI(NPC_DIALOG_GUI).X = 416
        GUI(NPC_DIALOG_GUI).DefaultFade = 1
        GUI(NPC_DIALOG_GUI).Image = 7
        GUI(NPC_DIALOG_GUI).Background = 0
        GUI(NPC_DIALOG_GUI).Screen = GAME_SCREEN

        ' Its Screen is written as the literal 0, the value of LOGO_SCREEN. Its Background of 3
        ' matches STAR_BUTTON, the one button placed from this panel, and NOTICE_GUI.
        GUI(NPCLIST_GUI).Exist = True
        GUI(NPCLIST_GUI).Dragable = False
        GUI(NPCLIST_GUI).Selectable = False
        GUI(NPCLIST_GUI).Visible = True
        GUI(NPCLIST_GUI).Y = 69
        GUI(NPCLIST_GUI).X = 228
        GUI(NPCLIST_GUI).DefaultFade = 1
        GUI(NPCLIST_GUI).Image = 8
        GUI(NPCLIST_GUI).Background = 3
        GUI(NPCLIST_GUI).Screen = 0

        GUI(XPBAR_GEO_FILL_GUI).Exist = True
        GUI(XPBAR_GEO_FILL_GUI).Dragable = False
        GUI(XPBAR_GEO_FILL_GUI).Selectable = False
        GUI(XPBAR_GEO_FILL_GUI).Visible = True
        ' Offsets are from HUD_BAR: with X = -1 and Y = 544 this gives X = 109, Y = 561.
        GUI(XPBAR_GEO_FILL_GUI).Y = GUI(HUD_BAR).Y + 17
        GUI(XPBAR_GEO_FILL_GUI).X = GUI(HUD_BAR).X + 110
        GUI(XPBAR_GEO_FILL_GUI).DefaultFade = 1
        GUI(XPBAR_GEO_FILL_GUI).Image = 9
        GUI(XPBAR_GEO_FILL_GUI).Background = 0
        GUI(XPBAR_GEO_FILL_GUI).Screen = GAME_SCREEN

        GUI(HPMPBAR_GEO_FILL_GUI).Exist = True
        GUI(HPMPBAR_GEO_FILL_GUI).Dragable = False
        GUI(HPMPBAR_GEO_FILL_GUI).Selectable = False
        GUI(HPMPBAR_GEO_FILL_GUI).Visible = True
        ' Same X as the XP bar, 16 pixels lower: X = 109, Y = 577.
        GUI(HPMPBAR_GEO_FILL_GUI).Y = GUI(HUD_BAR).Y + 33
        GUI(HPMPBAR_GEO_FILL_GUI).X = GUI(HUD_BAR).X + 110
        GUI(HPMPBAR_GEO_FILL_GUI).DefaultFade = 1
        GUI(HPMPBAR_GEO_FILL_GUI).Image = 10
        GUI(HPMPBAR_GEO_FILL_GUI).Background = 0
        GUI(HPMPBAR_GEO_FILL_GUI).Screen = GAME_SCREEN

        ' The whisper, shout and group boxes share Y = 50 and start hidden; at X = 50, 450 and
        ' 559, the shout and group boxes are 109 pixels apart.
        GUI(WHISPER_BOX_GUI).Exist = True
        GUI(WHISPER_BOX_GUI).Dragable = True
        GUI(WHISPER_BOX_GUI).Selectable = True
        GUI(WHISPER_BOX_GUI).Visible = False
        GUI(WHISPER_BOX_GUI).Y = 50
        GUI(WHISPER_BOX_GUI).X = 50
        GUI(WHISPER_BOX_GUI).DefaultFade = 0.8D
        GUI(WHISPER_BOX_GUI).Image = 11
        GUI(WHISPER_BOX_GUI).Background = 0
        GUI(WHISPER_BOX_GUI).Screen = GAME_SCREEN


        GUI(SHOUT_BOX_GUI).Exist = True
        GUI(SHOUT_BOX_GUI).Dragable = True
        GUI(SHOUT_BOX_GUI).Selectable = True
        GUI(SHOUT_BOX_GUI).Visible = False
        GUI(SHOUT_BOX_GUI).Y = 50
        GUI(SHOUT_BOX_GUI).X = 450
        GUI(SHOUT_BOX_GUI).DefaultFade = 0.8D
        GUI(SHOUT_BOX_GUI).Image = 12
        GUI(SHOUT_BOX_GUI).Background = 0
        GUI(SHOUT_BOX_GUI).Screen = GAME_SCREEN

        GUI(GROUP_BOX_GUI).Exist = True
        GUI(GROUP_BOX_GUI).Dragable = True
        GUI(GROUP_BOX_GUI).Selectable = True
        GUI(GROUP_BOX_GUI).Visible = False
        GUI(GROUP_BOX_GUI).Y = 50
        GUI(GROUP_BOX_GUI).X = 559
        GUI(GROUP_BOX_GUI).DefaultFade = 0.8D
        ' Image 13 is also given to CHARACTER_GUI further down, so both panels carry the same
        ' image number.
        GUI(GROUP_BOX_GUI).Image = 13
        GUI(GROUP_BOX_GUI).Background = 0
        GUI(GROUP_BOX_GUI).Screen = GAME_SCREEN

        ' AVA_GUI starts hidden near the top-left corner at (12, 22), with image 15, and can be
        ' dragged once shown.
        GUI(AVA_GUI).Exist = True
        GUI(AVA_GUI).Dragable = True
        GUI(AVA_GUI).Selectable = True
        GUI(AVA_GUI).Visible = False
        GUI(AVA_GUI).Y = 22
        GUI(AVA_GUI).X = 12
        GUI(AVA_GUI).DefaultFade = 0.8D
        GUI(AVA_GUI).Image = 15
        GUI(AVA_GUI).Background = 0
        GUI(AVA_GUI).Screen = GAME_SCREEN

        ' Only Exist, Visible and Image are set for this panel and the three below, so their other
        ' fields are left as they already were.
        GUI(PARTY_BOX_GUI).Exist = False
        GUI(PARTY_BOX_GUI).Visible = False
        GUI(PARTY_BOX_GUI).Image = 16

        GUI(ANIMATION_GUI).Exist = False
        GUI(ANIMATION_GUI).Visible = False
        GUI(ANIMATION_GUI).Image = 17

        GUI(SLIDER_INDICATOR_GUI).Exist = False
        GUI(SLIDER_INDICATOR_GUI).Visible = False
        GUI(SLIDER_INDICATOR_GUI).Image = 18

        GUI(CURSOR_IMAGE_GUI).Exist = False
        GUI(CURSOR_IMAGE_GUI).Visible = False
        GUI(CURSOR_IMAGE_GUI).Image = 19

        ' Sits at exactly the same offsets as XPBAR_GEO_FILL_GUI so it lies on top of the fill.
        ' Keep both offset pairs the same or they will separate.
        GUI(XPBAR_POST_PA).Exist = True
        GUI(XPBAR_POST_PA).Dragable = False
        GUI(XPBAR_POST_PA).Selectable = False
        GUI(XPBAR_POST_PA).Visible = True
        GUI(XPBAR_POST_PA).Y = GUI(HUD_BAR).Y + 17
        GUI(XPBAR_POST_PA).X = GUI(HUD_BAR).X + 110
        GUI(XPBAR_POST_PA).DefaultFade = 1
        GUI(XPBAR_POST_PA).Image = 20
        GUI(XPBAR_POST_PA).Background = 0
        GUI(XPBAR_POST_PA).Screen = GAME_SCREEN

        ' Matches the HPMPBAR_GEO_FILL_GUI offsets for the same reason, and uses the same image as
        ' the XP bar overlay.
        GUI(HPMPBAR_POST_PA).Exist = True
        GUI(HPMPBAR_POST_PA).Dragable = False
        GUI(HPMPBAR_POST_PA).Selectable = False
        GUI(HPMPBAR_POST_PA).Visible = True
        GUI(HPMPBAR_POST_PA).Y = GUI(HUD_BAR).Y + 33
        GUI(HPMPBAR_POST_PA).X = GUI(HUD_BAR).X + 110
        GUI(HPMPBAR_POST_PA).DefaultFade = 1
        GUI(HPMPBAR_POST_PA).Image = 20
        GUI(HPMPBAR_POST_PA).Background = 0
        GUI(HPMPBAR_POST_PA).Screen = GAME_SCREEN

        ' DIALOG_EXT_GUI is draggable and starts hidden at (202, 186); no button in this routine
        ' takes its position from it.
        GUI(DIALOG_EXT_GUI).Exist = True
        GUI(DIALOG_EXT_GUI).Dragable = True
        GUI(DIALOG_EXT_GUI).Selectable = True
        GUI(DIALOG_EXT_GUI).Visible = False
        GUI(DIALOG_EXT_GUI).Y = 186
        GUI(DIALOG_EXT_GUI).X = 202
        GUI(DIALOG_EXT_GUI).DefaultFade = 0.8D
        GUI(DIALOG_EXT_GUI).Image = 21
        GUI(DIALOG_EXT_GUI).Background = 0
        GUI(DIALOG_EXT_GUI).Screen = GAME_SCREEN


        ' BLANK_QUEST_HUD_GUI is visible from the start at (441, 486), 41 pixels right of
        ' BELT_GUI's X of 400 and 8 pixels above its Y of 494.
        GUI(BLANK_QUEST_HUD_GUI).Exist = True
        GUI(BLANK_QUEST_HUD_GUI).Dragable = True
        GUI(BLANK_QUEST_HUD_GUI).Selectable = True
        GUI(BLANK_QUEST_HUD_GUI).Visible = True
        GUI(BLANK_QUEST_HUD_GUI).Y = 486
        GUI(BLANK_QUEST_HUD_GUI).X = 441
        GUI(BLANK_QUEST_HUD_GUI).DefaultFade = 0.8D
        GUI(BLANK_QUEST_HUD_GUI).Image = 25
        GUI(BLANK_QUEST_HUD_GUI).Background = 0
        GUI(BLANK_QUEST_HUD_GUI).Screen = GAME_SCREEN

        GUI(PUBLIC_CHAT_GUI).Exist = True
        GUI(PUBLIC_CHAT_GUI).Dragable = True
        GUI(PUBLIC_CHAT_GUI).Selectable = True
        GUI(PUBLIC_CHAT_GUI).Visible = True
        GUI(PUBLIC_CHAT_GUI).Y = 509
        GUI(PUBLIC_CHAT_GUI).X = 10
        GUI(PUBLIC_CHAT_GUI).DefaultFade = 0.8D
        GUI(PUBLIC_CHAT_GUI).Image = 26
        GUI(PUBLIC_CHAT_GUI).Background = 0
        GUI(PUBLIC_CHAT_GUI).Screen = GAME_SCREEN

        GUI(FPS_GUI).Exist = True
        GUI(FPS_GUI).Dragable = False
        GUI(FPS_GUI).Selectable = False
        GUI(FPS_GUI).Visible = True
        ' Offsets from HUD_BAR give X = 94, Y = 549.
        GUI(FPS_GUI).Y = GUI(HUD_BAR).Y + 5
        GUI(FPS_GUI).X = GUI(HUD_BAR).X + 95
        GUI(FPS_GUI).DefaultFade = 0.8D
        GUI(FPS_GUI).Image = 27
        GUI(FPS_GUI).Background = 0
        GUI(FPS_GUI).Screen = GAME_SCREEN

        ' LOGIN_GUI is written after most panels but before the four login-screen buttons that
        ' take their X and Y from it. Moving this block below those buttons would place them from
        ' whatever values GUI(LOGIN_GUI) held before the call.
        GUI(LOGIN_GUI).Exist = True
        GUI(LOGIN_GUI).Dragable = False
        GUI(LOGIN_GUI).Selectable = False
        GUI(LOGIN_GUI).Visible = True
        GUI(LOGIN_GUI).Y = 210
        GUI(LOGIN_GUI).X = 174
        GUI(LOGIN_GUI).DefaultFade = 1
        GUI(LOGIN_GUI).Image = 2
        GUI(LOGIN_GUI).Background = 0
        GUI(LOGIN_GUI).Screen = LOGO_SCREEN

        ' NOTICE_GUI shares Background 3 with NPCLIST_GUI and STAR_BUTTON and, like LOGIN_GUI, is
        ' tagged with LOGO_SCREEN.
        GUI(NOTICE_GUI).Exist = True
        GUI(NOTICE_GUI).Dragable = False
        GUI(NOTICE_GUI).Selectable = False
        GUI(NOTICE_GUI).Visible = True
        GUI(NOTICE_GUI).Y = 100
        GUI(NOTICE_GUI).X = 200
        GUI(NOTICE_GUI).DefaultFade = 1
        GUI(NOTICE_GUI).Image = 31
        GUI(NOTICE_GUI).Background = 3
        GUI(NOTICE_GUI).Screen = LOGO_SCREEN

        ' The windows that the game buttons and F9 to F11 open start closed.
        GUI(MAGIC_BOOK_GUI).Exist = True
        GUI(MAGIC_BOOK_GUI).Dragable = True
        GUI(MAGIC_BOOK_GUI).Selectable = True
        GUI(MAGIC_BOOK_GUI).Visible = False
        ' The magic book, character and inventory windows all open at Y = 40, spread across the
        ' screen at X = 244, 10 and 530.
        GUI(MAGIC_BOOK_GUI).Y = 40
        GUI(MAGIC_BOOK_GUI).X = 244
        GUI(MAGIC_BOOK_GUI).DefaultFade = 0.8D
        GUI(MAGIC_BOOK_GUI).Image = 22
        GUI(MAGIC_BOOK_GUI).Background = 0
        GUI(MAGIC_BOOK_GUI).Screen = GAME_SCREEN

        GUI(CHARACTER_GUI).Exist = True
        GUI(CHARACTER_GUI).Dragable = True
        GUI(CHARACTER_GUI).Selectable = True
        GUI(CHARACTER_GUI).Visible = False
        GUI(CHARACTER_GUI).Y = 40
        GUI(CHARACTER_GUI).X = 10
        GUI(CHARACTER_GUI).DefaultFade = 0.8D
        GUI(CHARACTER_GUI).Image = 13
        GUI(CHARACTER_GUI).Background = 0
        GUI(CHARACTER_GUI).Screen = GAME_SCREEN

        GUI(INVENTORY_GUI).Exist = True
        GUI(INVENTORY_GUI).Dragable = True
        GUI(INVENTORY_GUI).Selectable = True
        GUI(INVENTORY_GUI).Visible = False
        GUI(INVENTORY_GUI).Y = 40
        GUI(INVENTORY_GUI).X = 530
        GUI(INVENTORY_GUI).DefaultFade = 0.8D
        GUI(INVENTORY_GUI).Image = 23
        GUI(INVENTORY_GUI).Background = 0
        GUI(INVENTORY_GUI).Screen = GAME_SCREEN

        GUI(GHOST_FORM_GUI).Exist = True
        GUI(GHOST_FORM_GUI).Dragable = True
        GUI(GHOST_FORM_GUI).Selectable = True
        GUI(GHOST_FORM_GUI).Visible = False
        GUI(GHOST_FORM_GUI).Y = 200
        GUI(GHOST_FORM_GUI).X = 200
        GUI(GHOST_FORM_GUI).DefaultFade = 0.8D
        GUI(GHOST_FORM_GUI).Image = 28
        GUI(GHOST_FORM_GUI).Background = 0
        GUI(GHOST_FORM_GUI).Screen = GAME_SCREEN

        ' BELT_GUI is the only panel in this group of six that starts visible; the other five
        ' start hidden.
        GUI(BELT_GUI).Exist = True
        GUI(BELT_GUI).Dragable = True
        GUI(BELT_GUI).Selectable = True
        GUI(BELT_GUI).Visible = True
        GUI(BELT_GUI).Y = 494
        GUI(BELT_GUI).X = 400
        GUI(BELT_GUI).DefaultFade = 0.8D
        GUI(BELT_GUI).Image = 29
        GUI(BELT_GUI).Background = 0
        GUI(BELT_GUI).Screen = GAME_SCREEN

        ' HERO_SKILL_GUI shares X = 200 with GHOST_FORM_GUI and sits 50 pixels higher at Y = 150.
        GUI(HERO_SKILL_GUI).Exist = True
        GUI(HERO_SKILL_GUI).Dragable = True
        GUI(HERO_SKILL_GUI).Selectable = True
        GUI(HERO_SKILL_GUI).Visible = False
        GUI(HERO_SKILL_GUI).Y = 150
        GUI(HERO_SKILL_GUI).X = 200
        GUI(HERO_SKILL_GUI).DefaultFade = 0.8D
        GUI(HERO_SKILL_GUI).Image = 30
        GUI(HERO_SKILL_GUI).Background = 0
        GUI(HERO_SKILL_GUI).Screen = GAME_SCREEN

        ' RenderGUI draws the info box while InfoBoxShow is set, whatever its Exist, Visible and Screen.
        GUI(INFO_BOX_GUI).Y = 230
        GUI(INFO_BOX_GUI).X = 250
        ' Only X, Y and Image are written for the info box, so its Exist, Visible, Screen and fade
        ' fields keep their earlier values.
        GUI(INFO_BOX_GUI).Image = 1

        ' Every MenuButton whose Screen is written here gets 0, the value of LOGO_SCREEN,
        ' including the buttons placed on the GAME_SCREEN NPC dialog.
        MenuButton(PANEL_CLOSE_BUTTON).Exist = True
        MenuButton(PANEL_CLOSE_BUTTON).Visible = True
        MenuButton(PANEL_CLOSE_BUTTON).Screen = 0
        MenuButton(PANEL_CLOSE_BUTTON).Background = 2
        MenuButton(PANEL_CLOSE_BUTTON).Image = 0
        ' For every button given images in this routine, Image2 is Image + 1, so the two numbers
        ' always come as a consecutive pair.
        MenuButton(PANEL_CLOSE_BUTTON).Image2 = 1
        ' Placed from LOADING_GCO_GUI: 136 + 360 = 496 and 84 + 384 = 468.
        MenuButton(PANEL_CLOSE_BUTTON).X = GUI(LOADING_GCO_GUI).X + 360
        MenuButton(PANEL_CLOSE_BUTTON).Y = GUI(LOADING_GCO_GUI).Y + 384

        MenuButton(PANEL_EXIT_BUTTON).Exist = True
        MenuButton(PANEL_EXIT_BUTTON).Visible = True
        MenuButton(PANEL_EXIT_BUTTON).Screen = 0
        MenuButton(PANEL_EXIT_BUTTON).Background = 2
        MenuButton(PANEL_EXIT_BUTTON).Image = 2
        MenuButton(PANEL_EXIT_BUTTON).Image2 = 3
        ' Same row as the close button, 76 pixels to its right: X = 572, Y = 468.
        MenuButton(PANEL_EXIT_BUTTON).X = GUI(LOADING_GCO_GUI).X + 436
        MenuButton(PANEL_EXIT_BUTTON).Y = GUI(LOADING_GCO_GUI).Y + 384

        ' LARROW_BUTTON and RARROW_BUTTON share images 4 and 5 and the row Y = 453, and 684 - 133
        ' = 551 pixels separate their X values.
        MenuButton(LARROW_BUTTON).Exist = True
        MenuButton(LARROW_BUTTON).Visible = True
        MenuButton(LARROW_BUTTON).Screen = 0
        MenuButton(LARROW_BUTTON).Background = 1
        MenuButton(LARROW_BUTTON).Image = 4
        MenuButton(LARROW_BUTTON).Image2 = 5
        MenuButton(LARROW_BUTTON).X = 133
        MenuButton(LARROW_BUTTON).Y = 453

        MenuButton(RARROW_BUTTON).Exist = True
        MenuButton(RARROW_BUTTON).Visible = True
        MenuButton(RARROW_BUTTON).Screen = 0
        MenuButton(RARROW_BUTTON).Background = 1
        MenuButton(RARROW_BUTTON).Image = 4
        MenuButton(RARROW_BUTTON).Image2 = 5
        MenuButton(RARROW_BUTTON).X = 684
        MenuButton(RARROW_BUTTON).Y = 453

        ' The guru, bank, warrior and mail buttons use fixed screen positions rather than offsets
        ' from a panel, so changing any panel's position here leaves them where they are.
        MenuButton(GURU_BUTTON).Exist = True
        MenuButton(GURU_BUTTON).Visible = True
        MenuButton(GURU_BUTTON).Screen = 0
        MenuButton(GURU_BUTTON).Background = 1
        MenuButton(GURU_BUTTON).Image = 6
        MenuButton(GURU_BUTTON).Image2 = 7
        MenuButton(GURU_BUTTON).X = 367
        MenuButton(GURU_BUTTON).Y = 457

        MenuButton(BANK_BUTTON).Exist = True
        MenuButton(BANK_BUTTON).Visible = True
        MenuButton(BANK_BUTTON).Screen = 0
        MenuButton(BANK_BUTTON).Background = 1
        MenuButton(BANK_BUTTON).Image = 8
        MenuButton(BANK_BUTTON).Image2 = 9
        MenuButton(BANK_BUTTON).X = 321
        MenuButton(BANK_BUTTON).Y = 488

        MenuButton(WARRIOR_BUTTON).Exist = True
        MenuButton(WARRIOR_BUTTON).Visible = True
        MenuButton(WARRIOR_BUTTON).Screen = 0
        MenuButton(WARRIOR_BUTTON).Background = 1
        MenuButton(WARRIOR_BUTTON).Image = 10
        MenuButton(WARRIOR_BUTTON).Image2 = 11
        MenuButton(WARRIOR_BUTTON).X = 311
        MenuButton(WARRIOR_BUTTON).Y = 509

        MenuButton(MAIL_BUTTON).Exist = True
        MenuButton(MAIL_BUTTON).Visible = True
        MenuButton(MAIL_BUTTON).Screen = 0
        MenuButton(MAIL_BUTTON).Background = 1
        MenuButton(MAIL_BUTTON).Image = 12
        MenuButton(MAIL_BUTTON).Image2 = 13
        MenuButton(MAIL_BUTTON).X = 379
        MenuButton(MAIL_BUTTON).Y = 559

        MenuButton(QUICKPLAY_BUTTON).Exist = True
        ' QUICKPLAY_BUTTON and the five quest buttons after it all start hidden, like the NPC
        ' dialog they are placed on.
        MenuButton(QUICKPLAY_BUTTON).Visible = False
        MenuButton(QUICKPLAY_BUTTON).Screen = 0
        MenuButton(QUICKPLAY_BUTTON).Background = 1
        MenuButton(QUICKPLAY_BUTTON).Image = 14
        MenuButton(QUICKPLAY_BUTTON).Image2 = 15
        ' These three buttons share one row on the NPC dialog, 45 pixels apart. With the dialog at
        ' (416, 16) they sit at X = 464, 509 and 554, all at Y = 173.
        MenuButton(QUICKPLAY_BUTTON).X = GUI(NPC_DIALOG_GUI).X + 48
        MenuButton(QUICKPLAY_BUTTON).Y = GUI(NPC_DIALOG_GUI).Y + 157

        MenuButton(NEXT_QUEST_BUTTON).Exist = True
        MenuButton(NEXT_QUEST_BUTTON).Visible = False
        MenuButton(NEXT_QUEST_BUTTON).Screen = 0
        MenuButton(NEXT_QUEST_BUTTON).Background = 1
        MenuButton(NEXT_QUEST_BUTTON).Image = 16
        MenuButton(NEXT_QUEST_BUTTON).Image2 = 17
        MenuButton(NEXT_QUEST_BUTTON).X = GUI(NPC_DIALOG_GUI).X + 93
        MenuButton(NEXT_QUEST_BUTTON).Y = GUI(NPC_DIALOG_GUI).Y + 157

        MenuButton(PREVIOUS_QUEST_BUTTON).Exist = True
        MenuButton(PREVIOUS_QUEST_BUTTON).Visible = False
        MenuButton(PREVIOUS_QUEST_BUTTON).Screen = 0
        MenuButton(PREVIOUS_QUEST_BUTTON).Background = 1
        MenuButton(PREVIOUS_QUEST_BUTTON).Image = 18
        MenuButton(PREVIOUS_QUEST_BUTTON).Image2 = 19
        MenuButton(PREVIOUS_QUEST_BUTTON).X = GUI(NPC_DIALOG_GUI).X + 138
        MenuButton(PREVIOUS_QUEST_BUTTON).Y = GUI(NPC_DIALOG_GUI).Y + 157

        MenuButton(QUEST_ACCEPT_1_BUTTON).Exist = True
        MenuButton(QUEST_ACCEPT_1_BUTTON).Visible = False
        MenuButton(QUEST_ACCEPT_1_BUTTON).Screen = 0
        MenuButton(QUEST_ACCEPT_1_BUTTON).Background = 1
        MenuButton(QUEST_ACCEPT_1_BUTTON).Image = 20
        MenuButton(QUEST_ACCEPT_1_BUTTON).Image2 = 21
        ' The two accept buttons use the same X offsets as the next and previous buttons, but
        ' lower: Y = 16 + 231 = 247.
        MenuButton(QUEST_ACCEPT_1_BUTTON).X = GUI(NPC_DIALOG_GUI).X + 93
        MenuButton(QUEST_ACCEPT_1_BUTTON).Y = GUI(NPC_DIALOG_GUI).Y + 231

        MenuButton(QUEST_ACCEPT_2_BUTTON).Exist = True
        MenuButton(QUEST_ACCEPT_2_BUTTON).Visible = False
        MenuButton(QUEST_ACCEPT_2_BUTTON).Screen = 0
        MenuButton(QUEST_ACCEPT_2_BUTTON).Background = 1
        MenuButton(QUEST_ACCEPT_2_BUTTON).Image = 22
        MenuButton(QUEST_ACCEPT_2_BUTTON).Image2 = 23
        MenuButton(QUEST_ACCEPT_2_BUTTON).X = GUI(NPC_DIALOG_GUI).X + 138
        MenuButton(QUEST_ACCEPT_2_BUTTON).Y = GUI(NPC_DIALOG_GUI).Y + 231

        MenuButton(QUEST_COMPLETE_OK_BUTTON).Exist = True
        MenuButton(QUEST_COMPLETE_OK_BUTTON).Visible = False
        MenuButton(QUEST_COMPLETE_OK_BUTTON).Screen = 0
        MenuButton(QUEST_COMPLETE_OK_BUTTON).Background = 1
        MenuButton(QUEST_COMPLETE_OK_BUTTON).Image = 0
        MenuButton(QUEST_COMPLETE_OK_BUTTON).Image2 = 1
        ' Uses the same Image and Image2 numbers as PANEL_CLOSE_BUTTON but a different Background
        ' value.
        MenuButton(QUEST_COMPLETE_OK_BUTTON).X = GUI(NPC_DIALOG_GUI).X + 104
        MenuButton(QUEST_COMPLETE_OK_BUTTON).Y = GUI(NPC_DIALOG_GUI).Y + 361

        MenuButton(STAR_BUTTON).Exist = True
        MenuButton(STAR_BUTTON).Visible = True
        MenuButton(STAR_BUTTON).Screen = 0
        MenuButton(STAR_BUTTON).Background = 3
        MenuButton(STAR_BUTTON).Image = 24
        MenuButton(STAR_BUTTON).Image2 = 25
        ' Placed from NPCLIST_GUI: X = 228 + 132 = 360, Y = 69 + 413 = 482.
        MenuButton(STAR_BUTTON).X = GUI(NPCLIST_GUI).X + 132
        MenuButton(STAR_BUTTON).Y = GUI(NPCLIST_GUI).Y + 413

        MenuButton(LOGIN_BUTTON).Exist = True
        MenuButton(LOGIN_BUTTON).Visible = True
        MenuButton(LOGIN_BUTTON).Screen = 0
        MenuButton(LOGIN_BUTTON).Background = 0
        MenuButton(LOGIN_BUTTON).Image = 26
        MenuButton(LOGIN_BUTTON).Image2 = 27
        ' LOGIN_BUTTON and CREATE_BUTTON share one spot (X = 438, Y = 338), and NEXT_SCREEN_BUTTON
        ' and PLAY_BUTTON share another (X = 518, Y = 338). Changing one offset of a pair makes
        ' the two buttons stop overlapping.
        MenuButton(LOGIN_BUTTON).X = GUI(LOGIN_GUI).X + 264
        MenuButton(LOGIN_BUTTON).Y = GUI(LOGIN_GUI).Y + 128

        MenuButton(NEXT_SCREEN_BUTTON).Exist = True
        MenuButton(NEXT_SCREEN_BUTTON).Visible = True
        MenuButton(NEXT_SCREEN_BUTTON).Screen = 0
        MenuButton(NEXT_SCREEN_BUTTON).Background = 0
        MenuButton(NEXT_SCREEN_BUTTON).Image = 28
        MenuButton(NEXT_SCREEN_BUTTON).Image2 = 29
        MenuButton(NEXT_SCREEN_BUTTON).X = GUI(LOGIN_GUI).X + 344
        MenuButton(NEXT_SCREEN_BUTTON).Y = GUI(LOGIN_GUI).Y + 128

        ' CREATE_BUTTON is written before PLAY_BUTTON even though its index is higher. Neither
        ' button reads the other, so their order does not matter; only LOGIN_GUI must come first.
        MenuButton(CREATE_BUTTON).Exist = True
        MenuButton(CREATE_BUTTON).Visible = True
        MenuButton(CREATE_BUTTON).Screen = 0
        MenuButton(CREATE_BUTTON).Background = 0
        MenuButton(CREATE_BUTTON).Image = 32
        MenuButton(CREATE_BUTTON).Image2 = 33
        MenuButton(CREATE_BUTTON).X = GUI(LOGIN_GUI).X + 264
        MenuButton(CREATE_BUTTON).Y = GUI(LOGIN_GUI).Y + 128

        MenuButton(PLAY_BUTTON).Exist = True
        MenuButton(PLAY_BUTTON).Visible = True
        MenuButton(PLAY_BUTTON).Screen = 0
        MenuButton(PLAY_BUTTON).Background = 0
        MenuButton(PLAY_BUTTON).Image = 30
        MenuButton(PLAY_BUTTON).Image2 = 31
        MenuButton(PLAY_BUTTON).X = GUI(LOGIN_GUI).X + 344
        MenuButton(PLAY_BUTTON).Y = GUI(LOGIN_GUI).Y + 128

        ' CheckInfoBoxButtons shows these while the info box is up.
        MenuButton(INFO_YES_BUTTON).X = 320
        MenuButton(INFO_YES_BUTTON).Y = 330
        MenuButton(INFO_NO_BUTTON).X = 440
        MenuButton(INFO_NO_BUTTON).Y = 330
        MenuButton(INFO_CANCEL_BUTTON).X = 440
        MenuButton(INFO_CANCEL_BUTTON).Y = 330
        MenuButton(INFO_OK_BUTTON).X = 320
        MenuButton(INFO_OK_BUTTON).Y = 330

        ' Interval is in milliseconds: 25 ms gives about 40 ticks a second.
        GammaTimer.Enabled = True
        GammaTimer.Interval = 25

        ' 120 ms gives about 8 ticks a second.
        CharSelTimer.Enabled = True
        CharSelTimer.Interval = 120

    End Sub
End Module
