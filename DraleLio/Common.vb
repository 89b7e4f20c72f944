' Holds the shared Short code tables (task, device, board, port, key map, country, object type,
' echo canceller, platform and power supply codes), two process-wide global fields, and two
' helpers. ErrorMessageBox formats whatever the current Err object holds and hands the text to
' HandleError. TableName takes an open DAO database and a folder type and reads the matching table
' name from HierarchyFolders. Option Strict Off lets the untyped field value in TableName be
' assigned straight to a String without an explicit conversion.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop.Access

Module Common

    ''' <summary>
    ''' Task codes run from 1 to 37 with 12 unused, so a loop or array sized by the highest code
    ''' must allow for that gap. Every value in this group is distinct.
    ''' </summary>
    Public Const TASK_ADD_DEVICES As Short = 1
    Public Const TASK_CHANGE_EXTENSION As Short = 2
    Public Const TASK_ADD_GENERIC As Short = 3
    Public Const TASK_DELETE_GENERIC As Short = 4
    Public Const TASK_RELEASE_DB As Short = 5
    Public Const TASK_CHANGE_MAILBOX_FIELDS As Short = 6
    Public Const TASK_ADD_BOARDS As Short = 7
    Public Const TASK_REMOVE_BOARDS As Short = 8
    Public Const TASK_MOVE_T1_CLOCK_REF_LINK As Short = 9
    Public Const TASK_ALLOW_OFFICE_CODES As Short = 10
    Public Const TASK_RESTRICT_OFFICE_CODES As Short = 11
    Public Const TASK_MOVE_DEVICES As Short = 13
    Public Const TASK_ADD_BRI_PORT As Short = 14
    Public Const TASK_REMOVE_BRI_PORT As Short = 15
    Public Const TASK_DELETE_SPEED_DIALS As Short = 16
    Public Const TASK_DELETE_ACCOUNT_CODES As Short = 17
    Public Const TASK_ADD_CALL_ROUTING_ENTRIES As Short = 18
    Public Const TASK_ADD_KEY_MAPS As Short = 19
    Public Const TASK_DELETE_KEY_MAPS As Short = 20
    Public Const TASK_ADD_SPID_DN_TEI As Short = 21
    Public Const TASK_DELETE_SPID_DN_TEI As Short = 22
    Public Const TASK_ADD_CASCADE_LEVEL As Short = 23
    Public Const TASK_REMOVE_CASCADE_LEVEL As Short = 24
    Public Const TASK_REORDER_EXT_ENTRIES As Short = 25
    Public Const TASK_ADD_IP_CALL_CONFIGURATIONS As Short = 26
    Public Const TASK_DELETE_IP_CALL_CONFIGURATIONS As Short = 27
    Public Const TASK_ADD_SIP_GATEWAYS As Short = 28
    Public Const TASK_DELETE_SIP_GATEWAYS As Short = 29
    Public Const TASK_CONVERT_TO_IP_STATIONS As Short = 30
    Public Const TASK_UPDATE_DEVICE_HW_ADDRESS As Short = 31
    Public Const TASK_ENABLE_DEFAULT_VOICE_PROCESSOR As Short = 32
    Public Const TASK_ADD_T1_PORT As Short = 33
    Public Const TASK_REMOVE_T1_PORT As Short = 34
    Public Const TASK_CHANGE_T1_PORT_COUNT As Short = 35
    Public Const TASK_ADD_ECHO_CANCELLER_CONFIGURATIONS As Short = 36
    Public Const TASK_DELETE_ECHO_CANCELLER_CONFIGURATIONS As Short = 37

    ''' <summary>
    ''' Device type codes are neither contiguous nor declared in numeric order (for example 70, then
    ''' 119 to 150, then 192 to 217, then values up to 1058). Compare against these names rather
    ''' than ranges or literals, because a range test such as 192 to 198 happens to be satisfied by
    ''' some codes but not by the set as a whole.
    ''' </summary>
    Public Const DEVICE_TYPE_NONE As Short = 0
    Public Const DEVICE_TYPE_KEYSET As Short = 119
    Public Const DEVICE_TYPE_SINGLE_LINE As Short = 120
    Public Const DEVICE_TYPE_LOCAL_MAILBOX As Short = 201
    Public Const DEVICE_TYPE_OFF_NODE_MAILBOX As Short = 202
    Public Const DEVICE_TYPE_EXTENSION_ID As Short = 203
    Public Const DEVICE_TYPE_HUNT_GROUP As Short = 121
    Public Const DEVICE_TYPE_LOOP_START As Short = 123
    Public Const DEVICE_TYPE_GROUND_START As Short = 124
    Public Const DEVICE_TYPE_DID As Short = 125
    Public Const DEVICE_TYPE_EM As Short = 127
    Public Const DEVICE_TYPE_BCHANNEL As Short = 126
    Public Const DEVICE_TYPE_GROUP_LIST As Short = 215
    Public Const DEVICE_TYPE_LOCAL_NODE As Short = 148
    Public Const DEVICE_TYPE_REMOTE_NODE As Short = 147
    Public Const DEVICE_TYPE_PHANTOM As Short = 850
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_AA As Short = 192
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_AAR As Short = 193
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_CRA As Short = 194
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_MNR As Short = 195
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_RAC As Short = 196
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_STAR As Short = 197
    Public Const DEVICE_TYPE_OFF_NODE_APPLIC_VM As Short = 198
    Public Const DEVICE_TYPE_OFF_NODE_HUNT_GROUP As Short = 144
    Public Const DEVICE_TYPE_OFF_NODE_PAGE_PORT As Short = 145
    Public Const DEVICE_TYPE_OFF_NODE_PAGE_ZONE As Short = 378
    Public Const DEVICE_TYPE_OFF_NODE_PHANTOM As Short = 851
    Public Const DEVICE_TYPE_OFF_NODE_KEYSET As Short = 146
    Public Const DEVICE_TYPE_OFF_NODE_SINGLE_LINE As Short = 143
    Public Const DEVICE_TYPE_OFF_NODE_BCHANNEL_STATION As Short = 621
    Public Const DEVICE_TYPE_EXT_LIST_AGENT_ID As Short = 130
    Public Const DEVICE_TYPE_EXT_LIST_KEYSET As Short = 131
    Public Const DEVICE_TYPE_EXT_LIST_SINGLE_LINE As Short = 132
    Public Const DEVICE_TYPE_EXT_LIST_STATION As Short = 133
    Public Const DEVICE_TYPE_EXT_LIST_CO_TRUNK_GROUP As Short = 134
    Public Const DEVICE_TYPE_EXT_LIST_HUNT_GROUP_MEMBER As Short = 572
    Public Const DEVICE_TYPE_ROUTE_GROUP As Short = 272
    Public Const DEVICE_TYPE_ROUTE_GROUPS As Short = 70
    Public Const DEVICE_TYPE_FACILITY_GROUP As Short = 265
    Public Const DEVICE_TYPE_AGENT_ID As Short = 150
    Public Const DEVICE_TYPE_APPLICATION_AA As Short = 214
    Public Const DEVICE_TYPE_APPLICATION_AAR As Short = 213
    Public Const DEVICE_TYPE_APPLICATION_CRA As Short = 212
    Public Const DEVICE_TYPE_APPLICATION_MNR As Short = 211
    Public Const DEVICE_TYPE_APPLICATION_RAC As Short = 210
    Public Const DEVICE_TYPE_APPLICATION_STAR As Short = 208
    Public Const DEVICE_TYPE_APPLICATION_VM As Short = 207
    Public Const DEVICE_TYPE_FAX_DOCUMENT As Short = 216
    Public Const DEVICE_TYPE_CO_TRUNK_GROUP As Short = 129
    Public Const DEVICE_TYPE_NODE_TRUNK_GROUP As Short = 199
    Public Const DEVICE_TYPE_DIGIT_TRANSLATION_NODE As Short = 217
    Public Const DEVICE_TYPE_SERIAL_PORT As Short = 136
    Public Const DEVICE_TYPE_NODE_AVDAP As Short = 239
    Public Const DEVICE_TYPE_PAGE_PORT As Short = 138
    Public Const DEVICE_TYPE_FEATURE_CODE As Short = 149
    Public Const DEVICE_TYPE_PAGE_ZONE As Short = 137
    Public Const DEVICE_TYPE_E1_REF_CLOCK_LIST As Short = 482
    Public Const DEVICE_TYPE_BCHANNEL_STATION As Short = 578
    Public Const DEVICE_TYPE_OFF_NODE_UNASSOC_MB As Short = 574
    Public Const DEVICE_TYPE_DSS As Short = 653
    Public Const DEVICE_TYPE_MFC As Short = 128
    Public Const DEVICE_TYPE_IP_CONNECTION As Short = 695
    Public Const DEVICE_TYPE_NODE_IP_CONNECTION As Short = 698
    Public Const DEVICE_TYPE_NODE_IP_CG As Short = 700
    Public Const DEVICE_TYPE_MODEM As Short = 721
    Public Const DEVICE_TYPE_IP_PORT As Short = 722
    'The following were added in Release 6.2
    Public Const DEVICE_TYPE_OFF_NODE_MODEM As Short = 730
    Public Const DEVICE_TYPE_IP_KEYSET As Short = 741
    Public Const DEVICE_TYPE_IP_SINGLE_LINE As Short = 742
    Public Const DEVICE_TYPE_OFF_NODE_GROUP_LIST As Short = 575
    Public Const DEVICE_TYPE_MGCP_GATEWAY_AND_ENDPOINT As Short = 780
    Public Const DEVICE_TYPE_MGCP_ENDPOINT As Short = 781
    Public Const DEVICE_TYPE_NETWORK_GROUP As Short = 746
    Public Const DEVICE_TYPE_SIP_KEYSET As Short = 801
    Public Const DEVICE_TYPE_SIP_TRUNK As Short = 802
    'The following were added in Release 6.3
    Public Const DEVICE_TYPE_IP_SOFTPHONE As Short = 890
    Public Const DEVICE_TYPE_ELDERIX_IP_ENDPOINT As Short = 1058

    ''' <summary>
    ''' Board type codes are scattered values (262, 323, 878, 1270 and so on), so a new board must
    ''' get its own named constant. Type tests need an exact match, since the values follow no
    ''' arithmetic pattern.
    ''' </summary>
    Public Const BOARD_TYPE_UNINSTALLED As Short = 262
    Public Const BOARD_TYPE_NOT_USED As Short = 323
    Public Const BOARD_TYPE_CPU_C_CLASS3_BOARD As Short = 878
    Public Const BOARD_TYPE_CPU_C_CLASS5_BOARD As Short = 879
    Public Const BOARD_TYPE_CPU_CS_5600_BOARD As Short = 990
    Public Const BOARD_TYPE_CPU_5000_CP_BOARD As Short = 1270

    Public Const BOARD_TYPE_DIGITAL_KEYSET As Short = 247
    Public Const BOARD_TYPE_DIGITAL_KEYSET_16 As Short = 255
    Public Const BOARD_TYPE_OPTIONS As Short = 248
    Public Const BOARD_TYPE_T1 As Short = 253
    Public Const BOARD_TYPE_PRIMARY_RATE As Short = 261
    Public Const BOARD_TYPE_E1 As Short = 491
    Public Const BOARD_TYPE_PRIMARY_RATE_E1 As Short = 483
    Public Const BOARD_TYPE_BRS As Short = 576
    Public Const BOARD_TYPE_BRU As Short = 577
    Public Const BOARD_TYPE_IP_RESOURCE As Short = 693
    Public Const BOARD_TYPE_IP_RESOURCE32 As Short = 740
    Public Const BOARD_TYPE_IP_RESOURCE_COMBO As Short = 845
    Public Const BOARD_TYPE_BRS2 As Short = 882
    Public Const BOARD_TYPE_LS2 As Short = 880
    Public Const BOARD_TYPE_LS4 As Short = 885
    Public Const BOARD_TYPE_SL2 As Short = 881
    Public Const BOARD_TYPE_SLM4 As Short = 998
    Public Const BOARD_TYPE_SLM8 As Short = 999
    Public Const BOARD_TYPE_T1M As Short = 1006
    Public Const BOARD_TYPE_T1M2 As Short = 1007

    ''' <summary>
    ''' These two codes sit apart from the device and board groups but draw on the same number
    ''' space; neither value collides with any other constant in this module.
    ''' </summary>
    Public Const IP_CALL_CONFIGURATION As Short = 784
    Public Const SIP_GATEWAY As Short = 830

    ''' <summary>
    ''' The PORT_TYPE values and the PORT_ENUM values below describe the same ports under matching
    ''' names, but no formula links them. For example, PORT_TYPE_T1M_T1 is 1043 while
    ''' PORT_ENUM_T1M_T1 is 2, and PORT_TYPE_T1M_E1 is 1044 while PORT_ENUM_T1M_E1 is 5. Any
    ''' conversion between the two sets needs an explicit case for each pair.
    ''' </summary>
    Public Const PORT_TYPE_NONE As Short = 591
    Public Const PORT_TYPE_BRS_TRUNK As Short = 606
    Public Const PORT_TYPE_BRS_STATION As Short = 590
    Public Const PORT_TYPE_BRU_TRUNK As Short = 593
    Public Const PORT_TYPE_BRU_STATION As Short = 627
    Public Const PORT_TYPE_BRS2_TRUNK As Short = 896
    Public Const PORT_TYPE_T1M_T1 As Short = 1043
    Public Const PORT_TYPE_T1M_T1_PRI As Short = 1045
    Public Const PORT_TYPE_T1M_E1 As Short = 1044
    Public Const PORT_TYPE_T1M_E1_PRI As Short = 1046
    Public Const PORT_TYPE_T1M2_T1 As Short = 1012
    Public Const PORT_TYPE_T1M2_T1_PRI As Short = 1014
    Public Const PORT_TYPE_T1M2_E1 As Short = 1013
    Public Const PORT_TYPE_T1M2_E1_PRI As Short = 1015

    Public Const PORT_ENUM_NONE As Short = 0

    ''' <summary>
    ''' Declaration order here is not numeric order: E1 is 5 while T1_PRI is 6, and 3 and 4 are not
    ''' used. Code that assumes consecutive values per board will misread these.
    ''' </summary>
    Public Const PORT_ENUM_T1M_T1 As Short = 2
    Public Const PORT_ENUM_T1M_T1_PRI As Short = 6
    Public Const PORT_ENUM_T1M_E1 As Short = 5
    Public Const PORT_ENUM_T1M_E1_PRI As Short = 7

    ''' <summary>
    ''' The T1M2 set takes 8 to 11, directly after the T1M set, with the same internal pattern: T1
    ''' lowest, then E1, then T1_PRI, then E1_PRI.
    ''' </summary>
    Public Const PORT_ENUM_T1M2_T1 As Short = 8
    Public Const PORT_ENUM_T1M2_T1_PRI As Short = 10
    Public Const PORT_ENUM_T1M2_E1 As Short = 9
    Public Const PORT_ENUM_T1M2_E1_PRI As Short = 11

    ''' <summary>
    ''' KEY_MAP codes are a separate number space from the OT_KEYMAP object type codes below, where
    ''' the DSS key map is 95 against 3. Passing one where the other is expected compiles silently,
    ''' because both are Short.
    ''' </summary>
    Public Const KEY_MAP_DSS As Short = 95
    Public Const KEY_MAP_KEYSET As Short = 96
    'The following is added in Release 6.3
    Public Const KEY_MAP_DSS_ACP As Short = 665

    ''' <summary>
    ''' Country codes 3 through 7 are not defined here, so a value of 8 is not the ninth entry of a
    ''' dense list.
    ''' </summary>
    Public Const COUNTRY_USA As Short = 0
    Public Const COUNTRY_UK As Short = 1
    Public Const COUNTRY_JAPAN As Short = 2

    'The following is added in Release 6.1
    Public Const COUNTRY_MEXICO As Short = 8

    ''' <summary>
    ''' Object type codes also have gaps (2, 5, 8, 9 and others are absent), so they should not be
    ''' used as direct array indexes without sizing for the highest value, 23.
    ''' </summary>
    Public Const OT_DEVICE As Short = 1
    Public Const OT_KEYMAP_DSS As Short = 3
    Public Const OT_KEYMAP_KEYSET As Short = 4
    Public Const OT_BOARD As Short = 6
    Public Const OT_STD_ACCNT_CODE As Short = 7
    Public Const OT_SPEED_DIAL_NUMBER As Short = 10
    'The following is added in Release 6.3
    Public Const OT_KEYMAP_DSS_ACP As Short = 17

    'The following are added in Release 6.2
    Public Const OT_IP_CALL_CONFIGURATION As Short = 22
    Public Const OT_SIP_GATEWAY As Short = 23

    ''' <summary>
    ''' The echo canceller values rise with the level, from OFF at 1 to HIGH at 4, so ordered
    ''' comparisons between them follow the names. Zero is not a defined level.
    ''' </summary>
    Public Const EC_OFF As Short = 1
    Public Const EC_LOW As Short = 2
    Public Const EC_MED As Short = 3
    Public Const EC_HIGH As Short = 4

    ''' <summary>
    ''' These two values share no group with the tables above and are matched only by name.
    ''' </summary>
    Public Const PKT_SYSTEM_SDIAL As Short = 15
    Public Const STANDARD As Short = 1

    ''' <summary>
    ''' The two line balance values belong to different countries, so code that picks one typically
    ''' branches on the COUNTRY constants above.
    ''' </summary>
    Public Const LS_HYBRID_BALANCE_US As Short = 3
    Public Const LS_HYBRID_BALANCE_UK As Short = 18

    'The following are added in Release 6.3
    Public Const PLATFORM_CS_CONTROLLER As Short = 0
    Public Const PLATFORM_HX_CONTROLLER As Short = 1

    ''' <summary>
    ''' Zero means unknown here, as with PLATFORM_CS_CONTROLLER, so an uninitialised Short reads as
    ''' that default case.
    ''' </summary>
    Public Const POWER_SUPPLY_UNKNOWN As Short = 0
    Public Const POWER_SUPPLY_125 As Short = 1

    ''' <summary>
    ''' Module fields are shared by the whole program. Until something assigns them, they hold
    ''' Nothing and 0, so readers must allow for those values.
    ''' </summary>
    Public g_strLastDatabase As String
    Public g_lngNodeID As Integer

    ''' <summary>
    ''' Reads the global Err object, so it must be called while Err still describes the failure,
    ''' before Err.Clear, another On Error statement or any further failing call resets it.
    ''' </summary>
    Public Sub ErrorMessageBox()

        Dim strMsg As String
        Dim strMsgBoxText As String

        ' Str puts a leading space before non-negative numbers, so error 5 shows as "Run-time
        ' error ' 5':". vbNewLine followed by vbLf adds an extra line break before the
        ' description.
        strMsg = "Run-time error '" & Str(Err.Number) & "':" + vbNewLine + vbLf + Err.Description
        ' The description and source are joined with "!  Source: ", so with source "DAO.Database"
        ' the text ends in "...description!  Source: DAO.Database".
        strMsgBoxText = strMsg + "!  Source: " + Err.Source
        HandleError(strMsgBoxText)

    End Sub

    ''' <summary>
    ''' Both parameters are ByRef but neither is changed here. The caller must pass a database that
    ''' is already open and contains a HierarchyFolders table.
    ''' </summary>
    Public Function TableName(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef lFolderType As Integer) As String

        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String
        Dim strTableName As String

        ' lFolderType is an Integer, so CStr yields only digits and a sign. A folder type of 3
        ' produces a WHERE clause ending "folder_type) = 3)".
        strSQL = "SELECT HierarchyFolders.table_name FROM HierarchyFolders WHERE ((HierarchyFolders.folder_type) = " & CStr(lFolderType) & ")"

        ' A forward-only recordset is enough because only the first row is read. If several rows
        ' share the folder type, the extra rows are ignored.
        rs = dbDatabase.OpenRecordset(strSQL, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)

        ' With no matching row the recordset has no current record, so reading the field raises a
        ' DAO error. That error reaches the caller with the recordset still open, because there is
        ' no handler here.
        strTableName = rs.Fields("table_name").Value
        ' The recordset is closed and released before returning so the database can be closed or
        ' compacted by the caller without an open reader.
        rs.Close()
        rs = Nothing

        Return strTableName

    End Function

End Module
