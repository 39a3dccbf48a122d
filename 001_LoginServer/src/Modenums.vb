''' <summary>
''' Defines the numeric message codes of the login protocol as one enum.
''' </summary>
Module Modenums

#Region "Login"
    ''' <summary>
    ''' Every member has an explicit value, so reordering members changes nothing. SM_ and CM_
    ''' members share one sequence from 100 to 112 with no duplicates, and SM_KICK_USER stands apart
    ''' at 1.
    ''' </summary>
    Enum LoginMsg
        SM_KICK_USER = 1 'msg - reason for kickin
        SM_LOGIN_FAIL = 100
        SM_LOGIN_OK = 101
        SM_NEWACCOUNT_FAIL = 103
        SM_NEWACCOUNT_OK = 104
        SM_CHANGEPASSWORD_FAIL = 106
        SM_CHANGEPASSWORD_OK = 107
        SM_CLIENT_VERSION_REQUEST = 109
        SM_GOSELCHAR = 111

        CM_LOGIN_TRY = 102
        CM_NEWACCOUNT_ADD = 105
        CM_CHANGEPASSWORD = 108
        CM_CLIENT_VERSION = 110
        CM_SEL_SERVER = 112
    End Enum

#End Region

End Module
