Imports Microsoft.Office.Interop.Access.Dao
Imports System.IO

''' <summary>
''' Every Public member of a Module is visible to the whole project without qualification, so the
''' constants, enums and the m_dbDefault and DAODBEngine_definst fields here form one shared global
''' state; the functions below read the registry and a source Database and leave their result in
''' m_dbDefault.
''' </summary>
Module Common


#Region " TASK_IDS "

    ''' <summary>
    ''' Each value names one task and must stay unique; Conference.DoTask dispatches on
    ''' TASK_ADD_CONFERENCE and TASK_DELETE_CONFERENCE.
    ''' </summary>
    Public Const TASK_ADD_DEVICES As Int16 = 1
    ''' <summary>
    ''' The task ids run from 1 to 65 with 12 left out. Short and Int16 name the same 16-bit type,
    ''' so the mixed spellings in this region all give one type and can serve as enum values without
    ''' conversion.
    ''' </summary>
    Public Const TASK_CHANGE_EXTENSION As Int16 = 2
    Public Const TASK_ADD_GENERIC As Int16 = 3
    Public Const TASK_DELETE_GENERIC As Int16 = 4
    Public Const TASK_RELEASE_DB As Int16 = 5
    Public Const TASK_CHANGE_MAILBOX_FIELDS As Short = 6
    Public Const TASK_ADD_BOARDS As Int16 = 7
    Public Const TASK_REMOVE_BOARDS As Int16 = 8
    Public Const TASK_MOVE_T1_CLOCK_REF_LINK As Int16 = 9
    Public Const TASK_ALLOW_OFFICE_CODES As Int16 = 10
    Public Const TASK_RESTRICT_OFFICE_CODES As Int16 = 11
    ''' <summary>
    ''' The number 12 is skipped, so TASK_MOVE_DEVICES follows 11 directly, and code that walks the
    ''' range 1 to 65 will meet one number with no constant.
    ''' </summary>
    Public Const TASK_MOVE_DEVICES As Int16 = 13
    Public Const TASK_ADD_BRI_PORT As Int16 = 14
    Public Const TASK_REMOVE_BRI_PORT As Int16 = 15
    Public Const TASK_DELETE_SPEED_DIALS As Int16 = 16
    Public Const TASK_DELETE_ACCOUNT_CODES As Int16 = 17
    Public Const TASK_ADD_CALL_ROUTING_ENTRIES As Int16 = 18
    Public Const TASK_ADD_KEY_MAPS As Int16 = 19
    Public Const TASK_DELETE_KEY_MAPS As Int16 = 20
    Public Const TASK_ADD_SPID_DN_TEI As Int16 = 21
    Public Const TASK_DELETE_SPID_DN_TEI As Int16 = 22
    Public Const TASK_ADD_CASCADE_LEVEL As Int16 = 23
    Public Const TASK_REMOVE_CASCADE_LEVEL As Int16 = 24
    Public Const TASK_REORDER_EXT_ENTRIES As Int16 = 25
    Public Const TASK_ADD_IP_CALL_CONFIGURATIONS As Int16 = 26
    Public Const TASK_DELETE_IP_CALL_CONFIGURATIONS As Int16 = 27
    Public Const TASK_ADD_SIP_GATEWAYS As Int16 = 28
    Public Const TASK_DELETE_SIP_GATEWAYS As Int16 = 29
    Public Const TASK_CONVERT_TO_IP_STATIONS As Short = 30
    Public Const TASK_UPDATE_DEVICE_HW_ADDRESS As Int16 = 31
    Public Const TASK_ENABLE_DEFAULT_VOICE_PROCESSOR As Int16 = 32
    Public Const TASK_ADD_T1_PORT As Int16 = 33
    Public Const TASK_REMOVE_T1_PORT As Int16 = 34
    Public Const TASK_CHANGE_T1_PORT_COUNT As Int16 = 35
    Public Const TASK_ADD_ECHO_CANCELLER_CONFIGURATIONS As Int16 = 36
    Public Const TASK_DELETE_ECHO_CANCELLER_CONFIGURATIONS As Int16 = 37
    Public Const TASK_MOVE_T1_PORT As Int16 = 38
    Public Const TASK_INIT_VB As Int16 = 39
    Public Const TASK_ADD_MOH_PROFILES As Int16 = 40
    Public Const TASK_DELETE_MOH_PROFILES As Int16 = 41
    Public Const TASK_ADD_FILE_BASED_MOHS As Int16 = 42
    Public Const TASK_DELETE_FILE_BASED_MOHS As Int16 = 43
    Public Const TASK_CONVERT_TO_ELDERIX_IP_ENDPOINT As Int16 = 44
    Public Const TASK_ADD_USER_STEP_DEST As Int16 = 45
    Public Const TASK_DELETE_USERS As Int16 = 46
    Public Const TASK_DELETE_USER_STEP_DESTS As Int16 = 47
    Public Const TASK_DELETE_USER_STEPS As Int16 = 48
    Public Const TASK_DELETE_USER_DESTINATIONS As Int16 = 49
    Public Const TASK_ADD_SYSTEM_ACCOUNT As Int16 = 50
    Public Const TASK_DELETE_SYSTEM_ACCOUNT As Int16 = 51
    Public Const TASK_ADD_CONFERENCE As Int16 = 52
    Public Const TASK_DELETE_CONFERENCE As Int16 = 53
    Public Const TASK_CONVERT_TO_PHANTOMS As Int16 = 54
    Public Const TASK_DELETE_PHONE_APPLICATION As Int16 = 55
    Public Const TASK_DELETE_PHONE_APPLICATION_PROFILE As Int16 = 56
    Public Const TASK_CONVERT_DIGITAL_TO_ELDERIX_IP_ENDPOINT As Short = 57
    Public Const TASK_DELETE_DHCP_IP_ADDRESS_RANGE As Short = 58
    ''' <summary>
    ''' The values here are not in declaration order: the delete of the unique-order pair is 59 and
    ''' its add is 61, with a DHCP id between them.
    ''' </summary>
    Public Const TASK_DELETE_GENERIC_UNIQUE_ORDER As Short = 59
    Public Const TASK_DELETE_DHCP_STATIC_IP_ADDRESS As Short = 60
    Public Const TASK_ADD_GENERIC_UNIQUE_ORDER As Short = 61
    Public Const TASK_ADD_DHCP_OPTION As Short = 62
    Public Const TASK_DELETE_DHCP_OPTION As Short = 63
    Public Const TASK_DELETE_ELDERIX_TAG As Short = 64
    Public Const TASK_DEFAULT_DHCP_SERVER_CONFIG As Short = 65

#End Region

#Region " Device Types "

    'This file contains constant declarations that define device tyoes and board tyoes.
    'Note that the FIELD named DeviceType must be present in the database to correspond to the value
    'of the constant. For example, the value of the constant DEVICE_TYPE_HUNT_GROUP must be present in
    'table hierarchyfolders in the field "FolderType" corresponding to a "HuntGroup" record in the table
    'hierarchyfolders. DeviceType 255 is to represent switch (top) level. This constant is displayed at the
    'root level of the data hierarchy.

    'Hierarchical Objects
    Public Const DEVICE_TYPE_SYS_ACCOUNT As Int16 = 5
    ''' <summary>
    ''' Per the note above, each of these numbers must also exist as a folder type in
    ''' HierarchyFolders; TableName turns one of them into a table name by matching folder_type
    ''' exactly, for example 121 for DEVICE_TYPE_HUNT_GROUP.
    ''' </summary>
    Public Const DEVICE_TYPE_KEYSET As Int16 = 119
    Public Const DEVICE_TYPE_SINGLE_LINE As Int16 = 120
    Public Const DEVICE_TYPE_LOCAL_MAILBOX As Int16 = 201
    Public Const DEVICE_TYPE_OFF_NODE_MAILBOX As Int16 = 202
    Public Const DEVICE_TYPE_EXTENSION_ID As Int16 = 203
    Public Const DEVICE_TYPE_HUNT_GROUP As Int16 = 121
    Public Const DEVICE_TYPE_LOOP_START As Int16 = 123
    Public Const DEVICE_TYPE_GROUND_START As Int16 = 124
    Public Const DEVICE_TYPE_DID As Int16 = 125
    Public Const DEVICE_TYPE_EM As Int16 = 127
    Public Const DEVICE_TYPE_BCHANNEL As Int16 = 126
    Public Const DEVICE_TYPE_GROUP_LIST As Int16 = 215

    'Node (Hierarchy root) Types
    Public Const DEVICE_TYPE_LOCAL_NODE As Int16 = 148
    Public Const DEVICE_TYPE_REMOTE_NODE As Int16 = 147
    ''' <summary>
    ''' Phantom is 850 and its off-node counterpart is 851, but the other on-node and off-node pairs
    ''' do not share one offset (keyset is 119, off-node keyset 146), so a counterpart must be
    ''' looked up by name, not computed.
    ''' </summary>
    Public Const DEVICE_TYPE_PHANTOM As Int16 = 850

    'Extension List Types
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_AA As Int16 = 192
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_AAR As Int16 = 193
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_CRA As Int16 = 194
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_MNR As Int16 = 195
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_RAC As Int16 = 196
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_STAR As Int16 = 197
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_VM As Int16 = 198
    Public Const DEVICE_TYPE_OFF_NODE_HUNT_GROUP As Int16 = 144
    Public Const DEVICE_TYPE_OFF_NODE_PAGE_PORT As Int16 = 145
    Public Const DEVICE_TYPE_OFF_NODE_PAGE_ZONE As Int16 = 378
    Public Const DEVICE_TYPE_OFF_NODE_PHANTOM As Int16 = 851
    Public Const DEVICE_TYPE_OFF_NODE_KEYSET As Int16 = 146
    Public Const DEVICE_TYPE_OFF_NODE_SINGLE_LINE As Int16 = 143
    Public Const DEVICE_TYPE_OFF_NODE_BCHANNEL_STATION As Int16 = 621

    'Extensions
    Public Const DEVICE_TYPE_EXT_LIST_AGENT_ID As Int16 = 130
    Public Const DEVICE_TYPE_EXT_LIST_KEYSET As Int16 = 131
    Public Const DEVICE_TYPE_EXT_LIST_SINGLE_LINE As Int16 = 132
    Public Const DEVICE_TYPE_EXT_LIST_STATION As Int16 = 133
    Public Const DEVICE_TYPE_EXT_LIST_CO_TRUNK_GROUP As Int16 = 134
    Public Const DEVICE_TYPE_EXT_LIST_HUNT_GROUP_MEMBER As Int16 = 572

    ''' <summary>
    ''' Despite the similar names, DEVICE_TYPE_ROUTE_GROUP is 272 and DEVICE_TYPE_ROUTE_GROUPS is
    ''' 70; FolderAreaCodes uses only the first, as kRouteGroupArea.
    ''' </summary>
    Public Const DEVICE_TYPE_ROUTE_GROUP As Int16 = 272
    Public Const DEVICE_TYPE_ROUTE_GROUPS As Int16 = 70
    Public Const DEVICE_TYPE_FACILITY_GROUP As Int16 = 265
    Public Const DEVICE_TYPE_AGENT_ID As Int16 = 150
    Public Const DEVICE_TYPE_APPLICATION_AA As Int16 = 214
    Public Const DEVICE_TYPE_APPLICATION_AAR As Int16 = 213
    Public Const DEVICE_TYPE_APPLICATION_CRA As Int16 = 212
    Public Const DEVICE_TYPE_APPLICATION_MNR As Int16 = 211
    Public Const DEVICE_TYPE_APPLICATION_RAC As Int16 = 210
    Public Const DEVICE_TYPE_APPLICATION_STAR As Int16 = 208
    Public Const DEVICE_TYPE_APPLICATION_VM As Int16 = 207
    Public Const DEVICE_TYPE_FAX_DOCUMENT As Int16 = 216
    Public Const DEVICE_TYPE_CO_TRUNK_GROUP As Int16 = 129
    Public Const DEVICE_TYPE_NODE_TRUNK_GROUP As Int16 = 199
    Public Const DEVICE_TYPE_DIGIT_TRANSLATION_NODE As Int16 = 217
    Public Const DEVICE_TYPE_SERIAL_PORT As Int16 = 136
    Public Const DEVICE_TYPE_NODE_AVDAP As Int16 = 239
    Public Const DEVICE_TYPE_PAGE_PORT As Int16 = 138
    Public Const DEVICE_TYPE_FEATURE_CODE As Int16 = 149
    Public Const DEVICE_TYPE_PAGE_ZONE As Int16 = 137
    Public Const DEVICE_TYPE_E1_REF_CLOCK_LIST As Int16 = 482
    Public Const DEVICE_TYPE_BCHANNEL_STATION As Int16 = 578
    Public Const DEVICE_TYPE_OFF_NODE_UNASSOC_MB As Int16 = 574
    Public Const DEVICE_TYPE_DSS As Int16 = 653
    Public Const DEVICE_TYPE_MFC As Int16 = 128
    Public Const DEVICE_TYPE_IP_CONNECTION As Int16 = 695
    Public Const DEVICE_TYPE_NODE_IP_CONNECTION As Int16 = 698
    Public Const DEVICE_TYPE_NODE_IP_CG As Int16 = 700
    Public Const DEVICE_TYPE_MODEM As Int16 = 721
    Public Const DEVICE_TYPE_OFF_NODE_MODEM As Int16 = 730
    Public Const DEVICE_TYPE_IP_KEYSET As Int16 = 741
    Public Const DEVICE_TYPE_IP_SINGLE_LINE As Int16 = 742
    Public Const DEVICE_TYPE_OFF_NODE_GROUP_LIST As Int16 = 575
    Public Const DEVICE_TYPE_MGCP_GATEWAY_AND_ENDPOINT As Int16 = 780
    Public Const DEVICE_TYPE_MGCP_ENDPOINT As Int16 = 781
    Public Const DEVICE_TYPE_NETWORK_GROUP As Int16 = 746
    Public Const DEVICE_TYPE_SIP_KEYSET As Int16 = 801
    Public Const DEVICE_TYPE_SIP_TRUNK As Int16 = 802
    Public Const DEVICE_TYPE_IP_SOFTPHONE As Int16 = 890
    Public Const DEVICE_TYPE_ELDERIX_IP_ENDPOINT As Int16 = 1058
    Public Const DEVICE_TYPE_SIP_VM As Int16 = 1095
    Public Const DEVICE_TYPE_SIP_TRUNK_GROUP As Int16 = 1096
    Public Const DEVICE_TYPE_SIP_STATION As Int16 = 1097
    Public Const DEVICE_TYPE_SIP_VOICE_MAIL As Int16 = 1098
    Public Const DEVICE_TYPE_SIP_STAR As Int16 = 1099
    Public Const DEVICE_TYPE_SIP_RECORD_A_CALL As Int16 = 1100
    Public Const DEVICE_TYPE_SIP_MSG_NOTIFICATION_RETRIEVAL As Int16 = 1101
    Public Const DEVICE_TYPE_SIP_CALL_ROUTING_ANNOUNCEMENT As Int16 = 1102
    Public Const DEVICE_TYPE_SIP_AUTO_ATTENDANT_RECALL As Int16 = 1103
    Public Const DEVICE_TYPE_SIP_AUTO_ATTENDANT As Int16 = 1104
    Public Const DEVICE_TYPE_SIP_PHONE As Int16 = 1105
    Public Const DEVICE_TYPE_SIP_PEER_TRUNK As Int16 = 1106
    Public Const DEVICE_TYPE_SIP_ASSOCIATED_MAILBOX As Int16 = 1107
    Public Const DEVICE_TYPE_SIP_UNASSOCIATED_MAILBOX As Int16 = 1108
    Public Const DEVICE_TYPE_SIP_GROUP_LIST As Int16 = 1109
    Public Const DEVICE_TYPE_UCA_SOFTPHONE As Int16 = 1228
    Public Const DEVICE_TYPE_PERSONAL_ROUTER As Int16 = 1226
    Public Const DEVICE_TYPE_SIP_ROUTE_SET_TG As Int16 = 1263
    Public Const DEVICE_TYPE_SIP_ROUTE_SET_VM As Int16 = 1265
    Public Const DEVICE_TYPE_VOICE_PORTAL As Int16 = 1267
    Public Const DEVICE_TYPE_SIP_PHONE_GROUP As Int16 = 1276
    Public Const DEVICE_TYPE_REMOTE_CLICK_TO_CALL_DEV As Int16 = 1314
    Public Const DEVICE_TYPE_CNF_ASSISTANT_IVR As Int16 = 1315

    ''' <summary>
    ''' At 1318 this is the highest device type declared here, and no FolderAreaCodes member takes
    ''' this value.
    ''' </summary>
    Public Const DEVICE_TYPE_CONFERENCE As Int16 = 1318

#End Region

    ''' <summary>
    ''' None of these board numbers is also a DEVICE_TYPE_ value, which keeps the board members and
    ''' the device members of FolderAreaCodes distinct from each other inside that single enum.
    ''' </summary>
    Public Const BOARD_TYPE_DIGITAL_KEYSET As Int16 = 247
    Public Const BOARD_TYPE_DIGITAL_KEYSET_16 As Int16 = 255
    Public Const BOARD_TYPE_OPTIONS As Int16 = 248
    Public Const BOARD_TYPE_BRS As Int16 = 576
    Public Const BOARD_TYPE_BRU As Int16 = 577
    Public Const BOARD_TYPE_IP_RESOURCE As Int16 = 693
    Public Const BOARD_TYPE_IP_RESOURCE32 As Int16 = 740
    Public Const BOARD_TYPE_IP_RESOURCE_COMBO As Int16 = 845
    Public Const BOARD_TYPE_BRS2 As Int16 = 882
    Public Const BOARD_TYPE_LS2 As Int16 = 880
    Public Const BOARD_TYPE_LS4 As Int16 = 885
    ''' <summary>
    ''' T1M is 1006 and T1M2 is 1007; the PORT_TYPE_T1M_ and PORT_TYPE_T1M2_ values below carry
    ''' these two board names.
    ''' </summary>
    Public Const BOARD_TYPE_T1M As Int16 = 1006
    Public Const BOARD_TYPE_T1M2 As Int16 = 1007

    ''' <summary>
    ''' These two type numbers sit outside the device and board groups; the matching add and delete
    ''' task ids and the OT_IP_CALL_CONFIGURATION and OT_SIP_GATEWAY object types each use their
    ''' own, different numbers.
    ''' </summary>
    Public Const IP_CALL_CONFIGURATION As Int16 = 784
    Public Const SIP_GATEWAY As Int16 = 830

    ''' <summary>
    ''' PORT_TYPE_NONE is the empty value for the BRI port types, while each T1 board has its own
    ''' empty value, 1009 for T1M and 1011 for T1M2.
    ''' </summary>
    Public Const PORT_TYPE_NONE As Int16 = 591
    Public Const PORT_TYPE_BRS_TRUNK As Int16 = 606
    Public Const PORT_TYPE_BRS_STATION As Int16 = 590
    Public Const PORT_TYPE_BRU_TRUNK As Int16 = 593
    Public Const PORT_TYPE_BRU_STATION As Int16 = 627
    Public Const PORT_TYPE_BRS2_TRUNK As Int16 = 896
    Public Const PORT_TYPE_T1M_NONE As Int16 = 1009
    ''' <summary>
    ''' For T1M the numbers go T1 1043, E1 1044, T1 PRI 1045, E1 PRI 1046, so the listing order here
    ''' differs from numeric order; T1M2 follows the same pattern from 1012 to 1015.
    ''' </summary>
    Public Const PORT_TYPE_T1M_T1 As Int16 = 1043
    Public Const PORT_TYPE_T1M_T1_PRI As Int16 = 1045
    Public Const PORT_TYPE_T1M_E1 As Int16 = 1044
    Public Const PORT_TYPE_T1M_E1_PRI As Int16 = 1046
    Public Const PORT_TYPE_T1M2_NONE As Int16 = 1011
    Public Const PORT_TYPE_T1M2_T1 As Int16 = 1012
    Public Const PORT_TYPE_T1M2_T1_PRI As Int16 = 1014
    Public Const PORT_TYPE_T1M2_E1 As Int16 = 1013
    Public Const PORT_TYPE_T1M2_E1_PRI As Int16 = 1015

    ''' <summary>
    ''' The PORT_ENUM_ numbers are a separate small series: T1M uses 2, 5, 6 and 7, and T1M2 uses 8
    ''' to 11 in the order T1, E1, T1 PRI, E1 PRI. A PORT_TYPE_ value cannot be turned into its
    ''' PORT_ENUM_ partner by one subtraction, since 1043 goes with 2 while 1012 goes with 8.
    ''' </summary>
    Public Const PORT_ENUM_T1M_T1 As Int16 = 2
    Public Const PORT_ENUM_T1M_T1_PRI As Int16 = 6
    Public Const PORT_ENUM_T1M_E1 As Int16 = 5
    Public Const PORT_ENUM_T1M_E1_PRI As Int16 = 7
    Public Const PORT_ENUM_T1M2_T1 As Int16 = 8
    Public Const PORT_ENUM_T1M2_T1_PRI As Int16 = 10
    Public Const PORT_ENUM_T1M2_E1 As Int16 = 9
    Public Const PORT_ENUM_T1M2_E1_PRI As Int16 = 11

    'Device Conversion constants
    Public Const KEY_MAP_DSS As Int16 = 95
    Public Const KEY_MAP_KEYSET As Int16 = 96
    Public Const KEY_MAP_DSS_ACP As Int16 = 665

    'Countries
    Public Const COUNTRY_USA As Int16 = 0
    Public Const COUNTRY_UK As Int16 = 1
    Public Const COUNTRY_JAPAN As Int16 = 2
    Public Const COUNTRY_AUSTRALIA As Int16 = 5
    Public Const COUNTRY_MEXICO As Int16 = 8

    ''' <summary>
    ''' The object types span 1 to 32 with gaps at 2, 5, 8, 9, 11 to 16, 18 to 21, 24 and 31, and a
    ''' new type must not reuse any listed number.
    ''' </summary>
    Public Const OT_DEVICE As Int16 = 1 'Database Resynchronization
    Public Const OT_KEYMAP_DSS As Int16 = 3 'Database Resynchronization
    Public Const OT_KEYMAP_KEYSET As Int16 = 4 'Database Resynchronization
    Public Const OT_BOARD As Int16 = 6 'Database Resynchronization
    Public Const OT_STD_ACCNT_CODE As Int16 = 7 'Database Resynchronization
    Public Const OT_SPEED_DIAL_NUMBER As Int16 = 10 'Database Resynchronization
    Public Const OT_KEYMAP_DSS_ACP As Int16 = 17 'Database Resynchronization
    Public Const OT_IP_CALL_CONFIGURATION As Int16 = 22 'Database Resynchronization
    Public Const OT_SIP_GATEWAY As Int16 = 23 'Database Resynchronization
    Public Const OT_MOH_PROFILE As Int16 = 25 'Database Resynchronization
    Public Const OT_FILE_BASED_MOH As Int16 = 26 'Database Resynchronization
    Public Const OT_PHONE_APPLICATION As Int16 = 27 'Database Resynchronization
    Public Const OT_PHONE_APPLICATION_PROFILE As Int16 = 28 'Database Resynchronization
    Public Const OT_DHCP_IP_ADDRESS_RANGE As Int16 = 29 'Database Resynchronization
    Public Const OT_DHCP_STATIC_IP_ADDRESS As Int16 = 30 'Database Resynchronization
    Public Const OT_DHCP_ELDERIX_TAG As Int16 = 32

    ''' <summary>
    ''' The echo canceller levels start at 1 for off and rise to 5 for high, so no level has the
    ''' value 0.
    ''' </summary>
    Public Const EC_OFF As Int16 = 1
    Public Const EC_LOW_NO_NLP As Int16 = 2
    Public Const EC_LOW As Int16 = 3
    Public Const EC_MED As Int16 = 4
    Public Const EC_HIGH As Int16 = 5

    Public Const PKT_SYSTEM_SDIAL As Int16 = 15


    Public Const STANDARD As Int16 = 1

    Public Const LS_HYBRID_BALANCE_US As Int16 = 3
    Public Const LS_HYBRID_BALANCE_UK As Int16 = 18

    ''' <summary>
    ''' Unlike the Int16 constants above, these four scope values are Byte and run from 0 for the
    ''' global scope to 3 for a single static address.
    ''' </summary>
    Public Const GLOBAL_SCOPE As Byte = 0
    Public Const SUBNET As Byte = 1
    Public Const IP_ADDRESS_RANGE As Byte = 2
    Public Const STATIC_IP_ADDRESS As Byte = 3

    ''' <summary>
    ''' Module fields like these are single copies shared by every caller in the process; nothing in
    ''' this module assigns either one, so their values come entirely from other code.
    ''' </summary>
    Public g_strLastDatabase As String
    Public g_lngNodeID As Integer

    'Register constants

    Public Const KEY_READ As Integer = &H20019
    ''' <summary>
    ''' KEY_CLSID is read as a value name under the version key, and KEY_DATABASE_PATH as a value
    ''' name under the CLSID key that this value points to; GetDatabasePath uses both that way in
    ''' each of its lookups.
    ''' </summary>
    Public Const KEY_CLSID As String = "CLSID"
    Public Const KEY_LANGUAGE_PATH As String = "Language Path"
    Public Const KEY_VERSION_PATH As String = "Version Path"
    Public Const KEY_DATABASE_PATH As String = "Database Path"
    ''' <summary>
    ''' Appended under HKEY_LOCAL_MACHINE\SOFTWARE; major versions below 4 use the first key, all
    ''' later ones the second.
    ''' </summary>
    Public Const KEY_VERSIONS_PATH As String = "CallaTor\CS5000\Versions"
    Public Const KEY_VERSIONS_PATH_4_0_PLUS As String = "CallaTor\CS5000\Versions_4_0_Plus"
    ''' <summary>
    ''' Inserted directly before "CLSID\", so the trailing backslash is required; this 32-bit view
    ''' is tried before the plain CLSID key.
    ''' </summary>
    Public Const KEY_64_BIT_OS As String = "Wow6432Node\"

    ''' <summary>
    ''' Holds the temporary copy opened by OpenDefaultDatabase, not the caller's database.
    ''' </summary>
    Public m_dbDefault As Database
    ''' <summary>
    ''' Must hold an engine before OpenDefaultDatabase reaches its OpenDatabase call.
    ''' </summary>
    Public DAODBEngine_definst As DBEngine

