Imports belmemex.util
''' <summary>
''' Contains constants for various application variables
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Unknown is -1 so it can never collide with a real type. Motors are 1-4 and generators 5-8 in the
''' same order, so a generator is its motor plus 4 (DCMotor 4 becomes DCGenerator 8).
''' </summary>
Public Enum BelmemexAssetType
    Unknown = -1
    ACInductionMotor = 1
    SynchronousMotor = 2
    WoundRotorMotor = 3
    DCMotor = 4

    ACInductionGenerator = 5
    SynchronousGenerator = 6
    WoundRotorGenerator = 7
    DCGenerator = 8
End Enum

''' <summary>
''' Values start at 1, so a field left at its default of 0 matches no mode.
''' </summary>
Public Enum AppMode
    StandAlone = 1   'No connection to a DB server located at a remote site
    FieldTesterLocal = 2
    FieldTesterNetwork = 3
    NetworkDesktop = 4
    Server = 5
    StationaryTester = 6 'A laptop machine with a EMAX permanently mounted on a cart
    CCOMWepAPI = 7 'A Windows Server hosting the CCOM web API
    EAC = 8 'Shows settings to Near Asset Testers
    Integrated = 9
End Enum

Public Enum ElectricType
    Voltage = 1
    Current = 2
    Inrush = 3
End Enum

''' <summary>
''' DefaultIcon has no explicit value, so it takes 0, the value an uninitialized field of this enum
''' holds.
''' </summary>
Public Enum SimplifiedIconSelection
    DefaultIcon
    Add = 1
    Remove = 2
    BeginTest = 3
    StopTest = 4
    ArrowUp = 5
    ArrowDown = 6
    ArrowLeft = 7
    ArrowRight = 8
    Retest = 9
    Save = 10
    MessageCenter = 11
    ComposeMessage = 12
    TestHistory = 13
    FaultZone = 14
    TestSelection = 15
    GoBack = 16
    PowerButton = 17

End Enum

''' <summary>
''' Implementers pass the cal file as a whole DataSet, and last-update times are looked up per
''' tester ID.
''' </summary>
Public Interface CalFileIO
    Function GetCalFile() As DataSet
    Sub SaveCalFile(ByVal calFile As DataSet)
    Function GetLastUpdateTime(ByVal testerID As String) As DateTime
End Interface

Namespace Global.belmemex.EngineServer
''' <summary>
''' No explicit values, so Unknown is 0 and the default. Reordering members renumbers every state
''' after the change.
''' </summary>
Public Enum CurrentState
    Unknown
    Initializing
    Initialized
    Running
    Stopping
    Stopped
    Paused
    InvalidState
End Enum
End Namespace

Namespace Global.belmemex.EngineServer
''' <summary>
''' Failed is 0, so an unset ExecutionState reads as Failed.
''' </summary>
Public Enum ExecutionState
    Failed   'Command did not successfully execute
    Success     'Command completed successfully or a message was succesfully transmitted
End Enum
End Namespace

''' <summary>
''' Values are explicit and skip 3 and 10, so give new members explicit numbers rather than relying
''' on their position.
''' </summary>
Public Enum BelmemexTestTypes
    'MCI Auto Testing
    'BarToBar testing only used to be PIL, but decided to merge PIL and BarToBar to prevent
    'end user from incorrectly choosing between the two
    BarToBar = 1
    PolarizationIndex = 2
    RIC = 4
    ACStandard = 5
    Synchronous = 6
    DCStandard = 7
    ResistorBank = 8
    StepVoltage = 9
    Eccentricity = 11
    InRush = 12
    Power = 13
    RotorEvaluation = 14

    'MCE Auto Testing
    Demod = 15
    EmaxAuto = 16
    MceAuto = 17 'This was previously called as just Auto, so kept same value
    DCEmaxAuto = 18

    'Soft-Auto Testing
    DCPower = 19
    DCCurrentAnalysis = 20
    DriveInput = 21
    DCInRush = 22
    DCCombo = 23
    DCInRushDrive = 24

End Enum

Public Enum agentRightsEnum
    Perform_Tests = 1
    Set_Baseline = 2
    Set_Alert_Alarm = 3
    Save_Test_Setup = 4
    Change_Plant_Layout = 5
    Update_Delete_Tests = 6
    Delete_Edit_Messages = 7
    Add_Messages = 8
    Set_Health_Level = 9
    Add_Asset = 10
    Establish_Edit_Watchlists = 11
    Synchronize = 12
    Manage_Schedule = 13
    Update_Schedule_Status = 14
    Edit_Delete_Asset = 15
    Manage_Template = 16
    Assign_Asset_to_Template = 17
    Manage_Model = 18
    Assign_Asset_to_Model = 19
    System_Preferences = 20
    Basic = 21
    Advanced = 22
    Add_Asset_from_Model = 23
    Link_Mtaps_to_Assets = 24

End Enum

''' <summary>
''' NoResponse is 0, so a capture status that was never set reads as NoResponse.
''' </summary>
Public Enum eCaptureStatus
    NoResponse = 0
    Complete = 1
    TerminatedByUser = 2
    TerminatedByApplication = 3
End Enum

Public Enum eContinuousReadMode
    ContinuousReadStart = 0
    ContinuousRead = 1
    ContinuousReadStop = 2
End Enum

''' <summary>
''' Starts at 1, so a default field holds 0, which is not Undetermined or any other member.
''' </summary>
Public Enum eDataQuality
    Undetermined = 1
    Good = 2
    UnderReview = 3
    Bad = 4
End Enum

Public Enum eDisChargeMode
    RtgDischargeMode = 0
    MceDischargeMode = 1
    RtgInducedVoltageMode = 2
End Enum

Public Enum eLeadCheckMode
    Standard = 0
    First = 1
    Continued = 2
    Last = 3
End Enum

Public Enum eLeadCheckProcedure
    SingleLead = 0
    DoubleLeads = 1
    WalkingLeads = 2
    SpeechRecognition = 3
    LeadThreeCheck = 4
End Enum

Public Enum eRecognizedCommand
    NoCommmand = 0
    ReadFirstResistance = 1
    ReadResistance = 2
    MoveToPreviousLine = 3
    MoveToNextLine = 4
End Enum

Public Enum eReportProgress
    MoveToPreviousLine = 0
    MoveToNextLine = 1
    LeadCheckDisconnect = 2
    LeadCheckImpedance = 3
    ReadingResistance = 4
    UpdatingResistance = 5
End Enum

Public Enum eResistanceMode
    MceResistance = 0
    FirstBarToBarResistance = 1
    BarToBarResistance = 2
End Enum
