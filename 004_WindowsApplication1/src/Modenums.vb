''' <summary>
''' Defines the numeric codes and small enumerations that the rest of the client shares. Each
''' GameMsg member has an explicit value, and its CM_ and SM_ prefixes group the codes into request
''' and reply sets. Every other enum numbers its members from zero in declaration order, so
''' inserting a member in the middle renumbers all the members after it.
''' </summary>
Module Modenums

    Public Enum GameMsg
        ''' <summary>
        ''' Because every GameMsg value is explicit, moving members around never changes a code. In
        ''' most groups the CM_ member takes the number just after its replies, for example 100 and
        ''' 101 before CM_LOGIN_TRY at 102.
        ''' </summary>
        SM_KICK_USER = 1

        CM_LOGIN_TRY = 102 'Send New Password Login
        SM_LOGIN_FAIL = 100
        SM_LOGIN_OK = 101

        CM_NEWACCOUNT_ADD = 105 'Send New Account Details
        SM_NEWACCOUNT_FAIL = 103
        SM_NEWACCOUNT_OK = 104

        CM_CHANGEPASSWORD = 108
        SM_CHANGEPASSWORD_FAIL = 106
        SM_CHANGEPASSWORD_OK = 107

        CM_CLIENT_VERSION = 110 'Send version of files to look
        SM_CLIENT_VERSION_REQUEST = 109 'Request Files Version

        SM_GOSELCHAR = 111 'Go to Select Character
        CM_SEL_SERVER = 112

        CM_QUERYCHAR = 115
        SM_QUERYCHR_FAIL = 113
        SM_QUERYCHR_OK = 114

        CM_NEWCHAR = 118
        SM_NEWCHR_OK = 116
        SM_NEWCHR_FAIL = 117

        CM_DELCHR = 121
        SM_DELCHR_OK = 119
        SM_DELCHR_FAIL = 120

        CM_START_PLAY = 124
        SM_START_PLAY = 122 'Go to Mir2 Screen
        SM_START_FAIL = 123

        CM_NOTICE = 127
        SM_NOTICE_OK = 125
        SM_NOTICE_FAIL = 126

        CM_GOGAME = 130
        SM_GOGAME_OK = 128
        SM_GOGAME_FAIL = 129

        SM_NEWMAP = 131
        SM_CHARSTATUS = 132
        SM_CHARSTATS = 133

        ''' <summary>
        ''' CM_CHAT breaks the pattern: it is 144, which falls between SM_TURN_FAIL (142) and
        ''' SM_DISAPPEAR (145), while SM_CHAT is 134.
        ''' </summary>
        CM_CHAT = 144
        SM_CHAT = 134

        CM_MOVE = 135

        SM_LOOKSCHANGED = 136

        SM_MAPLIGHT = 137
        SM_DIED = 138
        SM_REV = 139

        CM_TURN = 143
        SM_TURN_OK = 141
        SM_TURN_FAIL = 142

        SM_DISAPPEAR = 145
        SM_APPEAR = 146

        SM_MOVE = 147
        SM_MOVE_FAIL = 148

        SM_LEVELUP = 149 'User as worked their way up the ladder of success.
        SM_EXP_ADD = 150 'Adds any EXP that is gained to this player
        SM_EXP_DEL = 151
    End Enum

    Public Enum NameColours
        White
        Yellow
        Red
        Brown
    End Enum

    Public Enum ChatColours
        White
        Pink
        Blue
        Green
        Yellow
        Red
    End Enum

    Public Enum Classes
        Warrior = 0
        Wizard = 1
        Taoist = 2
    End Enum

    Public Enum MapModes
        Normal
        Safezone
        Fightzone
    End Enum

    Public Enum LightModes
        Normal
        Dawn
        Day
        Dusk
        Night
    End Enum

    Public Enum AttackModes
        Peaceful
        GroupAttack
        GuildAttack
        RedBrownAttack
        AttackAll
        MarriageAttack
    End Enum

    Public Enum Races
        Human
        NPC
        Monster
    End Enum

    ''' <summary>
    ''' PlayerType in Variables declares its own nested Genders enum with the same 0 and 1 values;
    ''' the two are separate types, so moving a value between them needs a conversion.
    ''' </summary>
    Public Enum Genders
        Male
        Female
    End Enum

    ''' <summary>
    ''' Jobs gives Warrior, Wizard and Taoist the same values, 0 to 2, that Classes sets explicitly.
    ''' </summary>
    Public Enum Jobs
        Warrior
        Wizard
        Taoist
    End Enum

End Module
