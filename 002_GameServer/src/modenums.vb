' Holds the server's shared enumerations in one module, and other files in the namespace can name
' them without the Modenums prefix. GameMsg numbers the packets in the CM_ and SM_ families, and
' most blank-line groups hold related codes. Several enums repeat the same numbers under other
' names: Jobs mirrors Classes, and AppearOptions and DisappearOptions reuse the 1 to 3 that Races
' gives players, NPCs and monsters.
Option Strict Off
Option Explicit On
Module Modenums
	
	''' <summary>
	''' Starts at 0, unlike the item enums outside this module, so an unset Integer reads as Male.
	''' </summary>
	Enum Genders
        [Male] = 0
        [Female] = 1
	End Enum
	
	Enum Classes
        [Warrior] = 0
        [Wizard] = 1
        [Taoist] = 2
	End Enum

    Enum LightModes
        [Normal] = 0
        [Dawn] = 1
        [Day] = 2
        [Dusk] = 3
        [Night] = 4
    End Enum

    Enum AttackModes
        [Peaceful] = 0
        [GroupAttack] = 1
        [GuildAttack] = 2
        [RedBrownAttack] = 3
        [AttackAll] = 4
        [MarriageAttack] = 5
    End Enum

    ''' <summary>
    ''' Declaration order is not value order: SM_CHAT at 134 follows CM_MOVE at 135, and no member
    ''' uses 140. VB accepts duplicate enum values without complaint, so a new code must be checked
    ''' against every value here.
    ''' </summary>
    Enum GameMsg
        SM_KICK_USER = 1

        CM_NOTICE = 127
        SM_NOTICE_OK = 125
        SM_NOTICE_FAIL = 126

        CM_GOGAME = 130
        SM_GOGAME_OK = 128
        SM_GOGAME_FAIL = 129

        SM_NEWMAP = 131

        SM_CHARSTATUS = 132

        SM_CHARSTATS = 133

        CM_MOVE = 135
        SM_CHAT = 134

        SM_LOOKSCHANGED = 136
        SM_MAPLIGHT = 137

        SM_DIED = 138
        SM_REV = 139

        CM_TURN = 143
        SM_TURN_OK = 141
        SM_TURN_FAIL = 142

        CM_CHAT = 144

        SM_DISAPPEAR = 145
        SM_APPEAR = 146
        SM_MOVE = 147
        SM_MOVE_FAIL = 148

        SM_LEVELUP = 149
        SM_EXP_ADD = 150
        SM_EXP_DEL = 151

        SM_NPC_SAY = 152
        SM_NPC_CLOSE = 153

        CM_CLICKNPC = 154
        CM_CLICKNPC_MENU = 155

        CM_NORMAL_HIT = 156
        CM_TWOHANDED_HIT = 157
        CM_PICKAXE_HIT = 158
        SM_HIT_FAIL = 159
        SM_HIT_OK = 160

        SM_HIT = 161
        SM_STRUCK = 162

        SM_USEMAGIC_FAIL = 163
        SM_USEMAGIC_OK = 164

        CM_USEMAGIC = 166
        SM_USEMAGIC = 165

        ''' <summary>
        ''' The pickup and drop codes at 184 and 182 sit far from their partners at 167 and 168.
        ''' </summary>
        CM_PICKUP_ITEM = 184
        SM_PICKUP_ITEM = 167

        CM_DROP_ITEM = 182
        SM_DROP_ITEM = 168

        CM_WEAR_ITEM = 174
        SM_WEAR_ITEM_OK = 169

        CM_TAKEOFF_ITEM = 175
        SM_TAKEOFF_ITEM_OK = 170

        SM_DELETE_ITEM = 171

        SM_BAGITEMS = 172
        SM_EQUIPITEMS = 173

        SM_WEAR_ITEM_FAIL = 176
        SM_TAKEOFF_ITEM_FAIL = 177

        CM_USE_ITEM = 186

        SM_PLAYER_LOOKS_CHANGED = 178

        SM_PLAYER_STATS_CHANGED = 179

        SM_DROP_ITEM_OK = 180
        SM_DROP_ITEM_FAIL = 181

        SM_REMOVE_DROP_ITEM = 183

        SM_TELEPORT = 185

        SM_USE_ITEM_OK = 187
        SM_USE_ITEM_FAIL = 188
    End Enum

	Enum MapModes
        [Normal] = 0
        [Safezone] = 1
        [Fightzone] = 2
	End Enum
	
	Enum ChatColours
        [White] = 0
        [Black] = 1
        [Blue] = 2
        [Green] = 3
        [Yellow] = 4
        [Red] = 5
        [Orange] = 6
	End Enum
	
	''' <summary>
	''' Uses the same values as Classes, so a cast between the two keeps Warrior, Wizard and Taoist
	''' aligned.
	''' </summary>
	Enum Jobs
        [Warrior] = 0
        [Wizard] = 1
        [Taoist] = 2
	End Enum
	
    ''' <summary>
    ''' Player, Npc and Monster share the numbers 1 to 3 with AppearOptions and DisappearOptions.
    ''' </summary>
    Enum Races
        [None] = 0
        [Player] = 1
        [Npc] = 2
        [Monster] = 3
    End Enum
    ''' <summary>
    ''' Runs from 1 to 33 without gaps, with no member for 0.
    ''' </summary>
    Enum MagicIds
		SKILL_FIREBALL = 1
		SKILL_HEALING = 2
		SKILL_FENCING = 3
		SKILL_SPIRITSWORD = 4
		SKILL_GREATFIREBALL = 5
		SKILL_POISONING = 6
		SKILL_SLAYING = 7
		SKILL_REPULSION = 8
		SKILL_HELLFIRE = 9
		SKILL_LIGHTNING = 10
		SKILL_THUNDERBOLT = 11
		SKILL_THRUSTING = 12
		SKILL_SOULFIREBALL = 13
		SKILL_SOULSHIELD = 14
		SKILL_BLESSEDARMOUR = 15
		SKILL_TRAPHEXAGON = 16
		SKILL_SUMMONSKELETON = 17
		SKILL_HIDING = 18
		SKILL_MASSHIDING = 19
		SKILL_ELECTSHOCK = 20
		SKILL_TELEPORT = 21
		SKILL_FIREWALL = 22
		SKILL_FIREBANG = 23
		SKILL_THINDERSTORM = 24
		SKILL_HALFMOON = 25
		SKILL_FLAMINGSWORD = 26
		SKILL_SHOULDERDASH = 27
		SKILL_REVELATION = 28
		SKILL_MASSHEALING = 29
		SKILL_SUMMONSHINSU = 30
		SKILL_MAGICSHIELD = 31
		SKILL_TURNUNDEAD = 32
		SKILL_ICESTORM = 33
	End Enum
	
    ''' <summary>
    ''' In ChatColours, 1 is Black and 2 is Blue, so a value cast between the two enums changes
    ''' colour.
    ''' </summary>
    Enum NameColours
        [White] = 0
        [Yellow] = 1
        [Red] = 2
        [Brown] = 3
    End Enum
    
    ''' <summary>
    ''' Paralysis is 3 here; the namespace-level Poisons has no 0 or 3, though the members both
    ''' share keep the same values.
    ''' </summary>
    ''' <summary>
    ''' The race an appear (146) or disappear (145) packet names, as the client dispatches on it.
    ''' </summary>
    Enum AppearOptions
        PlayerAppears = 1
        NPCAppears = 2
        MonsterAppears = 3
    End Enum

    Enum DisappearOptions
        PlayerDisappears = 1
        NPCDisappears = 2
        MonsterDisappears = 3
    End Enum

    ''' <summary>
    ''' The chat colour (the client's wParam) of a game master's global message.
    ''' </summary>
    Enum ChatType
        [Global] = 1
    End Enum

    ''' <summary>
    ''' The wear and take-off refusal for an item the server can't find, beside the 1, 3 and 4
    ''' that CanItemBeWorn returns.
    ''' </summary>
    Enum PutOnError
        ErrorAssigning = 2
    End Enum

    Enum TakeOffError
        ErrorAssigning = 2
    End Enum

    ''' <summary>
    ''' Outside this module, an unqualified Poisons resolves to the namespace-level enum, because
    ''' namespace types are found before module members.
    ''' </summary>
    Enum Poisons
        [None] = 0
        [Health] = 1
        [Defense] = 2
        [Paralysis] = 3
        [Agility] = 4
        [Accuracy] = 5
    End Enum

End Module