#Region " Task and folder enums "

    ''' <summary>
    ''' Task ids that DBServer.DoTask dispatches on. Each is the TASK_ number its handler acts on.
    ''' kTaskGetDeviceSpecificSettings has no handler; TASK_ADD_GENERIC_UNIQUE_ORDER has no member.
    ''' </summary>
    Public Enum AcsTaskId
        ''' <summary>
        ''' Each member takes the number of the TASK_ constant beside it, not a number of its own,
        ''' so kTaskGetAllRecords is 10 and kTaskLogoff is 5. The 63 members use every task id from
        ''' 1 to 65 except 12 and 61, each exactly once, so any value maps back to a single member
        ''' name.
        ''' </summary>
        kTaskGetAllRecords = TASK_ALLOW_OFFICE_CODES
        kTaskGetChangeRecords = TASK_RESTRICT_OFFICE_CODES
        kTaskGetBoardData = TASK_MOVE_T1_CLOCK_REF_LINK
        kTaskGetBoardIndex = TASK_ADD_BOARDS
        kTaskGetBoardIndexByDescription = TASK_REMOVE_BOARDS
        kTaskGetSpeedDialData = TASK_DELETE_SPEED_DIALS
        kTaskGetLoginIDData = TASK_DELETE_ACCOUNT_CODES
        kTaskGetCallRoutingData = TASK_ADD_CALL_ROUTING_ENTRIES
        kTaskGetKeyMapData = TASK_ADD_KEY_MAPS
        kTaskSaveKeyMapData = TASK_DELETE_KEY_MAPS
        kTaskGetIPVCPhoneSetData = TASK_ADD_IP_CALL_CONFIGURATIONS
        kTaskSaveIPVCPhoneSetData = TASK_DELETE_IP_CALL_CONFIGURATIONS
        kTaskGetGatewayData = TASK_ADD_SIP_GATEWAYS
        kTaskSaveGatewayData = TASK_DELETE_SIP_GATEWAYS
        kTaskGetEchoCancellerConfigData = TASK_ADD_ECHO_CANCELLER_CONFIGURATIONS
        kTaskSaveEchoCancellerConfigData = TASK_DELETE_ECHO_CANCELLER_CONFIGURATIONS
        kTaskGetSpidDnTei = TASK_ADD_SPID_DN_TEI
        kTaskSaveSpidDnTei = TASK_DELETE_SPID_DN_TEI
        kTaskSaveNewOfficeData = TASK_ADD_USER_STEP_DEST
        kTaskDeleteOfficeData = TASK_DELETE_USERS
        kTaskGetOfficeData = TASK_DELETE_USER_STEP_DESTS
        kTaskInitializeOfficeData = TASK_DELETE_USER_STEPS
        kTaskSaveOfficeData = TASK_DELETE_USER_DESTINATIONS
        kTaskInitializeData = TASK_ADD_GENERIC
        kTaskSaveNewData = TASK_DELETE_GENERIC
        kTaskGetAllScheduleNumbers = TASK_DELETE_GENERIC_UNIQUE_ORDER
        kTaskGetBriPortData = TASK_ADD_BRI_PORT
        kTaskSaveBriPortData = TASK_REMOVE_BRI_PORT
        kTaskGetFTTData = TASK_ADD_T1_PORT
        kTaskSaveFTTData = TASK_REMOVE_T1_PORT
        kTaskGetT1PortData = TASK_CHANGE_T1_PORT_COUNT
        kTaskSaveT1PortData = TASK_MOVE_T1_PORT
        kTaskGetMailboxIndex = TASK_ADD_CASCADE_LEVEL
        kTaskGetMailboxIndexByDescription = TASK_REMOVE_CASCADE_LEVEL
        kTaskGetTrunkDescription = TASK_REORDER_EXT_ENTRIES
        kTaskUpdateDeviceHWAddress = TASK_UPDATE_DEVICE_HW_ADDRESS
        kTaskInsertDevice = TASK_ADD_DEVICES
        kTaskDeleteDevice = TASK_CHANGE_EXTENSION
        kTaskSaveDeviceData = TASK_CHANGE_MAILBOX_FIELDS
        kTaskGetFirstDeviceOfClass = TASK_MOVE_DEVICES
        kTaskGetChassisBoard = TASK_CONVERT_TO_IP_STATIONS
        kTaskGetDeviceData = TASK_CONVERT_TO_ELDERIX_IP_ENDPOINT
        kTaskGetAllCorIDs = TASK_CONVERT_TO_PHANTOMS
        kTaskGetAllPilotNos = TASK_CONVERT_DIGITAL_TO_ELDERIX_IP_ENDPOINT
        kTaskGetGlobalData = TASK_ENABLE_DEFAULT_VOICE_PROCESSOR
        kTaskLogoff = TASK_RELEASE_DB
        kTaskGetDeviceSpecificSettings = TASK_INIT_VB
        kTaskGetMOHProfileData = TASK_ADD_MOH_PROFILES
        kTaskSaveMOHProfileData = TASK_DELETE_MOH_PROFILES
        kTaskGetMoHFileData = TASK_ADD_FILE_BASED_MOHS
        kTaskSaveMoHFileData = TASK_DELETE_FILE_BASED_MOHS
        kTaskInsertSystemAccount = TASK_ADD_SYSTEM_ACCOUNT
        kTaskDeleteSystemAccount = TASK_DELETE_SYSTEM_ACCOUNT
        kTaskGetScheduledConferenceData = TASK_ADD_CONFERENCE
        kTaskSaveScheduledConferenceData = TASK_DELETE_CONFERENCE
        kTaskInsertPhoneApplication = TASK_DELETE_PHONE_APPLICATION
        kTaskDeletePhoneApplication = TASK_DELETE_PHONE_APPLICATION_PROFILE
        kTaskInsertDHCPServer = TASK_DELETE_DHCP_IP_ADDRESS_RANGE
        kTaskInsertIPConnection = TASK_DELETE_DHCP_STATIC_IP_ADDRESS
        kTaskGetHostOfficeTimeZoneOffset = TASK_ADD_DHCP_OPTION
        kTaskGetIPConnectionData = TASK_DELETE_DHCP_OPTION
        kTaskSaveIPConnectionData = TASK_DELETE_ELDERIX_TAG
        kTaskGetBoardRelatedIPConnectionSlots = TASK_DEFAULT_DHCP_SERVER_CONFIG
    End Enum

    ''' <summary>
    ''' Folder types that DBServer.DoTask dispatches on. Each is the board or device type its
    ''' handler expects; the AXSG areas outnumber the application types, so one repeats.
    ''' </summary>
    Public Enum FolderAreaCodes
        ''' <summary>
        ''' As in AcsTaskId, each value is taken from a type constant, so kWANBoardArea is 1007 and
        ''' kHuntGroupArea is 121; changing a type constant moves its area with it.
        ''' </summary>
        kELDERIXBoardArea = BOARD_TYPE_OPTIONS
        kLANBoardArea = BOARD_TYPE_IP_RESOURCE32
        kModemPoolBoardArea = BOARD_TYPE_IP_RESOURCE_COMBO
        kWANBoardArea = BOARD_TYPE_T1M2
        kWSBoardArea = BOARD_TYPE_BRS
        kDIPBoardArea = BOARD_TYPE_BRU
        kDIPClockRTBoardArea = BOARD_TYPE_T1M
        kPSTNBoardArea = BOARD_TYPE_BRS2
        kIPResourceBoardArea = BOARD_TYPE_IP_RESOURCE
        kAnalogPortArea = DEVICE_TYPE_PAGE_PORT
        kZoneArea = DEVICE_TYPE_PAGE_ZONE
        kAnalogTrunkArea = DEVICE_TYPE_LOOP_START
        kAnalogTrunkCardArea = DEVICE_TYPE_GROUND_START
        kCompassCircuitArea = DEVICE_TYPE_EM
        kFaxCircuitArea = DEVICE_TYPE_DID
        kXNETCircuitArea = DEVICE_TYPE_MFC
        kDigitalTrunkArea = DEVICE_TYPE_BCHANNEL
        kInterconnectedArea = DEVICE_TYPE_MGCP_GATEWAY_AND_ENDPOINT
        kCDNetArea = DEVICE_TYPE_MGCP_ENDPOINT
        kIPNETArea = DEVICE_TYPE_SIP_TRUNK
        kDigitalStationArea = DEVICE_TYPE_KEYSET
        kDigitalStationCardArea = DEVICE_TYPE_SINGLE_LINE
        kDigitalPhoneArea = DEVICE_TYPE_IP_KEYSET
        kSetDeviceArea = DEVICE_TYPE_IP_SINGLE_LINE
        kDigitalDeskArea = DEVICE_TYPE_SIP_KEYSET
        kProcessorStationArea = DEVICE_TYPE_PHANTOM
        kCDVoiceProcessorStationArea = DEVICE_TYPE_IP_SOFTPHONE
        kLegacyEncorePhoneSetArea = DEVICE_TYPE_ELDERIX_IP_ENDPOINT
        kReceptionStationArea = DEVICE_TYPE_UCA_SOFTPHONE
        kVoiceMailPortArea = DEVICE_TYPE_LOCAL_MAILBOX
        kAutoAttendantPortArea = DEVICE_TYPE_OFF_NODE_MAILBOX
        kVoiceProcessorPortArea = DEVICE_TYPE_EXTENSION_ID
        kHuntGroupArea = DEVICE_TYPE_HUNT_GROUP
        ''' <summary>
        ''' kAgentIDArea takes 721, the number of DEVICE_TYPE_MODEM, while kAgentIDSetDeviceArea
        ''' further down takes 150 from DEVICE_TYPE_AGENT_ID.
        ''' </summary>
        kAgentIDArea = DEVICE_TYPE_MODEM
        kGroupListArea = DEVICE_TYPE_GROUP_LIST
        kModularGroupListArea = DEVICE_TYPE_SIP_GROUP_LIST
        kCOIPArea = DEVICE_TYPE_EXT_LIST_AGENT_ID
        kCO2WireArea = DEVICE_TYPE_EXT_LIST_KEYSET
        kCO4WireArea = DEVICE_TYPE_EXT_LIST_SINGLE_LINE
        kCODChassisArea = DEVICE_TYPE_EXT_LIST_STATION
        kCOPRIArea = DEVICE_TYPE_EXT_LIST_CO_TRUNK_GROUP
        kXNETArea = DEVICE_TYPE_EXT_LIST_HUNT_GROUP_MEMBER
        kRouteGroupArea = DEVICE_TYPE_ROUTE_GROUP
        kRerouteEntriesFromArea = DEVICE_TYPE_SIP_ROUTE_SET_TG
        kRerouteEntriesToArea = DEVICE_TYPE_SIP_ROUTE_SET_VM
        kPublicChargePlanArea = DEVICE_TYPE_FACILITY_GROUP
        kPilotDirectoryArea = DEVICE_TYPE_OFF_NODE_APPLIC_AA
        kCorIdDirectoryArea = DEVICE_TYPE_OFF_NODE_APPLIC_AAR
        kFusionDirectoryArea = DEVICE_TYPE_OFF_NODE_APPLIC_CRA
        kLDAPSyncDirectoryArea = DEVICE_TYPE_OFF_NODE_APPLIC_MNR
        kADUserSyncDirectoryArea = DEVICE_TYPE_OFF_NODE_APPLIC_RAC
        kProfileNo1Area = DEVICE_TYPE_OFF_NODE_APPLIC_STAR
        kProfileNo2Area = DEVICE_TYPE_OFF_NODE_APPLIC_VM
        kProfileNo3Area = DEVICE_TYPE_OFF_NODE_HUNT_GROUP
        kProfileNo4Area = DEVICE_TYPE_OFF_NODE_PAGE_PORT
        kProfileNo5Area = DEVICE_TYPE_OFF_NODE_PAGE_ZONE
        kProfileNo6Area = DEVICE_TYPE_OFF_NODE_PHANTOM
        kSpeedDirectoryArea = DEVICE_TYPE_OFF_NODE_KEYSET
        kOffNodeDeviceArea = DEVICE_TYPE_OFF_NODE_SINGLE_LINE
        kOffNodeBoardArea = DEVICE_TYPE_OFF_NODE_BCHANNEL_STATION
        kNetworkVoiceMailArea = DEVICE_TYPE_OFF_NODE_UNASSOC_MB
        kNetworkGroupDirectoryArea = DEVICE_TYPE_OFF_NODE_GROUP_LIST
        kSystemSpeedDirectoryArea = DEVICE_TYPE_OFF_NODE_MODEM
        kStationSpeedDirectoryArea = DEVICE_TYPE_NODE_IP_CONNECTION
        kRiasArea = DEVICE_TYPE_REMOTE_NODE
        kAgentIDSetDeviceArea = DEVICE_TYPE_AGENT_ID
        kAXSGRoomsArea = DEVICE_TYPE_APPLICATION_AA
        kAXSGBackupRoomsArea = DEVICE_TYPE_APPLICATION_AAR
        kAXSGNonIRLPhonesArea = DEVICE_TYPE_APPLICATION_CRA
        kAXSGPhonesArea = DEVICE_TYPE_APPLICATION_MNR
        kAXSGMainStationsArea = DEVICE_TYPE_APPLICATION_RAC
        kAXSGBackupStationsArea = DEVICE_TYPE_APPLICATION_STAR
        ''' <summary>
        ''' kAXSGClustersArea and kAXSGTrunksArea are both 207, so a Select Case reaches only the
        ''' first of two cases that test for them, and converting 207 back with ToString may return
        ''' either name.
        ''' </summary>
        kAXSGClustersArea = DEVICE_TYPE_APPLICATION_VM
        kAXSGTrunksArea = DEVICE_TYPE_APPLICATION_VM
        kFaxDocumentArea = DEVICE_TYPE_FAX_DOCUMENT
        kInitialRoutesArea = DEVICE_TYPE_CO_TRUNK_GROUP
        kAlternateRoutesArea = DEVICE_TYPE_NODE_TRUNK_GROUP
        kBackupRoutesArea = DEVICE_TYPE_SIP_TRUNK_GROUP
        kDigitTranslationArea = DEVICE_TYPE_DIGIT_TRANSLATION_NODE
        kAVDAPNodeArea = DEVICE_TYPE_NODE_AVDAP
        kFeatureCodeArea = DEVICE_TYPE_FEATURE_CODE
        kDssDeviceArea = DEVICE_TYPE_DSS
        kIPConnectionArea = DEVICE_TYPE_IP_CONNECTION
        kIPConnectionGroupArea = DEVICE_TYPE_NODE_IP_CG
        kNetworkGroupArea = DEVICE_TYPE_NETWORK_GROUP
        kSIPPeerArea = DEVICE_TYPE_SIP_VM
        kSIPTrunkArea = DEVICE_TYPE_SIP_PEER_TRUNK
        kSIPPhoneArea = DEVICE_TYPE_SIP_PHONE
        kSIPVMFeedArea = DEVICE_TYPE_SIP_ASSOCIATED_MAILBOX
        kSIPVMIMAPArea = DEVICE_TYPE_SIP_UNASSOCIATED_MAILBOX
        kSIPFaxArea = DEVICE_TYPE_SIP_STAR
        kSIPFax2WayArea = DEVICE_TYPE_SIP_RECORD_A_CALL
        kSIPeVMArea = DEVICE_TYPE_SIP_VOICE_MAIL
        kSIPSpeechMiningArea = DEVICE_TYPE_SIP_MSG_NOTIFICATION_RETRIEVAL
        kSIPPagingAdapterArea = DEVICE_TYPE_SIP_CALL_ROUTING_ANNOUNCEMENT
        kSIPPagingGroupArea = DEVICE_TYPE_SIP_AUTO_ATTENDANT_RECALL
        kSIPAutoAttendantArea = DEVICE_TYPE_SIP_AUTO_ATTENDANT
        kMailboxNotificationArea = DEVICE_TYPE_REMOTE_CLICK_TO_CALL_DEV
        kMailboxGreetingArea = DEVICE_TYPE_CNF_ASSISTANT_IVR
        kVoicePortalArea = DEVICE_TYPE_VOICE_PORTAL
        kSIPCOSArea = DEVICE_TYPE_SIP_PHONE_GROUP
    End Enum

    ' The handlers' own names for the same task and device numbers.
    Public Enum AddDeleteTypes
        ''' <summary>
        ''' Each member is the matching trunk or gateway device type, so DEVICE_E_AND_M is 127, the
        ''' same number as kCompassCircuitArea in FolderAreaCodes, and a value can pass between
        ''' these enums with a plain cast.
        ''' </summary>
        DEVICE_LOOP_START = DEVICE_TYPE_LOOP_START
        DEVICE_GROUND_START = DEVICE_TYPE_GROUND_START
        DEVICE_DID = DEVICE_TYPE_DID
        DEVICE_BCHANNEL = DEVICE_TYPE_BCHANNEL
        DEVICE_E_AND_M = DEVICE_TYPE_EM
        DEVICE_MFC = DEVICE_TYPE_MFC
        DEVICE_MGCP_GATEWAY = DEVICE_TYPE_MGCP_GATEWAY_AND_ENDPOINT
        DEVICE_MGCP_ENDPOINT = DEVICE_TYPE_MGCP_ENDPOINT
        DEVICE_SIPTRUNK = DEVICE_TYPE_SIP_TRUNK
    End Enum

    Public Enum DBAccessTaskIDEnum
        ''' <summary>
        ''' Add and change reuse task ids 1 and 2, so these two members equal kTaskInsertDevice and
        ''' kTaskDeleteDevice in AcsTaskId.
        ''' </summary>
        Add_QueryMailboxes = TASK_ADD_DEVICES
        Change_QueryMailboxes = TASK_CHANGE_EXTENSION
        Fields_QueryMailboxes = TASK_CHANGE_MAILBOX_FIELDS
        Add_LocalMBCascadeLevels = TASK_ADD_CASCADE_LEVEL
        Del_LocalMBCascadeLevels = TASK_REMOVE_CASCADE_LEVEL
        Add_MusicOnHoldProfiles = TASK_ADD_MOH_PROFILES
        Del_MusicOnHoldProfiles = TASK_DELETE_MOH_PROFILES
    End Enum

    ''' <summary>
    ''' Visual Basic names are not case sensitive; this enum and TaskIDs below stay distinct names
    ''' only because TaskIDs ends in an extra letter.
    ''' </summary>
    Public Enum taskid
        Add_QueryUserExtensionLists = TASK_ADD_DEVICES
        Change_QueryUserExtensionLists = TASK_CHANGE_EXTENSION
        Update_PERIPHERAL_HW_ADDRESS = TASK_UPDATE_DEVICE_HW_ADDRESS
        Add_User_Step_Destinations = TASK_ADD_USER_STEP_DEST
        Delete_User = TASK_DELETE_USERS
        Delete_User_Step_Destinations = TASK_DELETE_USER_STEP_DESTS
        Delete_User_Steps = TASK_DELETE_USER_STEPS
        Delete_User_Destinations = TASK_DELETE_USER_DESTINATIONS
    End Enum

    Public Enum eDbTasks
        ''' <summary>
        ''' Only the add and change ids, 1 and 2, are named here.
        ''' </summary>
        eConst_QueryAdd = TASK_ADD_DEVICES
        eConst_QueryChange = TASK_CHANGE_EXTENSION
    End Enum

    Public Enum eErrors
        ''' <summary>
        ''' This error number is a plain 1, not offset from vbObjectError like nDB_ERR_INVALID_TYPE,
        ''' so the two invalid-task codes carry different numbers.
        ''' </summary>
        eErr_InvalidTaskID = 1
    End Enum

    Public Enum TaskIDs
        ''' <summary>
        ''' Three members share the value 1, so code that selects on a TaskIDs value cannot tell
        ''' nADD_GWVM, nADD_VMAIL_USER and nADD_GWVM_GRPWISE apart, and ToString on 1 may give any
        ''' of the three names.
        ''' </summary>
        nADD_GWVM = TASK_ADD_DEVICES
        nADD_VMAIL_USER = TASK_ADD_DEVICES
        nADD_GWVM_GRPWISE = TASK_ADD_DEVICES
        nCHANGE_FEATURES = TASK_CHANGE_EXTENSION
    End Enum

    Public Enum eTask
        ''' <summary>
        ''' These are 14, 15 and 18; the call routing id shares one enum with the two BRI port ids.
        ''' </summary>
        lAdd_QueryBriPorts = TASK_ADD_BRI_PORT
        lRemove_QueryBriPorts = TASK_REMOVE_BRI_PORT
        lAdd_CallRoutingEntries = TASK_ADD_CALL_ROUTING_ENTRIES
    End Enum

    Public Enum DBIDs
        ''' <summary>
        ''' lADD_DEFAULT_ENTRIES is 32, the same number as kTaskGetGlobalData in AcsTaskId.
        ''' </summary>
        lADD_VOICEPORTAL = TASK_ADD_DEVICES
        lCHANGE_VOICEPORTAL = TASK_CHANGE_EXTENSION
        lADD_DEFAULT_ENTRIES = TASK_ENABLE_DEFAULT_VOICE_PROCESSOR
    End Enum

    Public Enum DBAccess_DeviceTypeEnum
        ''' <summary>
        ''' Device types 201 and 202 are also the values of kVoiceMailPortArea and
        ''' kAutoAttendantPortArea in FolderAreaCodes.
        ''' </summary>
        LocalMailbox = DEVICE_TYPE_LOCAL_MAILBOX
        OffnodeMailbox = DEVICE_TYPE_OFF_NODE_MAILBOX
    End Enum

    Public Enum DefinesIpcc
        ''' <summary>
        ''' These are 26 and 27, equal to kTaskGetIPVCPhoneSetData and kTaskSaveIPVCPhoneSetData in
        ''' AcsTaskId.
        ''' </summary>
        DBIPCC_ADD_IPCC = TASK_ADD_IP_CALL_CONFIGURATIONS
        DBIPCC_DEL_IPCC = TASK_DELETE_IP_CALL_CONFIGURATIONS
    End Enum

    Public Enum DefinesConn
        ''' <summary>
        ''' Again these are task ids 1 and 2, shared with every other add and change pair in this
        ''' region.
        ''' </summary>
        ADD_CONN_IP_QUERY = TASK_ADD_DEVICES
        CHANGE_CONN_IP_QUERY = TASK_CHANGE_EXTENSION
    End Enum

    ''' <summary>
    ''' Raised for an unknown task id, as the other handlers raise vbObjectError + 1.
    ''' </summary>
    Public Const nDB_ERR_INVALID_TYPE As Integer = vbObjectError + 1
    ''' <summary>
    ''' Same value as nDB_ERR_INVALID_TYPE, vbObjectError plus 1, so a caller that tests for one
    ''' number also matches the other.
    ''' </summary>
    Public Const HR_INVALID_PARAM_TASK_CODE As Integer = vbObjectError + 1

#End Region

#Region "Common Functions"

    ''' <summary>
    ''' Reads the current Err object, so it must run before anything clears or replaces the error;
    ''' Str puts a leading space before a positive number.
    ''' </summary>
    Public Sub ErrorMessageBox()

        Dim MsgBuf As String

        ' vbCrLf followed by vbLf leaves an empty line between the heading and Err.Description; a
        ' negative number such as vbObjectError + 1 shows its minus sign where a positive one
        ' shows the space.
        MsgBuf = "Run-time error '" & Str(Err.Number) & "':" & vbCrLf & vbLf & Err.Description
        ' MsgBox shows a modal dialog, so the calling thread waits until the user closes it; the
        ' text ends in the description, an exclamation mark, two spaces and the source.
        MsgBox(MsgBuf & "!  Source: " & Err.Source)

    End Sub

    ''' <summary>
    ''' Returns table_name from the first HierarchyFolders row whose folder_type matches; with no
    ''' matching row the field read raises a DAO error to the caller.
    ''' </summary>
    Public Function TableName(ByRef dbDatabase As Database, ByRef lFolderType As Integer) As String

        Dim recSet As Recordset
        Dim Name As String
        Dim strSQL As String

        ' lFolderType is an Integer, so the SQL built here holds only digits and an optional minus
        ' sign; for 121 the clause reads WHERE ((HierarchyFolders.folder_type) = 121).
        strSQL = "SELECT HierarchyFolders.table_name FROM HierarchyFolders WHERE ((HierarchyFolders.folder_type) = " & lFolderType & ")"

        ' A forward-only recordset starts on its first row, so the field can be read without
        ' MoveFirst. When several folders share the type, only the first row's name is returned,
        ' and the query has no ORDER BY, so the engine decides which row that is.
        recSet = dbDatabase.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenForwardOnly)
        Name = recSet.Fields("table_name").Value

        'Close the recordset
        recSet.Close()
        recSet = Nothing

        TableName = Name

    End Function

    '*********************************************************************
    ' Gets the database path from the registry.
    '*********************************************************************
    Public Function GetDatabasePath(ByRef dbDatabase As Database, ByVal srcVersion As String) As String
        Dim clsId As String
        Dim Version As String
        Dim dbPath As String
        Dim dwPchar As Integer
        Dim srcMajorVersion As Integer
        Dim strVersionsPath As String

        clsId = ""
        dbPath = Nothing

        'get version before major release for backward compatibilility
        dwPchar = InStr(srcVersion, ".")
        srcMajorVersion = CInt(srcVersion.Substring(0, dwPchar - 1))
        If srcMajorVersion < 4 Then
            strVersionsPath = KEY_VERSIONS_PATH
        Else
            strVersionsPath = KEY_VERSIONS_PATH_4_0_PLUS
        End If

        ' The whole four-part version string is the subkey name under the versions key.
        Version = "HKEY_LOCAL_MACHINE\SOFTWARE\" & strVersionsPath & "\" & srcVersion
        ' GetValue returns Nothing both when the key is missing and when the CLSID value is
        ' missing.
        clsId = My.Computer.Registry.GetValue(Version, KEY_CLSID, Nothing)

        If Not clsId Is Nothing Then
            ' The CLSID text is joined into the key path exactly as read, so the registered value
            ' must spell the subkey name under CLSID, including any braces that subkey has.
            dbPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & KEY_64_BIT_OS & "CLSID\" & clsId, KEY_DATABASE_PATH, Nothing)
            ' Comparing a String to Nothing in Visual Basic is also true for an empty string, so
            ' an empty value falls back to the plain CLSID key as well.
            If dbPath = Nothing Then
                dbPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\CLSID\" & clsId, KEY_DATABASE_PATH, Nothing)
            End If
        Else
            ' no exact version found, look up version before major release
            ' for backward compatibilility
            Dim prevVersion As String = FindPreviousVersion(strVersionsPath, srcVersion)
            If Not prevVersion Is Nothing Then
                Version = "HKEY_LOCAL_MACHINE\SOFTWARE\" & strVersionsPath & "\" & prevVersion
                clsId = My.Computer.Registry.GetValue(Version, KEY_CLSID, Nothing)
            End If
            ' When no earlier version exists, clsId still holds Nothing from the first lookup, so
            ' this block is skipped and the function returns Nothing.
            If Not clsId Is Nothing Then
                ' This is the same two-step lookup as in the exact-version branch: the 32-bit view
                ' first, then the plain CLSID key when that gives nothing or an empty string.
                dbPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & KEY_64_BIT_OS & "CLSID\" & clsId, KEY_DATABASE_PATH, Nothing)
                If dbPath = Nothing Then
                    dbPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\CLSID\" & clsId, KEY_DATABASE_PATH, Nothing)
                End If
            End If

        End If
        ' Nothing means no CLSID or database path was registered for this version; the caller
        ' tests for it.
        Return dbPath
    End Function

    ' Returns the name of the highest registered version below srcVersion, or Nothing.
    Private Function FindPreviousVersion(ByVal strVersionsPath As String, ByVal srcVersion As String) As String
        Dim target As System.Version = Nothing
        Dim best As System.Version = Nothing
        Dim bestName As String = Nothing
        ' Version.TryParse needs two to four numeric parts, so a source such as "6" or one
        ' containing letters returns Nothing at once.
        If Not System.Version.TryParse(srcVersion, target) Then Return Nothing
        ' OpenSubKey with one argument opens the key read-only, and Using disposes it on every
        ' exit, including the Return statements inside.
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & strVersionsPath)
            If key Is Nothing Then Return Nothing
            ' Subkey names that are not version numbers fail TryParse and are passed over.
            For Each name As String In key.GetSubKeyNames()
                Dim candidate As System.Version = Nothing
                If System.Version.TryParse(name, candidate) AndAlso candidate < target AndAlso (best Is Nothing OrElse candidate > best) Then
                    best = candidate
                    bestName = name
                End If
            Next
        End Using
        Return bestName
    End Function

    '*********************************************************************
    '* Opens default database from registry
    '*********************************************************************

    Public Function OpenDefaultDatabase(ByRef dbDatabase As Database) As Boolean
        ' strVersion stays Nothing if the first recordset read fails, and the L0 message then
        ' shows an empty version in parentheses. prdOption likewise stays 0 until the product is
        ' read, so early failures report country 0.
        Dim strVersion As String
        Dim MajorVersion As Integer
        Dim MinorVersion As Integer
        Dim BuildID As Integer
        Dim RevisionID As Integer
        ' prdNumber is Int16, so a product value outside -32768 to 32767 fails on assignment and
        ' goes to L0 with prdOption still 0.
        Dim prdNumber As Int16
        Dim prdOption As Int16
        Dim strDatabasePath As String
        Dim recSet As Recordset
        Dim recSet2 As Recordset
        ' Starting from an empty string keeps the temporary-folder part of the L0 message defined
        ' when a failure happens before the copy path is built.
        Dim dbDefaultPath As String = String.Empty

        ' Any failure below, including the Err.Raise for a bad country, jumps to L0.
        On Error GoTo L0

        ' Opening the table by name positions on its first row, so the version fields come from
        ' that row only.
        recSet = dbDatabase.OpenRecordset("VersionDatabase")

        MajorVersion = recSet.Fields("major_version").Value
        MinorVersion = recSet.Fields("minor_version").Value
        RevisionID = recSet.Fields("db_version").Value
        BuildID = recSet.Fields("build_id").Value

        strVersion = MajorVersion & "." & MinorVersion & "." & RevisionID & "." & BuildID

        recSet.Close()
        recSet = Nothing

        'Get database path from registry
        strDatabasePath = GetDatabasePath(dbDatabase, strVersion)

        'Determine country to get correct database
        recSet2 = dbDatabase.OpenRecordset("VersionDatabase")

        'get product and options
        prdNumber = recSet2.Fields("product").Value
        recSet2.Close()
        recSet2 = Nothing
        ' Only the low four bits choose the country; product 37 gives 37 And 15 = 5, Australia.
        prdOption = prdNumber And &HF 'Mask out upper bits so we can do Case without worry

        ' A Nothing path skips file selection and falls through to L0, which raises the "could not
        ' retrieve" error.
        If Not strDatabasePath Is Nothing Then

            ' A second worked case: product 18 gives 18 And 15 = 2 and selects DefaultJapan.accdb,
            ' while product 19 gives 3, which matches no country and raises.
            Select Case prdOption
                Case COUNTRY_USA
                    strDatabasePath = strDatabasePath & "\Default.accdb"
                Case COUNTRY_UK
                    strDatabasePath = strDatabasePath & "\DefaultUK.accdb"
                Case COUNTRY_AUSTRALIA
                    strDatabasePath = strDatabasePath & "\DefaultAustralia.accdb"
                Case COUNTRY_JAPAN
                    strDatabasePath = strDatabasePath & "\DefaultJapan.accdb"
                Case COUNTRY_MEXICO
                    strDatabasePath = strDatabasePath & "\DefaultMex.accdb"
                Case Else
                    ' On Error GoTo L0 catches this raise, so its text reaches the caller only as
                    ' Err.Description inside the exception details of the L0 message, which also
                    ' shows the path with the country file name already appended.
                    Err.Raise(vbObjectError + 20001, "DBAccessServer.VBServer", "The database has an invalid country specification!")
                    Return False
            End Select

            ' copy default data to a temporary location
            dbDefaultPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Def" & Process.GetCurrentProcess().Id.ToString & Path.GetExtension(strDatabasePath)
            ' Overwrite is on, so a later call in the same process replaces the earlier copy.
            My.Computer.FileSystem.CopyFile(strDatabasePath, dbDefaultPath, True)

            ' DAO opens the copy exclusively because the second argument is True.
            m_dbDefault = DAODBEngine_definst.OpenDatabase(dbDefaultPath, True)
            Return True


        End If

' L0 is reached both from errors and by falling out of the If when no path was found. In the
' latter case no error is active, so Err.Description is empty and the details part reads
' "(Exception Details: )".
L0:

        ' In Visual Basic, a Nothing string is equal to "", so the file details are only added
        ' when a path was found.
        If strDatabasePath <> "" Then
            ' strDatabasePath is reused here as a message fragment, so after this line it no
            ' longer holds a path.
            strDatabasePath = " (File is missing or could not be copied to temporary folder. File:" & strDatabasePath & " Temporary folder:" & dbDefaultPath & ")"
        End If
        ' Raised from inside the error handler, so it goes to the caller; the message carries the
        ' masked country, the version string and the earlier error description.
        Err.Raise(vbObjectError +
             20001,
             Description:="Could not retrieve required information" & strDatabasePath & ".  Please make sure that " &
             "5000 CP Database Programming  is installed for this country (" & CInt(prdOption) & ")" &
             " and version (" & strVersion & ")" &
             ".  Install or reinstall as needed." & "(Exception Details: " & Err.Description & ")")

        Err.Clear()
        Return False

    End Function

#End Region

End Module
