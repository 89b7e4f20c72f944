Imports Microsoft.Office.Interop.Access.Dao
Imports System.Runtime.InteropServices
Imports System.IO.Pipes

''' <summary>
''' Everything here is module-level state and helpers, shared by every conversion class, and the
''' fields keep their values between calls for the life of the process.
''' </summary>
Module modGlobal
'************************************************************************************************ 
'   Description: CommonModule contains the functions that are commonly used by both Product-To-Product   
'                and Delta-To-Delta conversion modules . 
'
'*************************************************************************************************
'#Region "Constants"

    Public Const DBAccessServer As Boolean = False

    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Public Const PROC_STATUS_FILE As String = "Status.txt"

    Public Const STATUS_IDLE As String = "I"
    Public Const STATUS_DONE As String = "D"
    Public Const STATUS_RUNNING As String = "R"
    Public Const STATUS_ERROR As String = "E"
    Public Const STATUS_ABORT As String = "A"
    Public Const STATUS_WARNING As String = "W"

    Public Const regPTP As Byte = 1
    Public Const regDelta As Byte = 2

    Public Const strUSA As String = "North America"
    Public Const strUK As String = "United Kingdom"
    Public Const strMEX As String = "Mexico"
    Public Const strJAPAN As String = "Japan"
    Public Const strAUS As String = "Australia"

    Public Const intUSA As Short = 0
    Public Const intUK As Short = 1
    Public Const intJAPAN As Short = 2
    Public Const IntAUS As Short = 5
    Public Const intMEX As Short = 8

    ''' <summary>
    ''' This is the XML character reference for a line feed. WriteWarningToPipeAndLog turns it back
    ''' into a real newline for the log file.
    ''' </summary>
    Public Const WPF_NEWLINE As String = "&#x0a;"

    'Registry Constants.
    Public Const KEY_READ As Integer = &H20019
    Public Const KEY_CLSID As String = "CLSID"

    Public Const KEY_LANGUAGE_PATH As String = "Language Path"
    Public Const KEY_VERSION_PATH As String = "Version Path"
    Public Const KEY_DATABASE_PATH As String = "Database Path"
    Public Const KEY_VERSIONS_PATH As String = "CallaTor\CS5000\Versions"
    Public Const KEY_VERSIONS_PATH_4_0_PLUS As String = "CallaTor\CS5000\Versions_4_0_Plus"
    Public Const KEY_64_BIT_OS As String = "Wow6432Node\"

    Public Const BUFFER_SIZE As Short = 256
    'Elderix includes. --------------------------- AXS2IT4
    '   Used for Product Selection.

    'Conversion types.
    Public Const DB_CPU_UNCHANGED As Short = 0
    Public Const DB_INTL_5200 As Short = 1
    Public Const DB_INTL_5400 As Short = 2
    Public Const DB_INTL_5600 As Short = 3
    Public Const DB_INTL_5000_CS As Short = 4
    Public Const DB_INTL_5000_CS_PEC As Short = 5
    Public Const DB_INTL_5000_CS_PS As Short = 6
    Public Const DB_INTL_5000_CS_PEC_PS As Short = 7
    Public Const DB_INTL_5000_HX As Short = 8
    Public Const DB_INTL_5000_HX_PEC As Short = 9
    Public Const DB_INTL_5000_HX_PS As Short = 10
    Public Const DB_INTL_5000_HX_PEC_PS As Short = 11

    ''' <summary>
    ''' This is the count of conversion codes 0 to 11 above, not a valid code itself.
    ''' </summary>
    Public Const DB_MAX_CONVERSION_TYPES As Short = 12


    'CPU values.
    Public Const BOARD_TYPE_CPU_128 As Short = 250
    Public Const BOARD_TYPE_CPU_256 As Short = 256
    Public Const BOARD_TYPE_CPU_512 As Short = 685
    Public Const BOARD_TYPE_CPU_NT As Short = 508
    Public Const BOARD_TYPE_CPU_064 As Short = 570
    Public Const BOARD_TYPE_CPU_ATM As Short = 670
    Public Const BOARD_TYPE_CPU_CF_SINGLE As Short = 713
    Public Const BOARD_TYPE_CPU_CF_DUAL As Short = 714
    Public Const BOARD_TYPE_CPU_CF_QUAD As Short = 715

    'Other commonly used values.
    Public Const BOARD_TYPE_ANALOG_KEYSET As Short = 260
    Public Const BOARD_TYPE_EXECUTONE_KEYSET As Short = 257
    Public Const BOARD_TYPE_SINGLE_LINE As Short = 254
    Public Const BOARD_TYPE_SINGLE_LINE_16 As Short = 263
    Public Const BOARD_TYPE_LOOP_START As Short = 251
    Public Const BOARD_TYPE_LOOP_START_DAUGHTER As Short = 252
    Public Const BOARD_TYPE_LSGROUND_START As Short = 258
    Public Const BOARD_TYPE_LSGROUND_START_DAUGHTER As Short = 259
    Public Const BOARD_TYPE_DLSGROUND_START As Short = 326
    Public Const BOARD_TYPE_DLSGROUND_START_DAUGHTER As Short = 327
    Public Const BOARD_TYPE_EMBEDDED_VOICE_MAIL As Short = 620

    Public Const DEVICE_TYPE_DSS_ACP As Short = 653

    'Net new device types (from device_type field of Devices table). - Mirroring the same at AXS2IT4
    Public Const SPECIAL_TYPE_KEYSET_MDPM As Short = -99
    Public Const SPECIAL_TYPE_DUAL_KEYSETS As Short = -98
    Public Const SPECIAL_TYPE_DUAL_SINGLE_LINES As Short = -97
    Public Const SPECIAL_TYPE_DUAL_DID As Short = -96
    Public Const SPECIAL_TYPE_SINGLE_LINE_DID As Short = -95
    Public Const SPECIAL_TYPE_TRUNK_TRUNK As Short = -94

    'IP device types that GetDeviceNodeTypeFromText returns.
    Public Enum EnumDeviceNodeType
        ntIPTelephone = 741
        ntIPSingleLine = 742
        ntIPSoftphone = 890
        ntTelephoneElderix = 1058
    End Enum

    'Report Type enumeration values
    Public Const REPORT_TYPE_NONE As Short = 559
    Public Const REPORT_TYPE_T1_REPORT As Short = 545
    Public Const REPORT_TYPE_E1_REPORT As Short = 566

    'Operations.
    Public Const OPER_ANALYZE As Short = 8
    Public Const OPER_ELDERIX_TO_5200 As Short = 38
    Public Const OPER_5200_TO_5400 As Short = 2
    Public Const OPER_5400_TO_5600 As Short = 6


    ' Product Selection.
    Public Const MAX_RESOURCES_5200 As Short = 32
    Public Const MAX_RESOURCES_5400 As Short = 120

    ' Default out of box networking.
    Public Const DEFAULT_NETWORKING_5200 As Short = 3
    Public Const DEFAULT_NETWORKING_5400 As Short = 6

    Public Const DEFAULT_HOSTNAME As String = "IT-5000"
    ''' <summary>
    ''' We only support conversion from AXS2IT4.4 or higher IT5K.2.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const ELDERIX_TO_IT5K_MIN_IT5K_MAJOR As Short = 2
    Public Const ELDERIX_TO_IT5K_MIN_IT5K_MINOR As Short = 0
    Public Const ELDERIX_TO_IT5K_MIN_IT5K_DB As Short = 10
    Public Const ELDERIX_TO_IT5K_MIN_IT5K_BUILDID As Short = 386

    '============================================================================================================================================
    ' Board names.
    '============================================================================================================================================

    Public Const STR_LOOP_START_PORTS As String = "Loop Start Ports"
    Public Const STR_LOOP_START_2_MODULE As String = "Loop Start Module - 2"
    Public Const STR_LOOP_START_4_MODULE As String = "Loop Start Module - 4"
    Public Const STR_SINGLE_LINE_PORTS As String = "Single Line Ports"
    Public Const STR_SINGLE_LINE_4_MODULE As String = "Single Line Module - 4"
    Public Const STR_SINGLE_LINE_8_MODULE As String = "Single Line Module - 8"    ' This is actually in HX. Strange but true.
    Public Const STR_DIGITAL_ENDPOINT_MODULE As String = "Digital Endpoint Module - 16"
    Public Const STR_DIGITAL_DESKTOP_MODULE As String = "Digital Desktop Module - 16"
    Public Const STR_BASIC_RATE_MODULE As String = "Basic Rate Module - 2"   ' HX only.
    Public Const STR_T1_MODULE As String = "T1 Module"
    Public Const STR_E1_MODULE As String = "E1 Module"
    Public Const STR_T1_PRI_MODULE As String = "T1/PRI Module"
    Public Const STR_E1_PRI_MODULE As String = "E1/PRI Module"
    Public Const STR_T1M_MODULE As String = "T1/E1/PRI Module"
    Public Const STR_T1M2_MODULE As String = "Dual T1/E1/PRI Module"

    'Constants for the technology image list.
    Public Const IMAGE_UNINSTALLED As Short = 0
    Public Const IMAGE_MODULE As Short = 1
    Public Const IMAGE_IP_DEVICES As Short = 2
    Public Const IMAGE_PORTS As Short = 3
    Public Const IMAGE_DEI As Short = 4
    Public Const IMAGE_ELDERIX_BOARD As Short = 5
    Public Const IMAGE_UNSUPPORTED As Short = 6
    Public Const IMAGE_EXCLUDED As Short = 7
    Public Const IMAGE_ENDPOINT As Short = 8
    Public Const IMAGE_SINGLE_LINE As Short = 9
    Public Const IMAGE_TRUNK As Short = 10
    Public Const IMAGE_IP_ENDPOINT As Short = 11
    Public Const IMAGE_IP_SINGLE_LINE As Short = 12
    Public Const IMAGE_IP_SOFTPHONE As Short = 13
    Public Const IMAGE_IP_CONNECTION As Short = 14
    Public Const IMAGE_PAGE As Short = 15
    Public Const IMAGE_MODEM As Short = 16
    Public Const IMAGE_CALLATOR As Short = 17
    Public Const IMAGE_NONE As Short = 29
    Public Const IMAGE_FORCED As Short = 18
    Public Const IMAGE_STANDARD As Short = 19
    Public Const IMAGE_HUNT_GROUP As Short = 20
    Public Const IMAGE_KEYMAP As Short = 21
    Public Const IMAGE_SPEED_DIAL As Short = 22
    Public Const IMAGE_EXTENSION_LIST As Short = 23
    Public Const IMAGE_OFF_NODE_DEVICE As Short = 24
    Public Const IMAGE_PHANTOM As Short = 25
    Public Const IMAGE_CALL_ROUTING_ENTRY As Short = 26
    Public Const IMAGE_NPA_TABLE_ENTRY As Short = 27
    Public Const IMAGE_ELDERIX_IP_ENDPOINT As Short = 28

    'Image list indexes of the port and device nodes in frConfigure.
    Public Enum uElderixImages
        UnequippedPort = IMAGE_NONE
        IPEndpoint = IMAGE_IP_ENDPOINT
        IPSoftphone = IMAGE_IP_SOFTPHONE
        ElderixIPEndpoint = IMAGE_ELDERIX_IP_ENDPOINT
    End Enum

    Public Enum IconIndex
        NODE = IMAGE_NONE
    End Enum

    'Result of ConvertDeviceToIP in frConfigure when nothing is converted.
    Public Enum eATOIPDialogResults
        NO_TRANSFER = 0
    End Enum

    'Constants for Elderix Table checks.
    Public Const KEY_ELDERIX As String = "AAElderix"
    Public Const KEY_IT5K As String = "IIIT5K"
    Public Const KEY_INCLUDED As String = "IN"
    Public Const KEY_EXCLUDED As String = "EX"
    Public Const KEY_METADB As String = "AAMETADB"

    Public Const STR_INDENT As String = "    "
    Public Const STR_SPACES As String = "  "
    ''' <summary>
    ''' Slot sits at characters 4-5, port at 7-8 and circuit at 10-11. An 8-character address
    ''' therefore ends with the port, and an 11-character address ends with the circuit.
    ''' </summary>
    Public Const NUM_CHARS_NORMAL_ADDRESS As Short = 8
    Public Const NUM_CHARS_PORTS_ADDRESS As Short = 2
    Public Const NUM_CHARS_T1E1_ADDRESS As Short = 11
    Public Const POS_SLOT As Short = 4
    Public Const POS_PORT As Short = 7
    Public Const POS_CIRCUIT As Short = 10

    ''' <summary>
    ''' This must be set before GetBoardName is asked for board type 714.
    ''' </summary>
    Public MetaDatabase As MetaDatabaseClass

    '#Region "Common Variables"

    'Common Status Variables
    Public m_bAbort As Boolean
    Public m_bErrorOccurred As Boolean
    Public m_bWarningOccured As Boolean
    Public m_bDefaultHostnameAndDHCP As Boolean
    Public m_bDefaultEmailSystem As Boolean
    ''' <summary>
    ''' This value should be true once the conversion process is complete with no errors. 
    ''' </summary>
    ''' <remarks></remarks>
    Public m_bConvertDone As Boolean

    Public m_bConfigurationDone As Boolean
    ' Log file specific.
    Public m_strLogFile As String
    Public m_strTempLogFile As String
    Public m_ioLogFile As System.IO.StreamWriter
    Public m_bVerbose As Boolean

    ' Collection that contains all of the static tables.
    Public m_colStaticTables As Collection

    'Common Variables.
    Public m_nSrcProduct As Short
    Public m_dbSource As Database
    Public m_strSrcVersion As String
    Public m_dbTarget As Database
    Public m_strTgtVersion As String

    Public m_strProd As String
    Public m_strCountry As String
    Public m_nCountry As Short

    Public m_strSourceVersion As String
    Public m_strTargetVersion As String

    Public m_strSourceFilePath As String
    Public m_strDestFilePath As String
    Public m_dbDefault As Database
    Public m_strDestFolder As String

    Public m_strRootName As String

    Public m_strVersionFolder As String
    Public m_strTempDefaultFilePath As String
    Public m_strError As String
    Public m_nCabinetUpgrade As Short

    'Named pipe between the EXE and WPF controls
    Public m_strPipeName As String
    Public m_pipeNamedPipeClient As System.IO.Pipes.NamedPipeClientStream
    Public m_streamNamedPipeWriter As System.IO.StreamWriter

    'The version of DAO used to access Elderix and IT5K databases
    Public DAODBEngine_definst As DBEngine
    Public m_bInServiceMode As Boolean
    ''' <summary>
    ''' Flags whether we are doing an Elderix to IT5K conversion. True for an Elderix to IT5K conversion. False for delta to delta or product to product conversions.
    ''' </summary>
    ''' <remarks></remarks>
    Public m_bSourceIsElderix As Boolean
    Public m_nSourceCPUType As Short
    Public m_nTargetCPUType As Short
    Public m_nBoardCount As Short
    ''' <summary>
    ''' Used for Elderix to IT5K conversion. Default network group for non-PCMAs.
    ''' </summary>
    ''' <remarks></remarks>
    Public m_nDefaultNetworkGroupID As Short
    ''' <summary>
    ''' Used for Elderix to IT5K conversion. Node Number of the source controller. This node will be local node when max record is added
    ''' for this site in the target database.
    ''' </summary>
    ''' <remarks></remarks>
    Public m_nLocalNodeID As Short
    Public m_nLocalNodeNumber As Short

    'These collections contain the field binding bits for each table.
    Public m_colPTP As Collection
    Public m_colDelta As Collection
    Public m_colTransfer As Collection ' Only used for IT5K target databases.

    Public Const PRODUCT_C_CLASS As Short = &H40S
    Public Const PRODUCT_MASK As Integer = &H70
    Public Const COUNTRY_MASK As Integer = &HF
    ''' <summary>
    ''' A product code packs the product in PRODUCT_MASK bits and the country in COUNTRY_MASK bits.
    ''' &amp;H41 And &amp;H70 gives &amp;H40 (C class) and &amp;H41 And &amp;HF gives 1, matching
    ''' intUK. &amp;H45 gives 5, matching IntAUS.
    ''' </summary>
    Public Const PRODUCT_C_CLASS_UK As Short = &H41S             '4100 UK
    Public Const BLACKBIRD_MASK As Integer = &HFFF
    Public Const PRODUCT_C_CLASS_AUS As Short = &H45S   '4100 AUS

    Public m_iSrcProduct As Short

    Public m_majorSrcVersion As Integer
    Public m_minorSrcVersion As Integer
    Public m_dbSrcVersion As Integer
    Public m_buildIDSrc As Integer
    Public m_minorChange As Integer
    Public m_release As Integer
    Public m_majorTgtVersion As Integer
    Public m_minorTgtVersion As Integer
    Public m_dbTgtVersion As Integer
    Public m_buildIDTgt As Integer

    Public Range51036_601066 As Byte = 0     'Range between 5.1.0.36 and 6.0.1.66 (excluded ranges to be skipped to 2 sections)
    Public Range60957_601066 As Byte = 0     'Range between 6.0.6.957 and 6.0.1.66 Actual Elderix product side beta BuildID range  
    Public Range601063_601066 As Byte = 0    'Range between 6.0.1.63 and 6.0.1.66 Actual Elderix product webUI BuildID range  
    Public Range601066 As Byte = 0           'Range between 6.0.1.66 and 6.0.1.66 Actual Elderix product webUI BuildID range - latest push configurations as 6.0.1.66
    Public Range601181 As Byte = 0           'Range between 6.0.1.81 and 6.0.1.81 Actual Elderix product webUI BuildID range - latest pull configurations as 6.0.1.81
    Public Range6129 As Byte = 0               'Range between 6.1.2.9 Actual Elderix product webUI BuildID range - latest configurations as 6.1.2.9
    Public Range61351 As Byte = 0            'Range between 6.1.3.51  Actual Elderix product webUI BuildID range - latest configurations as 6.1.3.51
    Public Range63776 As Byte = 0            'Range between  6.3.7.76  Actual Elderix product webUI BuildID range - latest configurations as 6.3.7.76


    '******************************************* StationOptions must not be displayed with default values in the device list page of the source project webpage
    Public m_bPasswordsBlank As Boolean                             'Flag to check if the password fields are empty
    Public m_bPasswordsFirstEntry As Boolean                        'Flag to check if the first password is empty or not
    Public m_bPasswordsAtLeastOneNotBlank As Boolean                'Flag to check if at least one password field contains values other than NULL
    Public m_bPasswordsFirstBlank As Boolean                        'Flag to check if the first password is not empty, but atleast one of the remaining fields is empty 

    Public ConvertElderixToIT5K As ConvertElderixToIT5KClass      ' Class instance that acts as the container and access point for all Elderix to Callator 5000 conversion code.
    'Flag that denotes whether dual T line cards are to be used in the AXS to IT5K boards conversion.
    Public m_bDualT1 As Boolean
    Public m_nMaxBoards As Short

    'Lists for displaying Digital Lists
    Public m_strDigitalEndpointText As String
    ''' <summary>
    ''' VB bounds are upper indexes, so this holds 1793 rows of 4 values.
    ''' </summary>
    Public m_arrMultiDevicePorts(1792, 3) As Integer
    '(Listing of Multi device ports)
    Public m_bSingleIPRC As Boolean = False ' Defines whether there is a single I.P Res Card at AXS. For:Item # 407
    Public m_strIPConnExtension As String

    '#End Region 'Common Variables



    '************************************ CommonModule - Method to register the classes we intend to interact with ********************************************
    ' Access Products and Delta configurations.
    ' If/When versions change we search for the method within the appropriate configuration DLL.

    Public Sub CallingAllRegistrars(ByRef frController As frMain)

        'Access Products.
        frController.Register(regPTP, strUSA, New ptp5124)
        ' UK and Australia both use ptp5200, while USA uses ptp5124 and Mexico uses ptp5400.
        frController.Register(regPTP, strUK, New ptp5200)
        frController.Register(regPTP, strMEX, New ptp5400)
        frController.Register(regPTP, strAUS, New ptp5200)

        ' Delta versions.

        ' USA
        frController.Register(regDelta, strUSA, New delta10130)
        frController.Register(regDelta, strUSA, New delta10134)
        frController.Register(regDelta, strUSA, New delta10166)
        frController.Register(regDelta, strUSA, New delta103271)
        frController.Register(regDelta, strUSA, New delta103296)
        frController.Register(regDelta, strUSA, New delta11170)
        frController.Register(regDelta, strUSA, New delta11287)
        frController.Register(regDelta, strUSA, New delta11296)
        frController.Register(regDelta, strUSA, New delta112113)
        frController.Register(regDelta, strUSA, New delta112135)
        frController.Register(regDelta, strUSA, New delta1216)
        frController.Register(regDelta, strUSA, New delta12223)
        frController.Register(regDelta, strUSA, New delta12336)
        frController.Register(regDelta, strUSA, New delta12358)
        frController.Register(regDelta, strUSA, New delta12580)
        frController.Register(regDelta, strUSA, New delta12594)
        frController.Register(regDelta, strUSA, New delta125134)
        frController.Register(regDelta, strUSA, New delta126147)
        frController.Register(regDelta, strUSA, New delta126152)
        frController.Register(regDelta, strUSA, New delta126181)
        frController.Register(regDelta, strUSA, New delta20371)
        frController.Register(regDelta, strUSA, New delta20380)
        frController.Register(regDelta, strUSA, New delta205123)
        frController.Register(regDelta, strUSA, New delta205156)
        frController.Register(regDelta, strUSA, New delta207200)
        frController.Register(regDelta, strUSA, New delta207241)
        frController.Register(regDelta, strUSA, New delta2010371)
        frController.Register(regDelta, strUSA, New delta2010386)
        frController.Register(regDelta, strUSA, New delta2107)
        frController.Register(regDelta, strUSA, New delta22117)
        frController.Register(regDelta, strUSA, New delta2301)
        frController.Register(regDelta, strUSA, New delta2317)
        frController.Register(regDelta, strUSA, New delta23619)
        frController.Register(regDelta, strUSA, New delta23622)
        frController.Register(regDelta, strUSA, New delta23625)
        frController.Register(regDelta, strUSA, New delta23643)
        frController.Register(regDelta, strUSA, New delta2400)
        frController.Register(regDelta, strUSA, New delta2416)
        frController.Register(regDelta, strUSA, New delta2500)
        frController.Register(regDelta, strUSA, New delta3000)
        frController.Register(regDelta, strUSA, New delta306136)
        frController.Register(regDelta, strUSA, New delta3125)
        frController.Register(regDelta, strUSA, New delta31218)
        frController.Register(regDelta, strUSA, New delta3229)
        frController.Register(regDelta, strUSA, New delta32211)
        frController.Register(regDelta, strUSA, New delta32317)
        frController.Register(regDelta, strUSA, New delta32442)
        frController.Register(regDelta, strUSA, New delta32455)
        frController.Register(regDelta, strUSA, New delta32460)
        frController.Register(regDelta, strUSA, New delta3300)
        frController.Register(regDelta, strUSA, New delta4000)
        frController.Register(regDelta, strUSA, New delta40116)
        frController.Register(regDelta, strUSA, New delta40233)
        frController.Register(regDelta, strUSA, New delta40356)
        frController.Register(regDelta, strUSA, New delta40363)
        frController.Register(regDelta, strUSA, New delta40368)
        frController.Register(regDelta, strUSA, New delta5000)
        frController.Register(regDelta, strUSA, New delta5010)
        frController.Register(regDelta, strUSA, New delta5015)
        frController.Register(regDelta, strUSA, New delta50210)
        frController.Register(regDelta, strUSA, New delta50332)
        frController.Register(regDelta, strUSA, New delta50339)
        frController.Register(regDelta, strUSA, New delta50340)
        frController.Register(regDelta, strUSA, New delta5102)
        frController.Register(regDelta, strUSA, New delta3100to51010)
        frController.Register(regDelta, strUSA, New delta6000)
        frController.Register(regDelta, strUSA, New delta6032)
        frController.Register(regDelta, strUSA, New delta60612)
        frController.Register(regDelta, strUSA, New delta60948)
        frController.Register(regDelta, strUSA, New delta601170)
        frController.Register(regDelta, strUSA, New delta601181)
        frController.Register(regDelta, strUSA, New delta6129)
        frController.Register(regDelta, strUSA, New delta61351)
        frController.Register(regDelta, strUSA, New delta62350)
        frController.Register(regDelta, strUSA, New delta63516)
        frController.Register(regDelta, strUSA, New delta63750)
        frController.Register(regDelta, strUSA, New delta63776)


        'UK
        frController.Register(regDelta, strUK, New delta10130)
        ' Each country keeps its own delta list, so a delta class is available only where it is
        ' registered. UK alone has delta61211 and Australia alone has delta601173.
        frController.Register(regDelta, strUK, New delta10134)
        frController.Register(regDelta, strUK, New delta10166)
        frController.Register(regDelta, strUK, New delta103271)
        frController.Register(regDelta, strUK, New delta103296)
        frController.Register(regDelta, strUK, New delta11170)
        frController.Register(regDelta, strUK, New delta11287)
        frController.Register(regDelta, strUK, New delta11296)
        frController.Register(regDelta, strUK, New delta112113)
        frController.Register(regDelta, strUK, New delta112135)
        frController.Register(regDelta, strUK, New delta1216)
        frController.Register(regDelta, strUK, New delta12223)
        frController.Register(regDelta, strUK, New delta12336)
        frController.Register(regDelta, strUK, New delta12358)
        frController.Register(regDelta, strUK, New delta12580)
        frController.Register(regDelta, strUK, New delta12594)
        frController.Register(regDelta, strUK, New delta125134)
        frController.Register(regDelta, strUK, New delta126147)
        frController.Register(regDelta, strUK, New delta126152)
        frController.Register(regDelta, strUK, New delta126181)
        frController.Register(regDelta, strUK, New delta20371)
        frController.Register(regDelta, strUK, New delta20380)
        frController.Register(regDelta, strUK, New delta205123)
        frController.Register(regDelta, strUK, New delta205156)
        frController.Register(regDelta, strUK, New delta207200)
        frController.Register(regDelta, strUK, New delta207241)
        frController.Register(regDelta, strUK, New delta2010371)
        frController.Register(regDelta, strUK, New delta2010386)
        frController.Register(regDelta, strUK, New delta2107)
        frController.Register(regDelta, strUK, New delta22117)
        frController.Register(regDelta, strUK, New delta2301)
        frController.Register(regDelta, strUK, New delta2317)
        frController.Register(regDelta, strUK, New delta23619)
        frController.Register(regDelta, strUK, New delta23622)
        frController.Register(regDelta, strUK, New delta23625)
        frController.Register(regDelta, strUK, New delta23643)
        frController.Register(regDelta, strUK, New delta2400)
        frController.Register(regDelta, strUK, New delta2416)
        frController.Register(regDelta, strUK, New delta2500)
        frController.Register(regDelta, strUK, New delta3000)
        frController.Register(regDelta, strUK, New delta306136)
        frController.Register(regDelta, strUK, New delta3125)
        frController.Register(regDelta, strUK, New delta31218)
        frController.Register(regDelta, strUK, New delta3229)
        frController.Register(regDelta, strUK, New delta32211)
        frController.Register(regDelta, strUK, New delta32317)
        frController.Register(regDelta, strUK, New delta32442)
        frController.Register(regDelta, strUK, New delta32455)
        frController.Register(regDelta, strUK, New delta32460)
        frController.Register(regDelta, strUK, New delta3300)
        frController.Register(regDelta, strUK, New delta4000)
        frController.Register(regDelta, strUK, New delta40116)
        frController.Register(regDelta, strUK, New delta40233)
        frController.Register(regDelta, strUK, New delta40356)
        frController.Register(regDelta, strUK, New delta40363)
        frController.Register(regDelta, strUK, New delta40368)
        frController.Register(regDelta, strUK, New delta5000)
        frController.Register(regDelta, strUK, New delta5010)
        frController.Register(regDelta, strUK, New delta5015)
        frController.Register(regDelta, strUK, New delta50210)
        frController.Register(regDelta, strUK, New delta50332)
        frController.Register(regDelta, strUK, New delta50339)
        frController.Register(regDelta, strUK, New delta50340)
        frController.Register(regDelta, strUK, New delta5102)
        frController.Register(regDelta, strUK, New delta3100to51010)
        frController.Register(regDelta, strUK, New delta6000)
        frController.Register(regDelta, strUK, New delta6032)
        frController.Register(regDelta, strUK, New delta60612)
        frController.Register(regDelta, strUK, New delta60948)
        frController.Register(regDelta, strUK, New delta601170)
        frController.Register(regDelta, strUK, New delta601181)
        frController.Register(regDelta, strUK, New delta6129)
        frController.Register(regDelta, strUK, New delta61211)
        frController.Register(regDelta, strUK, New delta61351)
        frController.Register(regDelta, strUK, New delta62350)
        frController.Register(regDelta, strUK, New delta63516)
        frController.Register(regDelta, strUK, New delta63750)
        frController.Register(regDelta, strUK, New delta63776)

        'MEXICO
        frController.Register(regDelta, strMEX, New delta10130)
        frController.Register(regDelta, strMEX, New delta10134)
        frController.Register(regDelta, strMEX, New delta10166)
        frController.Register(regDelta, strMEX, New delta103271)
        frController.Register(regDelta, strMEX, New delta103296)
        frController.Register(regDelta, strMEX, New delta11170)
        frController.Register(regDelta, strMEX, New delta11287)
        frController.Register(regDelta, strMEX, New delta11296)
        frController.Register(regDelta, strMEX, New delta112113)
        frController.Register(regDelta, strMEX, New delta112135)
        frController.Register(regDelta, strMEX, New delta1216)
        frController.Register(regDelta, strMEX, New delta12223)
        frController.Register(regDelta, strMEX, New delta12336)
        frController.Register(regDelta, strMEX, New delta12358)
        frController.Register(regDelta, strMEX, New delta12580)
        frController.Register(regDelta, strMEX, New delta12594)
        frController.Register(regDelta, strMEX, New delta125134)
        frController.Register(regDelta, strMEX, New delta126147)
        frController.Register(regDelta, strMEX, New delta126152)
        frController.Register(regDelta, strMEX, New delta126181)
        frController.Register(regDelta, strMEX, New delta20371)
        frController.Register(regDelta, strMEX, New delta20380)
        frController.Register(regDelta, strMEX, New delta205123)
        frController.Register(regDelta, strMEX, New delta205156)
        frController.Register(regDelta, strMEX, New delta207200)
        frController.Register(regDelta, strMEX, New delta207241)
        frController.Register(regDelta, strMEX, New delta2010371)
        frController.Register(regDelta, strMEX, New delta2010386)
        frController.Register(regDelta, strMEX, New delta2107)
        frController.Register(regDelta, strMEX, New delta22117)
        frController.Register(regDelta, strMEX, New delta2301)
        frController.Register(regDelta, strMEX, New delta2317)
        frController.Register(regDelta, strMEX, New delta23619)
        frController.Register(regDelta, strMEX, New delta23622)
        frController.Register(regDelta, strMEX, New delta23625)
        frController.Register(regDelta, strMEX, New delta23643)
        frController.Register(regDelta, strMEX, New delta2400)
        frController.Register(regDelta, strMEX, New delta2416)
        frController.Register(regDelta, strMEX, New delta2500)
        frController.Register(regDelta, strMEX, New delta3000)
        frController.Register(regDelta, strMEX, New delta306136)
        frController.Register(regDelta, strMEX, New delta3125)
        frController.Register(regDelta, strMEX, New delta31218)
        frController.Register(regDelta, strMEX, New delta3229)
        frController.Register(regDelta, strMEX, New delta32211)
        frController.Register(regDelta, strMEX, New delta32317)
        frController.Register(regDelta, strMEX, New delta32442)
        frController.Register(regDelta, strMEX, New delta32455)
        frController.Register(regDelta, strMEX, New delta32460)
        frController.Register(regDelta, strMEX, New delta3300)
        frController.Register(regDelta, strMEX, New delta4000)
        frController.Register(regDelta, strMEX, New delta40116)
        frController.Register(regDelta, strMEX, New delta40233)
        frController.Register(regDelta, strMEX, New delta40356)
        frController.Register(regDelta, strMEX, New delta40363)
        frController.Register(regDelta, strMEX, New delta40368)
        frController.Register(regDelta, strMEX, New delta5000)
        frController.Register(regDelta, strMEX, New delta5010)
        frController.Register(regDelta, strMEX, New delta5015)
        frController.Register(regDelta, strMEX, New delta50210)
        frController.Register(regDelta, strMEX, New delta50332)
        frController.Register(regDelta, strMEX, New delta50339)
        frController.Register(regDelta, strMEX, New delta50340)
        frController.Register(regDelta, strMEX, New delta5102)
        frController.Register(regDelta, strMEX, New delta3100to51010)
        frController.Register(regDelta, strMEX, New delta6000)
        frController.Register(regDelta, strMEX, New delta6032)
        frController.Register(regDelta, strMEX, New delta60612)
        frController.Register(regDelta, strMEX, New delta60948)
        frController.Register(regDelta, strMEX, New delta601170)
        frController.Register(regDelta, strMEX, New delta601181)
        frController.Register(regDelta, strMEX, New delta6129)
        frController.Register(regDelta, strMEX, New delta61351)
        frController.Register(regDelta, strMEX, New delta62350)
        frController.Register(regDelta, strMEX, New delta63516)
        frController.Register(regDelta, strMEX, New delta63750)
        frController.Register(regDelta, strMEX, New delta63776)

        'Australia
        frController.Register(regDelta, strAUS, New delta10130)
        frController.Register(regDelta, strAUS, New delta10134)
        frController.Register(regDelta, strAUS, New delta10166)
        frController.Register(regDelta, strAUS, New delta103271)
        frController.Register(regDelta, strAUS, New delta103296)
        frController.Register(regDelta, strAUS, New delta11170)
        frController.Register(regDelta, strAUS, New delta11287)
        frController.Register(regDelta, strAUS, New delta11296)
        frController.Register(regDelta, strAUS, New delta112113)
        frController.Register(regDelta, strAUS, New delta112135)
        frController.Register(regDelta, strAUS, New delta1216)
        frController.Register(regDelta, strAUS, New delta12223)
        frController.Register(regDelta, strAUS, New delta12336)
        frController.Register(regDelta, strAUS, New delta12358)
        frController.Register(regDelta, strAUS, New delta12580)
        frController.Register(regDelta, strAUS, New delta12594)
        frController.Register(regDelta, strAUS, New delta125134)
        frController.Register(regDelta, strAUS, New delta126147)
        frController.Register(regDelta, strAUS, New delta126152)
        frController.Register(regDelta, strAUS, New delta126181)
        frController.Register(regDelta, strAUS, New delta20371)
        frController.Register(regDelta, strAUS, New delta20380)
        frController.Register(regDelta, strAUS, New delta205123)
        frController.Register(regDelta, strAUS, New delta205156)
        frController.Register(regDelta, strAUS, New delta207200)
        frController.Register(regDelta, strAUS, New delta207241)
        frController.Register(regDelta, strAUS, New delta2010371)
        frController.Register(regDelta, strAUS, New delta2010386)
        frController.Register(regDelta, strAUS, New delta2107)
        frController.Register(regDelta, strAUS, New delta22117)
        frController.Register(regDelta, strAUS, New delta2301)
        frController.Register(regDelta, strAUS, New delta2317)
        frController.Register(regDelta, strAUS, New delta23619)
        frController.Register(regDelta, strAUS, New delta23622)
        frController.Register(regDelta, strAUS, New delta23625)
        frController.Register(regDelta, strAUS, New delta23643)
        frController.Register(regDelta, strAUS, New delta2400)
        frController.Register(regDelta, strAUS, New delta2416)
        frController.Register(regDelta, strAUS, New delta2500)
        frController.Register(regDelta, strAUS, New delta3000)
        frController.Register(regDelta, strAUS, New delta306136)
        frController.Register(regDelta, strAUS, New delta3125)
        frController.Register(regDelta, strAUS, New delta31218)
        frController.Register(regDelta, strAUS, New delta3229)
        frController.Register(regDelta, strAUS, New delta32211)
        frController.Register(regDelta, strAUS, New delta32317)
        frController.Register(regDelta, strAUS, New delta32442)
        frController.Register(regDelta, strAUS, New delta32455)
        frController.Register(regDelta, strAUS, New delta32460)
        frController.Register(regDelta, strAUS, New delta3300)
        frController.Register(regDelta, strAUS, New delta4000)
        frController.Register(regDelta, strAUS, New delta40116)
        frController.Register(regDelta, strAUS, New delta40233)
        frController.Register(regDelta, strAUS, New delta40356)
        frController.Register(regDelta, strAUS, New delta40363)
        frController.Register(regDelta, strAUS, New delta40368)
        frController.Register(regDelta, strAUS, New delta5000)
        frController.Register(regDelta, strAUS, New delta5010)
        frController.Register(regDelta, strAUS, New delta5015)
        frController.Register(regDelta, strAUS, New delta50210)
        frController.Register(regDelta, strAUS, New delta50332)
        frController.Register(regDelta, strAUS, New delta50339)
        frController.Register(regDelta, strAUS, New delta50340)
        frController.Register(regDelta, strAUS, New delta5102)
        frController.Register(regDelta, strAUS, New delta3100to51010)
        frController.Register(regDelta, strAUS, New delta6000)
        frController.Register(regDelta, strAUS, New delta6032)
        frController.Register(regDelta, strAUS, New delta60612)
        frController.Register(regDelta, strAUS, New delta60948)
        frController.Register(regDelta, strAUS, New delta601170)
        frController.Register(regDelta, strAUS, New delta601173)
        frController.Register(regDelta, strAUS, New delta601181)
        frController.Register(regDelta, strAUS, New delta6129)
        frController.Register(regDelta, strAUS, New delta61351)
        frController.Register(regDelta, strAUS, New delta62350)
        frController.Register(regDelta, strAUS, New delta63516)
        frController.Register(regDelta, strAUS, New delta63750)
        frController.Register(regDelta, strAUS, New delta63776)
        Return
    End Sub
    ''' <summary>
    '''  Helper Function used to set the Local Node ID & Number
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetLocalNodeNumber()
        ' Under Resume Next, a missing type 148 device or a missing node row skips the failing
        ' assignment, so m_nLocalNodeID and m_nLocalNodeNumber keep their previous values instead
        ' of raising an error.
        On Error Resume Next
        Dim rstDevices As Recordset
        Dim rstNodes As Recordset
        Dim strSQL As String

        ' If several devices have type 148, only the first one returned is used.
        strSQL = "SELECT * FROM [Devices] WHERE [device_type] = 148"
        rstDevices = m_dbSource.OpenRecordset(strSQL)
        m_nLocalNodeID = CShort(rstDevices.Fields("node_id").Value)

        strSQL = "SELECT * FROM [Nodes] WHERE [device_id] = " & m_nLocalNodeID
        rstNodes = m_dbSource.OpenRecordset(strSQL)
        m_nLocalNodeNumber = CShort(rstNodes.Fields("node_number").Value)
        rstNodes.Close()
        rstDevices.Close()
        Return
    End Sub

    '************************************ CommonModule Functions ********************************************
    'Used by both PTP and Delta conversions.
    Public Function GetBoardName(ByVal nBoardType As Short) As String
        Select Case nBoardType
            Case 262
                GetBoardName = "Uninstalled"
            Case 483
                GetBoardName = "E1 Primary Rate Interface Card"
            Case 253
                GetBoardName = "T1 Card"
            Case 261
                GetBoardName = "T1 Primary Rate Interface Card"
            Case 845
                GetBoardName = "Internet Protocol Resource Card"
            Case 693
                GetBoardName = "Internet Protocol Resource Card (Private Networking)"
            Case 255
                GetBoardName = "Digital Keyset 16 Card"
            Case 323
                GetBoardName = "Not Used"
            Case 1006
                GetBoardName = STR_T1M_MODULE
            Case 1007
                GetBoardName = STR_T1M2_MODULE  'DualT1 handling

                'CPU cards.
            Case BOARD_TYPE_CPU_064, BOARD_TYPE_CPU_CF_SINGLE 'added to support the 'Cobalt Faithful Configurations' (Single Assembly Specification)
                ' Type 713 shares the 64 name, and 715 shares the 512 name further down.
                GetBoardName = "64 (CPC - Single)"
            Case BOARD_TYPE_CPU_128
                GetBoardName = "128 (CPC - Dual)"
            Case BOARD_TYPE_CPU_256
                GetBoardName = "256 (CPC - Dual)"
            ' The name for 714 depends on the station and trunk count in MetaDatabase: above 128
            ' it is named as the 256 controller, otherwise as the 128. MetaDatabase must be loaded
            ' before this type is looked up.
            Case 714 ' BOARD_TYPE_CPU_CF_Dual
                'Changes for 41811 - Cobalt Faithful Configurations
                If MetaDatabase.GetStationTrunkDevices() > 128 Then
                    GetBoardName = "256 (CPC - Dual)"
                Else
                    'Changes for #69250 - Residuals of Cobalt Faithful Configurations Impacting MPX Conversions
                    GetBoardName = "128 (CPC - Dual)"
                End If
            Case 685, BOARD_TYPE_CPU_CF_QUAD
                GetBoardName = "512 (Call Processing Server)"
            Case BOARD_TYPE_CPU_NT
                GetBoardName = "1024 (Call Processing Server)"
            Case BOARD_TYPE_CPU_ATM
                GetBoardName = "ATM CPS (4 PCMAs)"
                'Other board types.
            Case BOARD_TYPE_ANALOG_KEYSET
                GetBoardName = "Analog Keyset Card"
            Case 247
                GetBoardName = "Digital Keyset Card"
            Case BOARD_TYPE_EXECUTONE_KEYSET
                GetBoardName = "Executone Keyset Card"
            Case BOARD_TYPE_SINGLE_LINE
                GetBoardName = "Single Line Card"
            Case BOARD_TYPE_SINGLE_LINE_16
                GetBoardName = "Single Line 16 Card"
            Case 248
                GetBoardName = "Options Card"
            Case BOARD_TYPE_LOOP_START
                GetBoardName = "Loop Start Card"
            Case BOARD_TYPE_LOOP_START_DAUGHTER
                GetBoardName = "Loop Start Card/Daughter"
            Case BOARD_TYPE_LSGROUND_START
                GetBoardName = "Loop Start/Ground Start Card"
            Case BOARD_TYPE_LSGROUND_START_DAUGHTER
                GetBoardName = "Loop Start/Ground Start Card/Daughter"
            Case BOARD_TYPE_DLSGROUND_START
                GetBoardName = "Data Loop Start/Ground Start Card"
            Case BOARD_TYPE_DLSGROUND_START_DAUGHTER
                GetBoardName = "Data Loop Start/Ground Start Card/Daughter"
            Case BOARD_TYPE_EMBEDDED_VOICE_MAIL
                GetBoardName = "Embedded Voice Mail Card"
            Case 576
                GetBoardName = "Basic Rate Interface - S/T"
            Case 577
                GetBoardName = "Basic Rate Interface - U"

                'Px CPU's. Will we need these?
            Case 878
                GetBoardName = "Elderix CS-5200"
            Case 879
                GetBoardName = "Elderix CS-5400"
            Case 990
                GetBoardName = "Elderix CS-5600"
            Case 1270
                GetBoardName = "5000 CP"
                ' HX boards.
            Case 880
                GetBoardName = "Loop Start - 2 Module"
            Case 885
                GetBoardName = "Loop Start - 4 Module"
            Case 881
                GetBoardName = "Single Line - 4 Module"
            Case 998 'UK  Problem with install singleline 4 module into Integrated setup
                GetBoardName = "Single Line - 4 Module"
            Case 999
                GetBoardName = "Single Line - 8 Module"
            Case 882
                GetBoardName = "Basic Rate - 2 Module"
            ' Unknown codes return readable text rather than raising an error, so this function
            ' never sets the error flags.
            Case Else
                GetBoardName = "Unexpected Board Type: " & CStr(nBoardType)
        End Select
    End Function
    ' End Function "GetBoardName()

    Public Function GetBoardTypeFromText(ByRef strText As String) As Short
        ' Tests run in order. Most are prefix matches after any address part, but the Right()
        ' tests match the end of the text and the InStr tests match anywhere in it.
        Dim nBoardType As Short
        'Special case for uninstalled.
        If BoardTypeIs(strText, "Uninstalled") Then
            nBoardType = 262
        ElseIf BoardTypeIs(strText, "E1 Primary") Or BoardTypeIs(strText, STR_E1_PRI_MODULE) Then
            nBoardType = 483
        ElseIf BoardTypeIs(strText, "T1 Primary") Or BoardTypeIs(strText, STR_T1_PRI_MODULE) Then
            nBoardType = 261
        ElseIf BoardTypeIs(strText, "E1 Card") Or BoardTypeIs(strText, STR_E1_MODULE) Then
            nBoardType = 491
        ElseIf BoardTypeIs(strText, "T1 Card") Or BoardTypeIs(strText, STR_T1_MODULE) Then
            nBoardType = 253
        ElseIf BoardTypeIs(strText, "Internet Protocol") Or BoardTypeIs(strText, "IP Devices") Or BoardTypeIs(strText, "IP Resource") Then
            nBoardType = 845
            'Digital keysets.

        ElseIf BoardTypeIs(strText, "Digital ") Then
            ' The trailing space in "Digital " keeps bare "Digital" from matching. Digital text
            ' containing " - 16" gives 255, and any other digital text gives 247.
            If InStr(strText, " - 16") > 0 Then
                nBoardType = 255
            Else
                nBoardType = 247
            End If
        ElseIf BoardTypeIs(strText, "Dual T1/E1/PRI") Then
            nBoardType = 1007
        ElseIf BoardTypeIs(strText, "T1/E1/PRI") Then
            nBoardType = 1006
        ElseIf Right(strText, 3) = " T1" Then
            nBoardType = 1043
        ElseIf Right(strText, 3) = " E1" Then
            nBoardType = 1044
        ElseIf Right(strText, 7) = " T1/PRI" Then
            nBoardType = 1045
        ElseIf Right(strText, 7) = " E1/PRI" Then
            nBoardType = 1046
            ' Single lines.
            'single line board added for HX
        ElseIf BoardTypeIs(strText, "Single Line") Then
            If InStr(strText, " Ports") > 0 Then
                ' " Ports" text maps to 881, which GetBoardName reports as "Single Line - 4
                ' Module".
                nBoardType = 881
            ElseIf InStr(strText, " - 4") > 0 Then
                nBoardType = 998

            ElseIf InStr(strText, " - 8") > 0 Then
                nBoardType = 999
            ElseIf InStr(strText, " - 16") > 0 Then
                nBoardType = BOARD_TYPE_SINGLE_LINE_16

            Else
                nBoardType = BOARD_TYPE_SINGLE_LINE
            End If
            ' Loop start.
        ElseIf InStr(strText, "Loop Start") > 0 Then
            ' Port and size markers are tested before Data, Ground and Daughter, so "Loop Start -
            ' 2 ..." always gives 880.
            If InStr(strText, "Ports") > 0 Or InStr(strText, " - 2") > 0 Then
                nBoardType = 880
            ElseIf InStr(strText, " - 4") > 0 Then
                nBoardType = 885
            ElseIf InStr(strText, "Data") > 0 Then
                If InStr(strText, "Daughter") > 0 Then
                    nBoardType = BOARD_TYPE_DLSGROUND_START_DAUGHTER
                Else
                    nBoardType = BOARD_TYPE_DLSGROUND_START
                End If
            ElseIf InStr(strText, "Ground") > 0 Then
                If InStr(strText, "Daughter") > 0 Then
                    nBoardType = BOARD_TYPE_LSGROUND_START_DAUGHTER
                Else
                    nBoardType = BOARD_TYPE_LSGROUND_START
                End If
            ElseIf InStr(strText, "Daughter") > 0 Then
                nBoardType = BOARD_TYPE_LOOP_START_DAUGHTER
            Else
                nBoardType = BOARD_TYPE_LOOP_START
            End If
            ' Basic rate start.
        ElseIf BoardTypeIs(strText, "Basic Rate") Then
            If InStr(strText, " - S/T") <> 0 Then
                nBoardType = 576
            ElseIf InStr(strText, " - U") <> 0 Then
                nBoardType = 577
            Else
                nBoardType = 882
            End If
        ElseIf BoardTypeIs(strText, "Analog") Then
            nBoardType = BOARD_TYPE_ANALOG_KEYSET
            ' Executone.
        ElseIf BoardTypeIs(strText, "Executone") Then
            nBoardType = BOARD_TYPE_EXECUTONE_KEYSET
            ' Options.
        ElseIf BoardTypeIs(strText, "Options") Then
            nBoardType = 248
            ' EVM.
        ElseIf BoardTypeIs(strText, "Embedded Voice Mail") Then
            nBoardType = BOARD_TYPE_EMBEDDED_VOICE_MAIL
        ElseIf BoardTypeIs(strText, "Miscellaneous Devices") Then
            nBoardType = 878
        ElseIf BoardTypeIs(strText, "None") Then
            nBoardType = 262
        Else
            ' Unknown text sets the fatal-error flags but still returns 262, so callers go on
            ' treating the board as uninstalled.
            HandleFatalError("(GetBoardTypeFromText) Unexpected board Type (" & strText & ").")
            nBoardType = 262
        End If
        Return nBoardType
    End Function
    ' End Function "GetBoardTypeFromText()

    Public Function GetDeviceNodeTypeFromText(ByRef strText As String) As String
        ' Numeric codes are returned as text, and "-1" marks that nothing matched yet.
        Dim strType As String = -1

        ' Tests run in order as prefix matches, so the combined types (Keyset/MDPM, Dual...,
        ' Single Line/DID, Trunk/Trunk) must stay ahead of the plain Keyset, Single Line and DID
        ' tests that would also match them. "86xx" and "52xx/53xx" are found anywhere in the text.
        If TypeIs(strText, "IP Phone") Or TypeIs(strText, "IP Endpoint") Or TypeIs(strText, "CallaTor IP Endpoint") Or InStr(strText, "86xx") > 0 Then
            strType = 741
        ElseIf TypeIs(strText, "IP Single Line") Or TypeIs(strText, "CallaTor IP Single Line") Then
            strType = 742
        ElseIf TypeIs(strText, "IP Softphone") Or TypeIs(strText, "CallaTor IP Softphone") Then
            strType = 890
        ElseIf TypeIs(strText, "Elderix IP Endpoint") Or InStr(strText, "52xx/53xx") > 0 Then
            strType = 1058
        ElseIf TypeIs(strText, "SIP Trunk") Then
            strType = 802
        ElseIf TypeIs(strText, "MGCP Gateway") Then
            strType = 780
        ElseIf TypeIs(strText, "MGCP Endpoint") Then
            strType = 781
        ElseIf TypeIs(strText, "IP Connection") Then
            strType = 695
        ElseIf TypeIs(strText, "IP Port") Then
            strType = 722
        ElseIf TypeIs(strText, "Keyset/MDPM") Or TypeIs(strText, "Keyset/DPM") Or TypeIs(strText, "Digital Endpoint/MDPM") Or TypeIs(strText, "Digital Telephone/MDPM") Then
            strType = SPECIAL_TYPE_KEYSET_MDPM
        ElseIf TypeIs(strText, "Dual Keysets") Then
            strType = SPECIAL_TYPE_DUAL_KEYSETS
        ElseIf TypeIs(strText, "Dual Single Lines") Then
            strType = SPECIAL_TYPE_DUAL_SINGLE_LINES
        ElseIf TypeIs(strText, "Single Line/DID") Then
            strType = SPECIAL_TYPE_SINGLE_LINE_DID
        ElseIf TypeIs(strText, "Dual DID") Then
            strType = SPECIAL_TYPE_DUAL_DID
        ElseIf TypeIs(strText, "Trunk/Trunk") Then
            strType = SPECIAL_TYPE_TRUNK_TRUNK
        ElseIf TypeIs(strText, "Keyset") Or TypeIs(strText, "Digital Endpoint") Or TypeIs(strText, "Digital Telephone") Then
            strType = 119
        ElseIf TypeIs(strText, "Single Line") Or TypeIs(strText, "OPX") Then
            strType = 120
        ElseIf TypeIs(strText, "B-Channel Station") Then
            strType = 578
        ElseIf TypeIs(strText, "DID") Then
            strType = 125
        ElseIf TypeIs(strText, "Loop Start") Or TypeIs(strText, "Single-Port LSA") Then
            strType = 123
        ElseIf TypeIs(strText, "Ground Start") Then
            strType = 124
        ElseIf TypeIs(strText, "B-Channel Trunk") Then
            strType = 126
        ElseIf TypeIs(strText, "E&M") Then
            strType = 127
        ElseIf TypeIs(strText, "MFC") Then
            strType = 128
        ElseIf TypeIs(strText, "T1/PRI") Then
            strType = 1045
        ElseIf TypeIs(strText, "E1/PRI") Then
            strType = 1046
        ElseIf TypeIs(strText, "T1") Then
            strType = 1043
        ElseIf TypeIs(strText, "E1") Then
            strType = 1044
        ElseIf TypeIs(strText, "System Serial") Then
            strType = 136
        ElseIf TypeIs(strText, "Page Port") Then
            strType = 138
        ElseIf TypeIs(strText, "Modem") Then
            strType = 721
        ElseIf TypeIs(strText, "None") Then
            strType = 0
        End If

        ' Unmatched text sets the fatal-error flags and then returns "0", the same result as
        ' "None".
        If strType = -1 Then
            HandleFatalError("(GetDeviceNodeTypeFromText) Unexpected Device Type: " & strText & ".")
            strType = 0
        End If

        GetDeviceNodeTypeFromText = strType
    End Function
    ' End Function "GetDeviceNodeTypeFromText()

    ' Compares both text descriptions to see if type matches.
    Private Function TypeIs(ByRef strString As String, ByRef strText As String) As Boolean
        Dim nSpace As Short

        ' This uses the same address rule as BoardTypeIs, but without the Bay and DEI forms.
        If IsNumeric(Left(strString, 1)) Then
            nSpace = CShort(InStr(strString, STR_SPACES))
            If nSpace = 0 Then
                TypeIs = False
            Else
                TypeIs = (Left(Right(strString, Len(strString) - nSpace - Len(STR_SPACES) + 1), Len(strText)) = strText)
            End If
        Else
            TypeIs = (Left(strString, Len(strText)) = strText)
        End If
    End Function
    ' End Function "TypeIs()

    ' Compares both text descriptions to see if type matches.
    Private Function BoardTypeIs(ByRef strString As String, ByRef strText As String) As Boolean
        Dim nSpace As Short

        ' For text that starts with a digit, only what follows the first double space is compared,
        ' so "12  Keyset" compares "Keyset". Without a double space nothing matches.
        If IsNumeric(Left(strString, 1)) Then
            nSpace = CShort(InStr(strString, STR_SPACES))
            If nSpace = 0 Then
                BoardTypeIs = False
            Else
                BoardTypeIs = (Left(Right(strString, Len(strString) - nSpace - Len(STR_SPACES) + 1), Len(strText)) = strText)
            End If
        ElseIf Left(strString, 3) = "Bay" Then
            ' The 8 characters "Bay x:" plus two spaces are skipped, so the bay must be a single
            ' digit. "Bay 1:  Loop Start Ports" compares "Loop Start Ports".
            BoardTypeIs = (Left(Right(strString, Len(strString) - Len("Bay x:") - Len(STR_SPACES)), Len(strText)) = strText)
        ElseIf Left(strString, 3) = "DEI" Then
            ' The 15 characters "DEI #x Bay x:" plus two spaces are skipped, so both numbers must
            ' be single digits.
            BoardTypeIs = (Left(Right(strString, Len(strString) - Len("DEI #x Bay x:") - Len(STR_SPACES)), Len(strText)) = strText)
        Else
            BoardTypeIs = (Left(strString, Len(strText)) = strText)
        End If
    End Function
    ' End Function "BoardTypeIs()

    ''' <summary>
    ''' Error handling method. 
    '''   Sets m_bAbort flag to denote that the last process could not be finished.
    '''   m_bErrorOccurred is set to denote that a severe error has occurred that will not allow the rest of the conversion to solidify a path of correction.
    '''   The log file is written to if an error file exists.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function HandleError(ByRef strMessage As String) As Boolean
        ' Handling error goes here. For now, abort and continue.
        If m_bConfigurationDone Then
            ' Undo code goes in here.
        End If
        'fatal error handling
        m_strError = strMessage
        m_bAbort = True
        m_bErrorOccurred = True
        ' The log is written only when a log path is set, so m_ioLogFile must be open whenever
        ' m_strLogFile is non-empty.
        If m_strLogFile <> "" Then
            m_ioLogFile.WriteLine(ControlChars.NewLine & "ERROR: " & strMessage & ControlChars.NewLine)
        End If
        ' m_bAbort is set just above, so this always returns False; an ErrorHandler that tests the
        ' result therefore goes on to Resume ExitHandler and leaves the routine.
        Return Not m_bAbort
    End Function
    ' End Function "HandleError()

    ''' <summary>
    ''' Calls HandleError() method after adding a specific "Please call tech support" statement to the end of the error message.
    ''' </summary>
    ''' <param name="strMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HandleFatalError(ByRef strMessage As String) As Boolean
        ' This adds the support sentence and then sets the same flags as HandleError, so it also
        ' returns False.
        Return HandleError(strMessage & " Please contact Technical Support if this problem continues.")
    End Function
    ' End Function "HandleFatalError()

    ''' <summary>
    ''' The error is passed to the UI. Command is not aborted or modified.
    ''' A specific "Please call tech support" statement can be added to the end of the error message, or customized for the error.
    ''' </summary>
    ''' <param name="strMessage"></param>
    ''' <param name="strSecondSentence"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HandleNonFatalError(ByRef strMessage As String, Optional ByRef strSecondSentence As String = " Please contact Technical Support if this problem continues.") As Boolean
        If m_bConfigurationDone Then
            ' Undo code goes in here.
        End If
        ' Unlike HandleError, this leaves m_bAbort and m_bErrorOccurred unchanged, so the
        ' conversion continues. The message goes to the UI under the WARNING tag even though it
        ' starts with "ERROR:".
        WriteToPipe("WARNING", "ERROR: " & strMessage & strSecondSentence)
        m_bWarningOccured = True
        If m_strLogFile <> "" Then
            m_ioLogFile.WriteLine(ControlChars.NewLine & "ERROR: " & strMessage & ControlChars.NewLine)
        End If
        Return True
    End Function
    ' End Function "HandleNonFatalError()

    ''' <summary>
    ''' Should only be called from within Try-Catch blocks.
    '''  Exception is used with the current method name to create an error message.
    '''  This is then passed as a fatal Elderix to IT5K error.
    '''  Error code handler.
    '''   Params:
    '''      strMethod   - The module+function in which the error occurred.
    '''  
    '''  General description for use in most error basal error handling methods. In normal operation of the program a user should never see
    '''  an error come through this method.
    ''' </summary>
    ''' <param name="strMethod"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HandleException(ByRef strMethod As String) As Boolean
        ' Insert generic error handling code.

        Return HandleError("Exception (" & Err.Number & ") in " & strMethod & " - " & Err.Description & ". Please contact Technical Support if this problem continues.")
    End Function
    ' End Function "HandleException()

    ''' <summary>
    ''' Generic Try-Catch block error handling
    ''' </summary>
    ''' <param name="strMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HandleTryCatchException(ByVal strMessage As String, ByVal strException As String) As Boolean
        ' The message and exception text are joined with ": ", and the same abort and error flags
        ' are set as in HandleError.
        Return HandleError(strMessage & ": " & strException)
    End Function
    ' End Function "HandleTryCatchException()

    '#region "Database Manipulation"

    ''' <summary>
    ''' Get slot from string startup for parsing by slot. Used for both PTP and Delta.
    ''' </summary>
    ''' <param name="strText"></param>
    ''' <returns>the currently described slot</returns>
    ''' <remarks></remarks>
    Public Function GetSlotFromText(ByRef strText As String) As String
        Dim nPos As Short
        Dim strSlot As String = Nothing

        ' For text that starts with a digit, the slot is the two characters at POS_SLOT
        ' (characters 4 and 5), returned as text.
        If IsNumeric(Left(strText, 1)) Then
            'If the first char is 0-9 then just do what you have been doing in the past
            strSlot = Mid(strText, POS_SLOT, 2)
        ElseIf Left(strText, 3) = "Bay" Then
            'else if it is "Bay" then just get the "Bay number" instead of grabbing Bay x:
            nPos = CShort(Mid(strText, 5, 1))
            ' Bay 4 maps to slot 15, because COUNTRY_MASK is &HF. Bays 1 to 3 keep their own
            ' number.
            If nPos = 4 Then
                strSlot = CStr(COUNTRY_MASK)
            Else
                strSlot = CStr(nPos)
            End If
        ElseIf Left(strText, 3) = "DEI" Then
            ' interface numbering is different in HX ...
            nPos = CShort(Mid(strText, 6, 1))
            If nPos >= 20 Then
                nPos = nPos - 16
            End If

            ' "DEI #d Bay b" gives slot b + 3 + (d - 1) * 8, so DEI #2 Bay 1 is slot 12. Only one
            ' digit is read for each number, at characters 6 and 12.
            strSlot = CStr(CDbl(Mid(strText, 12, 1)) + 3 + ((nPos - 1) * 8))
        ElseIf Left(strText, 4) = "Loop" Then
            strSlot = CStr(10)  ' Force it to 10 since it is an LSA circuit
        ElseIf Left(strText, 6) = "Single" Then
            strSlot = CStr(11)
        ElseIf Left(strText, 2) = "IP" Then
            strSlot = CStr(7)
        ElseIf Left(strText, 4) = "Misc" Then
            strSlot = CStr(8)
        Else
            ' Unreadable text sets the fatal-error flags and returns Nothing.
            HandleFatalError("(GetSlotFromText) No slot could be read from text '" & strText & "'.")
        End If

        Return strSlot
    End Function
    ''' <summary>
    '''  Helper function used in AddBoardEntry methods
    ''' </summary>
    ''' <param name="strTable"></param>
    ''' <param name="nBoardID"></param>
    ''' <remarks></remarks>
    Public Sub AddBoardEntry(ByRef strTable As String, ByRef nBoardID As Short)
        Dim rstBoards As Recordset
        rstBoards = m_dbTarget.OpenRecordset(strTable)
        ' Only board_id is set here; all other columns take their table defaults.
        rstBoards.AddNew()
        rstBoards.Fields("board_id").Value = nBoardID
        ' Update(1, False) is a regular update without forcing over other changes, and the same
        ' call is used throughout this module.
        rstBoards.Update(1, False)
        rstBoards.Close()
        Return
    End Sub


    ''' <summary>
    ''' "Quick insert" function to add a IP Board
    '''  Params:
    '''      nSlotNumber - slot of the IP board to insert.
    '''      
    ''' This function is designed to insert an IP Resource Card and voice channels into an empty slot of an IT5K system.
    ''' 
    ''' It is not designed to configure the voice channels with a particular cabinet so none of the devices inserted here should be assosiated
    ''' with a specific cabinet.
    ''' </summary>
    ''' <param name="nSlotNumber"></param>
    ''' <remarks></remarks>
    Public Sub InsertIPBoard(ByRef nSlotNumber As Short)
        'AS2IT5K: - We ensure that the Board had been already inserted (from Axs src - SAMANOID) into the target database and add our errorHandling steps.
        On Error GoTo ErrorHandler
        Const JIF_ENDPOINT_START As Short = 1
        Const IT5K_IP_ENDPOINT_TYPE As Short = 695
        Const ARG_VOICE_CHANNELS_PER_AUDIO16 As Short = 255
        Const ARG_AUDIO_16_PORT As Short = 6604
        Dim nEndpoint As Short
        Dim lIPDeviceDeviceID As Integer
        Dim lNetworkGroupDeviceID As Integer
        Dim nIPBoardID As Short
        Dim nMaxEndpointsPerBoard As Short
        Dim rstBoards As Recordset
        Dim rstDevices As Recordset
        Dim rstIPConnections As Recordset
        Dim rstPhysicalDevices As Recordset
        Dim rstExtraDevices As Recordset
        Dim strSQL As String
        Dim lastExtension As String
        Dim strExtNumber As String
        ' The board row must already exist in the target at this slot. This routine only retypes
        ' it and adds the dependent rows.
        strSQL = "SELECT * FROM [Boards] Where [slot_number] = " & nSlotNumber
        rstBoards = m_dbTarget.OpenRecordset(strSQL)
        ' A missing board is reported as a non-fatal warning. m_bAbort stays unchanged and no IP
        ' rows are added for this slot.
        If rstBoards.EOF Then
            '#572- From Elderix all Modules will carry over except for the Universal Page.
            HandleNonFatalError("InsertIPBoard: Expected IP Module in slot " & nSlotNumber & " not found in Boards table")
            rstBoards.Close()
            Return
        End If

        ' Change type to 845.
        nIPBoardID = CShort(rstBoards.Fields("board_id").Value)
        ' The same board_id keys the T1ISDNBoards, IPBoards and IPVoiceChannels rows added below.
        rstBoards.Edit()
        rstBoards.Fields("type_id").Value = 845S
        rstBoards.Update(1, False)
        ' Add an entry to the T1ISDNBoards
        AddBoardEntry("T1ISDNBoards", nIPBoardID)
        ' Add an entry to the IPBoards
        AddBoardEntry("IPBoards", nIPBoardID)
        ' After talking to hardware team they set the maximum voice channels in one IP Module to 100.
        ' Now add audio16 entries in VoiceChannels. 
        If nSlotNumber = 7 Then
            nMaxEndpointsPerBoard = ARG_VOICE_CHANNELS_PER_AUDIO16
        Else
            nMaxEndpointsPerBoard = 100
        End If
        nEndpoint = JIF_ENDPOINT_START

        ' Slot 7 gets ARG_VOICE_CHANNELS_PER_AUDIO16 (255) channels and any other slot gets 100.
        ' Channels are numbered from 1 in the "order" field.
        rstBoards.Close()
        rstBoards = m_dbTarget.OpenRecordset("IPVoiceChannels")
        While (nEndpoint <= nMaxEndpointsPerBoard)
            rstBoards.AddNew()
            rstBoards.Fields("board_id").Value = nIPBoardID
            rstBoards.Fields("order").Value = nEndpoint
            rstBoards.Fields("type_id").Value = 1
            rstBoards.Update(1, False)
            nEndpoint = nEndpoint + 1
        End While

        rstBoards.Close()
        rstBoards = Nothing
        'Since there are three kinds of basic devices in IT5K -- 1. IP Station/TollBar, 2. Reference Points and 3. Display Points, we need to
        'retrieve the highest extension assigned for each kind and generate new extension numbers for the three basic kinds.
        'Since only 1. is mentioned here, only for IP Stations/Toll Bars, incrementing the extensiopn number by 1.
        strSQL = "SELECT * FROM [Devices] WHERE [device_type] In (695,698) ORDER BY [extension] DESC"
        ' Extensions are sorted as text, so the first row is the highest extension in character
        ' order, not in numeric order.
        rstDevices = m_dbTarget.OpenRecordset(strSQL)
        ' With a single IP resource card, the slot 7 device reuses the stored IP connection
        ' extension instead of taking a new number.
        If nSlotNumber = 7 And m_bSingleIPRC Then
            strExtNumber = m_strIPConnExtension
        ElseIf rstDevices.EOF Then
            strExtNumber = "P6000"
        ElseIf Left(CStr(rstDevices.Fields("extension").Value), 2) = "P#" Then
            strSQL = "SELECT * FROM [Devices] WHERE Left([extension],2) = ""P#"" ORDER BY [extension] DESC"
            rstExtraDevices = m_dbTarget.OpenRecordset(strSQL)
            If rstExtraDevices.EOF Then
                strExtNumber = "P#000"
            Else
                lastExtension = CStr(rstExtraDevices.Fields("extension").Value)
                ' This strips the "P#" prefix, adds 1 and pads to three digits, so "P#041" becomes
                ' "P#042".
                strExtNumber = "P#" & Format(CShort(Right(lastExtension, Len(lastExtension) - 2)) + 1, "000")
            End If
            rstExtraDevices.Close()
            rstExtraDevices = Nothing

        Else
            strExtNumber = CStr(rstDevices.Fields("extension").Value)

            ' Characters 2 to 5 are kept and 1 is added, so "P6003" gives "6003" and then "P6004".
            ' The & operator binds looser than +, so the increment happens before "P" is put back.
            strExtNumber = Mid(strExtNumber, 2, 4)
            strExtNumber = "P" & CInt(strExtNumber) + 1
        End If

        rstDevices.Close()
        rstDevices = Nothing
        rstDevices = m_dbTarget.OpenRecordset("Devices")
        rstDevices.AddNew()
        rstDevices.Fields("extension").Value = strExtNumber
        rstDevices.Fields("device_type").Value = IT5K_IP_ENDPOINT_TYPE
        If nSlotNumber = 7 Then
            rstDevices.Fields("description").Value = "IP Devices"
        Else
            rstDevices.Fields("description").Value = "Expansion Module"
        End If
        ' m_nLocalNodeID must already be filled by SetLocalNodeNumber. Otherwise the new device
        ' takes whatever value the field still holds.
        rstDevices.Fields("node_id").Value = m_nLocalNodeID
        ' The id is read after AddNew and before Update. The PhysicalDevices, IPConnections and
        ' CallConfigurationsPCMA rows below are all keyed on it.
        lIPDeviceDeviceID = CInt(rstDevices.Fields("device_id").Value)
        rstDevices.Update(1, False)
        rstDevices.Close()
        rstDevices = Nothing

        ' Add PhysicalDevice entries.
        rstPhysicalDevices = m_dbTarget.OpenRecordset("PhysicalDevices")
        rstPhysicalDevices.AddNew()
        rstPhysicalDevices.Fields("device_id").Value = lIPDeviceDeviceID
        rstPhysicalDevices.Fields("board_id").Value = nIPBoardID
        rstPhysicalDevices.Fields("port").Value = 1
        rstPhysicalDevices.Fields("circuit").Value = 1
        rstPhysicalDevices.Update(1, False)
        rstPhysicalDevices.Close()
        rstPhysicalDevices = Nothing

        ' Add IPConnection entries.
        My.Forms.frMain.IncrementProgress()

        ' The network group id is read from the source database and written unchanged into the
        ' target, so this expects the PP028 device to have the same device_id in both. If no such
        ' row exists, reading the field raises an error, and the IPConnections and
        ' CallConfigurationsPCMA rows are not added.
        rstExtraDevices = m_dbSource.OpenRecordset("SELECT [device_id] FROM [Devices] " _
                                                       & "WHERE ([device_type] = 746 and [extension] = ""PP028"")")
        lNetworkGroupDeviceID = CInt(rstExtraDevices.Fields("device_id").Value)
        rstExtraDevices.Close()
        rstExtraDevices = Nothing
        rstIPConnections = m_dbTarget.OpenRecordset("IPConnections")
        rstIPConnections.AddNew()
        rstIPConnections.Fields("device_id").Value = lIPDeviceDeviceID
        rstIPConnections.Fields("network_group_device_id").Value = lNetworkGroupDeviceID
        ' Use default port # for the IP res card on Site Panel; note there is no way to change this port.
        ' Though this cannot be modified in IT5K. As IT5K might picking random port.
        If nSlotNumber = 9 Then
            ' Only slot 9 gets the fixed receive port. Other slots leave the field at its table
            ' default.
            rstIPConnections.Fields("audio_stream_receive_port").Value = ARG_AUDIO_16_PORT
        End If

        rstIPConnections.Update(1, False)
        rstIPConnections.Close()
        rstIPConnections = Nothing
        'Collect Slot in CallConfigurationsPCMA for default pcma routing:
        rstIPConnections = m_dbTarget.OpenRecordset("CallConfigurationsPCMA")
        rstIPConnections.AddNew()
        rstIPConnections.Fields("device_id").Value = lIPDeviceDeviceID
        rstIPConnections.Update(1, False)
        rstIPConnections.Close()
        rstIPConnections = Nothing
