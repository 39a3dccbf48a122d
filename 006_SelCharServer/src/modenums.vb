''' <summary>
''' Integer message codes for character select, all distinct; each client request code sits just
''' above its replies, for example CM_DELCHR 121 after 119 and 120.
''' </summary>
Module Modenums

    Public Enum SelChrMsg As Integer

        ' select char msg
        SM_QUERYCHR_FAIL = 113
        SM_QUERYCHR_OK = 114
        SM_NEWCHR_OK = 116
        SM_NEWCHR_FAIL = 117
        SM_DELCHR_OK = 119
        SM_DELCHR_FAIL = 120
        SM_START_PLAY = 122
        SM_START_FAIL = 123

        ' server
        SM_KICK_USER = 1


        ' from client
        CM_QUERYCHAR = 115
        CM_NEWCHAR = 118
        CM_DELCHR = 121
        CM_START_PLAY = 124

    End Enum

End Module
