''' <summary>
''' Holds the client's state for the signed-in account and its current character: login details, the
''' two character-select slots, stats, map position, queued action data, items and skills. Every
''' field is public, so other code can set it directly, and nothing here checks the values. Nested
''' enums and structures supply the types these fields use. The two functions only read fields: one
''' turns Class1 into a job name, and the other uses Variables.CharNewSelect to choose which select
''' slot's name to return.
''' </summary>
Public Class clsPlayer
    ''' <summary>
    ''' The action under way, with the values of PlayerActionType.
    ''' </summary>
    Public Enum PlayerActionState
        ''' <summary>
        ''' The values come from Modenums.PlayerActionType, not from the nested PlayerActionType
        ''' below, which has no Stand member and is a separate type.
        ''' </summary>
        Standing = Modenums.PlayerActionType.Stand
        Moving = Modenums.PlayerActionType.Move
        Attacking = Modenums.PlayerActionType.Attack
        Stunned = Modenums.PlayerActionType.Stun
        Dying = Modenums.PlayerActionType.Die
        Casting = Modenums.PlayerActionType.Cast
    End Enum
    Public GhostForm As Boolean
    Public Username As String
    Public Password As String
    Public Certification As Integer
    ''' <summary>
    ''' Character1 and Character2 are the two character-select slots, and GetSelectedCharName reads
    ''' only their Name fields.
    ''' </summary>
    Public Character1 As strctSelCharacter
    Public Character2 As strctSelCharacter
    Public Structure strctSelCharacter
        Public Name As String
        Public Job As Integer
        Public Hair As Integer
        Public Level As Integer
        Public Gender As Integer
    End Structure
    Public CharCount As Integer
    Public PlayerID As Integer
    Public Name As String
    Public NameColour As Short
    Public Level As Short
    Public Enum Jobs
        Warrior = 0
        Wizard = 1
        Taoist = 2
    End Enum
    ''' <summary>
    ''' Class1 stores the job, and GetPlayerClass maps it to text.
    ''' </summary>
    Public Class1 As Jobs
    Public Enum Genders
        Male = 0
        Female = 1
    End Enum
    Public Gender As Genders
    Public Hair As Byte
    Public Guild As String
    Public Gold As Long
    Public MapName As String
    Public MapFileName As String
    Public MapLight As Byte
    Public CordX As Single
    Public CordY As Single
    Public LastX As Short
    Public LastY As Short
    Public LastDir As Byte
    Public Light As Byte
    Public HP As Integer
    Public MaxHP As Integer
    Public MP As Integer
    Public MaxMP As Integer
    Public AC As Integer
    Public MaxAC As Integer
    Public AMC As Integer
    Public MaxAMC As Integer
    Public DC As Integer
    Public MaxDC As Integer
    Public MC As Integer
    Public MaxMC As Integer
    Public SC As Integer
    Public MaxSC As Integer
    Public Accuracy As Integer
    Public Agility As Integer
    Public Speed As Integer
    Public Holy As Integer
    Public Curse As Integer
    Public Luck As Integer
    Public MPRecov As Integer
    Public HPRecov As Integer
    Public AntiMagic As Integer
    Public AntiPoison As Integer
    Public PoisonRecov As Integer
    Public PKPoint As Integer
    Public Exp As Long
    Public MaxExp As Long
    Public Weight As Integer
    Public MaxWeight As Integer
    Public WearWeight As Integer
    Public MaxWearWeight As Integer
    Public HandWeight As Integer
    Public MaxHandWeight As Integer
    Public CurrentHeight As Integer
    Public CurrentWidth As Integer
    Public MainHeight As Integer
    Public MainWidth As Integer
    Public MainLeft As Integer
    Public MainTop As Integer
    Public MainPlaceX As Integer
    Public MainPlaceY As Integer
    Public Enum AttackModes
        Peaceful = 0
        GroupAttack = 1
        GuildAttack = 2
        RedBrownAttack = 3
        AttackAll = 4
        MarriageAttack = 5
    End Enum
    Public AttackMode As AttackModes
    Public AllowGroup As Boolean
    Public AllowGroupRecall As Boolean
    Public Reved As Boolean
    Public IsDead As Boolean
    Public Status As Integer
    Public MagicShieldEffect As Boolean
    Public MsgingPlayer As String
    Public MagicShieldEffectAnimation As Integer
    Public CastDirection As Integer
    Public LockDirection As Boolean
    Public ShadowImage As Integer
    Public ShadowX As Integer
    Public ShadowY As Integer
    ''' <summary>
    ''' A VB array declared with upper bound 35 has 36 elements, indexed 0 to 35. Each Stack array
    ''' has the same bounds, so any index that is valid in one is valid in all of them.
    ''' </summary>
    Public StackDirection(35) As Short
    Public StackUseSound(35) As Boolean
    Public StackCordX(35) As Short
    Public StackCordY(35) As Short
    Public StackMoveType(35) As Short
    Public Enum PlayerActionType
        Move = 1
        Attack = 2
        Stun = 3
        Die = 4
        Mine = 5
        Search = 6
        Cast = 7
        Barge = 8
        Kick = 9
        Repulsing = 10
    End Enum
    ''' <summary>
    ''' Uses the nested PlayerActionType, whose values start at 1. An element that was never
    ''' assigned holds 0, which matches no named member.
    ''' </summary>
    Public StackActionType(35) As PlayerActionType
    Public StackExist(35) As Boolean
    Public StackItems As Short
    Public AttackTick As Long
    Public MoveTick As Long
    Public StackMoveTick As Long
    Public MoveType As Integer
    Public Dir As Byte
    Public X As Short
    Public Y As Short
    Public ActionLook As Integer
    Public ActionState As Integer
    Public Stance As Integer
    Public StanceTick As Long
    Public Animation As Integer
    Public AnimationLastTick As Long
    Public AnimationLastOn As Boolean
    Public InventoryItems As Short
    ''' <summary>
    ''' Upper bounds 5 and 7 give a 6 by 8 grid, or 48 item slots.
    ''' </summary>
    Public InventoryItem(5, 7) As ItemType
    ''' <summary>
    ''' Fourteen slots, indexed 0 to 13, so ItemType.Weapon (12) is a valid index here.
    ''' </summary>
    Public EquipItem(13) As ItemType
    Public TempItem As ItemType
    ''' <summary>
    ''' Eight belt slots, indexed 0 to 7.
    ''' </summary>
    Public BeltItem(7) As ItemType
    ''' <summary>
    ''' Thirty skill slots, indexed 0 to 29.
    ''' </summary>
    Public PlayerSkill(29) As SkillType
    Public HeroSkillPoints As Integer
    Public HeroSkillUseTick As Long
    ''' <summary>
    ''' Ten entries, indexed 0 to 9. Each starts with Exist False and Level 0.
    ''' </summary>
    Public HeroSkils(9) As HeroSkillType
    Public Structure HeroSkillType
        Public Exist As Boolean
        Public Level As Integer
    End Structure
    Public Structure SkillType
        Public Exist As Boolean
        Public Name As String
        Public Type As Integer
        Public Level As Short
        Public Experience As Integer
        Public MaxExperience As Integer
        Public ServerIndex As Integer
    End Structure
    Public Structure ItemType
        ''' <summary>
        ''' The weapon's slot in EquipItem, as the servers number the equipment slots.
        ''' </summary>
        Public Const Weapon As Integer = 12
        ''' <summary>
        ''' Structure fields default to False, 0 or Nothing, so an array slot that was never filled
        ''' reads as Exist False.
        ''' </summary>
        Public Exist As Boolean
        Public Special As Boolean
        Public Type As Integer
        Public Name As String
        Public Look As Integer
        Public Shape As Integer
        Public LevelReq As Short
        Public MCReq As Short
        Public DCReq As Short
        Public SCReq As Short
        Public DC As Short
        Public MaxDC As Short
        Public MC As Short
        Public MaxMC As Short
        Public SC As Short
        Public MaxSC As Short
        Public AC As Short
        Public MaxAC As Short
        Public MAC As Short
        Public MaxMAC As Short
        Public Luck As Short
        Public Accuracy As Short
        Public Holy As Short
        Public MPRegen As Short
        Public HPRegen As Short
        Public NeededMC As Short
        Public NeededDC As Short
        Public NeededSC As Short
        Public ServerIndex As Integer
        Public AttackSpeed As Short
        Public HPLeech As Short
        Public MPLeech As Short
        Public PoisonEvasion As Short
        Public MagicEvasion As Short
        Public PoisonRecovery As Short
        Public Agility As Short
        Public BagWeight As Short
        Public HandsWeight As Short
        Public Inten As Short
        Public NeededClass As Short
        Public Weight As Short
        Public HP As Short
        Public MP As Short
        Public Durability As Integer
        Public DurabilityMax As Integer
    End Structure
    ''' <summary>
    ''' Returns Nothing when Class1 holds a value outside the three members. For example, 3
    ''' converted to Jobs matches no branch and falls through.
    ''' </summary>
    Public Function GetPlayerClass() As String
        If Class1 = Jobs.Warrior Then
            Return "Warrior"
        ElseIf Class1 = Jobs.Wizard Then
            Return "Wizard"
        ElseIf Class1 = Jobs.Taoist Then
            Return "Taoist"
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Only the value 0 selects Character1. Any other value, such as 1 or -1, returns
    ''' Character2.Name, which is Nothing if that slot was never filled.
    ''' </summary>
    Public Function GetSelectedCharName() As String
        If Variables.CharNewSelect = 0 Then
            Return Character1.Name
        Else
            Return Character2.Name
        End If
    End Function
End Class
