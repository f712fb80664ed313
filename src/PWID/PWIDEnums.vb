''' <summary>
''' Enums shared by all parts. The parts name one meaning in several ways; such names share one value.
''' </summary>
Public Enum PACTwareEnumObjectTyp
    PWGeneral = 0
    Modul = 1
    PWKernel = 2
    PROJECLIPNODE = 3
    EngDatabase = 4
    OBJT_DEVICE_TOPOLOGY = 7
    OBJ_DEVICE = 6
    PW_VIEW = 5
    pwoUserAuthentication = 8
End Enum

''' <summary>
''' Ascending: a role may do what every lower role may do.
''' </summary>
Public Enum PACTwareEnumUserRole
    pcrNone = 0
    PWUserRole_None = 0
    pcrObserver = 1
    GUEST = 1
    pcrOperator = 2
    PWUserRole_Operator = 2
    MASTER = 2
    pcrMaintenance = 3
    PWUserRole_Maintenance = 3
    pcrPlanning = 4
    PWUserRole_Configure = 4
    pcrAdministrator = 5
    PWUserRole_Administrator = 5
End Enum

''' <summary>
''' Thresholds against PACTwareEnumUserRole, in ascending order.
''' </summary>
Public Enum PACTwareEnumUserRoleType
    PACTUserRole = 1
    PACTOberserverRole = 2
    PACTDesignerRole = 3
    PACTMaintainerRole = 4
    PACTAdminRole = 5
End Enum

''' <summary>
''' Thresholds against PACTwareEnumUserRole, in ascending order.
''' </summary>
Public Enum UserRightsEnum
    prComissioner = 1
    prModifier = 2
    prEngineer = 3
    prInstallator = 4
    prAdministrator = 5
End Enum

Public Enum PACTwareEnumUserinterfaceType
    PUITView = 0
    PUITAbout = 1
    UI_ABOUT = 1
    pacEditor = 1
    puiDialog = 2
    PWEditDialog = 2
    PWU_WINDOWS = 2
    puiForm = 3
    PWUserInterface_Properties = 4
    UT_CONTROL_DTM_SPECIFIC = 5
End Enum

Public Enum PACTwareEnumDeviceUseCase
    NODEUSECASE_DTM = 0
    ONLINE_PARAMETERS = 1
    DEVICE_PARAMETRIZATION = 2
    DEVICE_COMMISSIONING = 3
    PWUseCase_Edit = 3
    DATA_ARCHIVING = 4
    PACTwareUseCaseIdentification = 5
    PACTProjectDataRead = 6
    PACTwareEnumDeviceUseCaseImportExportDevDat = 7
    PERMITSTART = 8
End Enum

''' <summary>
''' Button and icon flags, valued as MsgBoxStyle.
''' </summary>
<Flags()> Public Enum PACTwareEnumMessageTypes
    MSG_OK = 0
    YESNO = 4
    [Error] = 16
    PWMsg_Error = 16
    PacTwareMessageError = 16
    MsgErrorOK = 16
    clsPACTwareErrors = 16
    mtLogError = 16
    PWMB_AccessDenied = 16
    PWNT_ERROR = 20
    PWMsg_Question_Yes_No = 36
    PACTwareMsgTypeQuestion = 36
    PWNT_WARNING = 48
    pwInformation = 64
    DEFBUTTON2 = 256
End Enum

''' <summary>
''' Valued as MsgBoxResult.
''' </summary>
Public Enum PACTwareEnumMessageReturn
    OK = 1
    Cancel = 2
    YES = 6
    MSGRET_YES = 6
    PACTwareMsgReturnYes = 6
    PWMsg_Answer_No = 7
End Enum

Public Enum PACTwareEnumMessageIds
    PACTwareMsgDisconnectionStopped = 217
    PACTwareMsgConnectionStopped = 218
End Enum

Public Enum PACTwareEnumLogTyp
    PACTwareLogTypError = 1
    Errormsg = 1
    [Error] = 1
    LOG_ERROR = 1
    PACTwareLogTypTrace = 2
    Trace = 2
    Warning = 2
    LOG_TRACE = 2
    PACTwareLogTypMessage = 3
    Infomsg = 3
    Info = 3
    LOG_INFO = 3
    PACTwareLogTypDebug = 4
End Enum

Public Enum PACTwareEnumSaveMode
    PWSM_INTERACTIVE = 0
    NEWPROJECT = 1
    CopyMode = 2
End Enum

Public Enum PACTwareEnumMenuTyp
    PMTViewMenu = 0
End Enum

Public Enum PACTwareEnumAddinTyp
    TYP_NORMAL = 0
End Enum

Public Enum PACTwareEnumProjectNodeTyp
    PNT_DEVICE = 0
End Enum

''' <summary>
''' 2 and 3 are the two connected states.
''' </summary>
Public Enum PACTwareEnumNodeOnlineState
    UNDEFINED = 0
    PACTwareOnlineStateDisconnected = 1
    ONLINE_OPEN = 2
    DEVICEISONLINE = 2
    PACTwareOnlineStateConnected = 2
    PACTwareEnumNodeOnlineStateOnlineConnected = 2
    PWNodeOnlineState_device_online = 2
    ONLINE_CLOSED = 3
    DEVICEISLOCKED = 3
    PWNodeOnlineState_server_and_device = 3
    PACTwareOnlineStateConnection = 4
End Enum

Public Enum PACTwareEnumNodeChangeState
    LOADED = 0
    PWNodeChange_Changed = 1
    NewNode = 1
End Enum
