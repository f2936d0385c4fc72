' Holds the shared enums and value structures that the rest of PublicFunction uses for log levels,
' dashboard forms, analytics events, rule membership and file-item flags. Many enum members are
' aliases that reuse another member's value, so code using either name compares equal. FItemType
' packs four Boolean flags into one integer and unpacks them again. SetValueFromDataInt reads the
' weights from the largest down, and GetSerializeDataInt adds them back, so each undoes the other
' for the values GetSerializeDataInt produces.
Imports System.Security.Cryptography
Imports System.Management
Imports System.Security.Cryptography.X509Certificates

Partial Public Class PublicFunction

#Region "ValueClass"

    ''' <summary>
    ''' Levels rise from 0 (no logging) to 6, and every alias below takes one of these seven values.
    ''' At run time an alias can't be told from its base member, and ToString on a shared value may
    ''' return either name.
    ''' </summary>
    Public Enum LogLevel
        DoNotLog = 0
        isError = 1
        LogLevel_1 = 2
        LogLevel_2 = 3
        LogLevel_3 = 4
        Msg = 5
        TooManyMsg = 6
        ' The names the other parts log with: errors go to the error log, Info and Debug to the
        ' info log (see debugLog2).
        [Error] = isError
        Error2 = isError
        Info = Msg
        Debug = TooManyMsg
        ' The client's names: PC_Panel_UI logs the tray's failures; Lv1, Lv5 and Debug_Level_5 are
        ' the levels 1 and 5 they name.
        Normal = Msg
        Information = Msg
        CurrentStatus = Msg
        PC_Panel_Info = Msg
        PC_Panel_UI = LogLevel_1
        Lv1_ErrorMustDo = isError
        Lv5_TestLogShow = Msg
        Debug_Level_5 = Msg
        WARN = LogLevel_1
    End Enum
    Public Enum DashBoardShowFormType
        Show_None = 0
        Show_BackupSetting = 1
        Show_AccountInfo = 2
        Show_UploadList = 3
        Show_UpdateLogin = 4
        Show_Login = 5
        Show_Config = 6
        Show_Login_NeedShowNS = 7
        Show_Config_Backup = 8
    End Enum

    Public Enum GA_EventCategory
        Login
        AppRun
        SignUp
        new_user_promote
    End Enum

    Public Enum GA_EventAction
        Login_UserOP
        Login_Fail_UserOP
        LogOut_UserOP
        RegistryAccount_UserOP
        AccumulatePrivilege 'This is only UsedOnce,use to get total storage, user may get any extra space by many operator,ex: change Ghz,open glacier....., 
        ExitApp_UserOP
        StartApp
        ReRunApp
        RD_TEST
        NUP_SystemTaryMenu
        NUP_SettingForm
        UpdateDownloadFIleSignErr
        UpdateXMLEncodeErr
        OPENID_GOOGLE
        OPENID_FB
    End Enum

    Public Enum BriveriaModel
        BRIVERIA_MODEL_UnKnown = 0
        BRIVERIA_MODEL_Motherboard
        BRIVERIA_MODEL_Desktop
        BRIVERIA_MODEL_AIO_EBOX
        BRIVERIA_MODEL_Error
    End Enum

    Public Enum Log_Error_Type
        LoginFail = 1
        NetworkError = 2
        ServerConnectError = 3
    End Enum

    ''' <summary>
    ''' Only two distinct values exist here; every client name maps onto either the error value or
    ''' the info value.
    ''' </summary>
    Public Enum debugType
        Log_Error = 1
        Log_Info = 2
        ' The client's names.
        err = Log_Error
        L1Message = Log_Info
        message = Log_Info
        TimerAction = Log_Info
        showType_onlyForDebug = Log_Info
    End Enum

    Public Enum ActionLogType
        Sync = 0
        Backup = 1
        Upload = 2
        Download = 3
    End Enum

    ''' <summary>
    ''' Three states only: nothing pending, a delete seen, or a rename seen; the client names reuse
    ''' these values.
    ''' </summary>
    Public Enum TooManyDeleteEvent_Status
        None = 0
        Had_Delete = 1
        Had_Rename = 2
        ' The client's names: too many deletes, and renames that change file extensions.
        Normal = None
        TooManyDeleteEvent_Warning = Had_Delete
        FileExtChangeWarning_Warning = Had_Rename
    End Enum

#End Region

#Region "Struct"
    ''' <summary>
    ''' ErrorMsg is a field of a structure, so it stays Nothing until a caller assigns a list and
    ''' must be checked before enumerating.
    ''' </summary>
    Public Structure VBNetXcopyReturn
        Dim CopyOK As Boolean
        Dim ErrorMsg As ArrayList
    End Structure

    Public Structure CheckEulaReturn
        Dim HadNewEula As Boolean
        Dim NewEulaVersion As String
    End Structure

    Private Structure PostGA_Data
        Dim Url_GA As String
        Dim UserAgent As String
    End Structure

    Public Structure AclReturn
        Public UserID As String
        Public EntryID As String
        Public isFolder As Boolean
        Public RawEntryName As String
        Public IsPasswordAccess As Boolean
        Public NonMemberPrivilege As String
        Public Privilege As String
        Public RootFolderID As String
        Public IsBulletin As Integer
        Public MarkID As String
        Public EntryNameOrAlias As String
    End Structure

    ''' <summary>
    ''' Each rule category has a direct flag and a matching Parent flag; RulePath is not read by
    ''' isNotInRule.
    ''' </summary>
    Public Structure RuleType
        Public isSync As Boolean
        Public isBackup As Boolean
        Public isCollaboration As Boolean
        Public isTeam As Boolean
        Public isSyncParent As Boolean
        Public isBackupParent As Boolean
        Public isCollaborationParent As Boolean
        Public isTeamParent As Boolean
        Public isBusiness As Boolean
        Public isBusinessParent As Boolean
        Public RulePath As String
        ''' <summary>
        ''' Returns True only when none of the eight sync, backup, collaboration and team flags,
        ''' direct or Parent, is set. isBusiness and isBusinessParent are not consulted, so a
        ''' business-only entry still counts as not in rule.
        ''' </summary>
        Public Function isNotInRule() As Boolean
            If (isSync Or isBackup Or isCollaboration Or isTeam Or isSyncParent Or isBackupParent Or isCollaborationParent Or isTeamParent) Then
                isNotInRule = False
            Else
                isNotInRule = True
            End If
        End Function
    End Structure

    Partial Public Structure FItemType
        ''' <summary>
        ''' Decodes the flags by greedy subtraction of the weights 1000, 100, 10 and 1, largest
        ''' first. Example: 1110 sets SelfShared (110 left), FriendShared (10 left) and infected (0
        ''' left), leaving isorigdeleted False. Each test is only a threshold, so an input of 20
        ''' sets infected and, with 10 still left, isorigdeleted too. Any negative input clears all
        ''' four flags.
        ''' </summary>
        Public Sub SetValueFromDataInt(ByVal DataInt As Integer)
            Const intSelfShared As Integer = &H3E8
            Const intFriendShared As Integer = &H64
            Const intinfected As Integer = &HA
            Const intisorigdeleted As Integer = &H1

            If (DataInt >= intSelfShared) Then
                Me.SelfShared = True
                DataInt = DataInt - intSelfShared
            Else
                Me.SelfShared = False
            End If

            If (DataInt >= intFriendShared) Then
                Me.FriendShared = True
                DataInt = DataInt - intFriendShared
            Else
                Me.FriendShared = False
            End If

            If (DataInt >= intinfected) Then
                Me.infected = True
                DataInt = DataInt - intinfected
            Else
                Me.infected = False
            End If

            ' No subtraction follows this last test; any remainder of one or more sets the flag.
            If (DataInt >= intisorigdeleted) Then
                Me.isorigdeleted = True
            Else
                Me.isorigdeleted = False
            End If
        End Sub

        ''' <summary>
        ''' Inverse of SetValueFromDataInt: each set flag adds its weight, so all four set gives
        ''' 1111 and none gives 0. The result is one of sixteen values whose decimal digits are each
        ''' 0 or 1, which decode back to the same flags.
        ''' </summary>
        Public Function GetSerializeDataInt() As Integer
            Const intSelfShared As Integer = &H3E8
            Const intFriendShared As Integer = &H64
            Const intinfected As Integer = &HA
            Const intisorigdeleted As Integer = &H1
            Dim SerializeDataInt As Integer = 0
            If (Me.SelfShared) Then
                SerializeDataInt = SerializeDataInt + intSelfShared
            End If
            If (Me.FriendShared) Then
                SerializeDataInt = SerializeDataInt + intFriendShared
            End If
            If (Me.infected) Then
                SerializeDataInt = SerializeDataInt + intinfected
            End If
            If (Me.isorigdeleted) Then
                SerializeDataInt = SerializeDataInt + intisorigdeleted
            End If
            Return SerializeDataInt
        End Function

    End Structure


#End Region

End Class