ExitHandler:
        Exit Sub
ErrorHandler:
        ' An error here is logged and sets m_bAbort. Rows written before the error stay in the
        ' target.
        If HandleException("InsertIPBoard") Then
            Resume
        End If
        Resume ExitHandler
    End Sub
    ''' <summary>
    '''  Set controller board start. In none XP Tool world the boards in a level 1 controller are assumed to be addressed from bay 1 controller slot 2.
    '''  This was done because no IP boards were allowed in controller.
    '''  Get # of hardware address chars.
    '''      Params:
    '''          strDeviceText  - Text description to get character count from (i.e., "1 B1".
    '''          
    ''' Currently this code is used by all conversion processes regardless of conversion direction.
    ''' </summary>
    ''' <param name="strDeviceText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHardwareAddressChars(ByRef strDeviceText As String) As Short
        Dim nPos As Short
        ' This returns the number of characters before the first space, so "1 B1" gives 1. Text
        ' with no space gives 0.
        nPos = CShort(InStr(strDeviceText, " "))
        If nPos > 0 Then
            nPos = nPos - 1
        Else    ' when the location is only specified in bay-x:SX format, like in the case Expansion modules.
            nPos = 0
        End If
        Return nPos
    End Function
    ' End Function "GetHardwareAddressChars()


    ''' <summary>
    ''' Helper function used to delete a particular record from a particular table
    ''' </summary>
    ''' <param name="strTable"></param>
    ''' <param name="lDeviceID"></param>
    ''' <param name="strIDField"></param>
    ''' <remarks></remarks>
    Public Sub DeleteTableEntry(ByRef strTable As String, ByRef lDeviceID As Integer, Optional ByRef strIDField As String = "device_id")
        Dim strSQL As String

        ' Every row whose id field equals lDeviceID is removed, not just the first. The id is
        ' inserted as a number.
        strSQL = "DELETE * FROM [" & strTable & "] WHERE [" & strIDField & "] = " & lDeviceID
        m_dbTarget.Execute(strSQL)
    End Sub
    ' End Sub "DeleteTableEntry()

    '#End Region 'Database Manipulation

    ' Generic conversion functions.

    Public Function IsMultiDevicePort(ByRef strText As String) As Boolean
        ' Only the second character is tested, so "1M..." counts as a multi-device port.
        Return (Mid(strText, 2, 1) = "M")
    End Function

    'This function is used in the Following module: ConvertDelta.vb with an exception for Slot Table conversion since it involves multiplexed ports
    ''' <summary>
    ''' Generic function used to copy record from one database to another
    ''' </summary>
    ''' <param name="dbSrc"></param>
    ''' <param name="strSrcTable"></param>
    ''' <param name="dbTgt"></param>
    ''' <param name="strTgtTable"></param>
    ''' <param name="strCheckKey"></param>
    ''' <param name="bAlwaysAdd"></param>
    ''' <param name="nStartAfter"></param>
    ''' <param name="bOverwrite"></param>
    ''' <remarks>This function is used in the following modules : convertdelta.vb,common.vb(often) </remarks>
    Public Sub TransferTableData(ByRef dbSrc As Database, ByRef strSrcTable As String, ByRef dbTgt As Database, ByRef strTgtTable As String, Optional ByRef strCheckKey As String = "", Optional ByRef bAlwaysAdd As Boolean = False, Optional ByRef nStartAfter As Short = 0, Optional ByRef bOverwrite As Boolean = True, Optional ByRef bSortByCheckKey As Boolean = False)
        On Error GoTo ErrorHandler
        Dim bAdd As Boolean
        Dim collFieldBindings As Collection
        Dim fbFieldBinding As FieldBinding
        Dim fdSrcField As Field
        Dim fdTgtField As Field
        ' A Short counter means a source table with more than 32,767 rows overflows, and the
        ' transfer ends through ErrorHandler with the earlier rows already written.
        Dim nRecord As Short
        Dim rstSrc As Recordset
        Dim rstTgt As Recordset
        Dim strSQL As String

        strSQL = "SELECT * FROM " & strSrcTable
        ' Modified below "If statement" to the following form to avoid Error# 3001 (Invalid argument) from occuring..
        If strCheckKey <> "" And bSortByCheckKey Then
            strSQL = strSQL & " ORDER BY " & strCheckKey
        End If
        ' The source is a read-only snapshot. The target is a dynaset because FindFirst, Edit and
        ' AddNew all need an updatable recordset.
        rstSrc = dbSrc.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)

        strSQL = "SELECT * FROM " & strTgtTable
        ' Modified below "If statement" to the following form to avoid Error# 3001 (Invalid argument) from occuring..
        If strCheckKey <> "" And bSortByCheckKey Then
            strSQL = strSQL & " ORDER BY " & strCheckKey
        End If
        rstTgt = dbTgt.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        collFieldBindings = Nothing
        ' Fields are bound by name. A source column the target lacks raises an error during this
        ' loop, and the whole table is abandoned through ErrorHandler.
        collFieldBindings = New Collection

        ' Build collection of fields to be transfered from one place to another.
        For Each fdSrcField In rstSrc.Fields
            ' If one wanted partial transfers of fields, this is where to place the logic.
            fdTgtField = rstTgt.Fields(fdSrcField.Name)

            fbFieldBinding = New FieldBinding
            fbFieldBinding.Initialize(fdSrcField, fdTgtField)
            collFieldBindings.Add(fbFieldBinding)
            fbFieldBinding = Nothing
        Next fdSrcField

        nRecord = 0

        Do While Not rstSrc.EOF
            nRecord = nRecord + 1
            ' Rows are counted from 1, so nStartAfter = 2 skips the first two source rows. Without
            ' a check key, skipped rows still advance the target cursor below, which keeps source
            ' and target positions aligned.
            If nRecord > nStartAfter Then
                ' Handle adding and overwrite cases.
                bAdd = True
                ' An empty target or bAlwaysAdd appends every row without looking for a match, so
                ' running the same transfer twice with bAlwaysAdd adds the rows again.
                If rstTgt.EOF Or bAlwaysAdd Then
                    rstTgt.AddNew()
                Else
                    If strCheckKey <> "" Then

                        ' The key value is appended without quotes, so strCheckKey must name a
                        ' numeric field. The search starts from the first target record every
                        ' time.
                        rstTgt.FindFirst(strCheckKey & " = " & rstSrc.Fields(strCheckKey).Value)

                        If rstTgt.NoMatch() = False Then
                            If bOverwrite Then
                                'Source Update is no longer required
                                'System is becoming more diverse and
                                'some sites may not maintain site integrity
                                bAdd = True
                                rstTgt.Edit()
                            Else
                                ' When a match is found and bOverwrite is False, the existing
                                ' target row is kept and the source row is dropped.
                                bAdd = False
                            End If
                        Else
                            'New...unless otherwise concluded
                            rstTgt.AddNew()
                        End If
                    Else
                        rstTgt.Edit()
                    End If
                End If

                If bAdd Then
                    For Each fbFieldBinding In collFieldBindings
                        fbFieldBinding.TransferData()
                    Next fbFieldBinding
                    rstTgt.Update(1, False)
                End If
            End If

            rstSrc.MoveNext()
            ' With no check key the copy is positional: the Nth source row overwrites the Nth
            ' target row, and once the target runs out every later row is appended. With a check
            ' key only FindFirst moves the target cursor.
            If strCheckKey = "" And rstTgt.EOF = False Then
                rstTgt.MoveNext()
            End If
        Loop
        rstTgt.Close()
        rstTgt = Nothing
        rstSrc.Close()
ExitHandler:
        Exit Sub

ErrorHandler:
        If HandleException("TransferTableData") Then
            Resume
        End If
        If Not rstTgt Is Nothing Then rstTgt.Close()
        If Not rstSrc Is Nothing Then rstSrc.Close()
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Helper function for IsICM() and IsPremise(). 
    '''  Indicates if we are HX based on TargetVersion and if the type code is one of the HX codes.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Used in Module - modICM, CommonHXUtils</remarks>
    Public Function IsHX() As Boolean
        ' The target version is compared as text against "40". HX also requires one of the four HX
        ' cabinet upgrade codes.
        Return m_strTgtVersion >= "40" And (m_nCabinetUpgrade = DB_INTL_5000_HX Or m_nCabinetUpgrade = DB_INTL_5000_HX_PEC Or m_nCabinetUpgrade = DB_INTL_5000_HX_PS Or m_nCabinetUpgrade = DB_INTL_5000_HX_PEC_PS)
    End Function

    Public Sub WriteToPipe(ByVal strSpecial As String, ByVal strMessage As String)
        Dim strFinal As String
        If Not m_streamNamedPipeWriter Is Nothing Then
            ' A frame is a two-digit tag length, then the tag, then the message, so ("WARNING",
            ' "x") sends "07WARNINGx". Tags must stay under 100 characters for the length to fit.
            ' Nothing is sent while no pipe writer is set.
            strFinal = Format(strSpecial.Length, "00") & strSpecial & strMessage
            m_streamNamedPipeWriter.WriteLine(strFinal)
        End If
    End Sub

    Public Sub WriteToPipe(ByVal nPercentage As Integer, ByVal strMessage As String)
        If Not m_streamNamedPipeWriter Is Nothing Then
            ' Values over 100 are capped. The tag is "%" plus two digits, so 45 sends "03%45"
            ' ahead of the message.
            If nPercentage > 100 Then
                nPercentage = 100
            End If
            WriteToPipe("%" & Format(nPercentage, "00"), strMessage)
        End If

    End Sub

    Public Sub WriteStatusToPipe(ByVal strMessage As String)
        WriteToPipe("STATUS", strMessage)
    End Sub


    'F/a error string - Display a Warning message to the user in case of a F/A error - moved from Both the classes
    'Log a string to the migration file and display the string on screen
    Public Sub WriteWarningToPipeAndLog(ByVal strMessage As String)
        Dim strLogString As String

        WriteToPipe("WARNING", strMessage)
        If m_strLogFile <> "" Then
            ' The pipe gets the message unchanged, with WPF_NEWLINE references still in it. Only
            ' the log copy has them turned into real line breaks.
            strLogString = ControlChars.NewLine & "WARNING: " & strMessage.Replace(WPF_NEWLINE, ControlChars.NewLine) & ControlChars.NewLine
            m_ioLogFile.WriteLine(strLogString)
        End If
    End Sub

End Module
