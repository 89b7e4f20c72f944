Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel.DefaultValueAttribute

Module modExtension
     
    ''' <summary>
    ''' Returns the first extension at or after strExtension, of the same length, that neither
    ''' starts with an existing extension in the same e-space nor is the start of one. If none fits,
    ''' a P# placeholder is returned. strExtension is ByRef and is changed by the search.
    ''' </summary>
    Public Function GetFirstValidExtension(ByRef strExtension As String, ByRef devType As Short) As String

        Dim bOK As Boolean
        Dim strNewExtension As String
        Dim numLengthExtension As Byte
        Dim rsSource As DAO.Recordset, rsTarget As DAO.Recordset
        Dim strSelectE, strSelect, strSelectEx As String
        Dim strSameESpaceTypes As String

        GetFirstValidExtension = Nothing
        numLengthExtension = Len(strExtension)
        strSameESpaceTypes = GetSameESpaceDeviceTypes(devType)
        strSelectE = "Where Devices.device_type In " & strSameESpaceTypes

        'Build SQL to get the existing extensions.
        rsTarget = m_dbTarget.OpenRecordset("SELECT * FROM Devices " & strSelectE & " ORDER BY extension ", RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)
        If Err.Number <> 0 Then
            Exit Function
        End If

        'Assume that we won't find a new extension.
        bOK = False

        'While we haven't found an extension that works, and it can still be incremented, keep looking.
        While ((Not bOK) And CInt(strExtension) <= 99999)

            'Build SQL to check validity of the new extension.
            strSelect = "Select extension From Devices " & strSelectE & " And Left(extension, " & Len(strExtension) & ") = '" & strExtension & "'"

            'If the recordset is invalid, exit.
            rsSource = m_dbTarget.OpenRecordset(strSelect, RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)
            If Err.Number <> 0 Then
                GoTo Done
            End If

            strSelectEx = strExtension

            ' rsSource holds existing extensions that start with the candidate, so any row there
            ' means a conflict. If there are none, the candidate and each shorter leading part of
            ' it are looked up. An exact match means an existing extension is a prefix of the
            ' candidate, and strSelectEx is left at that conflicting prefix. With no device in the
            ' e-space there is nothing to look up, and the candidate fits.
            If rsSource.EOF And rsTarget.EOF Then
                bOK = True
            ElseIf rsSource.EOF Then
                rsTarget.MoveLast()
                While Len(strSelectEx) <> 0
                    rsTarget.MoveFirst()
                    rsTarget.FindFirst("extension = '" & strSelectEx & "'")
                    bOK = rsTarget.NoMatch
                    If Not bOK Then
                        Exit While
                    End If
                    strSelectEx = Left(strSelectEx, Len(strSelectEx) - 1)
                End While
            End If
            rsSource.Close()
            rsSource = Nothing

            If Not bOK Then

                ' Check whether the new extension (strSelectEx) will fit the target system,
                ' comparing only its own digits rather than the entire extension, so that
                ' a 3-digit extension 100 with a target of 99999 does not become 101000.
                ' Check the length of the current extension (not incremented)
                If (Len(strSelectEx) < Len(CStr(CInt(strSelectEx) + 1))) Then
                    ' If incrementing the prefix would add a digit (99 to 100), no candidate of
                    ' this length is left, so the search ends and falls back to a P# extension.
                    Exit While
                End If

                ' The conflicting prefix is incremented and refilled with zeros to the original
                ' length. For example, 1234 conflicting at 12 becomes 1300.
                strExtension = Left(CStr(CInt(strSelectEx) + 1) & "00000", numLengthExtension)

            End If

        End While

        rsTarget.Close()
        rsTarget = Nothing

        'If e-space number found, set the extension to that number. Otherwise, use the next p-space extension.
        If bOK Then
            GetFirstValidExtension = strExtension
        Else
            GetFirstValidExtension = GetNextPExtension(m_dbTarget)
        End If

Done:

    End Function

    Public Function GetSameESpaceDeviceTypes(ByRef devType As Short) As String

        Dim strSQL As String
        Dim rs As Recordset
        Dim eSpaceNum As Byte
        Dim strResult As String

        strSQL = "SELECT DeviceTypeInformation.espace FROM DeviceTypeInformation WHERE (((DeviceTypeInformation.device_type)=" & devType & "))"
        rs = m_dbTarget.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)
        ' When no row is found, e-space 0 is used for the device type lookup below.
        If rs.EOF() Then
            HandleNonFatalError("GetSameESpaceDeviceTypes: DeviceTypeInformation table is empty", " Please contact Technical Support if this problem continues.")
            eSpaceNum = 0
        Else
            eSpaceNum = rs.Fields("Espace").Value
        End If

        strSQL = "SELECT DeviceTypeInformation.device_type FROM [DeviceTypeInformation] WHERE [espace] = " & eSpaceNum & " ORDER BY [device_type] ASC"
        rs = m_dbTarget.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)
        ' Builds a parenthesised list such as "(3, 7)" for the In clause used by
        ' GetFirstValidExtension.
        strResult = "("
        While Not rs.EOF()
            strResult = strResult & rs.Fields("device_type").Value & ", "
            rs.MoveNext()
        End While
        strResult = Replace(strResult & ")", ", )", ")")

        Return strResult

    End Function

    Public Function GetNextPExtension(ByRef db As Database) As String

        Dim strSQL As String
        Dim rs As Recordset

        strSQL = "SELECT * FROM [Devices] WHERE Left([extension],2) = 'P#'ORDER BY [extension] DESC"
        rs = db.OpenRecordset(strSQL)
        If rs.EOF Then
            ' With no placeholder present yet, the first one is P#000.
            strSQL = "P#000"
        Else
            strSQL = rs.Fields("extension").Value
            ' The highest placeholder is found by descending text order. The "000" format pads to
            ' three digits, so P#041 becomes P#042.
            strSQL = "P#" & Format(CShort(Right(strSQL, Len(strSQL) - 2)) + 1, "000")
        End If
        rs.Close()
        rs = Nothing
        GetNextPExtension = strSQL

    End Function


End Module
